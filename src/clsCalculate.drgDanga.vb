' Computes a DRG claim amount as a total, a patient share and a claimed remainder, then records it
' on a claim. drgDanga converts point values to money. It blends a 20% part from the average-stay
' formula with an 80% part adjusted for where the stay length falls against the lower and upper
' bounds, then takes one copay rate from a prioritised chain of codes and flags. drgCalculate
' finds the DRG master row in effect on the admission date and fills adR.totR, either straight
' from that row or through drgCodeSeek. It then adds fixed extra amounts to drKumak, appends one
' detail line to adR.jyR and adds the total to a summary cell.
Option Strict Off
Option Explicit On
Imports pelnodexModCommon.modCommon
Imports pelnodexModels
Imports pelnodexVarSetup
Imports ixdeRelStructure.clsCalculateStructure

Partial Public Class clsCalculate

    ''' <summary>
    ''' Only Chong, Bon and Chung are assigned; the other ByRef arguments are only read. Avg must be
    ''' nonzero, and so must Down when Ibsu is below it, because Double division by zero gives
    ''' infinity or NaN instead of raising an error. Ymd is compared as a string, so it must be
    ''' eight-digit yyyymmdd text for the date gates to order correctly.
    ''' </summary>
    Public Sub drgDanga(ByRef Kb8 As Double, ByRef Kb197 As Double, ByRef Sw6 As String,
                    ByRef hJumsu As Double, ByRef jJumsu As Double, ByRef Ibsu As Integer, ByRef Avg As Double,
                    ByRef Down As Double, ByRef Up As Double, ByRef pCent As Double, ByRef JumDanga As Double,
                    ByRef Chong As Double, ByRef Bon As Double, ByRef Chung As Double, Optional ByRef SpecialCode As String = "",
                    Optional ByRef Kb220 As Double = 0.0, Optional ByRef Gongsang As String = "", Optional ByRef Kb199 As Double = 0,
                    Optional ByRef Ymd As String = "", Optional ByRef Sw3 As String = "", Optional ByRef Kb68 As Double = 0,
                    Optional ByRef Kb110 As Double = 0, Optional ByRef notJukyong As Boolean = False, Optional ByRef drgCode As String = "",
                    Optional ByRef addJumsu As Double = 0.0, Optional ByRef dvTrue As String = "", Optional ByRef jKumak As Double = 0,
                    Optional ByRef Sw37 As String = "", Optional ByRef Kb275 As Double = 0, Optional ByRef Sw38 As String = "",
                    Optional ByRef Sw42 As String = "", Optional ByVal drKumak As Double = 0.0)
        'DRG 청구단가에 대한 계산(청구INPUT)

        '----------------------------------------------------------------------------
        '   TASK    요양종합병원의 계산
        '
        '   JOB PROCESSING DESC
        '   1. 요양병원 수가 계산
        '----------------------------------------------------------------------------
        Dim Gaesan2 As Double
        Dim Gaesan3 As Double
        Dim Gaesan4 As Double
        Dim Gaesan5 As Double
        ' Gaesan7 is the rounded average-stay amount, whichever range branch runs below. It
        ' supplies the 20% part of Chong and is the base of every copay calculation.
        Dim Gaesan7 As Double
        Dim Jisu As Double
        Dim Tempjs As Double
        Dim boninKumak As Double
        Dim bokKumak As Double
        Dim Jumsu As Double
        Dim Kaesan7 As Double

        '--------------------------------------------------
        '   요양종합병원 수가계산
        '--------------------------------------------------

        Jumsu = hJumsu

        ' From 20110101 an extra money amount is turned into points by dividing by the unit price.
        ' For example, hJumsu 1000, jJumsu 7000 and JumDanga 70 give Jumsu 1100.
        If Trim(Ymd) >= "20110101" And jJumsu > 0 Then
            Jumsu = hJumsu + (jJumsu / JumDanga)
            Jumsu = RoundD(Jumsu, 2, False)
        End If
        '------------------------------------------------------------
        '          행위수가
        '-----------------------------------------------------------------
        '1.개산수가
        Gaesan2 = Jumsu * pCent
        ' Each intermediate is rounded to 2 decimals as soon as it is formed, so reordering or
        ' merging these steps changes the final amounts.
        Gaesan2 = RoundD(Gaesan2, 2, False)
        ' The pCent share counts once, while the rest counts per day and is averaged over Avg.
        ' With Jumsu 1000, pCent 0.6, Ibsu 5 and Avg 4: Gaesan2 600, Gaesan3 400*5=2000, Gaesan4
        ' 500, Gaesan7 1100, Kaesan7 220.
        Gaesan3 = RoundD(Jumsu * (1 - pCent), 2, False) * Ibsu
        Gaesan3 = RoundD(Gaesan3, 2, False)
        '2.가중이산수가
        Gaesan4 = Gaesan3 / Avg
        Gaesan4 = RoundD(Gaesan4, 2, False)
        '3.개산이산수가
        Gaesan5 = Gaesan2 + Gaesan4 + addJumsu
        Gaesan7 = RoundD(Gaesan5, 2, False)
        Kaesan7 = Gaesan7 * 0.2
        Kaesan7 = RoundD(Kaesan7, 2, False)
        '------------------------------------------------------------
        '         행위조정수가
        '-----------------------------------------------------------------
        If Ibsu >= Down And Ibsu <= Up Then
            ' Inside the bounds, the 80% part ignores stay length: Jumsu 1000 with addJumsu 0
            ' gives Jisu 800.
            Jisu = Jumsu + addJumsu
            Jisu = RoundD(Jisu, 2, False)
            Tempjs = Jisu * 0.8
            Tempjs = RoundD(Tempjs, 2, False)
            Jisu = Tempjs
        ElseIf Ibsu < Down Then
            ' Below Down, the same formula runs with Down as the divisor. It overwrites Gaesan2 to
            ' Gaesan5 but leaves Gaesan7 and Kaesan7 at their Avg-based values. With Ibsu 1 and
            ' Down 2: Gaesan4 200, Gaesan5 800, Jisu 640, while Kaesan7 stays 140 (Gaesan7 700).
            Gaesan4 = 0
            Jisu = 0
            '개산수가
            Gaesan2 = Jumsu * pCent
            Gaesan2 = RoundD(Gaesan2, 2, False)
            Gaesan3 = RoundD(Jumsu * (1 - pCent), 2, False) * Ibsu
            Gaesan3 = RoundD(Gaesan3, 2, False)
            Gaesan4 = Gaesan3 / Down
            Gaesan4 = RoundD(Gaesan4, 2, False)
            Gaesan5 = Gaesan2 + Gaesan4 + addJumsu
            Gaesan5 = RoundD(Gaesan5, 2, False)
            Tempjs = Gaesan5 * 0.8
            Tempjs = RoundD(Tempjs, 2, False)
            Jisu = Tempjs
        ElseIf Ibsu > Up Then
            ' Above Up, the full Jumsu is the base and only the days past Up add the per-day
            ' share, averaged over Avg. With Ibsu 12, Up 10 and Avg 4: 400*2=800, /4=200,
            ' *0.9=180, Gaesan5 1180, Jisu 944.
            Gaesan4 = 0
            Jisu = 0
            '개산수가
            Gaesan2 = RoundD(Jumsu, 2, False)
            '가중이산수가
            Gaesan4 = RoundD(Jumsu * (1 - pCent), 2, False) * (Ibsu - Up)
            Gaesan4 = RoundD(Gaesan4, 2, False)
            Gaesan4 = Gaesan4 / Avg
            Gaesan4 = RoundD(Gaesan4, 2, False)
            ' The 0.9 factor on the extra days is skipped only when notJukyong is True.
            If notJukyong = False Then
                Gaesan4 = Gaesan4 * 0.9
                Gaesan4 = RoundD(Gaesan4, 2, False)
            End If
            '개산이산수가
            Gaesan5 = Gaesan2 + Gaesan4 + addJumsu
            Gaesan5 = RoundD(Gaesan5, 2, False)
            Tempjs = Gaesan5 * 0.8
            Tempjs = RoundD(Tempjs, 2, False)
            Jisu = Tempjs
        End If
        '-----------------------------------------------------------------------------------------
        Chong = (Kaesan7 + Jisu) * JumDanga

        '------------------------------------------------------------
        '           본인부담금
        '-----------------------------------------------------------------
        If UCase(dvTrue) = "Y" Then
            ' At this point Chong is (Kaesan7+Jisu)*JumDanga, for example (220+800)*70 = 71400.
            ' When dvTrue is Y, jKumak is removed from the total here and its rate share is
            ' removed from Bon further down.
            Chong = Chong - jKumak
        End If
        '----------------------------------------------------------------------------------------
        If drKumak > 0.0F Then
            ' chong is the same variable as Chong, since VB names ignore case. drKumak enters the
            ' total in full, and its rate share bokKumak is added to Bon below.
            chong = chong + drKumak
        End If
        '----------------------------------------------------------------------------------------
        boninKumak = 0
        ' Both shares restart at zero, so any branch that sets neither of them adds nothing to
        ' Bon.
        bokKumak = 0
        '----------------------------------------------------------------------------------------
        If UCase(Gongsang) = "E" Or UCase(Gongsang) = "F" Then
            ' The order of branches is the priority: the first match sets the rate. Gongsang E or
            ' F outranks every later test, so F004 pays nothing under E/F but Kb220 percent
            ' otherwise. Every Bon is based on Gaesan7, not on Chong.
            If UCase(SpecialCode) = "F004" Or UCase(SpecialCode) = "F019" Then
                Bon = 0
                boninKumak = 0
                bokKumak = 0
            ElseIf UCase(SpecialCode) = "F020" Then
                Bon = Gaesan7 * 0.03 * JumDanga
                If UCase(dvTrue) = "Y" Then
                    boninKumak = jKumak * 0.03
                End If
                If drKumak > 0 Then
                    bokKumak = drKumak * 0.03
                End If
            Else
                ' The Kb rates are percentages: with Kb199 of 20, Bon is Gaesan7*0.2*JumDanga.
                Bon = Gaesan7 * (Kb199 / 100) * JumDanga
                If UCase(dvTrue) = "Y" Then
                    boninKumak = jKumak * (Kb199 / 100)
                End If
                If drKumak > 0 Then
                    bokKumak = drKumak * (Kb199 / 100)
                End If
            End If
        ElseIf UCase(SpecialCode) = "F005" Or UCase(SpecialCode) = "F027" Or UCase(Sw38) = "Y" Or UCase(Sw37) = "S" Then
            ' F005, F027, Sw38 Y and Sw37 S all give a zero patient share.
            Bon = 0
            boninKumak = 0
            bokKumak = 0
        ElseIf UCase(SpecialCode) = "F018" Then
            Bon = Gaesan7 * 0.05 * JumDanga
            If UCase(dvTrue) = "Y" Then
                boninKumak = jKumak * 0.05
            End If
            If drKumak > 0 Then
                bokKumak = drKumak * 0.05
            End If
        ElseIf UCase(SpecialCode) = "F004" Then
            Bon = Gaesan7 * (Kb220 / 100) * JumDanga
            If UCase(dvTrue) = "Y" Then
                boninKumak = jKumak * (Kb220 / 100)
            End If
            If drKumak > 0 Then
                bokKumak = drKumak * (Kb220 / 100)
            End If
        ElseIf Trim(Ymd) >= "20091201" And UCase(Sw6) = "S" Then
            ' An Sw6 of S counts only from 20091201; before that date it falls through to the
            ' later tests.
            Bon = Gaesan7 * (Kb110 / 100) * JumDanga
            If UCase(dvTrue) = "Y" Then
                boninKumak = jKumak * (Kb110 / 100)
            End If
            If drKumak > 0 Then
                bokKumak = drKumak * (Kb110 / 100)
            End If
        ElseIf UCase(Sw6) = "Y" Then
            Bon = Gaesan7 * (Kb197 / 100) * JumDanga
            If UCase(dvTrue) = "Y" Then
                boninKumak = jKumak * (Kb197 / 100)
            End If
            If drKumak > 0 Then
                bokKumak = drKumak * (Kb197 / 100)
            End If
        ElseIf Trim(Ymd) >= "20090701" And UCase(Sw3) = "S" Then
            ' Sw3 S counts only from 20090701.
            Bon = Gaesan7 * (Kb68 / 100) * JumDanga
            If UCase(dvTrue) = "Y" Then
                boninKumak = jKumak * (Kb68 / 100)
            End If
            If drKumak > 0 Then
                bokKumak = drKumak * (Kb68 / 100)
            End If
        ElseIf UCase(Sw37) = "Y" Then
            Bon = Gaesan7 * (Kb275 / 100) * JumDanga
            If UCase(dvTrue) = "Y" Then
                boninKumak = jKumak * (Kb275 / 100)
            End If
            If drKumak > 0 Then
                bokKumak = drKumak * (Kb275 / 100)
            End If
        Else
            ' When no earlier test matches, the first four characters of drgCode decide the rate.
            ' O010 and O015 pay a fixed 17% and set no jKumak share; every other code uses Kb8
            ' percent. For example, Gaesan7 1100, Kb8 20 and JumDanga 70 give Bon 15400 and Chung
            ' 71400-15400=56000.
            Select Case UCase(Microsoft.VisualBasic.Left(drgCode, 4))
                Case "O010", "O015"
                    Bon = Gaesan7 * 0.17 * JumDanga
                    If drKumak > 0 Then
                        bokKumak = drKumak * 0.17
                    End If
                Case Else
                    Bon = Gaesan7 * (Kb8 / 100) * JumDanga
                    If UCase(dvTrue) = "Y" Then
                        boninKumak = jKumak * (Kb8 / 100)
                    End If
                    If drKumak > 0 Then
                        bokKumak = drKumak * (Kb8 / 100)
                    End If
            End Select
        End If
        '------------------------------------------------------------
        '           공상인경우 본인부담금 계산
        '-----------------------------------------------------------------
        If UCase(dvTrue) = "Y" Then
            ' These adjustments come after the rate is chosen, so they use the same rate as Bon.
            ' When dvTrue is Y, Chung drops by jKumak times one minus the rate.
            Bon = Bon - boninKumak
        End If
        If drKumak > 0.0F Then
            Bon = Bon + bokKumak
        End If
        ' Bon is rounded to 4 decimals, and Chung is whatever of the total is left after it.
        Bon = RoundD(Bon, 4, False)
        Chung = Chong - Bon
    End Sub

    '## drgCalculate(명세서) #########################################################################
    Private Sub drgCalculate(ByRef adR As calculateDateRecord, ByRef itR As ittRecord) 'DRG진료비 계산 ASIS : Drg_Sugasan01()
        Dim Tbl_dr As System.Data.DataTable
        Dim fi As Integer
        Dim jyCnt As Integer
        Dim ysCode As String
        Dim strDr As String

        ' Rows for the DRG code with dr_ymd on or before the admission date are sorted newest
        ' first, so row 0 is the version in effect on Ibymd. Single quotes are doubled so each
        ' value stays inside its SQL string literal.
        strDr = " SELECT * FROM dr "
        strDr = strDr & " WHERE dr_code = '" & Replace(itR.Drgcode, "'", "''") & "' "
        strDr = strDr & " AND dr_ymd <= '" & Replace(itR.Ibymd, "'", "''") & "' "
        strDr = strDr & " ORDER BY dr_ymd DESC "
        Tbl_dr = My_SELECT(myCon, strDr, WSREC.DBDir)
        fi = Tbl_dr.Rows.Count
        ' When no row matches, the table is released and the method returns without touching adR.
        If fi = 0 Then 'DRG조회불가
            Tbl_dr.Dispose()
            Tbl_dr = Nothing
            Exit Sub
        End If
        '-------------------------------------------------------------
        '   진료과목
        '---------------------------------------------------------------
        ysCode = Trim(Tbl_dr.Rows(0)("dr_code") & "")
        ' Concatenating "" turns a DBNull field into text before Trim.
        adR.totR.drgCode = Trim(Tbl_dr.Rows(0)("dr_ycode") & "")
        adR.totR.drgIlsu = Tbl_dr.Rows.Item(0)("dr_ibsu")
        adR.totR.drgSebu = Trim(Tbl_dr.Rows(0)("dr_skcode") & "")
        adR.totR.drgName = Trim(Tbl_dr.Rows(0)("dr_myung") & "")
        ' For claims before 20060101, or of type 06 or 09, the amounts come straight from the row,
        ' with the total as claimed plus patient share. Otherwise the three totR amounts are
        ' passed to drgCodeSeek, and whatever they hold afterwards is used below.
        If Trim(adR.jrR.Ymd) < "20060101" Or Trim(adR.jrR.Yuhyung) = "06" Or Trim(adR.jrR.Yuhyung) = "09" Then '보훈인경우
            With adR.totR
                .chungKumak = Tbl_dr.Rows.Item(0)("dr_bokumak") '보험의료관리원
                .bonKumak = Tbl_dr.Rows.Item(0)("dr_boninkumak") '본인부담금
                .chongKumak = .chungKumak + .bonKumak                           '전체 진료비
            End With
        Else
            '------------------------------------------------------------
            '       기본수가 DRG조정수가변경 2016. 12. 14.
            '-----------------------------------------------------------------
            drgCodeSeek(adR.kbysR, adR.swR.Sw6, adR.totR.drgCode, adR.totR.drgIlsu, adR.jrR.Ymd, adR.totR.chongKumak,
                        adR.totR.bonKumak, adR.totR.chungKumak, adR.swR.Sw8, adR.jrR.Gongsang, adR.swR.Sw3,
                        "", "", 0.0, 0.0, "", "", "", "", "", "", "", "", False, 0.0, 0.0, 0.0, 0.0, False)
            '--------------------------------------------------
        End If
        Tbl_dr.Dispose()
        Tbl_dr = Nothing
        '-----------------------------------------------------------------------------
        '--------------------------------------------------------------------------
        '   DRG 비급여 재료대 추가 금액 추가 2011-01-01
        '--------------------------------------------------------------------------
        If adR.totR.drgJaeryoAdd Then
            ' A fixed amount, chosen by admission date, is added on top of whatever drKumak
            ' already holds: 273000 from 20100701, 138000 before.
            If Trim(itR.Ibymd) >= "20100701" Then
                adR.totR.drKumak = adR.totR.drKumak + 273000
            Else
                adR.totR.drKumak = adR.totR.drKumak + 138000
            End If
        End If
        '------------------------------------------------------------
        '   헌혈자에 의한 수혈시  추가 20090701
        '-----------------------------------------------------------------
        If Trim(itR.Ibymd) >= "20090701" And Trim(itR.Ibymd) < "20100701" And (UCase(adR.totR.drgSebu) = "L" Or UCase(adR.totR.drgSebu) = "ADC03") Then
            ' This applies to admissions from 20090701 up to but not including 20100701 whose
            ' drgSebu is L or ADC03. It can stack with the material amount above.
            adR.totR.drKumak = adR.totR.drKumak + 550000
        End If
        '----------------------------------------------------------------
        With adR.totR
            ' The drKumak additions above do not change these totals within this method.
            .drgChongKumak = adR.totR.chongKumak        '전체 진료비
            .drgBonKumak = adR.totR.bonKumak            '본인부담금
            .drgChungKumak = adR.totR.chungKumak        '보험의료관리원
        End With
        ' UBound plus one, then ReDim Preserve, appends one element at the new last index. jyR
        ' must already be dimensioned, because UBound on Nothing raises an error.
        jyCnt = UBound(adR.jyR, 1) + 1
        ReDim Preserve adR.jyR(jyCnt)
        With adR.jyR(jyCnt)
            .ysCode = ysCode            '진료과목
            .yCode = adR.totR.drgCode           '수가코드
            ' Price, points and amount all equal the total and every quantity is 1, so the line is
            ' one unit of the whole DRG amount.
            .Danga = adR.totR.chongKumak    '단가
            .Gasan = "1"                '가감구분
            .Haesu = 1                  '해수
            .Htoyak = 1                 '투약량
            .Ilto = 1                   '일투
            .Chongto = 1                '총투
            .Jumsu = adR.totR.chongKumak    '점수
            .Kumak = adR.totR.chongKumak    '금액
            .hCode = "08"               '행위분류
            .mCode = "01"               '마취구분
            .Myung = adR.totR.drgName   '수가명
            .Yakgu = "1"                '약구분

            .Jy17 = 0                   '총재료대
            .Jy18 = 0                   '농어촌특별세
            .Jy19 = 0                   '교육세

            .bonKumak = adR.totR.bonKumak               '금액(본인부담금)
            .chungKumak = adR.totR.chungKumak           '금액(보험공단부담금)

            .Symd = itR.Startymd        '시작일자
            .Eymd = itR.Endymd          '종료일자
            ' Ymd takes the start date rather than the end date.
            .Ymd = itR.Startymd         '시작일자
            .pGu = "DRG"
        End With
        '------------------------------------------------------------
        '   총괄표
        '------------------------------------------------------------
        adR.hkR(8, 1).Kumak1 = adR.hkR(8, 1).Kumak1 + adR.totR.chongKumak
    End Sub
End Class
