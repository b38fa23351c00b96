' Adds inpatient daily-charge items and day-count-based items to a per-day calculation record.
' npIbwonCodeInsert advances the running stay day count in itR. It then picks a code from the
' record date, the Chojae flag, the grade and the day-count band, writes a band marker to
' adR.swR.Sw2, and hands the code to ysAdd. actionSugaAddH routes by Weibgu to autoJojeAddH, and
' for Weibgu "1" also to autoIbwonJojeAddH. autoJojeAddH picks a code and price from the day count
' passed in and the kbysR.KiYs table, and may raise the price by a swR.Nai surcharge before
' passing it to AddHanbangClaimItem. Each item an add call accepts is appended to the end of
' adR.jyR, so that array must already be allocated.
Option Strict Off
Option Explicit On

Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports ixdeRel.modCalculate
Imports ixdeRel.MeasureEstimateAddH

Partial Public Class clsCalculate

    ''' <summary>
    ''' Both ByRef records are changed in place: itR.Ibwonilsu is the running day count that picks
    ''' the band, while adR.swR.Sw2 and adR.jyR receive the band marker and the new item. Passing
    ''' ibNotInsert as True keeps the day count unchanged in most branches, so a caller can derive a
    ''' code again without advancing the stay; the exceptions are noted below.
    ''' </summary>
    Public Sub npIbwonCodeInsert(ByRef adR As calculateDateRecord, ByRef itR As ittRecord, Optional ByRef ibNotInsert As Boolean = False)
        ' Only the oldest branch fills ibSuga and sets isSugaSet True; every later branch leaves
        ' isSugaSet False and ibSuga at zero for ysAdd.
        Dim ibSuga As Double = 0.0
        Dim isSugaSet As Boolean = False
        Dim sqlStr As String = ""
        Dim jyR As New jyRecord
        Dim ub As Integer
        Dim grade As String
        ' bYear keeps "000" unless the newest branch marks it; a nonzero value later replaces the
        ' code's tail.
        Dim bYear As String = "000"

        ' Sw2 is cleared first, so a skipped record leaves it empty rather than holding a value
        ' from an earlier call.
        adR.swR.Sw2 = ""

        ' A record whose trimmed Chojae is "8" gets no charge. Neither does one whose reInIndex
        ' starts with "1" on the same date as itR.Ibymd. Both leave Sw2 empty and the day count
        ' untouched.
        If Trim(adR.jrR.Chojae) <> "8" Then
            If Not (Left(itR.reInIndex, 1) = "1" _
                    And Trim(itR.Ibymd) = Trim(adR.jrR.Ymd)) Then

                ' Date branches are tested newest first, with Ymd compared as text, which sorts
                ' like dates for eight-digit year-month-day values.
                If Trim(adR.jrR.Ymd) >= "20210401" Then
                    '입원료산정
                    grade = adR.hinfoR.npGrade
                    ' A grade below 1 or at 5 and above is forced to "5", including an empty or
                    ' non-numeric value that Val reads as 0; grades 1 to 4 pass through.
                    If Val(grade) < 1 Or Val(grade) >= 5 Then grade = "5"

                    ' Here the Chojae test is upper-cased but not trimmed, unlike the older
                    ' branches, so "a" also selects the first case.
                    Select Case UCase(adR.jrR.Chojae)
                        Case "A" '월초
                            adR.swR.Sw2 = "0"

                            Select Case Trim(grade)
                                Case "4", "5" '4인실 , 5인실 동일
                                    Dim sub1 As String = ""
                                    ' kSetup10 of the WorkRecords entry indexed by CInt(Saup)
                                    ' switches grades 4 and 5 between two code families, e.g. "M"
                                    ' with grade "4" gives "AR224" and any other setting gives
                                    ' "AR234".
                                    sub1 = If(UCase(WorkRecords(CInt(adR.jrR.Saup)).kSetup10) = "M", "22", "23") '20230209 1개월 초과 입원 환자
                                    sqlStr = "AR" & sub1 & grade
                                Case Else
                                    sqlStr = "AR20" & grade
                            End Select

                        Case "7" '월말
                            ' The month-end case counts a day only when ibNotInsert is False,
                            ' while the first case never counts one.
                            If (ibNotInsert = False) Then
                                itR.Ibwonilsu += 1
                            End If

                            adR.swR.Sw2 = "7"

                            Select Case Trim(grade)
                                ' Grades 4 and 5 get fixed month-end codes instead of appending
                                ' the grade; grades 1 to 3 give AR401 to AR403.
                                Case "4"
                                    sqlStr = "AR406"
                                Case "5"
                                    sqlStr = "AR407"
                                Case Else
                                    sqlStr = "AR40" & grade
                            End Select
                        Case Else
                            If (ibNotInsert = False) Then
                                itR.Ibwonilsu += 1
                            End If

                            ' Bands use the count after the increment. For a stay at 90 days
                            ' before this call, the count reaches 91 and lands in the second band,
                            ' e.g. grade 2 gives Sw2 "1" and "AR352". With ibNotInsert True it
                            ' stays at 90 and gets Sw2 "4" with "AR342".
                            If (itR.Ibwonilsu < 91) Then
                                adR.swR.Sw2 = "4"

                                Select Case Trim(grade)
                                    Case "4", "5"
                                        Dim sub1 As String
                                        ' Same setting switch as the first-of-month case, with its
                                        ' own pair per band: under "M" grade 5 becomes "AR545",
                                        ' otherwise "AR505".
                                        sub1 = If(UCase(WorkRecords(CInt(adR.jrR.Saup)).kSetup10) = "M", "54", "50") '20230209 1개월 초과 입원 환자
                                        sqlStr = "AR" & sub1 & grade
                                    Case Else
                                        sqlStr = "AR34" & grade
                                End Select


                            ElseIf (itR.Ibwonilsu < 181) Then
                                adR.swR.Sw2 = "1"

                                Select Case Trim(grade)
                                    Case "4", "5"
                                        Dim sub1 As String
                                        sub1 = If(UCase(WorkRecords(CInt(adR.jrR.Saup)).kSetup10) = "M", "55", "51") '20230209 1개월 초과 입원 환자
                                        sqlStr = "AR" & sub1 & grade
                                    Case Else
                                        sqlStr = "AR35" & grade
                                End Select

                            ElseIf (itR.Ibwonilsu < 361) Then
                                adR.swR.Sw2 = "2"

                                Select Case Trim(grade)
                                    Case "4", "5"
                                        Dim sub1 As String
                                        sub1 = If(UCase(WorkRecords(CInt(adR.jrR.Saup)).kSetup10) = "M", "56", "52") '20230209 1개월 초과 입원 환자
                                        sqlStr = "AR" & sub1 & grade
                                    Case Else
                                        sqlStr = "AR36" & grade
                                End Select

                            ElseIf (itR.Ibwonilsu > 360) Then
                                adR.swR.Sw2 = "3"

                                Select Case Trim(grade)
                                    Case "4", "5"
                                        Dim sub1 As String
                                        ' In this band the "M" setting picks 57, so the order
                                        ' matches the bands above.
                                        sub1 = If(UCase(WorkRecords(CInt(adR.jrR.Saup)).kSetup10) = "M", "57", "53") '20230209 1개월 초과 입원 환자
                                        sqlStr = "AR" & sub1 & grade
                                    Case Else
                                        sqlStr = "AR33" & grade
                                End Select


                            End If

                            ' Only the default case can mark bYear: from this later cutoff, a
                            ' bsYewe of "6" turns "000" into "001", which is appended to the code
                            ' below.
                            If Trim(adR.jrR.Ymd) >= "20250701" And Trim(adR.swR.bsYewe) = "6" Then
                                bYear = Left(bYear, 2) & "1"
                            End If

                    End Select

                ElseIf Trim(adR.jrR.Ymd) >= "20180801" Then
                    '입원료산정
                    grade = adR.hinfoR.npGrade

                    ' After this inner cutoff, a non-"M" site always ends with grade "6" or "7".
                    ' An "M" site lifts a grade below 1 to "1", keeps grades 1 to 3, maps 4 to "6"
                    ' and maps 5 or more to "7".
                    If Trim(adR.jrR.Ymd) >= "20190601" Then
                        If UCase(WSREC.Local) = "M" Then
                            If myVal(grade) < 1 Then
                                grade = "1"
                            ElseIf myVal(grade) = 4 Then
                                grade = "6"
                            ElseIf myVal(grade) >= 5 Then
                                grade = "7"
                            End If
                        Else
                            If myVal(grade) <= 4 Then
                                grade = "6"
                            ElseIf myVal(grade) >= 5 Then
                                grade = "7"
                            End If
                        End If
                    Else
                        ' Before the inner cutoff the grade is only bounded, to 1 to 5 for "M" and
                        ' to 4 to 5 otherwise, so e.g. a non-"M" grade "2" becomes "4".
                        If UCase(WSREC.Local) = "M" Then
                            If myVal(grade) < 1 Then
                                grade = "1"
                            ElseIf myVal(grade) > 5 Then
                                grade = "5"
                            End If
                        Else
                            If myVal(grade) < 4 Then
                                grade = "4"
                            ElseIf myVal(grade) > 5 Then
                                grade = "5"
                            End If
                        End If
                    End If


                    ' An "M" site, or any date from the inner cutoff on, uses the shared prefixes
                    ' AR20, AR40, AR34 to AR36 and AR33. Only non-"M" dates before that cutoff use
                    ' the alternate set AR21, AR41, AR37 to AR39 and AR30.
                    Select Case Trim(adR.jrR.Chojae)
                        Case "A"
                            adR.swR.Sw2 = "0"

                            If UCase(WSREC.Local) = "M" Then
                                sqlStr = "AR20" & grade
                            Else
                                If Trim(adR.jrR.Ymd) >= "20190601" Then
                                    sqlStr = "AR20" & grade
                                Else
                                    sqlStr = "AR21" & grade
                                End If
                            End If
                        Case "7"
                            ' Every date in this branch sorts after the date tested first, so that
                            ' half is always false here and only ibNotInsert decides whether the
                            ' day is counted.
                            If Trim(adR.jrR.Ymd) < "20090101" Or ibNotInsert = False Then
                                itR.Ibwonilsu += 1
                            End If

                            adR.swR.Sw2 = "7"

                            If UCase(WSREC.Local) = "M" Then
                                sqlStr = "AR40" & grade
                            Else
                                If Trim(adR.jrR.Ymd) >= "20190601" Then
                                    sqlStr = "AR40" & grade
                                Else
                                    sqlStr = "AR41" & grade
                                End If
                            End If
                        Case Else
                            If Trim(adR.jrR.Ymd) < "20090101" Or ibNotInsert = False Then
                                itR.Ibwonilsu += 1
                            End If

                            If itR.Ibwonilsu < 91 Then
                                adR.swR.Sw2 = "4"

                                If UCase(WSREC.Local) = "M" Then
                                    sqlStr = "AR34" & grade
                                Else
                                    If Trim(adR.jrR.Ymd) >= "20190601" Then
                                        sqlStr = "AR34" & grade
                                    Else
                                        sqlStr = "AR37" & grade
                                    End If
                                End If

                            ElseIf itR.Ibwonilsu < 181 Then
                                adR.swR.Sw2 = "1"

                                If UCase(WSREC.Local) = "M" Then
                                    sqlStr = "AR35" & grade
                                Else
                                    If Trim(adR.jrR.Ymd) >= "20190601" Then
                                        sqlStr = "AR35" & grade
                                    Else
                                        sqlStr = "AR38" & grade
                                    End If
                                End If

                            ElseIf itR.Ibwonilsu < 361 Then
                                adR.swR.Sw2 = "2"

                                If UCase(WSREC.Local) = "M" Then
                                    sqlStr = "AR36" & grade
                                Else
                                    If Trim(adR.jrR.Ymd) >= "20190601" Then
                                        sqlStr = "AR36" & grade
                                    Else
                                        sqlStr = "AR39" & grade
                                    End If
                                End If

                            ElseIf itR.Ibwonilsu > 360 Then
                                adR.swR.Sw2 = "3"

                                If UCase(WSREC.Local) = "M" Then
                                    sqlStr = "AR33" & grade
                                Else
                                    If Trim(adR.jrR.Ymd) >= "20190601" Then
                                        sqlStr = "AR33" & grade
                                    Else
                                        sqlStr = "AR30" & grade
                                    End If
                                End If
                            End If
                    End Select

                    ' isSugaSet stays False, so this branch sends ysAdd no price of its own, only
                    ' the zero ibSuga.
                    isSugaSet = False

                Else
                    If Trim(adR.jrR.Ymd) >= "20170313" Then
                        '입원료산정
                        grade = adR.hinfoR.npGrade

                        ' Grade bounds here are 2 to 5 for an "M" site and 4 to 5 otherwise; e.g.
                        ' grade "7" becomes "5" at either site.
                        If UCase(WSREC.Local) = "M" Then
                            If myVal(grade) < 2 Then
                                grade = "2"
                            ElseIf myVal(grade) > 5 Then
                                grade = "5"
                            End If
                        Else
                            If myVal(grade) < 4 Then
                                grade = "4"
                            ElseIf myVal(grade) > 5 Then
                                grade = "5"
                            End If
                        End If

                        ' No site or inner-date split here: every path uses the shared prefixes
                        ' with the same four day bands as the newer branches.
                        Select Case Trim(adR.jrR.Chojae)
                            Case "A"
                                adR.swR.Sw2 = "0"

                                sqlStr = "AR20" & grade

                            Case "7"
                                If Trim(adR.jrR.Ymd) < "20090101" Or ibNotInsert = False Then
                                    itR.Ibwonilsu += 1
                                End If

                                adR.swR.Sw2 = "7"

                                sqlStr = "AR40" & grade

                            Case Else
                                If Trim(adR.jrR.Ymd) < "20090101" Or ibNotInsert = False Then
                                    itR.Ibwonilsu += 1
                                End If

                                If itR.Ibwonilsu < 91 Then
                                    adR.swR.Sw2 = "4"

                                    sqlStr = "AR34" & grade

                                ElseIf itR.Ibwonilsu < 181 Then
                                    adR.swR.Sw2 = "1"

                                    sqlStr = "AR35" & grade

                                ElseIf itR.Ibwonilsu < 361 Then
                                    adR.swR.Sw2 = "2"

                                    sqlStr = "AR36" & grade

                                ElseIf itR.Ibwonilsu > 360 Then
                                    adR.swR.Sw2 = "3"

                                    sqlStr = "AR33" & grade

                                End If
                        End Select

                        isSugaSet = False

                    ElseIf Trim(adR.jrR.Ymd) >= "20081001" Then
                        '입원료산정
                        grade = adR.hinfoR.npGrade

                        If UCase(WSREC.Local) = "M" Then
                            If myVal(grade) < 2 Then
                                grade = "2"
                            ElseIf myVal(grade) > 5 Then
                                grade = "5"
                            End If
                        Else
                            If myVal(grade) < 4 Then
                                grade = "4"
                            ElseIf myVal(grade) > 5 Then
                                grade = "5"
                            End If
                        End If

                        Select Case Trim(adR.jrR.Chojae)
                            Case "A"
                                adR.swR.Sw2 = "0"

                                sqlStr = "AR20" & grade
                            Case "7"
                                ' This branch's lower cutoff sorts before the date tested here.
                                ' Dates between the two therefore count the day even when
                                ' ibNotInsert is True, while later dates depend only on
                                ' ibNotInsert.
                                If Trim(adR.jrR.Ymd) < "20090101" Or ibNotInsert = False Then
                                    itR.Ibwonilsu += 1
                                End If

                                adR.swR.Sw2 = "7"

                                sqlStr = "AR40" & grade
                            Case Else
                                If Trim(adR.jrR.Ymd) < "20090101" Or ibNotInsert = False Then
                                    itR.Ibwonilsu += 1
                                End If

                                ' This branch has only three bands, and counts up to 180 share Sw2
                                ' "1"; e.g. day 100 at grade 4 gives "AR314".
                                If itR.Ibwonilsu < 181 Then
                                    adR.swR.Sw2 = "1"

                                    sqlStr = "AR31" & grade
                                ElseIf itR.Ibwonilsu < 361 Then
                                    adR.swR.Sw2 = "2"

                                    sqlStr = "AR32" & grade
                                ElseIf itR.Ibwonilsu > 360 Then
                                    adR.swR.Sw2 = "3"

                                    sqlStr = "AR33" & grade
                                End If
                        End Select

                        isSugaSet = False
                    Else
                        ' The oldest branch uses fixed ZZZ99 codes, each priced from the KiYs slot
                        ' matching the code's last three digits. It counts the day
                        ' unconditionally, ignoring ibNotInsert.
                        Select Case Trim(adR.jrR.Chojae)
                            Case "A"
                                adR.swR.Sw2 = "0"

                                sqlStr = "ZZZ99192"
                                ibSuga = adR.kbysR.KiYs(192)
                            Case "7"
                                itR.Ibwonilsu += 1

                                adR.swR.Sw2 = "7"

                                sqlStr = "ZZZ99181"
                                ibSuga = adR.kbysR.KiYs(181)
                            Case Else
                                itR.Ibwonilsu += 1

                                If itR.Ibwonilsu < 181 Then
                                    adR.swR.Sw2 = "1"

                                    sqlStr = "ZZZ99115"
                                    ibSuga = adR.kbysR.KiYs(115)
                                ElseIf itR.Ibwonilsu < 361 Then
                                    adR.swR.Sw2 = "2"

                                    sqlStr = "ZZZ99116"
                                    ibSuga = adR.kbysR.KiYs(116)
                                ElseIf itR.Ibwonilsu > 360 Then
                                    adR.swR.Sw2 = "3"

                                    sqlStr = "ZZZ99117"
                                    ibSuga = adR.kbysR.KiYs(117)
                                End If
                        End Select

                        ' Only this branch sends isSugaSet True together with the KiYs price it
                        ' read.
                        isSugaSet = True

                    End If
                End If

                ' Val("000") is 0, so only a marked bYear rewrites the code: the first five
                ' characters are kept and bYear appended, e.g. "AR344" becomes "AR344001".
                If Val(bYear) > 0 Then
                    sqlStr = Left(sqlStr, 5) & Left(bYear, 3)
                End If

                ' ysAdd is given the fresh jyR, and only a True result keeps it. Its bYear
                ' argument is the literal "000", so the marker travels only inside the code
                ' string.
                If ysAdd(sqlStr, adR.jrR, jyR, isSugaSet, ibSuga, "000", 0, 0, "", "", False, "0", "", "", False, 0, False, False, Nothing, 0, False, "", "", "", "", "", "", "") Then
                    ' A zero-length adR.jyR has upper bound -1, so its first item lands at index
                    ' 0; an unallocated Nothing array makes UBound raise an exception instead.
                    ub = UBound(adR.jyR) + 1
                    ReDim Preserve adR.jyR(ub)
                    adR.jyR(ub) = jyR
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Always returns True as an Object; the real result is the items appended to adR.jyR. For
    ''' Weibgu "1" a day count is used only when teMedExistH is set, and the zero passed otherwise
    ''' makes autoJojeAddH add nothing.
    ''' </summary>
    Public Function actionSugaAddH(ByRef adR As calculateDateRecord, ByRef itR As ittRecord, ByRef mediIlsu As Integer) As Object
        Dim retVal As Object = Nothing

        If Trim(adR.jrR.Weibgu) = "1" Then
            '중환자실 의료급여 2종 수가
            autoJojeAddH(adR, itR.Jaboyn, If(adR.chkR.teMedExistH, adR.chkR.teMedDayH, 0))

            ' A second day-count item is possible here, so one record can receive two such charges
            ' plus whatever autoIbwonJojeAddH adds next.
            If adR.chkR.teMedDay2 > 0 Then
                autoJojeAddH(adR, itR.Jaboyn, If(adR.chkR.teMedExistH, adR.chkR.teMedDay2H, 0))
            End If

            autoIbwonJojeAddH(adR, itR.Jaboyn)
        Else
            ' Other Weibgu values pass an empty Jaboyn and weImMedDayH, with no teMedExistH gate.
            autoJojeAddH(adR, "", adR.chkR.weImMedDayH)

        End If


        retVal = True

        Return retVal

    End Function

    ''' <summary>
    ''' The day count selects both a code and a base price from kbysR.KiYs. A swR.Nai surcharge may
    ''' then raise that price, and bYear's first digit records which surcharge applied. Nothing is
    ''' added for a count below 1.
    ''' </summary>
    Public Sub autoJojeAddH(ByRef adR As calculateDateRecord, ByRef Jaboyn As String, ByRef imMedDay As Integer)
        Dim sqlStr As String
        Dim bYear As String = ""
        Dim ImnsuGa As Double = 0.0
        Dim imYoyang As Double = 0.0
        Dim jyR As jyRecord
        jyR = Nothing
        Dim lp As Integer
        If imMedDay >= 1 Then
            Dim isNoChange As Boolean = False
            sqlStr = ""
            bYear = "000"
            ' Before the earliest cutoff, days 4 to 15 share one code whose price grows linearly:
            ' KiYs(20) for each day beyond two, added to KiYs(19), the same price used for 3 days.
            If Trim(adR.jrR.Ymd) < "19991115" Then
                Select Case imMedDay
                    Case 1
                        sqlStr = "ZZZ99017"
                        ImnsuGa = adR.kbysR.KiYs(17)
                    Case 2
                        sqlStr = "ZZZ99018"
                        ImnsuGa = adR.kbysR.KiYs(18)
                    Case 3
                        sqlStr = "ZZZ99019"
                        ImnsuGa = adR.kbysR.KiYs(19)
                    Case 4 To 15
                        sqlStr = "ZZZ99020"
                        ' Example: with KiYs(19) at 1000 and KiYs(20) at 200, five days gives 200
                        ' × 3 + 1000 = 1600, rounded by RoundD to two places.
                        ImnsuGa = RoundD((adR.kbysR.KiYs(20) * (imMedDay - 2)) + adR.kbysR.KiYs(19), 2)
                    Case 16 To 30
                        sqlStr = "ZZZ99021"
                        ImnsuGa = adR.kbysR.KiYs(21)
                    Case 31 To 60
                        sqlStr = "ZZZ99056"
                        ImnsuGa = adR.kbysR.KiYs(56)
                    Case Is >= 61
                        sqlStr = "ZZZ99057"
                        ImnsuGa = adR.kbysR.KiYs(57)
                End Select

                ' Nai 1 to 3 adds KiYs(37) percent of the base, rounded to two places, and sets
                ' bYear to "600"; other Nai values keep "000".
                If adR.swR.Nai > 0 And adR.swR.Nai < 4 Then
                    imYoyang = RoundD(ImnsuGa * (adR.kbysR.KiYs(37) / 100), 2)
                    bYear = "6" & Mid(bYear, 2, 2)
                    ImnsuGa = ImnsuGa + imYoyang
                End If
            Else
                ' Later dates give each count from 4 to 15 its own code and KiYs slot instead of
                ' the linear formula; beyond 15 the ranges match the older table.
                Select Case imMedDay
                    Case 1
                        sqlStr = "ZZZ99017"
                        ImnsuGa = adR.kbysR.KiYs(17)
                    Case 2
                        sqlStr = "ZZZ99018"
                        ImnsuGa = adR.kbysR.KiYs(18)
                    Case 3
                        sqlStr = "ZZZ99019"
                        ImnsuGa = adR.kbysR.KiYs(19)
                    Case 4
                        sqlStr = "ZZZ99072"
                        ImnsuGa = adR.kbysR.KiYs(72)
                    Case 5
                        sqlStr = "ZZZ99073"
                        ImnsuGa = adR.kbysR.KiYs(73)
                    Case 6
                        sqlStr = "ZZZ99074"
                        ImnsuGa = adR.kbysR.KiYs(74)
                    Case 7
                        sqlStr = "ZZZ99075"
                        ImnsuGa = adR.kbysR.KiYs(75)
                    Case 8
                        sqlStr = "ZZZ99076"
                        ImnsuGa = adR.kbysR.KiYs(76)
                    Case 9
                        sqlStr = "ZZZ99077"
                        ImnsuGa = adR.kbysR.KiYs(77)
                    Case 10
                        sqlStr = "ZZZ99078"
                        ImnsuGa = adR.kbysR.KiYs(78)
                    Case 11
                        sqlStr = "ZZZ99079"
                        ImnsuGa = adR.kbysR.KiYs(79)
                    Case 12
                        sqlStr = "ZZZ99080"
                        ImnsuGa = adR.kbysR.KiYs(80)
                    Case 13
                        sqlStr = "ZZZ99081"
                        ImnsuGa = adR.kbysR.KiYs(81)
                    Case 14
                        sqlStr = "ZZZ99082"
                        ImnsuGa = adR.kbysR.KiYs(82)
                    Case 15
                        sqlStr = "ZZZ99083"
                        ImnsuGa = adR.kbysR.KiYs(83)
                    Case 16 To 30
                        sqlStr = "ZZZ99021"
                        ImnsuGa = adR.kbysR.KiYs(21)
                    Case 31 To 60
                        sqlStr = "ZZZ99056"
                        ImnsuGa = adR.kbysR.KiYs(56)
                    Case Is >= 61
                        sqlStr = "ZZZ99057"
                        ImnsuGa = adR.kbysR.KiYs(57)
                End Select

                ' Before this second cutoff the KiYs(37) percentage applies to Nai 1 to 3 alike.
                ' From the cutoff on, Nai 1 adds a fixed 50% and sets bYear "100", while Nai 2 or
                ' 3 add 30% and set "600".
                If Trim(adR.jrR.Ymd) < "20170701" Then
                    Select Case adR.swR.Nai
                        Case 1 To 3 '의료급여, 의료보호, 자동차
                            ImnsuGa = ImnsuGa + RoundD(ImnsuGa * (adR.kbysR.KiYs(37) / 100), 2)
                            bYear = "6" & Mid(bYear, 2, 2)
                    End Select
                Else
                    Select Case adR.swR.Nai
                        Case 1
                            ' Example: a base of 1000 with Nai 1 becomes 1000 + 500 = 1500, and
                            ' with Nai 2 it becomes 1000 + 300 = 1300.
                            ImnsuGa = ImnsuGa + RoundD(ImnsuGa * (50 / 100), 2)
                            bYear = "1" & Mid(bYear, 2, 2)
                        Case 2, 3
                            ImnsuGa = ImnsuGa + RoundD(ImnsuGa * (30 / 100), 2)
                            bYear = "6" & Mid(bYear, 2, 2)
                    End Select


                End If
            End If

            ' The item is sent with the explicit-price flag set, the computed price and the bYear
            ' marker, and isNoChange stays False on every path. Only a True result appends jyR,
            ' which starts as Nothing, at the new end of adR.jyR.
            If AddHanbangClaimItem(sqlStr, adR.jrR, jyR, True, ImnsuGa, bYear, 0, 0, "", "", False, "0", "", "", False, 0, isNoChange, True, adR.kbysR, "", "", "", "", "") Then
                lp = UBound(adR.jyR) + 1
                ReDim Preserve adR.jyR(lp)
                adR.jyR(lp) = jyR
            End If
        End If


    End Sub

End Class
