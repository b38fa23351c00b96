' Computes one day's treatment record for billing, plus the table lookups that calculation relies
' on. dateCalculate resets the module-wide flags through dllSetting and builds an
' accountCalculateRecord from the passed records. It then validates the doctor, loads base and
' hospital settings, and follows one of two fixed call chains: the Hanbang chain when the
' department code sorts at or above "80", otherwise the regular chain, which ends in
' drgBonCalculate, npBonCalculate or bhBonCalculate. The frequency-check routines adjust each jyR
' entry before its times check runs. The remaining functions read the ys, labsite, dp and
' basejumsu tables of the cs2002 source and fall back to fixed or caller-supplied values when a
' lookup is empty or fails.
Option Strict Off
Option Explicit On

Imports pelnodexModCommon.clsCalcModule
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexVarSetup.clsVarSetup
Imports pelnodexModCommon.modCommon
Imports pelnodexModels.Cs2002
Imports MySql.Data.MySqlClient

Partial Public Class clsCalculate

    ''' <summary>
    ''' Walks the jyR entries from index 1 upward, so index 0 is never visited and an empty array
    ''' gives no iterations. For each entry it normalises Jy1, recomputes dose amounts where a
    ''' formula or ampoule rule applies, then hands the entry to timesCalculateCheck. dateCalculate
    ''' calls it after autoSugaInsert and before the action additions and calculateReady, so those
    ''' steps see the adjusted Ilto and Htoyak.
    ''' </summary>
    Private Sub medInjFrequencyCheck(ByRef adR As calculateDateRecord)
        '-----------------------------------------------------------------------------------------------------------------*
        '* 기능 : 빈도수 계산
        '* 특성 :
        '* End Sub :
        '-----------------------------------------------------------------------------------------------------------------*

        With adR

            Dim ix As Integer
            For ix = 1 To UBound(.jyR)
                With .jyR(ix)

                    ' VB's And does not short-circuit, so all three tests are evaluated. The
                    ' comparisons are on strings, so a blank or "0" Gu passes the < "1" test while
                    ' "1" or "2" does not.
                    If UCase(WSREC.Setup249) = "Y" And _
                       Trim(.Gu) < "1" And Trim(.Jy1) > "0" Then
                        .Jy1 = "0"
                    End If

                    ' ysGu is copied only after the reset above, so with Setup249 on it records
                    ' "0" for the reset entries.
                    .ysGu = .Jy1

                    If Trim(.Jy21) = "1" And _
                       Trim(.Jy22) <> "" Then

                        ' Ilto is rebuilt only when Jy21 is "1" and Jy22 is non-blank. CDbl throws
                        ' on a blank or non-numeric Haesu, Jy23, Jy24 or Jy39, and that exception
                        ' surfaces in dateCalculate's Catch, which returns False.
                        .Ilto = ysFormulaCalculation(.Ilto, _
                                                     CDbl(.Haesu), _
                                                     .Jy22, _
                                                     CDbl(.Jy23), _
                                                     CDbl(.Jy24), _
                                                     .Jy35, _
                                                     CDbl(.Jy39))

                        ' Htoyak is derived back from the new total per Haesu and kept to four
                        ' decimals, so the rounding block below can detect a remaining fraction.
                        .Htoyak = RoundD(.Ilto / .Haesu, 4, , "")

                    End If

                    If Trim(.Amp) = "1" And _
                       Trim(.hCode) = "04" And _
                       Trim(.Yakgu) >= "2" Then

                        ' For entries with Amp "1", hCode "04" and a Yakgu sorting at "2" or
                        ' above, the per-time amount becomes a whole number of at least 1: 0.4
                        ' becomes 1, 1.25 becomes 2, and 3 stays 3.
                        If .Htoyak <= 1 Then
                            .Htoyak = 1
                        ElseIf (.Htoyak - Int(.Htoyak)) > 0 Then
                            .Htoyak = Int(.Htoyak) + 1
                        End If

                        ' The pre-rounding total is kept in originIlto and the added amount in
                        ' restIlto. For example, Htoyak 1.25 with Haesu 3 and Ilto 3.75 becomes
                        ' Htoyak 2, Ilto 6 and restIlto 2.25.
                        .originIlto = .Ilto
                        .Ilto = .Htoyak * .Haesu
                        .restIlto = .Ilto - .originIlto

                    End If

                    ' Inside this With block a bare .Kwamok means the jyR entry's field, so the
                    ' day's department has to be qualified through adR.jrR.
                    .Kwamok = Trim(adR.jrR.Kwamok)

                    '-->치료내역의 약가 점수와 같은지 check !!

                    timesCalculateCheck(adR, adR.jyR(ix))

                End With
            Next

        End With

    End Sub

    ''' <summary>
    ''' Per-entry pass for the Hanbang chain. It applies only the Setup249 reset of Jy1 and the copy
    ''' to ysGu before timesCalculateCheckH; there is no formula recalculation or ampoule rounding
    ''' here.
    ''' </summary>
    Private Sub medInjFrequencyCheckH(ByRef adR As calculateDateRecord)
        '-----------------------------------------------------------------------------------------------------------------*
        '* 기능 : 빈도수 계산
        '* 특성 :
        '* End Sub :
        '-----------------------------------------------------------------------------------------------------------------*

        With adR

            Dim ix As Integer
            For ix = 1 To UBound(.jyR)
                With .jyR(ix)

                    If UCase(WSREC.Setup249) = "Y" And _
                       Trim(.Gu) < "1" And Trim(.Jy1) > "0" Then
                        .Jy1 = "0"
                    End If

                    .ysGu = .Jy1

                    '-->치료내역의 약가 점수와 같은지 check !!
                    timesCalculateCheckH(adR, adR.jyR(ix))
                End With
            Next

        End With

    End Sub
    ''' <summary>
    ''' Returns True only when the doctor check passes and the whole chain runs without an
    ''' exception. Every exception inside the Try is logged through ErrLog2 and turned into False,
    ''' so callers must test the result. preCheckMessage is filled only when pre-check is enabled,
    ''' requested and the type is 04 or 05.
    ''' </summary>
    Public Function dateCalculate(ByRef adR As calculateDateRecord, _
                                  ByRef wjR As wjtRecord, _
                                  ByRef itR As ittRecord, _
                                  Optional ByVal tHanbang As Boolean = False, _
                                  Optional ByVal preCheckStart As Boolean = False, _
                                  Optional ByRef preCheckMessage As String = "") As Boolean
        '-----------------------------------------------------------------------------------------------------------------*
        '* 기능 : 일자별 진료내역 계산
        '* 특성 :  
        '-----------------------------------------------------------------------------------------------------------------*
        Dim acR As New accountCalculateRecord
        Dim acCal As New clsCalculate

        '------------------------*
        '* dllSetting value add
        '------------------------*

        HANBANG = tHanbang
        ' These flags are then passed to dllSetting. Because no optional arguments are given, that
        ' call also resets STATTRUE, DETAILTRUE and NONMSGBOX to False.
        MOVINGDATA = False
        YONGSUTRUE = False
        NHICLIST = False

        Try

            Call dllSetting(myCon, WSREC, WorkRecords, HANBANG, YONGSUTRUE, MOVINGDATA, NHICLIST)

            ' WSREC.Local takes the kSetup10 value for this day's Saup; sutakJungjiSeek reads the
            ' same kSetup10 to choose its ys code.
            WSREC.Local = WorkRecords(adR.jrR.Saup).kSetup10

            With acR

                .Initialize()

                .clR = clRecordSetting(itR, adR.jrR)
                .wjR = wjR
                .itR = itR

                '-->의료급여 없데이트 되능것 같음
                apiRecordSetting(.apiR, .wjR, .clR)

                ' Falls back to 99991231 when the ys value is blank or the query fails.
                .suJungji = sutakJungjiSeek(.clR.Saup)

                .swR.Sw5 = adR.swR.Sw5

                ' Sw18 starts blank and becomes "Y" only under the nested conditions below.
                .swR.Sw18 = ""
                ' And binds tighter than Or in VB, so type "08" qualifies only from the claim-date
                ' cutoff written beside it, while "04" and "05" qualify at any claim date. The
                ' Weibgu, Setup238, Setup239 and It5 tests apply to all three types.
                If Trim(adR.jrR.Weibgu) = "1" And
                    UCase(WSREC.Setup238) = "Y" And
                    Trim(itR.Chungymd) >= Trim(WSREC.Setup239) And
                   (Trim(adR.jrR.Yuhyung) = "04" Or
                    Trim(adR.jrR.Yuhyung) = "05" Or
                    Trim(adR.jrR.Yuhyung) = "08" And
                    Trim(.itR.Chungymd) >= "20220401") And
                    Trim(itR.It5) = "1" Then

                    '20110901 이전인 경우 
                    If Trim(adR.jrR.Ymd) < "20110901" Then
                        ' Days before the first cutoff set the flag whatever It6 and Setup104
                        ' hold.
                        .swR.Sw18 = "Y"
                    Else
                        '20110901 ~ 20160901 이전이면서 it_6이 1인 경우 
                        '20160901 이후면서 it_6이 1이거나 9인경우
                        If (UCase(WSREC.Setup104) <> "Y" And Trim(itR.It6) = "1") Or (UCase(WSREC.Setup104) = "Y" And Trim(itR.It6) = "9" And Trim(itR.Chungymd) >= "20160901") Then
                            ' On later days, with Setup104 not "Y", only It6 "1" sets the flag.
                            ' With Setup104 "Y", only It6 "9" combined with a claim date at or
                            ' after the second cutoff sets it. For example, Setup104 "Y" with It6
                            ' "1" leaves Sw18 blank.
                            .swR.Sw18 = "Y"
                        End If
                    End If
                End If

                .jinryoIlsu = 1

                '-->BSH_JINCHAL

                If Trim(adR.jrR.Weibgu) = "1" Then
                    bshJinchalSeek(myCon, adR.jrR.Chart, acR.itR.Ibymd, adR.jrR.Ymd, acR.itR.Bscode, acR.itR.bedYmd, acR.itR.bedTime, acR.itR.bedReason, acR.itR.bedReasonText, acR.itR.bedDay, acR.itR.notDeferBed)
                End If

                ' IJinchal keeps Jinchal as it stood before the calculation chain runs.
                adR.jrR.IJinchal = adR.jrR.Jinchal

                ' A failed doctor check returns False before the base and hospital settings are
                ' read.
                If Not doctorValidateCheck(adR.jrR, False, Nothing) Then
                    dateCalculate = False
                    Exit Function
                End If

                adR.kbysR = kibonRead(adR.jrR.Saup, adR.jrR.Ymd, adR.jrR.Yuhyung, tHanbang, False, Nothing)

                adR.hinfoR = hospitalInfoRead(adR.jrR.Saup, adR.jrR.Ymd)

                Call patientConditionCheck(adR, .swR, .wjR, .itR, False, True)
                ' Department codes compare as strings, so "80" to "99" select the Hanbang chain
                ' and so does "9". "100" does not, because "1" sorts before "8".
                adR.swR.Hanbang = Trim(adR.jrR.Kwamok) >= "80"

                '-->clR에서 공상처리 확인
                .apiR.Gongsang = .swR.Gongsang

                ' The Hanbang chain has no DRG or NP branch: it always ends in bhBonCalculate, and
                ' its action additions are skipped only when Sahoiyn is "Y".
                If adR.swR.Hanbang Then

                    Call autoSugaInsertH(adR, .wjR, .itR, False, False, False, False, False, False)

                    Call medInjFrequencyCheckH(adR)


                    '-->선택진료 액션 가산
                    If UCase(Trim(adR.swR.Sahoiyn)) <> "Y" Then
                        '-->행위별 가산
                        Call actionSugaAddH(adR, .itR, .mediIlsu)
                    End If


                    Call calculateReadyH(adR, .wjR, .itR, False)

                    Call bhBonCalculate(acR, adR)

                Else

                    Call autoSugaInsert(adR, .wjR, .itR, False, False, False, False, False, False, False, False)

                    Call medInjFrequencyCheck(adR)

                    '-->선택진료 액션 가산
                    If (UCase(Trim(adR.swR.Sw1)) <> "Y") Then
                        ' Action additions are skipped when Sw1 is "Y", or when Tusukyn is "Y"
                        ' while Setup35 is not. Otherwise an Npyn of "Y" takes npActionSugaAdd
                        ' ahead of the Sahoiyn test.
                        If Not (UCase(Trim(adR.swR.Tusukyn)) = "Y" And UCase(Trim(WSREC.Setup35)) <> "Y") Then
                            If UCase(Trim(adR.swR.Npyn)) = "Y" Then
                                Call npActionSugaAdd(adR, .wjR, .itR, False)
                            ElseIf UCase(Trim(adR.swR.Sahoiyn)) <> "Y" Then
                                '-->행위별 가산
                                Call actionSugaAdd(adR, .itR, .mediIlsu, False)
                            End If
                        End If
                    End If

                    ' calculateReady runs after the action additions and before the co-payment
                    ' step, and it receives the coronaIndex of the clR built earlier in this
                    ' method.
                    Call calculateReady(adR, .wjR, .itR, False, acR.clR.coronaIndex)

                    '-->drg 계산
                    If UCase(Trim(adR.swR.Sw1)) = "Y" Then
                        ' Sw1 is tested first, so "Y" there takes drgBonCalculate even when
                        ' Tusukyn or Npyn is also "Y". The Tusukyn case without Setup35 and the
                        ' Npyn case both take npBonCalculate, matching the action-addition choice
                        ' above.
                        Call drgBonCalculate(acR, adR)
                    ElseIf UCase(Trim(adR.swR.Tusukyn)) = "Y" And UCase(Trim(WSREC.Setup35)) <> "Y" Then
                        Call npBonCalculate(acR, adR)
                    ElseIf UCase(Trim(adR.swR.Npyn)) = "Y" Then
                        Call npBonCalculate(acR, adR)
                    Else
                        Call bhBonCalculate(acR, adR)
                    End If

                End If
                If WSREC.preCheckUsing Then
                    If preCheckStart Then
                        If Trim(.apiR.Yuhyung) = "04" Or Trim(.apiR.Yuhyung) = "05" Then
                            ' Sites "1" and "2" use different message builders. Any other site
                            ' value builds nothing, yet preCheckMessage is still copied from acR.
                            Select Case Trim(WSREC.preCheckSite)
                                Case "1" '진검
                                    smartCheckMessageMake(acR)
                                Case "2" '경북
                                    preCheckMessageMake(acR)
                            End Select

                            preCheckMessage = .preCheckMessage
                        End If
                    End If
                End If
            End With

            dateCalculate = True

        Catch ex As Exception

            ErrLog2(ex.Message, True)

            dateCalculate = False

        End Try

    End Function

    ''' <summary>
    ''' Only stores its arguments in the module-wide flags and always returns True. NONMSGBOX ends
    ''' up True when any of tnonMsgBox, tnhicList or tstatTrue is True.
    ''' </summary>
    Public Function dllSetting(ByVal tCon As MySqlConnection,
                               ByVal tWSREC As SuRec,
                               ByVal tWKSREC() As KwaSuRec,
                               ByVal tHanbang As Boolean,
                               ByVal tYongsuTrue As Boolean,
                               ByVal tMovingData As Boolean,
                               Optional tnhicList As Boolean = False,
                               Optional ByVal tstatTrue As Boolean = False,
                               Optional ByVal tdetailTrue As Boolean = False,
                               Optional ByVal tnonMsgBox As Boolean = False) As Boolean
        '--------------------------------------------------------------------------------------------------*
        '* 기능 : 공단청구 cspverSWitch 셋팅
        '* 특성 :  
        '--------------------------------------------------------------------------------------------------*

        '------------------------*
        '* variable Setting
        '------------------------*

        HANBANG = tHanbang
        YONGSUTRUE = tYongsuTrue
        MOVINGDATA = tMovingData
        NHICLIST = tnhicList
        STATTRUE = tstatTrue
        DETAILTRUE = tdetailTrue

        dllSetting = True

        NONMSGBOX = tnonMsgBox
        NONMSGBOX = NONMSGBOX Or NHICLIST Or STATTRUE

    End Function

    ''' <summary>
    ''' Returns the inclusive day count from birth to Ymd. It returns 28 when Ymd is not a valid
    ''' yyyymmdd date, when Jumin is blank, non-numeric or not 13 characters, or when the derived
    ''' birth date is invalid. A valid result is not capped at 28, and it is zero or negative when
    ''' the birth date falls after Ymd.
    ''' </summary>
    Public Function ChildIlsu(ByVal Jumin As String, ByVal Ymd As String) As Long
        '------------------------------------------------------------------------------------*
        '* 기능 : 주민번호와 기준일자로 자녀의 만 28세까지의 일수 산정
        '------------------------------------------------------------------------------------*

        If Not IsDate(Format(myVal(Ymd), "0000-00-00")) Then
            ChildIlsu = 28
            Exit Function
        End If

        If Trim(Jumin) = "" Or Not IsNumeric(Jumin) Then
            ChildIlsu = 28
            Exit Function
        End If

        If Len(Jumin) <> 13 Then
            ChildIlsu = 28
            Exit Function
        End If

        Dim BirDay, GenderCode As String
        BirDay = Left(Jumin, 6)
        GenderCode = Mid(Jumin, 7, 1)

        ' The seventh digit sets the century: 0 or 9 gives 18, 3 or 4 gives 20, and 1, 2 or any
        ' other digit gives 19. For 5 to 8, the two-digit birth year is compared with Ymd's:
        ' digits 10 against a Ymd year ending 15 give 2010, while digits 20 give 1920.
        Select Case GenderCode
            Case "0", "9"
                BirDay = "18" & BirDay
            Case "3", "4"
                BirDay = "20" & BirDay
            Case "5", "6", "7", "8"
                If myVal(Left(Jumin, 2)) <= myVal(Mid(Ymd, 3, 2)) Then
                    BirDay = "20" & BirDay
                Else
                    BirDay = "19" & BirDay
                End If
            Case Else
                BirDay = "19" & BirDay
        End Select

        If Not IsDate(Format(myVal(BirDay), "0000-00-00")) Then
            ChildIlsu = 28
            Exit Function
        End If

        ' Both end days count, so a birth date five days before Ymd gives 5 + 1 = 6.
        ChildIlsu = DateDiff("d", Format(myVal(BirDay), "0000-00-00"), Format(myVal(Ymd), "0000-00-00")) + 1

    End Function

    ''' <summary>
    ''' Returns 99991231 when the ys value is blank or the query throws. Failures are logged
    ''' asynchronously together with the query text.
    ''' </summary>
    Public Function sutakJungjiSeek(ByVal Saup As String) As String
        '-------------------------------------------------------*
        '* 기능 : 수탁관리형 기관 체크 후 수탁 사업장기호 seek
        '* 특성 : 
        '-------------------------------------------------------*
        Dim s As String = ""

        ' kSetup10 "M" chooses between two codes by WSREC.CityYn, and any other setting uses a
        ' third code.
        Dim ysCode As String
        If (UCase(WorkRecords(Saup).kSetup10) = "M") Then
            ysCode = If(WSREC.CityYn, "ZZZ92070", "ZZZ93070")
        Else
            ysCode = "ZZZ91070"
        End If

        Try

            s = " " & vbCrLf & _
                "        SELECT ys_jungji FROM ys " & vbCrLf & _
                "        WHERE ys_code = @ysCode "

            Dim grmt As String = DpQuerySingle(Of String)(myCon, s, New With {.ysCode = ysCode}, "cs2002")

            sutakJungjiSeek = If(Trim(grmt) = "", "99991231", grmt)

        Catch ex As Exception
            Dim exptMsg As New System.Exception("에러내용 : " & ex.StackTrace & vbCrLf & _
                                                "쿼리 : " & s)

            Ref.PelnodexLogs.LoggingErrorAsync(exptMsg)
            sutakJungjiSeek = "99991231"

        End Try

    End Function

    ''' <summary>
    ''' Fills Grade1 to Grade3 from the newest labsite row dated on or before Ymd and always returns
    ''' "", so callers read only the ByRef arguments. With no matching row the grades become "0".
    ''' When the query throws, the Catch leaves them unassigned.
    ''' </summary>
    Public Function labSiteQualitySeek(ByVal labSite As String, ByVal Ymd As String, ByRef Grade1 As String, ByRef Grade2 As String, ByRef Grade3 As String) As String
        '-----------------------------------------------------------------------------------------------*
        '* 기능 : seek grade information
        '* 특성 : within Ymd, descending order, get the latest value
        '-----------------------------------------------------------------------------------------------*
        Dim s As String = ""

        Try

            s = " " & vbCrLf & _
                "        SELECT * FROM labsite" & vbCrLf & _
                "        WHERE ls_site = @labSite " & vbCrLf & _
                "        AND ls_ymd <= @Ymd " & vbCrLf & _
                "        ORDER BY ls_ymd DESC "

            Dim lst As pelnodexModels.Cs2002.LabSite = DpQueryFirst(Of pelnodexModels.Cs2002.LabSite)(myCon, s, New With {.labSite = labSite, .Ymd = Ymd}, "cs2002")

            If lst Is Nothing Then
                Grade1 = 0
                Grade2 = 0
                Grade3 = 0
            Else
                Grade1 = lst.Grade1
                Grade2 = lst.Grade2
                Grade3 = lst.Grade3
            End If
            labSiteQualitySeek = ""

        Catch ex As Exception
            Dim exptMsg As New System.Exception("에러내용 : " & ex.StackTrace & vbCrLf & _
                                                "쿼리 : " & s)

            Ref.PelnodexLogs.LoggingErrorAsync(exptMsg)
            labSiteQualitySeek = ""

        End Try

    End Function

    ''' <summary>
    ''' Returns dp_hostype for the given dp_gubun and dp_code, or "" when the query throws.
    ''' </summary>
    Private Function dpHosTypeSeek(ByVal dpGubun As String, ByVal dpCode As String) As String
        '-------------------------------------------------------*
        '* 기능 : hosType Seek
        '* 특성 : 
        '-------------------------------------------------------*
        Dim s As String = ""

        Try

            s = " " & vbCrLf & _
                "        SELECT dp_hostype FROM dp " & vbCrLf & _
                "        WHERE dp_gubun = @dpGubun" & vbCrLf & _
                "        AND dp_code = @dpCode "

            dpHosTypeSeek = DpQuerySingle(Of String)(myCon, s, New With {.dpGubun = dpGubun, .dpCode = dpCode}, "cs2002")

        Catch ex As Exception
            Dim exptMsg As New System.Exception("에러내용 : " & ex.StackTrace & vbCrLf & _
                                                "쿼리 : " & s)

            Ref.PelnodexLogs.LoggingErrorAsync(exptMsg)
            dpHosTypeSeek = ""

        End Try

    End Function


    ''' <summary>
    ''' Returns the bj_jumsu of the newest basejumsu row dated on or before Ymd for a class index.
    ''' It falls back to Jumdan when Yoyangno is blank, no class can be found, the row is missing or
    ''' zero, or the query throws.
    ''' </summary>
    Public Function baseJumsuSeek(ByVal Yoyangno As String,
                                  ByVal Ymd As String,
                                  ByVal Jumdan As Double,
                                  Optional ByVal dpGubun As String = "",
                                  Optional ByVal dpCode As String = "") As Double
        '---------------------------------------------------------------------------------------------*
        '* 기능 : 요양기관번호 앞에서부터 3번째 숫자에서 분류구분 seek
        '* 특성 : 
        '---------------------------------------------------------------------------------------------*
        Dim hostype As String = ""

        If Trim(Yoyangno) = "" Then
            baseJumsuSeek = Jumdan
            Exit Function
        End If

        ' The dp lookup runs only when both dpGubun and dpCode are given; otherwise hostype stays
        ' blank and the class comes from Yoyangno.
        If Trim(dpGubun) <> "" And Trim(dpCode) <> "" Then
            hostype = dpHosTypeSeek(dpGubun, dpCode)
        End If

        Dim bjIndex As String = ""

        ' This is a string range test: "0" through "3" pass, and a blank hostype fails because ""
        ' sorts before "0", leaving the third character of Yoyangno to decide. A hostype of "0" is
        ' accepted here, although Yoyangno alone can yield only 1 to 3.
        If Trim(hostype) >= "0" And Trim(hostype) <= "3" Then
            bjIndex = hostype
        Else
            Dim jsIndex As String
            jsIndex = Mid(Yoyangno, 3, 1)

            Select Case jsIndex

                Case "1"
                    bjIndex = "1"
                Case "2"
                    bjIndex = "2"
                Case "3"
                    bjIndex = "3"
                Case Else

                    baseJumsuSeek = Jumdan
                    Exit Function

            End Select
        End If

        Dim bjSubIndex As String = "0"

        ' From the cutoff date on, class "2" splits by the third and fourth characters of
        ' Yoyangno: "28" or "29" selects sub-index "1", and any other pair keeps "0".
        If Trim(Ymd) >= "20250101" AndAlso Trim(bjIndex) = "2" Then
            Select Case Mid(Yoyangno, 3, 2)
                Case "28", "29"
                    bjSubIndex = "1"
            End Select
        End If

        Dim s As String = ""
        Dim tmpJumsu As Double = 0

        Try
            s = " " & vbCrLf &
                "        SELECT bj_jumsu FROM basejumsu " & vbCrLf &
                "        WHERE bj_index = @bjIndex "

            ' The sub-index filter is added only from the same cutoff, so earlier dates match rows
            ' of any sub-index.
            If Trim(Ymd) >= "20250101" Then
                s = s & vbLf & " AND bj_subindex = @bjSubIndex "
            End If

            s = s & vbLf & " AND bj_ymd <= @Ymd " & vbCrLf &
                           "        ORDER BY bj_ymd DESC"

            Dim lst = DpQueryFirst(Of Basejumsu)(myCon, s, New With {.bjIndex = bjIndex, .bjSubIndex = bjSubIndex, .Ymd = Ymd}, "cs2002")

            If lst IsNot Nothing Then
                tmpJumsu = lst.Jumsu
            End If

            ' A missing row and a stored zero are treated alike; both return Jumdan.
            If tmpJumsu = 0 Then
                tmpJumsu = Jumdan
            End If

            baseJumsuSeek = tmpJumsu

        Catch ex As Exception
            Dim exptMsg As New System.Exception("에러내용 : " & ex.StackTrace & vbCrLf &
                                            "쿼리 : " & s)

            Ref.PelnodexLogs.LoggingErrorAsync(exptMsg)
            baseJumsuSeek = Jumdan

        End Try


    End Function

End Class
