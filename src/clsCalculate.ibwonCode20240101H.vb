' Works out one inpatient day's ward or care-unit fee code for a claim date and adds it to the
' claim as a line. It reads the admission record itR, the claim date record adR and the workplace
' setup flags WorkRecords(Saup).kSetup10 and kSetup4 to choose a five-character base code. On most
' paths it then adds a three-character suffix for admission or discharge time, special room,
' newborn age and length-of-stay band. The line is built through AddHanbangClaimItem, and adR.jyR
' grows by one when that call succeeds; each path makes at most one such call. It also advances
' running counters on itR (Ibwonilsu, Icuilsu, bedGradeIlsu), and the length-of-stay bands read
' Ibwonilsu, so that count decides which band a later call picks.
Option Strict Off
Option Explicit On

Imports pelnodexModCommon.modCommon
Imports ixdeRelStructure.clsCalculateStructure
Partial Public Class clsCalculate
    ''' <summary>
    ''' Both records are ByRef and are changed in place: itR's day counters and bed reason fields,
    ''' adR.jrR.Gongdong and adR.jyR. ibwonAdd turns off the 9 and A codes and turns on the
    ''' early-admission suffix. notIlsuPlus stops every Ibwonilsu increment, though Icuilsu still
    ''' rises, and it makes an E day be priced as a general ward day.
    ''' </summary>
    Private Sub ibwonCode20240101H(ByRef adR As calculateDateRecord, ByRef itR As ittRecord, _
                          Optional ByRef ibwonAdd As Boolean = False, Optional ByRef lDrg As String = "", _
                          Optional ByRef wDrg As String = "", Optional ByRef wDrgAdd As String = "", _
                          Optional ByRef Drg As String = "", _
                          Optional notIlsuPlus As Boolean = False)
        ' aR receives the line built by AddHanbangClaimItem and is appended only when that call
        ' returns True; each path calls it at most once.
        Dim aR As jyRecord = New jyRecord
        Dim bedDate As Date
        Dim ebtime As Date
        ' vSw marks a same-day stay that passed the six-hour test. It blocks the
        ' discharge-before-18:00, evening-discharge and early-admission branches, so such a stay
        ' is priced as an ordinary day.
        Dim vSw As Boolean
        Dim wGisul As String
        ' vbTime is the three-character suffix: first char is the time or length-of-stay band,
        ' second is "9" for a special room, third is newborn age ("A" or "4"); "000" means no
        ' suffix is kept.
        Dim vbTime As String = ""
        Dim anc3 As String
        Dim anc As String

        Dim drg1 As String
        Dim milGisul As String
        Dim antiV1 As String
        Dim vKs As Double

        Dim aDate As String
        ' chojae is a trimmed local copy, so rewriting it below (E to 1) never changes
        ' adR.jrR.Chojae.
        Dim chojae As String = Trim(adR.jrR.Chojae)
        Dim dDate As String
        Dim j As Integer

        Dim avTemp As String

        ' milGisul stays blank unless itR.It12 holds any non-blank text, in which case "05" goes
        ' into every claim line built here.
        milGisul = ""
        '과목 (수술 or MIP or REMC)
        If Trim(itR.It12) <> "" Then milGisul = "05"

        ' wGisul is "0" unless a long-stay band below sets "1" or "2"; the 9 and A lines always
        ' pass "0".
        wGisul = "0"
        ' And binds tighter than Or, so the body runs when Jaboyn is below "1" and chojae isn't
        ' "8", or when chojae is "9" and Jaboyn or Jr2 is "1" or more. These are string
        ' comparisons, so a blank Jaboyn counts as below "1". Otherwise nothing is counted or
        ' added.
        If Trim(itR.Jaboyn) < "1" And (Trim(chojae) <> "8") Or (Trim(itR.Jaboyn) >= "1" Or Trim(adR.jrR.Jr2) >= "1") And Trim(chojae) = "9" Then

            ' Any Gongdong other than "1", blank included, is rewritten to "0" on the caller's
            ' record.
            If Trim(adR.jrR.Gongdong) <> "1" Then adR.jrR.Gongdong = "0"

            ' From claim date 20240801 with kSetup10 "M", an E day is routed here. With
            ' notIlsuPlus it is priced as a general ward day (chojae "1"). Otherwise it goes to
            ' one of the two 임종실 routines, which handle the day themselves, and this method exits.
            If UCase(WorkRecords(adR.jrR.Saup).kSetup10) = "M" And Trim(adR.jrR.Ymd) >= "20240801" Then
                If UCase(chojae) = "E" Then
                    If notIlsuPlus Then
                        chojae = "1"
                    Else
                        If UCase(WorkRecords(adR.jrR.Saup).kSetup4) = "Y" Then
                            ' With kSetup4 "Y" only a day with lastRoom "1" is handed off; any
                            ' other E day keeps chojae "E" and ends at the Case Else exit below
                            ' with no line.
                            If Trim(itR.lastRoom) = "1" Then
                                요양병원임종실입원료H(adR, itR, ibwonAdd)
                                Exit Sub
                            End If
                        Else
                            급성기임종실입원료H(adR, itR, ibwonAdd)
                            Exit Sub
                        End If

                    End If
                End If
            End If

            ' Codes 9 and A get a flat five-digit code with no suffix and no day counted. With
            ' ibwonAdd set they fall into the general branch instead, where the Case Else exits.
            If Trim(chojae) = "9" And Not ibwonAdd Then
                ' 11800 when kSetup10 is "M" and kSetup4 is "Y", 11700 for "M" alone, 11900
                ' otherwise.
                If UCase(WorkRecords(adR.jrR.Saup).kSetup10) = "M" Then
                    If UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
                        drg1 = "11800"
                    Else
                        drg1 = "11700"
                    End If
                Else
                    drg1 = "11900"
                End If
                ' The 9 line takes Jinchal from adR.jrR, while the A line below takes it from itR.
                If AddHanbangClaimItem(drg1, adR.jrR, aR, False, 0#, "000", 0#, 0, milGisul, itR.dpCode, False, "0", "", adR.jrR.Jinchal, False, 0#, False, False) Then
                    '수술,장기이식 정보배열 증가
                    j = UBound(adR.jyR) + 1
                    ' The array grows by one and the new line goes last; UBound needs adR.jyR to
                    ' be allocated already. The same append follows every successful
                    ' AddHanbangClaimItem call here.
                    ReDim Preserve adR.jyR(j)
                    adR.jyR(j) = aR
                End If
            ElseIf Trim(chojae) = "A" And Not ibwonAdd Then
                If UCase(WorkRecords(adR.jrR.Saup).kSetup10) = "M" Then
                    If UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
                        ' For "M" with kSetup4 "Y" the code comes from LDRGGradeAdded on base
                        ' 18500 with hinfoR and the claim date; otherwise it is 18300 ("M") or
                        ' 18400.
                        drg1 = LDRGGradeAdded(adR.hinfoR, "18500", adR.jrR.Ymd)
                    Else
                        drg1 = "18300"
                    End If
                Else
                    drg1 = "18400"
                End If
                If AddHanbangClaimItem(drg1, adR.jrR, aR, False, 0#, "000", 0#, 0, milGisul, itR.dpCode, False, "0", "", itR.Jinchal, False, 0#, False, False) Then
                    '수술,장기이식 정보배열 증가
                    j = UBound(adR.jyR) + 1
                    ReDim Preserve adR.jyR(j)
                    adR.jyR(j) = aR
                End If
            Else
                vSw = False
                ' A same-day stay is one where the admission and discharge dates match, Gubun is
                ' "2" and It10 equals the admission date.
                If Trim(itR.Ibymd) = Trim(itR.Teymd) And Trim(itR.Gubun) = "2" _
                And Trim(itR.It10) = Trim(itR.Ibymd) And Trim(itR.Ibymd) = Trim(itR.Teymd) Then
                    If IsNumeric(itR.Ibtime) And IsNumeric(itR.Tetime) _
                    And Len(itR.Ibtime) = 4 And Len(itR.Tetime) = 4 Then
                        ' The timestamp is built by adding seconds "01" to yyyyMMdd and HHmm:
                        ' Ibymd "20240315" with Ibtime "0930" gives 20240315093001, formatted as
                        ' "2024-03-15 09:30:01".
                        bedDate = CDate(Format(myVal(itR.Ibymd & itR.Ibtime & "01"), "0000-00-00 00:00:00"))
                        ebtime = CDate(Format(myVal(itR.Teymd & itR.Tetime & "01"), "0000-00-00 00:00:00"))
                        '실퇴시간과 입원시간 6시간 이상
                        If (DateDiff("n", bedDate, ebtime) \ 60) >= 6 Then
                            ' Whole hours come from integer division. 09:30 to 16:00 is 390
                            ' minutes, or 6 hours, so the stay counts. 09:30 to 15:20 is 350
                            ' minutes, or 5 hours, so the method exits with no line and no day
                            ' counted.
                            vSw = True
                        Else
                            Exit Sub
                        End If
                    Else
                        ' If a time isn't four digits the day ends with nothing, unless It20 is
                        ' "1"; then pricing goes on with vSw still False.
                        If Trim(itR.It20) <> "1" Then Exit Sub
                    End If
                End If

                '날자,시간
                If (Trim(itR.Teymd) = Trim(adR.jrR.Ymd) And (Trim(itR.Tetime) <> "" And Trim(itR.Tetime) < "1800")) And Trim(itR.Gubun) = "2" And (Not vSw) Then
                    ' A discharge on the claim date before 18:00 counts the day but adds no line.
                    ' The test is a string compare, so "1759" qualifies and a blank Tetime does
                    ' not.
                    If Not notIlsuPlus Then itR.Ibwonilsu += 1
                    Exit Sub
                End If

                drg1 = ""

                ' vbTime starts as "000"; the Select below only picks the base code, and the
                ' branches after it fill in the suffix.
                vbTime = "000"
                '일반,특실,상급
                antiV1 = UCase(chojae)

                ' Only chojae 1, 2 and 7 or 3, 4 and D yield a base code; every other value exits
                ' below.
                Select Case antiV1
                    Case "1", "2", "7"
                        If UCase(WorkRecords(adR.jrR.Saup).kSetup10) = "M" Then
                            If UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
                                ' For "M" with kSetup4 "Y", the ward code comes from
                                ' LDRGGradeAdded on base 15500.
                                drg1 = LDRGGradeAdded(adR.hinfoR, "15500", adR.jrR.Ymd)
                                ' With Etc15 "1", the 4th char is kept only if it is "5" (claim
                                ' date 20210101 or later) or 3, 4 or 5 (earlier dates). The 5th
                                ' char is kept only if it is "6", and rejected chars become "0".
                                ' For example, "15536" on a 2021 date becomes "15506".
                                If Trim(adR.jrR.Etc15) = "1" Then
                                    anc3 = Mid(drg1, 4, 1)
                                    anc = Mid(drg1, 5, 1)

                                    If Trim(adR.jrR.Ymd) >= "20210101" Then
                                        aDate = Trim(anc3)
                                        If aDate <> "5" Then anc3 = "0"

                                    Else
                                        dDate = Trim(anc3)
                                        If dDate <> "3" And dDate <> "4" And dDate <> "5" Then anc3 = "0"

                                    End If

                                    avTemp = Trim(anc)
                                    If avTemp <> "6" Then anc = "0"

                                    drg1 = Left(drg1, 3) + anc3 + anc
                                End If

                                ' A 7 day ignores that result and always uses 15500.
                                If Trim(chojae) = "7" Then
                                    drg1 = "15500"
                                End If
                            Else
                                ' For Yuhyung 07, It23 2 or 3 forces bedReason to M, E or W (W for
                                ' any other value) and adds one to bedGradeIlsu. Any other It23
                                ' clears both bed reason fields. These fields go into the claim
                                ' line later.
                                If Trim(adR.jrR.Yuhyung) = "07" Then
                                    anc = Trim(itR.It23)
                                    If anc = "2" Or anc = "3" Then
                                        antiV1 = UCase(itR.bedReason)
                                        If antiV1 <> "M" And antiV1 <> "E" And antiV1 <> "W" Then
                                            itR.bedReason = "W"
                                        End If
                                        itR.bedGradeIlsu += 1
                                    Else
                                        itR.bedReason = ""
                                        itR.bedReasonText = ""
                                    End If
                                End If

                                ' A nurseGrade outside 1-6, 9 and A becomes "0" before it is used
                                ' as the fifth char.
                                anc = Trim(adR.hinfoR.nurseGrade)
                                antiV1 = UCase(anc)

                                Select Case antiV1
                                    Case "1", "2", "3", "4", "5", "6", "9", "A"
                                    Case Else
                                        anc = "0"
                                End Select

                                Select Case Trim(itR.It23)
                                    Case "1"
                                        ' It23 "1" with Yuhyung 04, 05 or 08 and hinfoTwinBed not
                                        ' "1" gives 15903 (WSREC.HanLocalYn) or 15902, counts the
                                        ' day and jumps to iljaGisul. That skips the 7 override,
                                        ' the time branches and the newborn and long-stay
                                        ' suffixes. vbTime is still "000" at that point, so the
                                        ' code stays five chars.
                                        If (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05" Or Trim(adR.jrR.Yuhyung) = "08") AndAlso Trim(adR.hinfoR.hinfoTwinBed) <> "1" Then
                                            If WSREC.HanLocalYn Then

                                                drg1 = "15903"
                                            Else
                                                drg1 = "15902"
                                            End If
                                            If Not notIlsuPlus Then itR.Ibwonilsu += 1
                                            GoTo iljaGisul
                                        End If
                                End Select

                                Select Case Trim(anc)
                                    ' Grade 6 takes a full code chosen by regionCheck1 (1, 2,
                                    ' other) and It23 (2, 3, 4, 5, other), each ending in 6.
                                    Case "6"

                                        Select Case Trim(adR.hinfoR.regionCheck1)
                                            Case "1"
                                                Select Case Trim(itR.It23)
                                                    Case "2"
                                                        drg1 = "153T6"
                                                    Case "3"
                                                        drg1 = "153P6"
                                                    Case "4"
                                                        drg1 = "153K6"
                                                    Case "5"
                                                        drg1 = "153F6"
                                                    Case Else
                                                        drg1 = "153B6"
                                                End Select
                                            Case "2"
                                                Select Case Trim(itR.It23)
                                                    Case "2"
                                                        drg1 = "153U6"
                                                    Case "3"
                                                        drg1 = "153Q6"
                                                    Case "4"
                                                        drg1 = "153L6"
                                                    Case "5"
                                                        drg1 = "153G6"
                                                    Case Else
                                                        drg1 = "153C6"
                                                End Select
                                            Case Else
                                                Select Case Trim(itR.It23)
                                                    Case "2"
                                                        drg1 = "153V6"
                                                    Case "3"
                                                        drg1 = "153R6"
                                                    Case "4"
                                                        drg1 = "153M6"
                                                    Case "5"
                                                        drg1 = "153H6"
                                                    Case Else
                                                        drg1 = "153D6"
                                                End Select
                                        End Select

                                    Case Else
                                        ' Other grades take a base code by It23, and its fifth
                                        ' char is replaced by the grade. For example, It23 "3"
                                        ' with grade "2" turns 153N0 into 153N2; a rejected grade
                                        ' leaves "0".
                                        Select Case Trim(itR.It23)
                                            Case "2"
                                                drg1 = "153S0"
                                            Case "3"
                                                drg1 = "153N0"
                                            Case "4"
                                                drg1 = "153J0"
                                            Case "5"
                                                drg1 = "153E0"
                                            Case Else
                                                drg1 = "153A0"
                                        End Select
                                        drg1 = Left(drg1, 4) + anc

                                End Select

                                ' A 7 day drops grade and region, so its fifth char is always 0.
                                If Trim(chojae) = "7" Then
                                    Select Case Trim(itR.It23)
                                        Case "2"
                                            drg1 = "153S0"
                                        Case "3"
                                            drg1 = "153N0"
                                        Case "4"
                                            drg1 = "153J0"
                                        Case "5"
                                            drg1 = "153E0"
                                        Case Else
                                            drg1 = "153A0"
                                    End Select
                                End If
                            End If
                        Else

                            ' Val returns a number that is stored as a string under Option Strict
                            ' Off, so "3" stays "3" and a non-numeric grade becomes "0". Any
                            ' result outside 1-6, including that "0", becomes "6".
                            anc = Val(adR.hinfoR.nurseGrade)
                            antiV1 = UCase(anc)
                            If antiV1 <> "1" And antiV1 <> "2" And antiV1 <> "3" And antiV1 <> "4" And antiV1 <> "5" And antiV1 <> "6" Then anc = "6"
                            ' Base 154E0, 154J0 or 154A0 by It23 5, 4 or other; the fifth char is
                            ' the grade, forced to "6" on a 7 day.
                            Select Case Trim(itR.It23)
                                Case "5"
                                    drg1 = "154E0"
                                Case "4"
                                    drg1 = "154J0"
                                Case Else
                                    drg1 = "154A0"
                            End Select
                            drg1 = Left(drg1, 4) + anc
                            If Trim(chojae) = "7" Then drg1 = Left(drg1, 4) + "6"
                        End If
                    Case "3", "4", "D"

                        ' Codes 3, 4 and D are priced only when kSetup10 is "M"; otherwise the day
                        ' exits uncounted.
                        If UCase(WorkRecords(adR.jrR.Saup).kSetup10) = "M" Then
                            antiV1 = UCase(chojae)
                            If antiV1 = "D" Then

                                ' D with kSetup4 "Y" exits with nothing. Otherwise icuChildGrade
                                ' S, A or 1-3 (else "0") goes onto 153D0.
                                If UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
                                    Exit Sub
                                End If
                                anc = adR.hinfoR.icuChildGrade
                                antiV1 = Trim(anc)
                                Select Case antiV1
                                    Case "S", "A", "1", "2", "3"
                                    Case Else
                                        anc = "0"
                                End Select
                                drg1 = "153D0"
                            Else
                                ' icuGrade S, A or 1-7 (else "0") becomes the fifth char of 155B0
                                ' (kSetup4 "Y") or 153B0. For example, grade "2" without "Y" gives
                                ' 153B2.
                                anc = adR.hinfoR.icuGrade
                                antiV1 = Trim(anc)
                                Select Case antiV1
                                    Case "S", "A", "1", "2", "3", "4", "5", "6", "7"
                                    Case Else
                                        anc = "0"
                                End Select

                                If UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
                                    drg1 = "155B0"
                                Else
                                    drg1 = "153B0"
                                End If
                            End If
                            drg1 = Left(drg1, 4) + anc
                        Else
                            Exit Sub
                        End If
                    Case Else
                        ' This also ends an E day that wasn't handed off above, and a 9 or A day
                        ' when ibwonAdd is set.
                        Exit Sub
                End Select

                ' A 7 day is counted and priced with vKs, which is KiYs(63) divided by 100 (30
                ' gives 0.3). Only the special-room suffix applies to it.
                If Trim(chojae) = "7" Then

                    If Not notIlsuPlus Then itR.Ibwonilsu += 1

                    vKs = adR.kbysR.KiYs(63) / 100
                    '특실 추가(2016/5월)
                    If UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" And Val(itR.It23) >= 9 And Val(itR.It23) <= 14 And
                       Trim(itR.deferBed) <> "1" Then
                        ' Special room applies with kSetup4 "Y", It23 from 9 to 14 and deferBed
                        ' not "1": the middle char becomes 9, so "000" becomes "090". Val("090")
                        ' is 90, so the code gains the suffix, e.g. "15500090"; otherwise it stays
                        ' five chars.
                        vbTime = Left(vbTime, 1) & "9" & Mid(vbTime, 3, 1)
                    End If
                    If Val(vbTime) > 0 Then drg1 = Left(drg1, 5) + Left(vbTime, 3)
                    If AddHanbangClaimItem(drg1, adR.jrR, aR, False, 0#, "000", vKs, 0, milGisul, itR.dpCode, False, wGisul, "", itR.Jinchal, False, 0#, False, False, , itR.It23, itR.bedReason, itR.bedReasonText, itR.bedYmd, itR.bedGradeIlsu) Then
                        '수술,장기이식 정보배열 증가
                        j = UBound(adR.jyR) + 1
                        ReDim Preserve adR.jyR(j)
                        adR.jyR(j) = aR
                    End If
                Else
                    ' A discharge on the claim date at 18:00 or later counts the day and sets the
                    ' suffix's first char to "2".
                    If Trim(itR.Teymd) = Trim(adR.jrR.Ymd) And Trim(itR.Tetime) >= "1800" And Not vSw Then
                        If Not notIlsuPlus Then itR.Ibwonilsu += 1

                        Select Case Trim(chojae)
                            Case "1", "2"
                                ' Newborn age applies only to 1 and 2: Nai 1 sets the third char
                                ' to "A" and Nai 2 to 4 set it to "4"; any other Nai leaves "0".
                                Select Case adR.swR.Nai
                                    Case 1
                                        vbTime = Left(vbTime, 2) + "A"
                                    Case 2, 3, 4
                                        vbTime = Left(vbTime, 2) + "4"
                                End Select
                        End Select

                        ' For example, Nai 1 gives "00A" and then "20A". Val reads leading digits,
                        ' so Val("20A") is 20 and this path always adds the suffix.
                        vbTime = "2" + Mid(vbTime, 2, 2)

                        '특실 추가(2016/5월)
                        If UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" And Val(itR.It23) >= 9 And Val(itR.It23) <= 14 And
                           Trim(itR.deferBed) <> "1" Then
                            vbTime = Left(vbTime, 1) & "9" & Mid(vbTime, 3, 1)
                        End If

                        If Val(vbTime) > 0 Then drg1 = Left(drg1, 5) + Left(vbTime, 3)
                        If AddHanbangClaimItem(drg1, adR.jrR, aR, False, 0#, "000", 0#, 0, milGisul, itR.dpCode, False, wGisul, "", itR.Jinchal, False, 0#, False, False, , itR.It23, itR.bedReason, itR.bedReasonText, itR.bedYmd, itR.bedGradeIlsu) Then
                            '수술,장기이식 정보배열 증가
                            j = UBound(adR.jyR) + 1
                            ReDim Preserve adR.jyR(j)
                            adR.jyR(j) = aR
                        End If
                    Else
                        ' An admission on the claim date before 06:01 with ibwonAdd sets the first
                        ' char to "1". Unlike the other paths, this branch does not count the day.
                        If Trim(itR.Ibymd) = Trim(adR.jrR.Ymd) And (Trim(itR.Ibtime) <> "" And Trim(itR.Ibtime) < "0601") And ibwonAdd And (Not vSw) Then
                            Select Case Trim(chojae)
                                Case "1", "2"
                                    Select Case adR.swR.Nai
                                        Case 1
                                            vbTime = Left(vbTime, 2) + "A"
                                        Case 2, 3, 4
                                            vbTime = Left(vbTime, 2) + "4"
                                    End Select
                            End Select

                            vbTime = "1" + Mid(vbTime, 2, 2)

                            '특실 추가(2016/5월)
                            If UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" And Val(itR.It23) >= 9 And Val(itR.It23) <= 14 And
                                   Trim(itR.deferBed) <> "1" Then
                                vbTime = Left(vbTime, 1) & "9" & Mid(vbTime, 3, 1)
                            End If

                            If Val(vbTime) > 0 Then drg1 = Left(drg1, 5) + Left(vbTime, 3)
                            If AddHanbangClaimItem(drg1, adR.jrR, aR, False, 0#, "000", 0#, 0, milGisul, itR.dpCode, False, wGisul, "", itR.Jinchal, False, 0#, False, False, , itR.It23, itR.bedReason, itR.bedReasonText, itR.bedYmd, itR.bedGradeIlsu) Then
                                '수술,장기이식 정보배열 증가
                                j = UBound(adR.jyR) + 1
                                ReDim Preserve adR.jyR(j)
                                adR.jyR(j) = aR
                            End If
                        Else
                            '신생아 추가
                            Select Case Trim(chojae)
                                Case "1", "2"
                                    ' For an ordinary 1 or 2 day, the day is counted first, so the
                                    ' bands below see the new total; a stay that was at 180
                                    ' becomes 181 and falls in band "3".
                                    If Not notIlsuPlus Then itR.Ibwonilsu += 1
                                    Select Case adR.swR.Nai
                                        Case 1
                                            vbTime = Left(vbTime, 2) + "A"
                                        Case 2, 3, 4
                                            vbTime = Left(vbTime, 2) + "4"
                                    End Select


                                    ' With kSetup4 "Y" and Yuhyung at or below "05" (string
                                    ' compare): 181-270 gives band "3", 271-360 gives "4" and 361
                                    ' or more gives "5".
                                    If UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" And Trim(adR.jrR.Yuhyung) <= "05" Then

                                        If itR.Ibwonilsu > 180 And itR.Ibwonilsu < 271 Then
                                            vbTime = "3" + Mid(vbTime, 2, 2)
                                        ElseIf itR.Ibwonilsu > 270 And itR.Ibwonilsu < 361 Then
                                            vbTime = "4" + Mid(vbTime, 2, 2)
                                        ElseIf itR.Ibwonilsu > 360 Then
                                            vbTime = "5" + Mid(vbTime, 2, 2)
                                        End If

                                        '특실 추가(2016/5월)
                                        If Val(itR.It23) >= 9 And Val(itR.It23) <= 14 And
                                               Trim(itR.deferBed) <> "1" Then
                                            vbTime = Left(vbTime, 1) & "9" & Mid(vbTime, 3, 1)
                                        End If

                                    ElseIf Trim(adR.jrR.Yuhyung) = "01" Or Trim(adR.jrR.Yuhyung) = "05" Or Trim(adR.jrR.Yuhyung) = "09" Or Trim(adR.jrR.Yuhyung) = "04" And Not (Trim(adR.jrR.Gongsang) = "1" Or Trim(adR.jrR.Gongsang) = "8" Or Trim(adR.jrR.Gongsang) = "9") Then
                                        If UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
                                            If itR.Ibwonilsu > 180 And itR.Ibwonilsu < 271 Then
                                                vbTime = "3" + Mid(vbTime, 2, 2)
                                            ElseIf itR.Ibwonilsu > 270 And itR.Ibwonilsu < 361 Then
                                                vbTime = "4" + Mid(vbTime, 2, 2)
                                            ElseIf itR.Ibwonilsu > 360 Then
                                                vbTime = "5" + Mid(vbTime, 2, 2)
                                            End If

                                            '특실 추가(2016/5월)
                                            If Val(itR.It23) >= 9 And Val(itR.It23) <= 14 And
                                                      Trim(itR.deferBed) <> "1" Then
                                                vbTime = Left(vbTime, 1) & "9" & Mid(vbTime, 3, 1)
                                            End If

                                        Else
                                            ' Without "Y", 16-30 days give "8" and 31 or more give
                                            ' "9". wGisul becomes "1" or "2" when It23 is 2 or 3
                                            ' with Yuhyung 04 or 05 from 20200101. Otherwise it is
                                            ' set for Yuhyung 04 when It21 isn't F014, It10 is
                                            ' 20160701 or later and there are no Icuilsu or
                                            ' Isoilsu days.
                                            If itR.Ibwonilsu > 15 And itR.Ibwonilsu < 31 Then
                                                vbTime = "8" + Mid(vbTime, 2, 2)
                                                Select Case Trim(itR.It23)
                                                    Case "2", "3"
                                                        If (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And Trim(adR.jrR.Ymd) >= "20200101" Then
                                                            wGisul = "1"
                                                        End If
                                                    Case Else
                                                        If (Trim(adR.jrR.Yuhyung) = "04" And UCase(itR.It21) <> "F014") And Trim(itR.It10) >= "20160701" _
                                                        And (itR.Icuilsu = 0 And itR.Isoilsu = 0) Then
                                                            wGisul = "1"
                                                        End If

                                                End Select

                                            ElseIf itR.Ibwonilsu > 30 Then
                                                vbTime = "9" + Mid(vbTime, 2, 2)
                                                Select Case Trim(itR.It23)
                                                    Case "2", "3"
                                                        If (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And Trim(adR.jrR.Ymd) >= "20200101" Then
                                                            wGisul = "2"
                                                        End If
                                                    Case Else
                                                        If (Trim(adR.jrR.Yuhyung) = "04" And UCase(itR.It21) <> "F014") And Trim(itR.It10) >= "20160701" _
                                                            And (itR.Icuilsu = 0 And itR.Isoilsu = 0) Then
                                                            wGisul = "2"
                                                        End If

                                                End Select
                                            End If
                                        End If
                                    ElseIf Trim(adR.jrR.Yuhyung) = "07" Then
                                        ' Yuhyung 07 with "Y" uses the same 181/271/361 bands.
                                        If UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
                                            If itR.Ibwonilsu > 180 And itR.Ibwonilsu < 271 Then
                                                vbTime = "3" + Mid(vbTime, 2, 2)
                                            ElseIf itR.Ibwonilsu > 270 And itR.Ibwonilsu < 361 Then
                                                vbTime = "4" + Mid(vbTime, 2, 2)
                                            ElseIf itR.Ibwonilsu > 360 Then
                                                vbTime = "5" + Mid(vbTime, 2, 2)
                                            End If

                                        Else
                                            ' Without "Y", 51-150 days give "8" and 151 or more
                                            ' give "9"; wGisul is "1" or "2" only for claim dates
                                            ' from 20200101.
                                            If itR.Ibwonilsu > 50 And itR.Ibwonilsu < 151 Then
                                                vbTime = "8" + Mid(vbTime, 2, 2)

                                                If Trim(adR.jrR.Ymd) >= "20200101" Then wGisul = "1"
                                            ElseIf itR.Ibwonilsu > 150 Then
                                                vbTime = "9" + Mid(vbTime, 2, 2)
                                                If Trim(adR.jrR.Ymd) >= "20200101" Then wGisul = "2"
                                            End If
                                        End If
                                    ElseIf Trim(adR.jrR.Yuhyung) = "08" Or (Trim(adR.jrR.Yuhyung) = "04" And (Trim(adR.jrR.Gongsang) = "1" Or Trim(adR.jrR.Gongsang) = "8" Or Trim(adR.jrR.Gongsang) = "9")) Then
                                        If UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
                                            If itR.Ibwonilsu > 180 And itR.Ibwonilsu < 271 Then
                                                vbTime = "3" + Mid(vbTime, 2, 2)
                                            ElseIf itR.Ibwonilsu > 270 And itR.Ibwonilsu < 361 Then
                                                vbTime = "4" + Mid(vbTime, 2, 2)
                                            ElseIf itR.Ibwonilsu > 360 Then
                                                vbTime = "5" + Mid(vbTime, 2, 2)
                                            End If

                                        Else
                                            ' For 08, and for 04 with Gongsang 1, 8 or 9, the same
                                            ' 51/151 bands apply without "Y", and wGisul stays
                                            ' "0".
                                            If itR.Ibwonilsu > 50 And itR.Ibwonilsu < 151 Then
                                                vbTime = "8" + Mid(vbTime, 2, 2)
                                            ElseIf itR.Ibwonilsu > 150 Then
                                                vbTime = "9" + Mid(vbTime, 2, 2)
                                            End If
                                        End If
                                    End If

                                Case "3", "4", "D"
                                    If (Not notIlsuPlus) Then
                                        ' For 3, 4 and D, Icuilsu rises even when notIlsuPlus
                                        ' stops the Ibwonilsu count; the suffix stays "000".
                                        itR.Ibwonilsu += 1
                                    End If
                                    itR.Icuilsu += 1
                            End Select

iljaGisul:
                            ' For example, "153A2" with suffix "80A" becomes "153A280A".
                            drg1 = Left(drg1, 5) + Left(vbTime, 3)
                            ' A "000" suffix is stripped so the five-char code is sent alone.
                            If Trim(Mid(drg1, 6, 4)) = "000" Then drg1 = Left(drg1, 5)

                            ' This line carries wGisul and the bed fields (It23, bedReason,
                            ' bedReasonText, bedYmd, bedGradeIlsu) set above.
                            If AddHanbangClaimItem(drg1, adR.jrR, aR, False, 0#, "000", 0#, 0, milGisul, itR.dpCode, False, wGisul, "", itR.Jinchal, False, 0#, False, False, , itR.It23, itR.bedReason, itR.bedReasonText, itR.bedYmd, itR.bedGradeIlsu) Then
                                '수술,장기이식 정보배열 증가
                                j = UBound(adR.jyR) + 1
                                ReDim Preserve adR.jyR(j)
                                adR.jyR(j) = aR
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub
End Class
