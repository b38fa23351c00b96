' Totals one claim's line items: bonCalculateReady walks the entries of adR.jyR and sorts each
' item's amounts into the hkR grid, whose row comes from hCode and column from mCode, and into
' many named totR accumulators. Which accumulator an item feeds depends on the claim's visit type
' (jrR.Yuhyung, jrR.Weibgu), date cutoffs, swR switch flags and the item's own codes. The loop
' also writes back into the items, setting notAmount, exCheck, bedIndex, bedGubun and bonPercent,
' and clearing Jy18 or Jy19. Within one item the rules run in a fixed order, so a later assignment
' to the same field replaces an earlier one. After the loop, unless swR.Sw1 is Y, the grid is
' folded into totR, fixed rates are applied to several special totals, they are rounded, and
' chongKumak and allChongKumak are derived.
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon

Partial Public Class clsCalculate

    ''' <summary>
    ''' adR is passed ByRef, so the caller sees everything written here: totR, hkR, chkR, the swR
    ''' diagnosis flag and the per-item fields of jyR. wjR is read only for its Jongbl, in two
    ''' places. checkTrue changes how the hkR column is taken from mCode and makes each item's
    ''' Kumak2 be recomputed through gasanCalculate. coronaIndex "1" together with jrR.Weibgu "2"
    ''' limits the pass to items flagged isCorona. hkR is not cleared in this method, so its cells
    ''' add onto whatever they hold on entry.
    ''' </summary>
    Public Sub bonCalculateReady(ByRef adR As calculateDateRecord, ByVal wjR As wjtRecord, Optional ByVal checkTrue As Boolean = False, Optional ByVal coronaIndex As String = "0")
        ' i and j index the hkR grid in the totals block after the loop; n walks adR.jyR.
        Dim i As Integer
        Dim j As Integer
        Dim y As Integer
        ' y is the hkR row and C the hkR column for the current item; both are recomputed at the
        ' top of every pass before any amount is booked.
        Dim C As Integer
        Dim n As Integer

        ' naeyorkMerge runs first, so the loop sees jyR and the rest of adR after they are merged
        ' with wjR. totR is initialized only after that call, so every run of the accumulation
        ' below starts from Initialize's state.
        Call naeyorkMerge(adR, wjR)
        ' Only totR is initialized here. hkR and chkR keep any values they had when the call
        ' began, and the additive updates in the loop build on those values.
        Call adR.totR.Initialize()

        ' Index 0 of jyR is never visited; items run from 1 to the upper bound. An array holding
        ' only element 0 gives no passes, and the totals block then works from the initialized
        ' totR and whatever hkR already held.
        For n = 1 To UBound(adR.jyR)

            With adR.jyR(n)
                ' Items lacking either an hCode or an mCode are skipped completely. Nothing is
                ' added for them and none of their fields are rewritten.
                If (Trim(.hCode) = "" Or Trim(.mCode) = "") Then Continue For

                ' When Weibgu is 2 and the caller passed coronaIndex "1", only items flagged
                ' isCorona go on. With the default coronaIndex of "0" this filter never applies.
                If ((Trim(adR.jrR.Weibgu) = "2" AndAlso Trim(coronaIndex) = "1") And .isCorona = False) Then Continue For

                ' The row is the numeric value of hCode, so "01" selects row 1 and "17" row 17.
                ' The totals block sums rows 1 to 16 as the main grid, row 17 into the A and u
                ' totals, and row 18 into the B totals.
                y = myVal(.hCode)
                ' With checkTrue the column is the first character of mCode. Otherwise a value
                ' above 9 is cut to its first digit and a smaller value is used whole. For mCode
                ' "14" C is 1 on both paths; for "05" it is 5 normally but 0 under checkTrue. For
                ' digit codes C therefore lies between 0 and 9. The totals block reads columns 1
                ' to 10, so amounts booked in column 0 are not part of its sums.
                If (checkTrue = True) Then
                    C = myVal(Left(.mCode, 1))
                ElseIf (myVal(.mCode) > 9) Then
                    C = myVal(Left(.mCode, 1))

                Else
                    C = myVal(.mCode)
                End If

                ' With swR.Sahoiyn Y only row 1 items continue. The test comes after y is computed
                ' but before any booking, so items in other rows add nothing at all, not even
                ' Kumak3 or Kumak4.
                If (UCase(adR.swR.Sahoiyn) = "Y" And Not y = 1) Then Continue For
                '-------------------------------------------------------------------
                '치료비 
                '--------------------------------------------------------------------
                If (checkTrue = True) Then
                    ' Under checkTrue, Kumak2 is replaced in the item itself by gasanCalculate's
                    ' result, with 0 as the last argument. This happens before any totals are
                    ' taken, so every bucket below sees the recalculated amount and the caller's
                    ' jyR keeps it.
                    .Kumak2 = gasanCalculate(adR.kbysR, .Kumak2, adR.jrR.Yuhyung, adR.jrR.Gongsang, "", 0)
                End If

                If ((y = 1 And (C = 1 Or C = 2))) Then
                    ' jinKumak takes Kumak1 only from row 1, columns 1 and 2. For example, mCode
                    ' "10", "14", "20" and "24" all land here because their first digit is 1 or 2.
                    adR.totR.jinKumak = adR.totR.jinKumak + .Kumak1
                End If
                '************************************************
                ' 피부과 비염안면홍조....
                '************************************************
                If (y = 8 And C = 5) Then
                    ' The rewrite comes after C was taken, so this item is still booked under
                    ' column 5 in this pass. Only later checks that read mCode, and anything that
                    ' reads jyR after the call, see "02".
                    .mCode = "02"
                End If
                '****************  약국관리료 항생제 시범사업  ******************
                If ((UCase(adR.swR.Sw7) = "Y" And Trim(.Wecode) >= "13" And Trim(.Wecode) <= "29" And Trim(.hCode) = "03" And (Trim(.omCode) = "10" Or Trim(.omCode) = "20") And Trim(.Gu) < "1")) Then
                    ' The Gu, Wecode and omCode tests are string comparisons after Trim. Gu < "1"
                    ' lets a blank or "0" through but not a letter such as A. The Wecode range
                    ' admits any text sorting between "13" and "29", so "2" passes as well as
                    ' "15".
                    adR.totR.yeweYakKumak = adR.totR.yeweYakKumak + .Kumak1
                End If
                '***********************************************
                '  - 향정약 경우....
                '***********************************************
                If (UCase(adR.swR.Sw46) = "Y" And Trim(.Jy28) = "4" And Trim(.Gu) < "1") Then
                    ' Items with Jy28 4 add Kumak1 to npInjKumak under Sw46. After the loop a
                    ' positive npInjKumak is one of the values that clears the 코로나19진단검사여부 flag.
                    adR.totR.npInjKumak = adR.totR.npInjKumak + .Kumak1
                End If

                ' At most one of the following four branches books Kumak1/Kumak2 into hkR: type 07
                ' Gu 7 items from the cutoff go to Kumak5/Kumak6, Gu A or B and Gu D or E go to
                ' the p buckets, and the rest go to Kumak1/Kumak2. In the second condition And
                ' binds tighter than Or, so it reads as (type 04 and past one cutoff) or (type 05
                ' and past another).
                If (Trim(adR.jrR.Ymd) >= "20130701" And Trim(adR.jrR.Yuhyung) = "07" And Trim(.Gu) = "7") Then
                    ' These Kumak5/Kumak6 amounts become jhBonKumak in the totals block, and
                    ' jhBonKumak is added straight into chongKumak. They do not join the
                    ' Kumak1/Kumak2 sums.
                    adR.hkR(y, C).Kumak5 = adR.hkR(y, C).Kumak5 + .Kumak1
                    adR.hkR(y, C).Kumak6 = adR.hkR(y, C).Kumak6 + .Kumak2

                ElseIf ((Trim(adR.jrR.Yuhyung) = "04" And Trim(adR.jrR.Ymd) >= "20140401" Or Trim(adR.jrR.Yuhyung) = "05" And Trim(adR.jrR.Ymd) >= "20140701") And (UCase(.Gu) = "A" Or UCase(.Gu) = "B")) Then
                    ' 50% 해당 80%해당
                    Select Case (UCase(.Gu))
                        ' When 본인부담차등대상 is Y and Giwang is blank or 0, Exit Select leaves the item
                        ' out of both the p50 totals and hkR. The Else branch below is not reached
                        ' either, so its Kumak1/Kumak2 reach no hkR bucket in this pass. Such
                        ' items are gathered later by the pDiffChongKumak rule near the end of the
                        ' loop.
                        Case "A"
                            If (UCase(adR.swR.본인부담차등대상) = "Y" And Trim(.Giwang) < "1") Then Exit Select

                            ' Example: Kumak1 1000 and Kumak2 200 add 1000 to p50Kumak1, 200 to
                            ' p50Kumak2 and 1200 to hkR(y, C).Kumak7. The totals block then sums
                            ' that cell into p50ChongKumak.
                            adR.totR.p50Kumak1 = adR.totR.p50Kumak1 + .Kumak1
                            adR.totR.p50Kumak2 = adR.totR.p50Kumak2 + .Kumak2
                            adR.hkR(y, C).Kumak7 = adR.hkR(y, C).Kumak7 + .Kumak1 + .Kumak2
                        Case "B"
                            If (UCase(adR.swR.본인부담차등대상) = "Y" And Trim(.Giwang) < "1") Then Exit Select

                            ' Same bookkeeping as case A, but into the p80 totals and hkR Kumak8,
                            ' which becomes p80ChongKumak after the loop.
                            adR.totR.p80Kumak1 = adR.totR.p80Kumak1 + .Kumak1
                            adR.totR.p80Kumak2 = adR.totR.p80Kumak2 + .Kumak2
                            adR.hkR(y, C).Kumak8 = adR.hkR(y, C).Kumak8 + .Kumak1 + .Kumak2
                    End Select

                ElseIf ((Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And Trim(adR.jrR.Ymd) >= "20180401" And (UCase(.Gu) = "D" Or UCase(.Gu) = "E")) Then
                    ' 50% 해당 80%해당

                    Select Case (UCase(.Gu))
                        ' Gu D and E follow the A/B pattern for the later cutoff, with the same
                        ' 본인부담차등대상 skip. D feeds the p30 totals and hkR Kumak9; E feeds the p90
                        ' totals and hkR Kumak10.
                        Case "D"
                            If (UCase(adR.swR.본인부담차등대상) = "Y" And Trim(.Giwang) < "1") Then Exit Select
                            adR.totR.p30Kumak1 = adR.totR.p30Kumak1 + .Kumak1
                            adR.totR.p30Kumak2 = adR.totR.p30Kumak2 + .Kumak2
                            adR.hkR(y, C).Kumak9 = adR.hkR(y, C).Kumak9 + .Kumak1 + .Kumak2
                        Case "E"
                            If (UCase(adR.swR.본인부담차등대상) = "Y" And Trim(.Giwang) < "1") Then Exit Select
                            adR.totR.p90Kumak1 = adR.totR.p90Kumak1 + .Kumak1
                            adR.totR.p90Kumak2 = adR.totR.p90Kumak2 + .Kumak2
                            adR.hkR(y, C).Kumak10 = adR.hkR(y, C).Kumak10 + .Kumak1 + .Kumak2
                    End Select
                Else
                    ' The ordinary path puts amounts into hkR Kumak1/Kumak2. The exception is when
                    ' HANBANG is set and the item has Basis H and a non-blank seCode; such an item
                    ' adds nothing here.
                    If Not (HANBANG) OrElse UCase(.Basis) <> "H" OrElse Trim(.seCode) = "" Then
                        adR.hkR(y, C).Kumak1 = adR.hkR(y, C).Kumak1 + .Kumak1
                        adR.hkR(y, C).Kumak2 = adR.hkR(y, C).Kumak2 + .Kumak2
                    End If
                End If
                '*************************************************************
                '검사료 flu
                '************************************************************
                If (UCase(adR.swR.Sw26) = "Y" And Trim(.Jy28) = "3" And Trim(.Gu) = "3") Then
                    ' Under Sw26, an item with Jy28 3 and Gu 3 books its Kumak3 into hkR Kumak5.
                    ' Outside the type 07 case, the totals block adds Kumak5 back into totR.Kumak3
                    ' and also into ghKumak, so the amount stays in Kumak3 while also being
                    ' tracked on its own.
                    adR.hkR(y, C).Kumak5 = adR.hkR(y, C).Kumak5 + .Kumak3
                Else
                    adR.hkR(y, C).Kumak3 = adR.hkR(y, C).Kumak3 + .Kumak3
                End If

                ' Every item's Kumak4 reaches its own hkR cell regardless of Gu. It is summed into
                ' totR.Kumak4 when the row is below 17.
                adR.hkR(y, C).Kumak4 = adR.hkR(y, C).Kumak4 + .Kumak4

                Select Case (Trim(.Gu))
                    Case "1", "2"
                        If (Trim(.Jy36) = "1") Then
                            ' Gu 1 or 2 items with Jy36 1 also copy Kumak4 into hkR(20, 7). Row 20
                            ' is outside the main summation, so the copy does not double
                            ' totR.Kumak4; it is read back only as addBigup after the loop.
                            adR.hkR(20, 7).Kumak4 = adR.hkR(20, 7).Kumak4 + .Kumak4
                        End If
                End Select

                ' Row 17 items with Jy27 1, Gongsang 4 or 7 and type 04/05 also put Kumak1/Kumak2
                ' into Kumak5/Kumak6 of the same cell. Their Kumak1/Kumak2 were already booked
                ' above, so after the loop the same money appears both in AKumak1/AKumak2 and in
                ' uKumak1/uKumak2.
                If ((y = 17 And Trim(.Jy27) = "1" And (Trim(adR.jrR.Gongsang) = "4" Or Trim(adR.jrR.Gongsang) = "7") And (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05"))) Then
                    adR.hkR(y, C).Kumak5 = adR.hkR(y, C).Kumak5 + .Kumak1
                    adR.hkR(y, C).Kumak6 = adR.hkR(y, C).Kumak6 + .Kumak2
                End If

                '약제 마진 계산 /
                .Jy19 = 0
                ' Drug margin: Jy19 was just reset to 0, so it is recomputed on each call. The
                ' item must be type 04/05/07/08 with Yakgu 3 and a positive Jy18, and none of Sw1,
                ' Sahoiyn, Sw18 or Tusukyn may be Y; Sw5 Y blocks it unless NotLDRG is 1. The
                ' condition ends with Gu < "1", so only items with Gu blank or 0 qualify, even
                ' though an earlier group also lists A and B.
                If ((Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05" Or Trim(adR.jrR.Yuhyung) = "07" Or Trim(adR.jrR.Yuhyung) = "08") And (Trim(.Gu) < "1" Or UCase(.Gu) = "A" Or UCase(.Gu) = "B") And (Trim(.Jy1) < "1" Or UCase(.Jy1) = "A" Or UCase(.Jy1) = "B") And UCase(adR.swR.Sw1) <> "Y" And UCase(adR.swR.Sahoiyn) <> "Y" And
                (Not (UCase(adR.swR.Sw5) = "Y" And Trim(.NotLDRG) <> "1")) And UCase(adR.swR.Sw18) <> "Y" And UCase(adR.swR.Tusukyn) <> "Y" And Trim(.Yakgu) = "3" And Val(.Jy18) > 0 And Trim(.Gu) < "1") Then
                    ' Worked example: Jy18 12.5, Ilto 3 and Chongto 4 give 150. RoundD at 0 digits
                    ' leaves 150, which is stored in Jy19 and added to drugMargin.
                    .Jy19 = RoundD((.Jy18 * .Ilto * .Chongto), 0, False, "")
                    adR.totR.drugMargin = adR.totR.drugMargin + .Jy19
                Else
                    ' Items that do not qualify have Jy18 cleared in jyR, so a later reader of the
                    ' item finds both Jy18 and Jy19 at 0.
                    .Jy18 = 0
                End If
                '-----------------------------------------------
                '  치매진료비결과 관리료 경우임(사후관리란 건수)
                '-----------------------------------------------
                If (UCase(adR.swR.Sw23) = "Y" And Trim(.hCode) = "08" And Trim(.Jy40) = "13" And Trim(.Gasan) = "1" And Trim(.Gu) < "1") Then
                    ' Under Sw23, jaeryoKumak takes Kumak1 from hCode 08 items with Jy40 13, Gasan
                    ' 1 and Gu blank or 0.
                    adR.totR.jaeryoKumak = adR.totR.jaeryoKumak + .Kumak1
                End If

                ' satJinchal has two sources: this Jy40 15/25 rule outside Local M, and the Sw39
                ' rule below. After the loop it may be halved or zeroed depending on the visit
                ' date, unless Sw39 is Y.
                If (UCase(WSREC.Local) <> "M" And Trim(.hCode) = "01" And (Trim(.Jy40) = "15" Or Trim(.Jy40) = "25") And Trim(.Gu) < "1") Then
                    adR.totR.satJinchal = adR.totR.satJinchal + .Kumak1
                End If

                ' Under Sw34 Y or H, for Weibgu 2 and type 04/05, items whose Giwang is 1 or above
                ' in string order and whose Gu is blank or 0 add Kumak1 plus Kumak2 to
                ' hyChongKumak. The corona routing further down adds to the same total.
                If (Trim(adR.jrR.Weibgu) = "2" And (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And (UCase(adR.swR.Sw34) = "Y" Or UCase(adR.swR.Sw34) = "H")) Then
                    If (Trim(.Giwang) >= "1" And Trim(.Gu) < "1") Then
                        adR.totR.hyChongKumak = adR.totR.hyChongKumak + .Kumak1 + .Kumak2
                    End If
                End If

                ' Unlike the rule above, this one adds Kumak1 and Kumak2 to satJinchal, for Jy40
                ' 61 to 64 under Sw39 Y. Sw39 Y also stops the date-based adjustment after the
                ' loop, so these sums are kept whole.
                If (Trim(adR.jrR.Weibgu) = "2" And Trim(adR.jrR.Yuhyung) = "04" And (UCase(adR.swR.Sw39) = "Y" And Trim(.hCode) = "01") And (Trim(.Jy40) = "61" Or Trim(.Jy40) = "62" Or Trim(.Jy40) = "63" Or Trim(.Jy40) = "64") And (Trim(.Gu) < "1")) Then
                    adR.totR.satJinchal = adR.totR.satJinchal + .Kumak1 + .Kumak2
                End If

                ' Sw39 S on type 04/05 picks hCode 01 items whose yCode starts with IA (outside
                ' HANBANG) or 90 (HANBANG) and routes them by omCode. 40 always goes to
                ' exceptionKumak with exCheck set. 43 does the same only from its cutoff and
                ' otherwise goes to requestKumak. 46 goes to requestKumak with bonPercent 0.3.
                ' Other omCodes add nothing here.
                If ((Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And UCase(adR.swR.Sw39) = "S") Then

                    If (Trim(.hCode) = "01") Then

                        If ((Not (HANBANG) And Left(.yCode, 2) = "IA") Or (HANBANG And Left(.yCode, 2) = "90")) Then
                            If (Trim(.Gu) < "1") Then
                                Select Case Trim(.omCode)
                                    Case "40"
                                        ' '[신포괄2차] 요양기관 임의비급여
                                        ' '보건복지부 고시 제 2019-59호(2019.7.1)
                                        ' '1.수가 구성 및 환산지수
                                        ' '        외래환산지수         :   90.5 원
                                        ' '        PCA주사 시술료       :   11,450원 (외래환산지수 126.5점) : 동 금액 비급여처리 예외고시
                                        ' '2.적용시점 : 2019. 7. 1. ~ 2022. 6. 30.
                                        .exCheck = "1"
                                        adR.totR.exceptionKumak = adR.totR.exceptionKumak + (.Kumak1 + .Kumak2)
                                    Case "43"
                                        If (Trim(adR.jrR.Ymd) >= "20250101") Then
                                            'limit nonPayment
                                            .exCheck = "1"
                                            adR.totR.exceptionKumak = adR.totR.exceptionKumak + (.Kumak1 + .Kumak2)
                                        Else
                                            adR.totR.requestKumak = adR.totR.requestKumak + (.Kumak1 + .Kumak2)
                                        End If
                                    Case "46"
                                        ' bonPercent is written on the item. A later rule in the
                                        ' same pass, such as the 본인부담차등대상 rule near the end, can
                                        ' still overwrite it.
                                        .bonPercent = 0.3
                                        adR.totR.requestKumak = adR.totR.requestKumak + (.Kumak1 + .Kumak2)
                                End Select
                            End If
                        End If
                    End If
                End If

                ' Sw52 exceptions apply to Weibgu 2, type 04/05 items whose Giwang and Gu are both
                ' blank or 0. Items picked here set notAmount, or exCheck in the oldest laboratory
                ' branch, and add to exceptionKumak and to either exJinchalKumak or exLabKumak.
                If (Trim(adR.jrR.Weibgu) = "2" And (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And UCase(adR.swR.Sw52) = "Y" And Trim(.Giwang) < "1" And Trim(.Gu) < "1") Then
                    Select Case Trim(.hCode)
                        Case "01"
                            Select Case Trim(.Jy40)
                                Case "10", "14", "15", "20", "21", "24", "25"
                                    ' These consultation codes add Kumak1 plus tKumak2, not
                                    ' Kumak2, to both exceptionKumak and exJinchalKumak.
                                    adR.totR.exceptionKumak = adR.totR.exceptionKumak + .Kumak1 + .tKumak2
                                    adR.totR.exJinchalKumak = adR.totR.exJinchalKumak + .Kumak1 + .tKumak2
                                    .notAmount = "1"
                            End Select
                        Case "07"
                            ' Exit Select leaves only the hCode Select, so before the cutoff hCode
                            ' 07 items skip the yCode check and add nothing.
                            If (Trim(adR.jrR.Ymd) < "20250101") Then Exit Select

                            ' The first five characters of the trimmed, uppercased yCode are
                            ' matched against a fixed list; a match adds Kumak1 plus Kumak2 and
                            ' sets notAmount.
                            Select Case UCase(Left(Trim(.yCode), 5))
                                Case "NN001", "NN002", "NN003", "NN004", "NN005"
                                    adR.totR.exceptionKumak = adR.totR.exceptionKumak + .Kumak1 + .Kumak2
                                    .notAmount = "1"
                            End Select

                        Case "09"
                            ' From the cutoff the laboratory list is longer. Before it only two
                            ' prefixes qualify, and they set exCheck instead of notAmount.
                            If (Trim(adR.jrR.Ymd) >= "20210101") Then
                                Select Case UCase(Left(Trim(.yCode), 5))
                                    Case "D3021", "D3022", "D6001", "D6002", "D6003", "D6011", "D6012", "D6013", "D6014", "D6015"  'OCTREOTIDE
                                        adR.totR.exceptionKumak = adR.totR.exceptionKumak + .Kumak1 + .tKumak2
                                        adR.totR.exLabKumak = adR.totR.exLabKumak + .Kumak1 + .tKumak2
                                        .notAmount = "1"
                                    Case "D6041", "D6042", "D6043" 'THYROXIN
                                        ' These three prefixes qualify only for the listed
                                        ' seven-character codes. Here exceptionKumak takes Kumak2
                                        ' while exLabKumak takes tKumak2, so the two totals move
                                        ' by different amounts whenever those fields differ.
                                        Select Case UCase(Left(Trim(.yCode), 7))
                                            Case "D604101", "D604201", "D604202", "D604205", "D604301"
                                                adR.totR.exceptionKumak = adR.totR.exceptionKumak + .Kumak1 + .Kumak2
                                                adR.totR.exLabKumak = adR.totR.exLabKumak + .Kumak1 + .tKumak2
                                                .notAmount = "1"
                                        End Select
                                    Case "FY751", "FY752", "FY753", "FY754", "FY755"
                                        ' The FY75 group counts only from its own later cutoff,
                                        ' even inside this newer branch.
                                        If (Trim(adR.jrR.Ymd) >= "20250101") Then
                                            adR.totR.exceptionKumak = adR.totR.exceptionKumak + .Kumak1 + .Kumak2
                                            adR.totR.exLabKumak = adR.totR.exLabKumak + .Kumak1 + .tKumak2
                                            .notAmount = "1"
                                        End If
                                End Select
                            Else
                                '2019.10.25 5가지 표준검사항목 추가(보건복지부 고시 제2018-146호)
                                Select Case UCase(Left(Trim(.yCode), 5))
                                    Case "D3021", "D3022"
                                        'OCTREOTIDE
                                        adR.totR.exceptionKumak = adR.totR.exceptionKumak + .Kumak1 + .tKumak2
                                        adR.totR.exLabKumak = adR.totR.exLabKumak + .Kumak1 + .tKumak2
                                        .exCheck = "1"
                                End Select
                            End If
                    End Select
                End If
                '*******************************************************
                '  3세 기관경우(강원)
                '********************************************************
                .bedIndex = "0"
                '-------------------------------------------------------------------------
                '  바로 앞에서 입원료체크후엔 병실차등이 없는 경우임(장론 변경 0 <- 1)
                '-------------------------------------------------------------------------
                If (Trim(adR.jrR.Weibgu) = "1" And (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05" Or Trim(adR.jrR.Yuhyung) = "07") And Trim(.hCode) = "02" And Trim(.Gu) < "1") Then
                    ' Inpatient room handling covers Weibgu 1, type 04/05/07, hCode 02 and Gu
                    ' blank or 0. From the cutoff, Jy40 40 to 42 is treated as an isolation room
                    ' when the site's kSetup4 in WorkRecords is not Y; Kumak1 then goes to
                    ' isolationRoomKumak unless Sw38 is Y. Otherwise, a Jy40 sorting below "30"
                    ' goes on to the room-grade rules.
                    If (Trim(adR.jrR.Ymd) >= "20160923" And (Trim(.Jy40) = "40" Or Trim(.Jy40) = "41" Or Trim(.Jy40) = "42") And UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) <> "Y" And Trim(.Gu) < "1") Then
                        If (UCase(adR.swR.Sw38) <> "Y") Then
                            adR.totR.isolationRoomKumak = adR.totR.isolationRoomKumak + .Kumak1

                            '쓰지않았어도 입원 14,15때 지정입원료 넣어주는것으로 했으므로 2018.09.20
                        End If
                        '  상급종환자(3세-년)경우에만
                    ElseIf (Trim(.Jy40) < "30") Then
                        ' Room-grade charges need all of these: a date from the cutoff, Local M,
                        ' kSetup4 not Y, Sw18 not Y, and omCode 14 or 15. If any fails, type 04
                        ' falls through to the plain ibwonKumak1/ibwonKumak2 split by Jy38, and
                        ' other types add nothing. The same date, Local and kSetup4 test gates the
                        ' room totals after the loop.
                        If (Trim(adR.jrR.Ymd) >= "20190701" And UCase(WSREC.Local) = "M" And UCase(WorkRecords(adR.jrR.Saup).kSetup4) <> "Y" And UCase(adR.swR.Sw18) <> "Y" And (Trim(.omCode) = "14" Or Trim(.omCode) = "15")) Then
                            ' A blank bedGubun is filled from swR.bsGubun and stays written in
                            ' jyR; every Select below reads this value.
                            If (Trim(.bedGubun) = "") Then .bedGubun = adR.swR.bsGubun
                            ' Jy38 picks the subtotal family. Jy38 1 and 2 differ only in the
                            ' middle date tier, where 1 feeds the Kumak1-suffixed names and 2 the
                            ' Kumak2-suffixed names. The newest tier feeds the NP names and the
                            ' oldest tier the unsuffixed names for both.
                            Select Case Trim(.Jy38)
                                Case "1"
                                    ' For type 07, bedReason decides. M only marks bedIndex, E
                                    ' adds Kumak1 only on the item whose bedDay is 1, and W adds
                                    ' it on every item. Example: three E items with bedDay 1, 2
                                    ' and 3 at 50000 each add 50000 once, where W items would add
                                    ' 150000; all three get bedIndex.
                                    If (Trim(adR.jrR.Yuhyung) = "07") Then
                                        ' The newest tier needs WSREC.Setup191 3 as well as the
                                        ' date; its sums use the NP subtotals and mark bedIndex 1.
                                        ' When Setup191 is not 3, a later visit still lands in the
                                        ' middle tier below.
                                        If (Trim(WSREC.Setup191) = "3" AndAlso Trim(adR.jrR.Ymd) >= "20220601") Then
                                            Select Case (Trim(.bedGubun))
                                                Case "2"
                                                    Select Case (UCase(.bedReason))
                                                        Case "M"
                                                            .bedIndex = "1"
                                                        Case "E"
                                                            If (Val(.bedDay) = 1) Then
                                                                adR.totR.ibwon2RoomKumakNP = adR.totR.ibwon2RoomKumakNP + .Kumak1
                                                            End If
                                                            .bedIndex = "1"
                                                        Case "W"
                                                            adR.totR.ibwon2RoomKumakNP = adR.totR.ibwon2RoomKumakNP + .Kumak1
                                                            .bedIndex = "1"
                                                    End Select
                                                Case "3"
                                                    Select Case (UCase(.bedReason))
                                                        Case "M"
                                                            .bedIndex = "1"
                                                        Case "E"
                                                            If (Val(.bedDay) = 1) Then
                                                                adR.totR.ibwon3RoomKumakNP = adR.totR.ibwon3RoomKumakNP + .Kumak1
                                                            End If
                                                            .bedIndex = "1"
                                                        Case "W"
                                                            adR.totR.ibwon3RoomKumakNP = adR.totR.ibwon3RoomKumakNP + .Kumak1
                                                            .bedIndex = "1"
                                                    End Select
                                            End Select
                                        ElseIf (Trim(adR.jrR.Ymd) >= "20200101") Then
                                            ' Middle tier: the same bedReason rules, but amounts
                                            ' go to the Kumak1-suffixed subtotals and bedIndex
                                            ' becomes 2. bedIndex itself is later read by the Sw38
                                            ' exception rule, which only checks whether it is
                                            ' above 0.
                                            Select Case (Trim(.bedGubun))
                                                Case "2"
                                                    Select Case (UCase(.bedReason))
                                                        Case "M"
                                                            .bedIndex = "2"
                                                        Case "E"
                                                            If (Val(.bedDay) = 1) Then
                                                                adR.totR.ibwon2RoomKumak1 = adR.totR.ibwon2RoomKumak1 + .Kumak1
                                                            End If
                                                            .bedIndex = "2"
                                                        Case "W"
                                                            adR.totR.ibwon2RoomKumak1 = adR.totR.ibwon2RoomKumak1 + .Kumak1
                                                            .bedIndex = "2"
                                                    End Select
                                                Case "3"
                                                    Select Case (UCase(.bedReason))
                                                        Case "M"
                                                            .bedIndex = "2"
                                                        Case "E"
                                                            If (Val(.bedDay) = 1) Then
                                                                adR.totR.ibwon3RoomKumak1 = adR.totR.ibwon3RoomKumak1 + .Kumak1
                                                            End If
                                                            .bedIndex = "2"
                                                        Case "W"
                                                            adR.totR.ibwon3RoomKumak1 = adR.totR.ibwon3RoomKumak1 + .Kumak1
                                                            .bedIndex = "2"
                                                    End Select
                                            End Select
                                        Else
                                            ' Oldest tier: unsuffixed subtotals with bedIndex 1.
                                            Select Case (Trim(.bedGubun))
                                                Case "2"
                                                    Select Case (UCase(.bedReason))
                                                        Case "M"
                                                            .bedIndex = "1"
                                                        Case "E"
                                                            If (Val(.bedDay) = 1) Then
                                                                adR.totR.ibwon2RoomKumak = adR.totR.ibwon2RoomKumak + .Kumak1
                                                            End If
                                                            .bedIndex = "1"
                                                        Case "W"
                                                            adR.totR.ibwon2RoomKumak = adR.totR.ibwon2RoomKumak + .Kumak1
                                                            .bedIndex = "1"
                                                    End Select
                                                Case "3"
                                                    Select Case (UCase(.bedReason))
                                                        Case "M"
                                                            .bedIndex = "1"
                                                        Case "E"
                                                            If (Val(.bedDay) = 1) Then
                                                                adR.totR.ibwon3RoomKumak = adR.totR.ibwon3RoomKumak + .Kumak1
                                                            End If
                                                            .bedIndex = "1"
                                                        Case "W"
                                                            adR.totR.ibwon3RoomKumak = adR.totR.ibwon3RoomKumak + .Kumak1
                                                            .bedIndex = "1"
                                                    End Select
                                            End Select
                                        End If
                                    Else
                                        ' For types other than 07, every item with bedGubun 2 or 3
                                        ' is booked whatever its bedReason. Any other bedGubun
                                        ' adds Kumak1 to ibwonKumak1 only for type 04, and
                                        ' bedIndex stays 0.
                                        If (Trim(WSREC.Setup191) = "3" AndAlso Trim(adR.jrR.Ymd) >= "20220601") Then
                                            Select Case (Trim(.bedGubun))
                                                Case "2"
                                                    adR.totR.ibwon2RoomKumakNP = adR.totR.ibwon2RoomKumakNP + .Kumak1
                                                    .bedIndex = "1"
                                                Case "3"
                                                    adR.totR.ibwon3RoomKumakNP = adR.totR.ibwon3RoomKumakNP + .Kumak1
                                                    .bedIndex = "1"
                                                Case Else
                                                    '2020.06.23 병상구분 및 입원료차등 공통화
                                                    If (Trim(adR.jrR.Yuhyung) = "04") Then
                                                        adR.totR.ibwonKumak1 = adR.totR.ibwonKumak1 + .Kumak1
                                                    End If

                                            End Select
                                        ElseIf (Trim(adR.jrR.Ymd) >= "20200101") Then
                                            Select Case (Trim(.bedGubun))
                                                Case "2"    '2차병실
                                                    adR.totR.ibwon2RoomKumak1 = adR.totR.ibwon2RoomKumak1 + .Kumak1
                                                    .bedIndex = "2"
                                                Case "3"    '3차병실
                                                    adR.totR.ibwon3RoomKumak1 = adR.totR.ibwon3RoomKumak1 + .Kumak1
                                                    .bedIndex = "2"
                                                Case Else
                                                    '2020.06.23 병상구분 및 입원료차등 공통화
                                                    If (Trim(adR.jrR.Yuhyung) = "04") Then
                                                        adR.totR.ibwonKumak1 = adR.totR.ibwonKumak1 + .Kumak1
                                                    End If

                                            End Select
                                        Else
                                            Select Case (Trim(.bedGubun))
                                                Case "2"
                                                    adR.totR.ibwon2RoomKumak = adR.totR.ibwon2RoomKumak + .Kumak1
                                                    .bedIndex = "1"
                                                Case "3"
                                                    adR.totR.ibwon3RoomKumak = adR.totR.ibwon3RoomKumak + .Kumak1
                                                    .bedIndex = "1"
                                                Case Else
                                                    '2020.06.23 병상구분 및 입원료차등 공통화
                                                    If (Trim(adR.jrR.Yuhyung) = "04") Then
                                                        adR.totR.ibwonKumak1 = adR.totR.ibwonKumak1 + .Kumak1
                                                    End If

                                            End Select

                                        End If
                                    End If
                                Case "2"
                                    ' Jy38 2 mirrors the Jy38 1 structure. Only the middle tier
                                    ' differs, using the Kumak2-suffixed subtotals and
                                    ' ibwonKumak2.
                                    If (Trim(adR.jrR.Yuhyung) = "07") Then
                                        If (Trim(WSREC.Setup191) = "3" AndAlso Trim(adR.jrR.Ymd) >= "20220601") Then
                                            Select Case (Trim(.bedGubun))
                                                Case "2"
                                                    Select Case (UCase(.bedReason))
                                                        Case "M"
                                                            .bedIndex = "1"
                                                        Case "E"
                                                            If (Val(.bedDay) = 1) Then
                                                                adR.totR.ibwon2RoomKumakNP = adR.totR.ibwon2RoomKumakNP + .Kumak1
                                                            End If
                                                            .bedIndex = "1"
                                                        Case "W"
                                                            adR.totR.ibwon2RoomKumakNP = adR.totR.ibwon2RoomKumakNP + .Kumak1
                                                            .bedIndex = "1"
                                                    End Select
                                                Case "3"
                                                    Select Case (UCase(.bedReason))
                                                        Case "M"
                                                            .bedIndex = "1"
                                                        Case "E"
                                                            If (Val(.bedDay) = 1) Then
                                                                adR.totR.ibwon3RoomKumakNP = adR.totR.ibwon3RoomKumakNP + .Kumak1
                                                            End If
                                                            .bedIndex = "1"
                                                        Case "W"
                                                            adR.totR.ibwon3RoomKumakNP = adR.totR.ibwon3RoomKumakNP + .Kumak1
                                                            .bedIndex = "1"
                                                    End Select
                                            End Select
                                        ElseIf (Trim(adR.jrR.Ymd) >= "20200101") Then
                                            Select Case (Trim(.bedGubun))
                                                Case "2"
                                                    Select Case (UCase(.bedReason))
                                                        Case "M"
                                                            .bedIndex = "2"
                                                        Case "E"
                                                            If (Val(.bedDay) = 1) Then
                                                                adR.totR.ibwon2RoomKumak2 = adR.totR.ibwon2RoomKumak2 + .Kumak1
                                                            End If
                                                            .bedIndex = "2"
                                                        Case "W"
                                                            adR.totR.ibwon2RoomKumak2 = adR.totR.ibwon2RoomKumak2 + .Kumak1
                                                            .bedIndex = "2"
                                                    End Select
                                                Case "3"
                                                    Select Case (UCase(.bedReason))
                                                        Case "M"
                                                            .bedIndex = "2"
                                                        Case "E"
                                                            If (Val(.bedDay) = 1) Then
                                                                adR.totR.ibwon3RoomKumak2 = adR.totR.ibwon3RoomKumak2 + .Kumak1
                                                            End If
                                                            .bedIndex = "2"
                                                        Case "W"
                                                            adR.totR.ibwon3RoomKumak2 = adR.totR.ibwon3RoomKumak2 + .Kumak1
                                                            .bedIndex = "2"
                                                    End Select
                                            End Select
                                        Else
                                            Select Case (Trim(.bedGubun))
                                                Case "2"
                                                    Select Case (UCase(.bedReason))
                                                        Case "M"
                                                            .bedIndex = "1"
                                                        Case "E"
                                                            If (Val(.bedDay) = 1) Then
                                                                adR.totR.ibwon2RoomKumak = adR.totR.ibwon2RoomKumak + .Kumak1
                                                            End If
                                                            .bedIndex = "1"
                                                        Case "W"
                                                            adR.totR.ibwon2RoomKumak = adR.totR.ibwon2RoomKumak + .Kumak1
                                                            .bedIndex = "1"
                                                    End Select
                                                Case "3"
                                                    Select Case (UCase(.bedReason))
                                                        Case "M"
                                                            .bedIndex = "1"
                                                        Case "E"
                                                            If (Val(.bedDay) = 1) Then
                                                                adR.totR.ibwon3RoomKumak = adR.totR.ibwon3RoomKumak + .Kumak1
                                                            End If
                                                            .bedIndex = "1"
                                                        Case "W"
                                                            adR.totR.ibwon3RoomKumak = adR.totR.ibwon3RoomKumak + .Kumak1
                                                            .bedIndex = "1"
                                                    End Select
                                            End Select
                                        End If
                                    Else
                                        If (Trim(WSREC.Setup191) = "3" AndAlso Trim(adR.jrR.Ymd) >= "20220601") Then
                                            Select Case (Trim(.bedGubun))
                                                Case "2"
                                                    adR.totR.ibwon2RoomKumakNP = adR.totR.ibwon2RoomKumakNP + .Kumak1
                                                    .bedIndex = "1"
                                                Case "3"
                                                    adR.totR.ibwon3RoomKumakNP = adR.totR.ibwon3RoomKumakNP + .Kumak1
                                                    .bedIndex = "1"
                                                Case Else
                                                    If (Trim(adR.jrR.Yuhyung) = "04") Then
                                                        adR.totR.ibwonKumak2 = adR.totR.ibwonKumak2 + .Kumak1
                                                    End If
                                            End Select
                                        ElseIf (Trim(adR.jrR.Ymd) >= "20200101") Then
                                            Select Case (Trim(.bedGubun))
                                                Case "2"
                                                    adR.totR.ibwon2RoomKumak2 = adR.totR.ibwon2RoomKumak2 + .Kumak1
                                                    .bedIndex = "2"
                                                Case "3"
                                                    adR.totR.ibwon3RoomKumak2 = adR.totR.ibwon3RoomKumak2 + .Kumak1
                                                    .bedIndex = "2"
                                                Case Else
                                                    If (Trim(adR.jrR.Yuhyung) = "04") Then
                                                        adR.totR.ibwonKumak2 = adR.totR.ibwonKumak2 + .Kumak1
                                                    End If
                                            End Select
                                        Else
                                            Select Case (Trim(.bedGubun))
                                                Case "2"
                                                    adR.totR.ibwon2RoomKumak = adR.totR.ibwon2RoomKumak + .Kumak1
                                                    .bedIndex = "1"
                                                Case "3"
                                                    adR.totR.ibwon3RoomKumak = adR.totR.ibwon3RoomKumak + .Kumak1
                                                    .bedIndex = "1"
                                                Case Else
                                                    If (Trim(adR.jrR.Yuhyung) = "04") Then
                                                        adR.totR.ibwonKumak2 = adR.totR.ibwonKumak2 + .Kumak1
                                                    End If
                                            End Select
                                        End If
                                    End If
                                ' Any other Jy38 uses only the oldest-tier subtotals, whatever the
                                ' date. It adds nothing for bedGubun values other than 2 or 3.
                                Case Else
                                    If (Trim(adR.jrR.Yuhyung) = "07") Then
                                        Select Case (Trim(.bedGubun))
                                            Case "2"
                                                Select Case (UCase(.bedReason))
                                                    Case "M"
                                                        .bedIndex = "1"
                                                    Case "E"
                                                        If (Val(.bedDay) = 1) Then
                                                            adR.totR.ibwon2RoomKumak = adR.totR.ibwon2RoomKumak + .Kumak1
                                                        End If
                                                        .bedIndex = "1"
                                                    Case "W"
                                                        adR.totR.ibwon2RoomKumak = adR.totR.ibwon2RoomKumak + .Kumak1
                                                        .bedIndex = "1"
                                                End Select
                                            Case "3"
                                                Select Case (UCase(.bedReason))
                                                    Case "M"
                                                        .bedIndex = "1"
                                                    Case "E"
                                                        If (Val(.bedDay) = 1) Then
                                                            adR.totR.ibwon3RoomKumak = adR.totR.ibwon3RoomKumak + .Kumak1
                                                        End If
                                                        .bedIndex = "1"
                                                    Case "W"
                                                        adR.totR.ibwon3RoomKumak = adR.totR.ibwon3RoomKumak + .Kumak1
                                                        .bedIndex = "1"
                                                End Select
                                        End Select
                                    Else
                                        Select Case (Trim(.bedGubun))
                                            Case "2"
                                                adR.totR.ibwon2RoomKumak = adR.totR.ibwon2RoomKumak + .Kumak1
                                                .bedIndex = "1"
                                            Case "3"
                                                adR.totR.ibwon3RoomKumak = adR.totR.ibwon3RoomKumak + .Kumak1
                                                .bedIndex = "1"
                                        End Select
                                    End If
                            End Select

                        ElseIf (Trim(adR.jrR.Yuhyung) = "04") Then
                            ' Fallback for type 04 when the room-grade conditions fail: Kumak1 is
                            ' split into ibwonKumak1 or ibwonKumak2 by Jy38. Other Jy38 values add
                            ' nothing.
                            Select Case Trim(.Jy38)
                                Case "1"
                                    adR.totR.ibwonKumak1 = adR.totR.ibwonKumak1 + .Kumak1
                                Case "2"
                                    adR.totR.ibwonKumak2 = adR.totR.ibwonKumak2 + .Kumak1
                            End Select
                        End If

                    End If

                End If
                '************************************************
                '  응급여
                '************************************************

                If ((Trim(adR.jrR.Weibgu) = "1" And (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05" Or Trim(adR.jrR.Yuhyung) = "07") And (Trim(.hCode) = "02" And Trim(.Gu) > "0"))) Then
                    ' Inpatient hCode 02 items with a Gu above "0" take bedGubun from swR.bsGubun
                    ' when Gu is 1, 2 or 3. Letter Gu values also sort above "0", but the Select
                    ' leaves them unchanged.
                    Select Case (UCase(.Gu))
                        Case "1", "2", "3"
                            .bedGubun = adR.swR.bsGubun
                    End Select
                End If

                '2014.08.18
                If (Trim(.hCode) = "01" And (Trim(.mCode) = "10" Or Trim(.mCode) = "14")) Then
                    ' These are counts, not amounts: Ilto times Chongto is added, so Ilto 2 and
                    ' Chongto 3 add 6 to choCnt. The sub-counts read the 7th and 8th characters of
                    ' yCode. Len > 5 admits a six-character yCode; Mid then returns an empty
                    ' string, so such a code adds to choCnt only.
                    adR.chkR.choCnt = adR.chkR.choCnt + .Ilto * .Chongto
                    If (Len(.yCode) > 5 And (Mid(.yCode, 7, 1) = "1" Or Mid(.yCode, 7, 1) = "5")) Then
                        adR.chkR.choSimCnt = adR.chkR.choSimCnt + .Ilto * .Chongto
                    End If
                    If (Len(.yCode) > 5 And (Mid(.yCode, 7, 1) = "1") And Mid(.yCode, 8, 1) = "1") Then
                        ' choSimDisCnt is a subset of choSimCnt: it needs the 7th character to be
                        ' 1 and also the 8th character to be 1.
                        adR.chkR.choSimDisCnt = adR.chkR.choSimDisCnt + .Ilto * .Chongto
                    End If
                End If
                If (Trim(.hCode) = "01" And (Trim(.mCode) = "20" Or Trim(.mCode) = "21" Or Trim(.mCode) = "24")) Then
                    ' Same counting for mCode 20, 21 and 24, into the jae counters.
                    adR.chkR.jaeCnt = adR.chkR.jaeCnt + .Ilto * .Chongto
                    If (Len(.yCode) > 5 And (Mid(.yCode, 7, 1) = "1" Or Mid(.yCode, 7, 1) = "5")) Then
                        adR.chkR.jaeSimCnt = adR.chkR.jaeSimCnt + .Ilto * .Chongto
                    End If
                    If (Len(.yCode) > 5 And (Mid(.yCode, 7, 1) = "1") And Mid(.yCode, 8, 1) = "1") Then
                        adR.chkR.jaeSimDisCnt = adR.chkR.jaeSimDisCnt + .Ilto * .Chongto
                    End If
                End If
                '*************************************************
                '  trafic
                '**************************************************

                If Trim(adR.jrR.Yuhyung) = "05" And UCase(adR.swR.Sw51) = "Y" And Trim(.hCode) = "01" And Trim(.Jy40) = "38" And (Trim(.Gu) < "1") And Trim(.Gu) < "1" Then
                    ' Under Sw51 for type 05, trafficKumak takes Kumak1 from Jy40 38 items. After
                    ' the loop the whole amount moves to trafficChung with trafficBon 0.
                    adR.totR.trafficKumak = adR.totR.trafficKumak + .Kumak1
                End If
                '//////////////////////////////////////////////////
                '  ★ 한방의 경우는 별로도 처리한다.
                '//////////////////////////////////////////////////

                If HANBANG Then

                    ' HANBANG-only totals. Chuna items with Jy40 53 and 54 need WSREC.HanbangYn
                    ' and type 04/05 from the cutoff. They are kept apart because after the loop
                    ' chunaKumak8 and chunaKumak5 are charged at different rates.
                    If (WSREC.HanbangYn And Trim(adR.jrR.Ymd) >= "20190408" And (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And Trim(.hCode) = "04" And (Trim(.Jy40) = "53" Or Trim(.Jy40) = "54") And Trim(.Gu) < "1") Then
                        Select Case (Trim(.Jy40))
                            Case "53"
                                adR.totR.chunaKumak5 = adR.totR.chunaKumak5 + .Kumak1 + .Kumak2
                            Case "54"
                                adR.totR.chunaKumak8 = adR.totR.chunaKumak8 + .Kumak1 + .Kumak2
                        End Select
                    End If

                    ' 코로나 19 집단감염관련 추가 청구
                    'https://www.mohw.go.kr/react/al/sal0301vw.jsp?PAR_MENU_ID=04&MENU_ID=0403&page=1&CONT_SEQ=367195

                    If Trim(adR.jrR.Ymd) >= "20220404" AndAlso UCase(adR.swR.coronaConfrontationTherapy) = "Y" AndAlso Trim(.Gu) < "1" Then
                        ' With coronaConfrontationTherapy Y from the cutoff, hCode 01 Jy40 77
                        ' items go to hideTuberKumak with notAmount set, and every other Gu blank
                        ' or 0 item goes to covidChongKumak. Otherwise, whether the date is
                        ' earlier or the switch is off, only Jy40 77 items under any hCode are
                        ' moved to hideTuberKumak.
                        Select Case Trim(.hCode)
                            Case "01"
                                Select Case Trim(.Jy40)
                                    Case "77"
                                        .notAmount = "1"
                                        adR.totR.hideTuberKumak = adR.totR.hideTuberKumak + .Kumak1 + .Kumak2
                                    Case Else
                                        adR.totR.covidChongKumak = adR.totR.covidChongKumak + .Kumak1 + .Kumak2
                                End Select
                            Case Else
                                adR.totR.covidChongKumak = adR.totR.covidChongKumak + .Kumak1 + .Kumak2
                        End Select
                    ElseIf Trim(.Gu) < "1" Then
                        Select Case Trim(.Jy40)
                            Case "77"
                                .notAmount = "1"
                                adR.totR.hideTuberKumak = adR.totR.hideTuberKumak + .Kumak1 + .Kumak2
                        End Select
                    End If

                    If Trim(adR.swR.herbsTestWork) = "Y" AndAlso Trim(.Kind) = "1" AndAlso Trim(.Gu) < "1" Then
                        ' Herbal items under herbsTestWork take bonPercent 0.4 when WSREC.Local is
                        ' M and 0.3 otherwise. The same choice of rate is applied to
                        ' herbsChongKumak after the loop.
                        .bonPercent = If(UCase(WSREC.Local) = "M", 0.4, 0.3)
                        adR.totR.herbsKumak1 = adR.totR.herbsKumak1 + .Kumak1
                        adR.totR.herbsKumak2 = adR.totR.herbsKumak2 + .Kumak2
                        adR.totR.herbsChongKumak = adR.totR.herbsChongKumak + (.Kumak1 + .Kumak2)
                    End If
                Else

                    '<<<<<<< 20161216 한의원임의
                    If (UCase(adR.swR.Sw52) <> "Y" AndAlso Trim(adR.jrR.Weibgu) = "2" AndAlso Trim(adR.jrR.Yuhyung) = "04" AndAlso Trim(adR.jrR.Ymd) >= "20180701") Then
                        ' Outside HANBANG: for Weibgu 2, type 04 from the cutoff and Sw52 not Y,
                        ' hCode 07 Jy40 13 items with Gu blank or 0 are split into psyKumak1 and
                        ' psyKumak2.
                        If Trim(.hCode) = "07" Then
                            If Trim(.Jy40) = "13" Then
                                If Trim(.Gu) < "1" Then
                                    adR.totR.psyKumak1 = adR.totR.psyKumak1 + .Kumak1
                                    adR.totR.psyKumak2 = adR.totR.psyKumak2 + .Kumak2
                                End If
                            End If
                        End If
                    End If
                    '>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>

                    If (Trim(adR.swR.opTestWork) = "Y" And Trim(.hCode) = "01" And Trim(.Jy40) = "73" And Trim(.Gu) < "1") Then
                        ' opChongKumak collects Jy40 73 items under opTestWork. After the loop,
                        ' 0.2 of the rounded total becomes opBonKumak.
                        adR.totR.opChongKumak = adR.totR.opChongKumak + .Kumak1 + .Kumak2
                    End If

                    If (UCase(adR.swR.chronicTestWork) = "Y" And Trim(.hCode) = "01" And (Trim(.Jy40) = "65" Or Trim(.Jy40) = "66" Or Trim(.Jy40) = "67") And Trim(.Gu) < "1") Then
                        ' All three Jy40 values feed msChongKumak. Jy40 66 is also tracked in
                        ' msChongKumakEx so that the totals block can leave it out of the amount
                        ' multiplied by 0.1.
                        adR.totR.msChongKumak = adR.totR.msChongKumak + .Kumak1 + .Kumak2
                        If Trim(.Jy40) = "66" Then
                            adR.totR.msChongKumakEx = adR.totR.msChongKumakEx + .Kumak1 + .Kumak2
                        End If
                    End If

                    ' Voucher tests: the list of qualifying five-character yCode prefixes depends
                    ' on the date tier. The newest and middle tiers require Giwang blank or 0; the
                    ' oldest tier does not check Giwang.
                    If UCase(adR.swR.voucherTestWork) = "Y" And Trim(.hCode) = "09" And Trim(.Gu) < "1" Then
                        If (Trim(adR.jrR.Ymd) >= "20210127") Then
                            Select Case UCase(Left(.yCode, 5))
                                Case "E6541", "D2611", "D2613", "D2263", "D2614", "D3002", "D3003", "D2280",
                                        "D3061", "D3062", "D3063", "D3064", "D3065", "D2800", "D2251", "D2252", "D2253"

                                    ' The double negation skips only a D2800 code whose 6th and
                                    ' 7th characters are neither 02 nor 06. So D280002 and D280006
                                    ' count, D280001 does not, and every other listed prefix
                                    ' counts.
                                    If Not (UCase(Left(.yCode, 5)) = "D2800" And Not (Mid(.yCode, 6, 2) = "02" Or Mid(.yCode, 6, 2) = "06")) Then
                                        If (Trim(.Giwang) < "1") Then
                                            adR.totR.laChongKumak = adR.totR.laChongKumak + .Kumak1 + .Kumak2
                                            .exCheck = "1"
                                        End If
                                    End If
                            End Select
                        ElseIf (Trim(adR.jrR.Ymd) >= "20200101") Then
                            Select Case UCase(Left(.yCode, 5))
                                Case "E6541", "D2611", "D2613", "D2263", "D2614", "D3002", "D3003", "D2280", "D3061", "D3062", "D3063", "D3064", "D3065"
                                    If (Trim(.Giwang) < "1") Then
                                        adR.totR.laChongKumak = adR.totR.laChongKumak + .Kumak1 + .Kumak2
                                        .exCheck = "1"
                                    End If
                            End Select
                        Else
                            Select Case UCase(Left(.yCode, 5))
                                Case "E6541", "D3001", "D3002", "D3061", "D3062", "D3063", "D3064", "D3065", "E6660", "E6670"
                                    adR.totR.laChongKumak = adR.totR.laChongKumak + .Kumak1 + .Kumak2
                                    .exCheck = "1"
                                Case "D2800"
                                    Select Case UCase(Left(.yCode, 7))
                                        Case "D280002", "D280006"
                                            adR.totR.laChongKumak = adR.totR.laChongKumak + .Kumak1 + .Kumak2
                                            .exCheck = "1"
                                    End Select
                            End Select

                        End If
                    End If

                    ' The parentheses make this (hCode 01 and Jy40 20 and a 7th yCode character of
                    ' 8) or Giwang blank/0, combined with Gu blank/0 and the smartTestWork switch.
                    ' Under the switch, any item with blank Giwang and Gu therefore counts, not
                    ' only the hCode 01 ones. Only Kumak1 is added.
                    If Trim(adR.swR.smartTestWork) = "Y" And ((Trim(.hCode) = "01" And Trim(.Jy40) = "20" And Mid(.yCode, 7, 1) = "8") Or Trim(.Giwang) < "1") And Trim(.Gu) < "1" Then
                        adR.totR.shChongKumak = adR.totR.shChongKumak + .Kumak1
                    End If

                    If ((Trim(adR.jrR.Weibgu) = "2") And (UCase(adR.swR.mediRePrescribe) = "Y") And (Trim(.Giwang) < "1") And (Trim(.Gu) < "1")) Then
                        ' Under mediRePrescribe for Weibgu 2, every item with Giwang and Gu blank
                        ' or 0 adds Kumak1 plus Kumak2.
                        adR.totR.mediRePresKumak = adR.totR.mediRePresKumak + .Kumak1 + .Kumak2
                    End If

                    '  환자별 질병 정보관리료
                    If ((Trim(adR.jrR.Ymd) >= "20200301") And (Trim(.Yakgu) > "2") And (Trim(.Gasan) = "1") And (Trim(.Wecode) = "99")) Then
                        ' Yakgu and Wecode are compared as strings, so Yakgu > "2" admits "3" and
                        ' above as well as letters.
                        adR.totR.tejangKumak = adR.totR.tejangKumak + .Kumak1
                    End If
                    '20210430 코로나19
                    If (Trim(adR.jrR.Ymd) >= "20210430" AndAlso (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") AndAlso Trim(.hCode) = "09" AndAlso Trim(.omCode) = "16" AndAlso (Trim(.Gu) < "1")) Then
                        ' From the cutoff, hCode 09 omCode 16 items on type 04/05 go to
                        ' coronaKumak. For Weibgu 2 with Sw21 5, those whose Giwang is neither 1
                        ' nor 5 also go to coronaExKumak. After the loop coronaChongKumak copies
                        ' coronaKumak before it is rounded.
                        adR.totR.coronaKumak = adR.totR.coronaKumak + .Kumak1 + .Kumak2
                        If ((Trim(adR.jrR.Weibgu) = "2" AndAlso (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") AndAlso Trim(adR.swR.Sw21) = "5") And Not ((Trim(.Giwang) = "1") Or (Trim(.Giwang) = "5"))) Then
                            adR.totR.coronaExKumak = adR.totR.coronaExKumak + .Kumak1 + .Kumak2
                        End If

                    ElseIf (Trim(adR.jrR.Weibgu) = "2" AndAlso (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") AndAlso Trim(adR.swR.Sw21) = "5" AndAlso ((Trim(.Giwang) = "1") Or (Trim(.Giwang) = "5")) AndAlso (Trim(.Gu) < "1" Or UCase(.Gu) = "A" Or UCase(.Gu) = "B" Or UCase(.Gu) = "D" Or UCase(.Gu) = "E")) Then
                        ' Reached only when the coronaKumak rule above did not match. Weibgu 2,
                        ' Sw21 5 items whose Giwang is 1 or 5 are split by Gu: A, B, D and E go to
                        ' the matching p...CoronaKumak, and anything else (blank or 0, given the
                        ' limit above) goes to hyChongKumak. hCode 01 with Jy40 77 and hCode 09
                        ' with Jy40 17 add nothing here; those codes are booked by the
                        ' hideTuberKumak rules further down.
                        Select Case (Trim(.hCode))
                            Case "01"
                                Select Case (Trim(.Jy40))
                                    Case "77"
                                    Case Else
                                        Select Case (UCase(.Gu))
                                            Case "A"
                                                adR.totR.p50CoronaKumak = adR.totR.p50CoronaKumak + .Kumak1 + .Kumak2
                                            Case "B"
                                                adR.totR.p80CoronaKumak = adR.totR.p80CoronaKumak + .Kumak1 + .Kumak2
                                            Case "D"
                                                adR.totR.p30CoronaKumak = adR.totR.p30CoronaKumak + .Kumak1 + .Kumak2
                                            Case "E"
                                                adR.totR.p90CoronaKumak = adR.totR.p90CoronaKumak + .Kumak1 + .Kumak2
                                            Case Else
                                                adR.totR.hyChongKumak = adR.totR.hyChongKumak + .Kumak1 + .Kumak2
                                        End Select
                                End Select
                            Case "09"
                                Select Case (Trim(.Jy40))
                                    Case "17"
                                    Case Else
                                        Select Case (UCase(.Gu))
                                            Case "A"
                                                adR.totR.p50CoronaKumak = adR.totR.p50CoronaKumak + .Kumak1 + .Kumak2
                                            Case "B"
                                                adR.totR.p80CoronaKumak = adR.totR.p80CoronaKumak + .Kumak1 + .Kumak2
                                            Case "D"
                                                adR.totR.p30CoronaKumak = adR.totR.p30CoronaKumak + .Kumak1 + .Kumak2
                                            Case "E"
                                                adR.totR.p90CoronaKumak = adR.totR.p90CoronaKumak + .Kumak1 + .Kumak2
                                            Case Else
                                                adR.totR.hyChongKumak = adR.totR.hyChongKumak + .Kumak1 + .Kumak2
                                        End Select
                                End Select
                            Case Else

                                Select Case (UCase(.Gu))
                                    Case "A"
                                        adR.totR.p50CoronaKumak = adR.totR.p50CoronaKumak + .Kumak1 + .Kumak2
                                    Case "B"
                                        adR.totR.p80CoronaKumak = adR.totR.p80CoronaKumak + .Kumak1 + .Kumak2
                                    Case "D"
                                        adR.totR.p30CoronaKumak = adR.totR.p30CoronaKumak + .Kumak1 + .Kumak2
                                    Case "E"
                                        adR.totR.p90CoronaKumak = adR.totR.p90CoronaKumak + .Kumak1 + .Kumak2

                                    Case Else
                                        ' From its cutoff, the hCode 08 code OH011 with Jy40 22 is
                                        ' kept out of hyChongKumak. The non-resClinic rule below
                                        ' sends that item to hideTuberKumak instead.
                                        If Not (Trim(adR.jrR.Ymd) >= "20230831" AndAlso Trim(.hCode) = "08" AndAlso Trim(.Jy40) = "22" AndAlso UCase(.yCode) = "OH011") Then
                                            adR.totR.hyChongKumak = adR.totR.hyChongKumak + .Kumak1 + .Kumak2
                                        End If
                                End Select

                        End Select
                    End If
                    '20210630 코로나19 예방접종
                    If ((Trim(adR.jrR.Weibgu) = "2" And Trim(adR.jrR.Yuhyung) = "05") And ((Trim(wjR.Jongbl) = "1") And UCase(adR.swR.Sw21) = "5") And ((Trim(.Giwang) = "1" Or Trim(.Giwang) = "5")) And Trim(adR.jrR.Ymd) >= "20230215" And Trim(.Gu) < "1") Then
                        ' For Weibgu 2 type 05 claims with wjR.Jongbl 1 and Sw21 5, an item with
                        ' Giwang 1 or 5 and a matching diagnostic yCode sets swR.코로나19진단검사여부 to Y.
                        ' One hit is enough. The flag is cleared after the loop if CT, npInj or
                        ' pChong amounts are present.
                        Select Case Trim(.hCode)
                            Case "09"
                                Select Case UCase(Left(.yCode, 7))
                                    '20220801 단일형태로 수정
                                    Case "D658305", "D658397", "D658897", "D658997", "D658498", "D658499", "D680298", "D680113", "D662097"
                                        adR.swR.코로나19진단검사여부 = "Y"
                                End Select
                        End Select

                        ' From the later cutoff, any yCode beginning D6620 also sets the flag, in
                        ' addition to the seven-character list above.
                        If Trim(adR.jrR.Ymd) >= "20230831" Then
                            Select Case UCase(Left(.yCode, 5))
                                Case "D6620"
                                    adR.swR.코로나19진단검사여부 = "Y"
                            End Select

                        End If
                    End If

                    If ((UCase(adR.swR.Sw32) = "S" And Trim(.Giwang) < "1" And Trim(.Gu) < "1")) Then
                        ' Sw32 S moves every item with Giwang and Gu blank or 0 to hideTuberKumak
                        ' and marks it notAmount.
                        .notAmount = "1"
                        adR.totR.hideTuberKumak = adR.totR.hideTuberKumak + .Kumak1 + .Kumak2
                    End If

                    '2022.02.02 감염병 확진자 검진 건 건보부담금 0원 적용 (한의 제외)
                    If (Trim(.Gu) < "1") Then
                        ' This is a Select Case on a Boolean: the True case handles resClinic "1"
                        ' claims and Case Else the rest. In both branches a notAmount mark goes
                        ' with hideTuberKumak or exceptionKumak; only Jy40 58 adds to
                        ' resClinicKumak without marking.
                        Select Case UCase(adR.swR.resClinic) = "1"
                            Case True
                                Select Case Trim(.hCode)
                                    Case "01"
                                        Select Case Trim(.Jy40)
                                            Case "57"
                                                .notAmount = "1"
                                                adR.totR.exceptionKumak = adR.totR.exceptionKumak + .Kumak1 + .Kumak2

                                            Case "58"
                                                adR.totR.resClinicKumak = adR.totR.resClinicKumak + .Kumak1 + .Kumak2

                                            Case "76"
                                                ' Exit Select leaves only the Jy40 Select, so a Jy40
                                                ' 76 item before its cutoff is simply not booked.
                                                If (Trim(adR.jrR.Ymd) < "20220203") Then Exit Select
                                                .notAmount = "1"
                                                adR.totR.hideTuberKumak = adR.totR.hideTuberKumak + .Kumak1 + .Kumak2

                                            Case "77"
                                                .notAmount = "1"
                                                adR.totR.hideTuberKumak = adR.totR.hideTuberKumak + .Kumak1 + .Kumak2
                                        End Select

                                    Case "02"
                                        ' Before its cutoff, an hCode 02 item skips the Jy40 check
                                        ' altogether.
                                        If (Trim(adR.jrR.Ymd) < "20220606") Then Exit Select
                                        Select Case Trim(.Jy40)
                                            Case "43"
                                                .notAmount = "1"
                                                adR.totR.hideTuberKumak = adR.totR.hideTuberKumak + .Kumak1 + .Kumak2
                                        End Select

                                    Case "09"
                                        ' In the resClinic branch, hCode 09 Jy40 17 needs its own
                                        ' cutoff. The non-resClinic branch relies only on its
                                        ' outer cutoff check.
                                        If (Trim(adR.jrR.Ymd) >= "20220126") Then
                                            Select Case Trim(.Jy40)
                                                Case "17"
                                                    .notAmount = "1"
                                                    adR.totR.hideTuberKumak = adR.totR.hideTuberKumak + .Kumak1 + .Kumak2
                                            End Select
                                        End If
                                End Select
                            Case Else
                                '일반조건인 경우 2022.02.03부터 입원외래 감염병 제외 진료가능

                                If Trim(adR.jrR.Ymd) >= "20220203" Then
                                    Select Case Trim(.hCode)
                                        Case "01"
                                            Select Case Trim(.Jy40)
                                                Case "76"
                                                    .notAmount = "1"
                                                    adR.totR.hideTuberKumak = adR.totR.hideTuberKumak + .Kumak1 + .Kumak2
                                                Case "77"
                                                    .notAmount = "1"
                                                    adR.totR.hideTuberKumak = adR.totR.hideTuberKumak + .Kumak1 + .Kumak2
                                            End Select
                                        Case "02"
                                            If (Trim(adR.jrR.Ymd) < "20220606") Then Exit Select
                                            Select Case Trim(.Jy40)
                                                Case "43"
                                                    .notAmount = "1"
                                                    adR.totR.hideTuberKumak = adR.totR.hideTuberKumak + .Kumak1 + .Kumak2
                                            End Select

                                        Case "08"
                                            ' Two Exit Select guards: nothing is booked for hCode
                                            ' 08 before the cutoff, or for any item other than
                                            ' Jy40 22 with yCode OH011.
                                            If Trim(adR.jrR.Ymd) < "20230831" Then
                                                Exit Select
                                            End If

                                            If Not (
                                                Trim(.Jy40) = "22" AndAlso
                                                UCase(.yCode) = "OH011"
                                            ) Then
                                                Exit Select
                                            End If

                                            .notAmount = "1"
                                            adR.totR.hideTuberKumak += .Kumak1 + .Kumak2

                                        Case "09"
                                            Select Case Trim(.Jy40)
                                                Case "17"
                                                    .notAmount = "1"
                                                    adR.totR.hideTuberKumak = adR.totR.hideTuberKumak + .Kumak1 + .Kumak2
                                            End Select
                                    End Select
                                End If
                        End Select
                    End If

                    If (adR.swR.isInspect = True And .isInspect = True And Trim(.Gu) < "1") Then
                        ' Both the claim switch swR.isInspect and the item's own isInspect must be
                        ' True.
                        adR.totR.inspectKumak = adR.totR.inspectKumak + .Kumak1 + .Kumak2
                    End If

                    ' 2001.월 추가 코로나19 자택격리자 대면진료

                    If ((UCase(adR.swR.coronaHomeTherapy) = "Y" Or
                            UCase(adR.swR.coronaTherapyCenter) = "Y" Or
                            UCase(adR.swR.coronaConfrontationTherapy) = "Y" Or
                            UCase(adR.swR.coronaSisulVisit) = "Y" Or
                            UCase(adR.swR.coronaSisulTherapy) = "Y" Or
                            UCase(adR.swR.coronaPsySisulVisit) = "Y" Or
                            UCase(adR.swR.coronaJangSisulVisit) = "Y") And
                     Trim(.Giwang) < "1" And
                     Trim(.Gu) < "1" And
                        UCase(adR.swR.coronaTherapy) = "Y") Then
                        ' Under coronaTherapy Y plus any of the seven setting flags, items with
                        ' Giwang and Gu blank or 0 go to covidChongKumak. hCode 01 Jy40 59 goes to
                        ' covidInjKumak instead when coronaTherapyCenter is Y. 01/76, 01/77 and
                        ' 09/17 add nothing here.
                        Select Case (Trim(.hCode))
                            Case "01"
                                Select Case (Trim(.Jy40))
                                    Case "59"
                                        If (UCase(adR.swR.coronaTherapyCenter) = "Y") Then
                                            adR.totR.covidInjKumak = adR.totR.covidInjKumak + .Kumak1 + .Kumak2
                                        Else
                                            adR.totR.covidChongKumak = adR.totR.covidChongKumak + .Kumak1 + .Kumak2
                                        End If

                                    Case "76", "77"

                                    Case Else
                                        adR.totR.covidChongKumak = adR.totR.covidChongKumak + .Kumak1 + .Kumak2

                                End Select
                            Case "09"
                                Select Case (Trim(.Jy40))
                                    Case "17"

                                    Case Else
                                        adR.totR.covidChongKumak = adR.totR.covidChongKumak + .Kumak1 + .Kumak2
                                End Select

                            Case Else

                                adR.totR.covidChongKumak = adR.totR.covidChongKumak + .Kumak1 + .Kumak2

                        End Select

                    End If
                    ' 환자가 부담금 0원인 경우 급여일부가 아니면 약국/진찰/주사/마취/방사선/검사료.....
                    '*******************************************************************************************
                    If ((Trim(adR.swR.Sw38) = "Y" AndAlso Trim(.Gu) < "1" AndAlso Not (Trim(adR.jrR.Weibgu) = "2" And Trim(.Giwang) >= "1")) And
                        Trim(.Gu) < "1" AndAlso
                        Not (Trim(.ohCode) = "02" And
                        (Left(.omCode, 1) = "9" Or Trim(.bedIndex) > "0"))) Then
                        ' Sw38 Y exception: items with Gu blank or 0 are marked notAmount and
                        ' added to exceptionKumak, with two exclusions. Weibgu 2 items carrying a
                        ' Giwang are left out, and so are ohCode 02 items whose omCode starts with
                        ' 9 or whose bedIndex was set by the room rules earlier in this pass.
                        ' Because of that bedIndex dependency, the room block has to keep running
                        ' before this one.
                        .notAmount = "1"
                        adR.totR.exceptionKumak = adR.totR.exceptionKumak + .Kumak1 + .Kumak2
                        Select Case Trim(.ohCode)
                            ' CT items, ohCode 11 or 12, also keep their Kumak1 and Kumak2 apart
                            ' in exceptionCTKumak1 and exceptionCTKumak2.
                            Case "11", "12"
                                adR.totR.exceptionCTKumak1 = adR.totR.exceptionCTKumak1 + .Kumak1
                                adR.totR.exceptionCTKumak2 = adR.totR.exceptionCTKumak2 + .Kumak2
                        End Select
                    End If

                    ' 장애인주치의
                    If (Trim(adR.swR.장애인주치의) = "Y" And Trim(.ohCode) = "01" And Trim(.omCode) = "54" And Trim(.Giwang) < "1" And Trim(.Gu) < "1") Then

                        ' 장애인주치의 items with ohCode 01 and omCode 54 are split. IA661 and IA662 go
                        ' to hideTuberKumak. All others go to hpChongKumak: they are marked
                        ' notAmount for type 05, or type 04 with Gongsang E or F, and otherwise
                        ' take bonPercent 0.1.
                        Select Case UCase(Left(.yCode, 5))
                            Case "IA661", "IA662"
                                .notAmount = "1"
                                adR.totR.hideTuberKumak = adR.totR.hideTuberKumak + .Kumak1 + .Kumak2
                            Case Else
                                If Trim(adR.jrR.Yuhyung) = "05" Or (Trim(adR.jrR.Yuhyung) = "04" And ((UCase(adR.jrR.Gongsang) = "E" Or (UCase(adR.jrR.Gongsang) = "F")))) Then
                                    '2019.12.09 예외규정 확대 E,F유형 추가
                                    .notAmount = "1"
                                Else
                                    .bonPercent = 0.1
                                End If

                                adR.totR.hpChongKumak = adR.totR.hpChongKumak + .Kumak1 + .Kumak2
                        End Select
                    End If

                    If (Trim(adR.swR.장애인주치의검진바우처) = "Y" _
                        And Trim(.ohCode) = "09" _
                        And Trim(.Giwang) < "1" _
                        And Trim(.Gu) < "1") Then
                        Select Case (UCase(Left(.yCode, 5)))
                            Case "E6541", "D2611", "D2613", "D2263", "D2614", "D2280", "D3002", "D3003", "D3061", "D3062", "D3063", "D3064", "D3065", "D2251", "D2252", "D2253", "D2800"
                                ' Same D2800 suffix filter as the voucher rule, so only D280002
                                ' and D280006 pass among D2800 codes. The notAmount/bonPercent
                                ' choice matches the 장애인주치의 rule above, with hpvChongKumak as the
                                ' total.
                                If Not (UCase(Left(.yCode, 5)) = "D2800" And Not (Mid(.yCode, 6, 2) = "02" Or Mid(.yCode, 6, 2) = "06")) Then
                                    If (Trim(adR.jrR.Yuhyung) = "05" Or (Trim(adR.jrR.Yuhyung) = "04" And ((UCase(adR.jrR.Gongsang) = "E" Or (UCase(adR.jrR.Gongsang) = "F"))))) Then
                                        '2019.12.09 예외규정 확대 E,F유형 추가
                                        .notAmount = "1"
                                    Else
                                        .bonPercent = 0.1
                                    End If

                                    adR.totR.hpvChongKumak = adR.totR.hpvChongKumak + .Kumak1 + .Kumak2
                                End If
                        End Select
                    End If

                    ' Sw25 E puts Weibgu 2 items that carry a Giwang (1 or above) into
                    ' bohunExChongKumak.
                    If (Trim(adR.jrR.Weibgu) = "2" And UCase(adR.swR.Sw25) = "E" And Trim(.Giwang) >= "1" And Trim(.Gu) < "1") Then
                        adR.totR.bohunExChongKumak = adR.totR.bohunExChongKumak + .Kumak1 + .Kumak2
                    End If

                    If Trim(adR.swR.외래산정특례협진여부) = "Y" And Trim(.Giwang) >= "1" And Trim(.Gu) < "1" Then
                        ' Under 외래산정특례협진여부, items carrying a Giwang add to outChongKumak and are
                        ' marked 1. hCode 11 items also add to outCTKumak and are re-marked 2, so
                        ' the marker shows whether an item was counted in both totals.
                        adR.totR.outChongKumak = adR.totR.outChongKumak + .Kumak1 + .Kumak2
                        .외래산정특례협진구분 = "1"
                        Select Case Trim(.hCode)
                            Case "11"
                                adR.totR.outCTKumak = adR.totR.outCTKumak + .Kumak1 + .Kumak2
                                .외래산정특례협진구분 = "2"  'CT인 경우
                        End Select
                    End If

                    If Trim(adR.swR.일차의료만성질환) = "Y" And Trim(.Giwang) < "1" And Trim(.Gu) < "1" Then
                        Select Case Trim(.ohCode)
                            Case "01"
                                Select Case Trim(.omCode)
                                    ' omCode 20, 24 and 25 count unless yCode's 7th character is 8
                                    ' or 9; omCode 65 to 67 always count. Counted items take
                                    ' bonPercent 0.2 and add to cdChongKumak. After the loop
                                    ' cdBonKumak is 0.2 of the rounded total.
                                    Case "20", "24", "25"
                                        '221111 : 상종급여 안된경우 추가청구인경우 제외
                                        If (Len(.yCode) > 5 And (Mid(.yCode, 7, 1) = "8" Or Mid(.yCode, 7, 1) = "9")) Then
                                            'Pass
                                        Else
                                            .bonPercent = 0.2
                                            adR.totR.cdChongKumak = adR.totR.cdChongKumak + .Kumak1 + .Kumak2
                                        End If

                                    Case "65", "66", "67"
                                        .bonPercent = 0.2
                                        adR.totR.cdChongKumak = adR.totR.cdChongKumak + .Kumak1 + .Kumak2

                                End Select

                            Case "09"
                                Select Case UCase(Left(.yCode, 5))
                                    Case "E6541", "D2611", "D2613", "D2263", "D2614", "D3002", "D3003", "D2280", "D3061", "D3062", "D3063", "D3064", "D3065", "D2251", "D2252", "D2253", "D2800"
                                        If Not (UCase(Left(.yCode, 5)) = "D2800" And Not (Mid(.yCode, 6, 2) = "02" Or Mid(.yCode, 6, 2) = "06")) Then
                                            .bonPercent = 0.2
                                            adR.totR.cdChongKumak = adR.totR.cdChongKumak + .Kumak1 + .Kumak2
                                        End If
                                End Select
                        End Select
                    End If



                    ' covMedType is tested as a string: Not (< "1") admits "1" and anything
                    ' sorting after it, but only 1 and 2 are acted on. The rate from
                    ' getCovBonPercent (False for 1, True for 2) becomes the item's bonPercent,
                    ' and a zero rate marks the item notAmount.
                    If Not Trim(.covMedType) < "1" Then
                        Select Case Trim(.covMedType)
                            Case "1"
                                adR.totR.covMedKumak = adR.totR.covMedKumak + .Kumak1
                                .bonPercent = clsCalcModule.getCovBonPercent(adR.jrR.Yuhyung, adR.jrR.Gongsang, False)
                                If .bonPercent = 0 Then .notAmount = "1"

                            Case "2"
                                adR.totR.covInjKumak = adR.totR.covInjKumak + .Kumak1
                                .bonPercent = clsCalcModule.getCovBonPercent(adR.jrR.Yuhyung, adR.jrR.Gongsang, True)
                                If .bonPercent = 0 Then .notAmount = "1"
                        End Select
                    End If
                End If


                ' This 일차의료방문진료시범사업 rule sits outside the HANBANG split, so it runs for both kinds
                ' of claim. The newer rates apply only outside HANBANG and from the cutoff;
                ' HANBANG claims and earlier visits use the older table. Types other than 04 and
                ' 05 keep their bonPercent, but every matching item still adds Kumak1 plus Kumak2
                ' to houseChongKumak.
                If Trim(adR.swR.일차의료방문진료시범사업) = "Y" _
                    And Trim(.ohCode) = "01" _
                    And Trim(.omCode) = "41" _
                    And Trim(.Giwang) < "1" _
                    And Trim(.Gu) < "1" Then

                    If Not HANBANG AndAlso Trim(adR.jrR.Ymd) >= "20241129" Then
                        Select Case Trim(adR.jrR.Yuhyung)
                            Case "05"
                                ' Newer table, type 05: Jongbl 1, 2 and 7 all take 0.05. Other
                                ' Jongbl values keep the item's current bonPercent.
                                If Trim(adR.jrR.Jongbl) = "1" _
                                    OrElse Trim(adR.jrR.Jongbl) = "2" _
                                    OrElse Trim(adR.jrR.Jongbl) = "7" Then

                                    .bonPercent = 0.05
                                End If

                            ' Newer table, type 04: Gongsang C, E or F take 0.05. Others take 0.15
                            ' when 일차의료방문진료특정대상자 is Y and 0.3 otherwise.
                            Case "04"
                                Select Case UCase(adR.jrR.Gongsang)
                                    Case "C", "E", "F"
                                        .bonPercent = 0.05
                                    Case Else
                                        If UCase(adR.swR.일차의료방문진료특정대상자) = "Y" Then
                                            .bonPercent = 0.15
                                        Else
                                            .bonPercent = 0.3
                                        End If
                                End Select
                        End Select

                    Else
                        ' Older table: type 05 Jongbl 1 takes 0.05, and 2 or 7 take 0.1. For type
                        ' 04, Gongsang C takes 0.05; E or F take 0.05 when Sw3 or Sw6 is S and 0.1
                        ' otherwise; every other Gongsang takes 0.3.
                        Select Case Trim(adR.jrR.Yuhyung)
                            Case "05"
                                Select Case Trim(adR.jrR.Jongbl)
                                    Case "1"
                                        .bonPercent = 0.05

                                    Case "2", "7"
                                        .bonPercent = 0.1

                                End Select

                            Case "04"
                                Select Case UCase(adR.jrR.Gongsang)
                                    Case "C"
                                        .bonPercent = 0.05

                                    Case "E", "F"
                                        If UCase(adR.swR.Sw3) = "S" Or UCase(adR.swR.Sw6) = "S" Then
                                            .bonPercent = 0.05
                                        Else
                                            .bonPercent = 0.1
                                        End If

                                    Case Else
                                        .bonPercent = 0.3

                                End Select
                        End Select
                    End If

                    adR.totR.houseChongKumak += .Kumak1 + .Kumak2

                End If

                '**************************************************
                '  문전 calculating
                '**************************************************

                If (Trim(.hCode) = "02" And Left(.Jy40, 1) <> "9" And Trim(.Gu) = "2") Then
                    ' Gu 2 hCode 02 items whose Jy40 does not start with 9 get bedGubun from
                    ' bsGubun. Their Kumak4 is assigned, not added, to ib1Kumak or ib2Kumak, so
                    ' with several such items the last one in jyR order sets the value.
                    .bedGubun = adR.swR.bsGubun
                    Select Case Trim(adR.swR.bsGubun)
                        Case "1"
                            adR.totR.ib1Kumak = .Kumak4
                        Case "2", "3"
                            adR.totR.ib2Kumak = .Kumak4
                    End Select
                End If

                '//////////////////////////////////////////////////////////////////
                '  ★ 상담료를 별도로 계산한다.
                '  반드시 이부분은 코드가 마지막이 되어야 한다.

                If Not (Trim(WSREC.Local) = "M") And Trim(adR.jrR.Weibgu) = "2" And Trim(adR.jrR.Ymd) >= "20200508" And Trim(.hCode) = "01" And Trim(.Jy40) = "74" And Trim(.Gu) < "1" Then
                    ' From the cutoff, for Weibgu 2 outside Local M, counselKumak takes Kumak1
                    ' from Jy40 74 items.
                    adR.totR.counselKumak = adR.totR.counselKumak + .Kumak1
                End If
                '//////////////////////////////////////////////////////////////
                '  공단미부담
                '//////////////////////////////////////////////////////////////
                If (Trim(.notPayAdd) = "1" And (Trim(.Gu) = "1" Or Trim(.Gu) = "2")) Then
                    ' notPayKumak gathers Kumak4 from Gu 1 or 2 items flagged notPayAdd.
                    adR.totR.notPayKumak = adR.totR.notPayKumak + .Kumak4
                End If

                ' '//////////////////////////////////////////////////////////////
                ' 차등제본인부담대상자(Kumak6+왕전환)

                If (Trim(adR.swR.본인부담차등대상) = "Y" And Trim(.Giwang) < "1") Then

                    ' For 본인부담차등대상 Y with no Giwang, bonPercent becomes 0.9, whatever earlier
                    ' rules set in this pass. Case Is < "1" sends Gu blank or 0 into
                    ' diffChongKumak. A, B, D and E go into pDiffChongKumak, which is where the
                    ' p-bucket items skipped above end up. Other Gu values are left alone.
                    Select Case Trim(.Gu)
                        Case Is < "1"
                            .bonPercent = 0.9
                            adR.totR.diffChongKumak = adR.totR.diffChongKumak + .Kumak1 + .Kumak2
                        Case "A", "B", "D", "E"
                            .bonPercent = 0.9
                            adR.totR.pDiffChongKumak = adR.totR.pDiffChongKumak + .Kumak1 + .Kumak2
                    End Select
                End If

                '//////////////////////////////////////////////////////////////
                '  토.일.공휴일, 응급
                '//////////////////////////////////////////////////////////////

                If ((Not adR.swR.Hanbang) AndAlso (UCase(adR.swR.상종구조전환진료의뢰) = "Y" Or UCase(adR.swR.상종구조전환회송관리) = "Y") AndAlso Trim(.ohCode) = "01") Then
                    ' This rule reads swR.Hanbang rather than the HANBANG setting used elsewhere.
                    ' Weibgu 2 needs Giwang blank or 0, while Weibgu 1 needs a Giwang present. For
                    ' type 04 the omCode routing follows the Sw39 S rule (40, 43, 46) and adds 47;
                    ' other types act only on 47.
                    If ((Trim(adR.jrR.Weibgu) = "2" AndAlso Trim(.Giwang) < "1") Or (Trim(adR.jrR.Weibgu) = "1" AndAlso Not (Trim(.Giwang) < "1"))) Then
                        If Trim(.Gu) < "1" Then
                            If (Trim(adR.jrR.Yuhyung) = "04") Then
                                Select Case Trim(.omCode)
                                    Case "40"
                                        '                    (보건복지부고시 제2019-59호(19.7.1))
                                        '                    [신포괄2차] 요양기관 임의비급여 보건복지부 고시 제 2019-59호(2019.7.1)
                                        '                    1. 수가 구성 및 환산지수
                                        '                    가. 수가 구성 및 환산지수
                                        '                    외래환산지수 : 90.5 원
                                        '                    A1530 PCA주사 시술료 : 11,450원 (외래환산지수 126.5점) : 동 금액 비급여처리
                                        '                    2. 적용시점
                                        '                    가. 2019. 7. 1. ~ 2022. 6. 30.

                                        .exCheck = "1"
                                        adR.totR.exceptionKumak = adR.totR.exceptionKumak + (.Kumak1 + .Kumak2)
                                    Case "43"
                                        If (Trim(adR.jrR.Ymd) >= "20250101") Then
                                            'limit nonPayment
                                            .exCheck = "1"
                                            adR.totR.exceptionKumak = adR.totR.exceptionKumak + (.Kumak1 + .Kumak2)
                                        Else
                                            adR.totR.requestKumak = adR.totR.requestKumak + (.Kumak1 + .Kumak2)
                                        End If
                                    Case "46"
                                        .bonPercent = 0.3
                                        adR.totR.requestKumak = adR.totR.requestKumak + (.Kumak1 + .Kumak2)
                                    Case "47"
                                        .exCheck = "1"
                                        adR.totR.exceptionKumak = adR.totR.exceptionKumak + (.Kumak1 + .Kumak2)
                                End Select
                            Else
                                Select Case Trim(.omCode)
                                    Case "47"
                                        .exCheck = "1"
                                        adR.totR.exceptionKumak = adR.totR.exceptionKumak + (.Kumak1 + .Kumak2)
                                End Select
                            End If
                        End If
                    End If
                End If

                If Trim(.Gu) < "1" Then
                    ' Last item rule: any item with Gu blank or 0, ohCode 08 and omCode 52 is
                    ' marked notAmount and added to hideTuberKumak, HANBANG claims included.
                    Select Case Trim(.ohCode)
                        Case "08"
                            Select Case Trim(.omCode)
                                Case "52"
                                    .notAmount = "1"
                                    adR.totR.hideTuberKumak = adR.totR.hideTuberKumak + .Kumak1 + .Kumak2
                            End Select

                    End Select

                End If
            End With

        Next



        '//////////////////////////////////////////////////////////////////////////////////////////
        '   처방료 및 건 계산
        '     조제료 조제시간± 발송약 가산, 가산제, 야간가산,공휴일 추가가산(2018.10.23)
        '//////////////////////////////////////////////////////////////////////////////////////////
        If (UCase(Trim(adR.swR.Sw1)) <> "Y") Then
            ' The totals below are computed only when Sw1 is not Y; otherwise the caller receives
            ' just the sums the loop made. satJinchal comes first: outside Local M and with Sw39
            ' not Y, a date inside the first window halves it through RoundD, a later date zeroes
            ' it, and an earlier date leaves it unchanged. Example: 7350 inside the window becomes
            ' RoundD(3675, 1, True, "").
            If (UCase(WSREC.Local) <> "M") And adR.totR.satJinchal > 0 And UCase(adR.swR.Sw39) <> "Y" Then  '20171101
                If (Trim(adR.jrR.Ymd) >= "20141001" And Trim(adR.jrR.Ymd) < "20151001") Then
                    adR.totR.satJinchal = RoundD(adR.totR.satJinchal * 0.5, 1, True, "")
                Else
                    If (Trim(adR.jrR.Ymd) >= "20151001") Then
                        adR.totR.satJinchal = 0
                    End If
                End If
            End If

            '///////////////////////////////////////////////////////////////////////////
            '부위별 계산 
            '///////////////////////////////////////////////////////////////////////////
            '2021.12.08 코로나19일반조건 입원/외래 전액본인부담제외 산정
            With adR.totR
                ' Folds the hkR grid into totR. Rows 1 to 16 feed the main Kumak1 to Kumak4 and
                ' the side totals that depend on date and type; row 17 feeds the A and u totals;
                ' row 18 feeds the B totals. Rows 19 and 20 are read one cell at a time below.
                ' Columns run 1 to 10, so cells in column 0 are not part of these sums.
                For i = 1 To 20
                    For j = 1 To 10
                        If i < 17 Then
                            .Kumak1 = .Kumak1 + adR.hkR(i, j).Kumak1
                            .Kumak2 = .Kumak2 + adR.hkR(i, j).Kumak2
                            .Kumak3 = .Kumak3 + adR.hkR(i, j).Kumak3
                            .Kumak4 = .Kumak4 + adR.hkR(i, j).Kumak4
                            ' For type 07 from its cutoff, Kumak5 and Kumak6 go to jhBonKumak.
                            ' Otherwise Sw26 sends Kumak5 into Kumak3 and ghKumak. Because of this
                            ' Else chain, a claim with Sw26 Y gets no p50, p80, p30 or p90 totals
                            ' from hkR.
                            If (Trim(adR.jrR.Ymd) >= "20130701" And Trim(adR.jrR.Yuhyung) = "07") Then
                                .jhBonKumak = .jhBonKumak + adR.hkR(i, j).Kumak5 + adR.hkR(i, j).Kumak6
                            Else
                                If (UCase(adR.swR.Sw26) = "Y") Then
                                    .Kumak3 = .Kumak3 + adR.hkR(i, j).Kumak5
                                    .ghKumak = .ghKumak + adR.hkR(i, j).Kumak5
                                Else
                                    If ((Trim(adR.jrR.Yuhyung) = "04" And Trim(adR.jrR.Ymd) >= "20140401") Or (Trim(adR.jrR.Yuhyung) = "05" And Trim(adR.jrR.Ymd) >= "20140701")) Then
                                        '2014.06.01 본격적인 Bon계산

                                        .p50ChongKumak = .p50ChongKumak + adR.hkR(i, j).Kumak7
                                        .p80ChongKumak = .p80ChongKumak + adR.hkR(i, j).Kumak8

                                        ' p30 and p90 also need the later cutoff, on top of the
                                        ' condition for p50 and p80.
                                        If ((Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And (Trim(adR.jrR.Ymd) >= "20180401")) Then
                                            .p30ChongKumak = .p30ChongKumak + adR.hkR(i, j).Kumak9
                                            .p90ChongKumak = .p90ChongKumak + adR.hkR(i, j).Kumak10
                                        End If
                                    End If
                                End If
                            End If
                        ElseIf i = 17 Then
                            ' Row 17 keeps Kumak1/Kumak2 as the AKumak totals, and Kumak5/Kumak6
                            ' (from the Jy27 rule in the loop) as the uKumak totals.
                            .AKumak1 = .AKumak1 + adR.hkR(i, j).Kumak1
                            .AKumak2 = .AKumak2 + adR.hkR(i, j).Kumak2
                            .uKumak1 = .uKumak1 + adR.hkR(i, j).Kumak5
                            .uKumak2 = .uKumak2 + adR.hkR(i, j).Kumak6
                        ElseIf i = 18 Then
                            .BKumak1 = .BKumak1 + adR.hkR(i, j).Kumak1
                            .BKumak2 = .BKumak2 + adR.hkR(i, j).Kumak2
                        End If
                    Next
                Next
                ' Sikdae for type 05 is always set for Jongbl 2 or 7, and for other Jongbl values
                ' only from the cutoff. It is assigned from hkR(16, 1), not added. This reads
                ' adR.jrR.Jongbl, while the chuna rate below reads wjR.Jongbl.
                If (Trim(adR.jrR.Yuhyung) = "05") Then
                    If (Trim(adR.jrR.Jongbl) = "2" Or Trim(adR.jrR.Jongbl) = "7") Then
                        .Sikdae = adR.hkR(16, 1).Kumak1
                    Else
                        If (Trim(adR.jrR.Ymd) >= "20170313") Then
                            .Sikdae = adR.hkR(16, 1).Kumak1
                        End If
                    End If
                End If

                ' Type 04: from the later cutoff, Sikdae is columns 1 and 2 of row 16 together and
                ' gasanSikdae is column 2. Between the two cutoffs only gasanSikdae is set.
                If ((Trim(adR.jrR.Yuhyung) = "04" And Trim(adR.jrR.Ymd) >= "20060101")) Then
                    If (Trim(adR.jrR.Ymd) >= "20080101") Then
                        .Sikdae = adR.hkR(16, 1).Kumak1 + adR.hkR(16, 2).Kumak1
                        .gasanSikdae = adR.hkR(16, 2).Kumak1

                    Else
                        .gasanSikdae = adR.hkR(16, 2).Kumak1
                    End If

                End If

                ' Room totals use the same date, Local M and kSetup4 gate as the room rules in the
                ' loop. ibwonRoomChongKumak is the plain sum of the eight subtotals.
                If (Trim(adR.jrR.Ymd) >= "20190701" And UCase(WSREC.Local) = "M" And UCase(WorkRecords(adR.jrR.Saup).kSetup4) <> "Y") Then
                    .ibwonRoomChongKumak = .ibwon2RoomKumak + .ibwon3RoomKumak + .ibwon2RoomKumak1 + .ibwon3RoomKumak1 + .ibwon2RoomKumak2 + .ibwon3RoomKumak2 + .ibwon2RoomKumakNP + .ibwon3RoomKumakNP
                    ' The room share applies 0.4 to bedGubun 2 money and 0.3 to bedGubun 3 money.
                    ' Without roomException, the middle tier instead uses 0.45/0.35 for Jy38 1 and
                    ' 0.5/0.4 for Jy38 2. Example: ibwon2RoomKumak1 100000 and ibwon3RoomKumak2
                    ' 50000 give 45000 + 20000 = 65000, or 40000 + 15000 = 55000 with
                    ' roomException.
                    If adR.swR.roomException Then
                        .ibwonRoomBonKumak = (.ibwon2RoomKumak + .ibwon2RoomKumak1 + .ibwon2RoomKumak2 + .ibwon2RoomKumakNP) * 0.4 +
                            (.ibwon3RoomKumak + .ibwon3RoomKumak1 + .ibwon3RoomKumak2 + .ibwon3RoomKumakNP) * 0.3
                    Else
                        .ibwonRoomBonKumak = (.ibwon2RoomKumak + .ibwon2RoomKumakNP) * 0.4 +
                            (.ibwon3RoomKumak + .ibwon3RoomKumakNP) * 0.3 +
                            .ibwon2RoomKumak1 * 0.45 + .ibwon3RoomKumak1 * 0.35 + .ibwon2RoomKumak2 * 0.5 + .ibwon3RoomKumak2 * 0.4
                    End If
                    ' Both room totals are rounded only after the weighted sum, at 1 digit with
                    ' the "-" option, so fractional shares are resolved once rather than per
                    ' subtotal.
                    .ibwonRoomChongKumak = RoundD(.ibwonRoomChongKumak, 1, True, "-")
                    .ibwonRoomBonKumak = RoundD(.ibwonRoomBonKumak, 1, True, "-")
                End If

                ' Row 19 column 1 is read as gasanYul. Its Kumak2 is zeroed in hkR itself, which
                ' the caller also sees.
                adR.hkR(19, 1).Kumak2 = 0
                .gasanYul = adR.hkR(19, 1).Kumak1
                ' The A and B totals are rounded at 0 digits and the u total at 1 digit with the
                ' "-" option; each total keeps its own RoundD arguments.
                .aChongKumak = RoundD(.AKumak1 + .AKumak2, 0, True, "")
                .uChongKumak = RoundD(.uKumak1 + .uKumak2, 1, True, "-")
                .bChongKumak = RoundD(.BKumak1 + .BKumak2, 0, True, "")
                ' With STATTRUE set and a positive total, Kumak2 goes through gasanCalculate once
                ' more, this time with .gasanKumak as the last argument, and is replaced by the
                ' result.
                If (STATTRUE = True) Then
                    If (.Kumak2 > 0) Then
                        .Kumak2 = gasanCalculate(adR.kbysR, .Kumak2, adR.jrR.Yuhyung, adR.jrR.Gongsang, "", .gasanKumak)   '//가산
                    End If
                End If


                .jhBonKumak = RoundD(.jhBonKumak, 1, True, "-")
                .ghKumak = RoundD(.ghKumak, 1, True, "-")
                .diffChongKumak = RoundD(.diffChongKumak, 1, True, "-")
                .pDiffChongKumak = RoundD(.pDiffChongKumak, 1, True, "-")
                ' diffBonKumak is 0.9 of the rounded diffChongKumak; for example 12345 gives
                ' RoundD(11110.5, 1, True, "-"). It stays at its initialized value when the total
                ' is not positive.
                If (.diffChongKumak > 0) Then
                    .diffBonKumak = RoundD(.diffChongKumak * 0.9, 1, True, "-")
                End If

                If ((Trim(adR.jrR.Yuhyung) = "04" And Trim(adR.jrR.Ymd) >= "20140401") Or (Trim(adR.jrR.Yuhyung) = "05" And Trim(adR.jrR.Ymd) >= "20140701")) Then
                    ' pBonCalcuate runs only for the type/date combinations that produced the
                    ' p...ChongKumak totals, and after them, so it receives totR with those totals
                    ' already formed.
                    pBonCalcuate(adR.totR, adR.jrR.Ymd, adR.jrR.Yuhyung, adR.jrR.Gongsang, adR.kbysR, checkTrue, 0)    '2014.06.01 본격적인
                End If

                ' The CT totals come from fixed cells: row 11 column 1, and row 12 columns 1 and
                ' 2.
                .CT1 = adR.hkR(11, 1).Kumak1 + adR.hkR(12, 1).Kumak1 + adR.hkR(12, 2).Kumak1
                .CT2 = adR.hkR(11, 1).Kumak2 + adR.hkR(12, 1).Kumak2 + adR.hkR(12, 2).Kumak2
                .CTkumak = .CT1 + .CT2

                If ((Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And (.chunaKumak5 > 0 Or .chunaKumak8 > 0)) Then
                    .chunaChongKumak = RoundD(.chunaKumak5 + .chunaKumak8, 1, True, "-")
                    ' Chuna share: 0.8 of chunaKumak8 plus a Gongsang- or Jongbl-based share of
                    ' chunaKumak5. Example for type 04, Gongsang C, chunaKumak5 10000 and
                    ' chunaKumak8 5000: the share is 4000 + 3000 = 7000, chunaChongKumak is 15000
                    ' and chunaChungKumak is 8000. For type 05 with a Jongbl other than 1, 2 or 7,
                    ' no chunaKumak5 share is added.
                    .chunaBonKumak = .chunaKumak8 * 0.8

                    Select Case (Trim(adR.jrR.Yuhyung))
                        Case "04"
                            Select Case (UCase(adR.jrR.Gongsang))
                                Case "C"
                                    .chunaBonKumak = .chunaBonKumak + (.chunaKumak5 * 0.3)
                                Case "E", "F"
                                    .chunaBonKumak = .chunaBonKumak + (.chunaKumak5 * 0.4)
                                Case Else
                                    .chunaBonKumak = .chunaBonKumak + (.chunaKumak5 * 0.5)
                            End Select
                        Case "05"
                            Select Case (Trim(wjR.Jongbl))
                                Case "1"
                                    .chunaBonKumak = .chunaBonKumak + (.chunaKumak5 * 0.3)
                                Case "2", "7"
                                    .chunaBonKumak = .chunaBonKumak + (.chunaKumak5 * 0.4)
                            End Select
                    End Select

                    .chunaBonKumak = RoundD(.chunaBonKumak, 1, True, "-")
                    .chunaChungKumak = RoundD(.chunaChongKumak - .chunaBonKumak, 1, True, "-")
                End If

                If (Trim(adR.jrR.Yuhyung) = "05" And UCase(adR.swR.Sw51) = "Y" And .trafficKumak > 0) Then
                    .trafficKumak = RoundD(.trafficKumak, 1, True, "-")
                    ' The whole traffic amount is booked to trafficChung, with trafficBon 0.
                    .trafficBon = 0
                    .trafficChung = .trafficKumak
                End If

                .psyChongKumak = RoundD(.psyKumak1 + .psyKumak2, 1, True, "-")

                .opChongKumak = RoundD(.opChongKumak, 1, True, "-")
                If (.opChongKumak > 0) Then
                    ' Example: opChongKumak 10000 gives opBonKumak 2000 and opChungKumak 8000;
                    ' neither is rounded again.
                    .opBonKumak = .opChongKumak * 0.2
                    .opChungKumak = .opChongKumak - .opBonKumak
                End If

                .msChongKumak = RoundD(.msChongKumak, 1, True, "-")
                .msChongKumakEx = RoundD(.msChongKumakEx, 1, True, "-")
                If (UCase(adR.swR.chronicTestWork) = "Y" And .msChongKumak - .msChongKumakEx > 0 And Trim(adR.jrR.Yuhyung) = "04" And Trim(adR.jrR.Gongsang) < "1") Then
                    ' msBonKumak is 0.1 of the total without the Jy40 66 part, but msChungKumak
                    ' subtracts it from the full total. Example: msChongKumak 30000 with
                    ' msChongKumakEx 10000 gives 2000 and 28000. This applies only to type 04 with
                    ' Gongsang blank or 0 under chronicTestWork.
                    .msBonKumak = (.msChongKumak - .msChongKumakEx) * 0.1
                    .msChungKumak = .msChongKumak - .msBonKumak
                End If


                '2020 고시 코로나 코드 상병기호 체크 적용 코로나19

                Call clsCalcModule.covKumakCalculate(adR.totR, adR.jrR.Yuhyung, adR.jrR.Gongsang)

                '코로나19 엔데믹 전환
                .laChongKumak = RoundD(.laChongKumak, 1, True, "-")
                ' Each special total below is rounded in place once, after all items have been
                ' added, mostly at 1 digit with the "-" option.
                .mediRePresKumak = RoundD(.mediRePresKumak, 1, True, "-")

                '환자별 질병관리료 건관리료 처방관리료삭제됨 
                .exceptionKumak = RoundD(.exceptionKumak, 1, True, "-")
                ' coronaChongKumak keeps the unrounded coronaKumak, so this copy has to come
                ' before coronaKumak is rounded.
                .coronaChongKumak = .coronaKumak
                .coronaKumak = RoundD(.coronaKumak, 1, True, "-")
                .coronaExKumak = RoundD(.coronaExKumak, 1, True, "-")
                .hideTuberKumak = RoundD(.hideTuberKumak, 1, True, "-")
                .resClinicKumak = RoundD(.resClinicKumak, 1, True, "-")
                .inspectKumak = RoundD(.inspectKumak, 1, True, "-")

                '코로나 19  자택 및 생활치료센터 및 대면진료 및 동선별위탁의료기관 자연치유 진료  800-> 400
                .coronaHomeKumak = RoundD(.coronaHomeKumak, 1, True, "-")

                .covidChongKumak = RoundD(.covidChongKumak, 1, True, "-")
                .covidInjKumak = RoundD(.covidInjKumak, 1, True, "-")

                .hpChongKumak = RoundD(.hpChongKumak, 1, True, "-")
                .hpvChongKumak = RoundD(.hpvChongKumak, 1, True, "-")
                .houseChongKumak = RoundD(.houseChongKumak, 1, True, "-")
                .bohunExChongKumak = RoundD(.bohunExChongKumak, 1, True, "-")
                .outChongKumak = RoundD(.outChongKumak, 1, True, "-")
                ' outCTKumak is rounded at 0 digits, unlike the totals around it.
                .outCTKumak = RoundD(.outCTKumak, 0, True, "-")
                If (.cdChongKumak > 0) Then
                    .cdChongKumak = RoundD(.cdChongKumak, 1, True, "-")
                    ' cdBonKumak is 0.2 of the rounded cdChongKumak. It stays at its initialized
                    ' value when the total is not positive.
                    .cdBonKumak = RoundD(.cdChongKumak * 0.2, 1, True, "-")
                End If
                ' chongKumak is the main-grid Kumak1 plus Kumak2 (after any STATTRUE adjustment)
                ' plus the type 07 jhBonKumak. Special totals such as exceptionKumak are not added
                ' into it.
                .chongKumak = .Kumak1 + .Kumak2 + .jhBonKumak
                .chongKumak = RoundD(.chongKumak, 1, True, "-")
                '220114 한방금추이보임.
                If (UCase(adR.swR.herbsTestWork) = "Y" AndAlso .herbsChongKumak > 0) Then
                    .herbsBonPercent = If(UCase(WSREC.Local) = "M", 0.4, 0.3)
                    .herbsChongKumak = RoundD(.herbsChongKumak, 1, True, "-")
                    ' Example: herbsChongKumak 20000 outside Local M gives herbsBonKumk 6000 and
                    ' herbsChungKumak 14000.
                    .herbsBonKumk = RoundD((.herbsChongKumak * .herbsBonPercent), 1, True, "-")
                    .herbsChungKumak = RoundD((.herbsChongKumak - .herbsBonKumk), 1, True, "-")
                End If
                ' hideTuberKumak is capped at chongKumak, so it never exceeds the main total.
                If (.chongKumak < .hideTuberKumak) Then .hideTuberKumak = .chongKumak
                .Kumak3 = RoundD(.Kumak3, 1, True, "-")
                .Kumak4 = RoundD(.Kumak4, 1, True, "-")
                ' allChongKumak adds Kumak3, Kumak4, the A and B totals and pChongKumak to
                ' chongKumak. pChongKumak is not assigned in this method; it is taken as totR
                ' holds it at this point.
                .allChongKumak = .chongKumak + .Kumak3 + .Kumak4 + .aChongKumak + .bChongKumak + .pChongKumak
                ' bhChongKumak leaves out Kumak3, Kumak4 and pChongKumak.
                .bhChongKumak = .chongKumak + .aChongKumak + .bChongKumak
                ' bigupKumak mirrors the rounded Kumak4.
                .bigupKumak = .Kumak4
                ' Duty is copied from jrR unchanged.
                .Duty = adR.jrR.Duty
                ' addBigup adds the hkR(20, 7) copies of Kumak4 from Gu 1/2 Jy36 items onto
                ' whatever addBigup already holds.
                .addBigup = .addBigup + adR.hkR(20, 7).Kumak4
                If (.CTkumak > 0 Or .npInjKumak > 0 Or .pChongKumak > 0) Then
                    ' Any CT, npInj or pChong amount clears the diagnosis flag that the loop may
                    ' have set to Y.
                    adR.swR.코로나19진단검사여부 = ""
                End If
            End With
        End If

    End Sub
End Class
