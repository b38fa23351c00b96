' Builds one day's inpatient claim line for an admission record and appends it to adR.jyR. Chojae
' 9 and A get a fixed item and return at once, unless ibwonAdd is True. Otherwise, same-day stays
' and discharge times decide whether the day is billed at all. A base code is then picked from
' Chojae, WSREC.Local, the site's kSetup4 flag, the claim date and the ward grades in adR.hinfoR,
' and a nonzero three-digit suffix replaces everything after its fifth character. The day counters
' in itR are raised before items are added, and because itR is ByRef those counts carry into later
' calls.
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon

Partial Public Class clsCalculate

    ''' <summary>
    ''' adR holds the claim day (jrR.Ymd as yyyymmdd), the ward grades and the output array jyR; itR
    ''' holds admission and discharge dates and times plus the day counters. ibwonAdd True skips the
    ''' fixed Chojae 9/A items and is required for the early-admission suffix.
    ''' </summary>
    Private Sub ibwonCode20070401H(ByRef adR As calculateDateRecord, ByRef itR As ittRecord, Optional ByRef ibwonAdd As Boolean = False, Optional ByRef lDrg As String = "", Optional ByRef wDrg As String = "")
        Dim mCode As String, mKiyshu As Double
        Dim mSdate As Date, mEdate As Date
        Dim jyR As jyRecord
        Dim fibwon120day As Boolean, fIcu As Boolean
        ' strHugyu is the three-digit suffix. Its first digit marks evening discharge (2), early
        ' admission (1) or a stay-length tier (6 to 9), its middle digit is carried along
        ' unchanged, and its last digit is 4 for the child or Kwamok case. "000" means no suffix.
        Dim i As Integer, strHugyu As String = ""
        Dim mGrade As String
        '2018.12.01 희귀난치성
        Dim strHugyunchi As String = ""

        ' A non-blank It12 makes every item added in this call carry "05" in that argument.
        If Trim(itR.It12) <> "" Then
            strHugyunchi = "05"
        End If

        ' And binds tighter than Or here. Only two kinds of record are billed: Jaboyn below "1"
        ' with Chojae not 8, or Chojae 9 with Jaboyn or Jr2 at "1" or above. Any other record
        ' leaves adR.jyR unchanged.
        If ((Trim(itR.Jaboyn) < "1" And Trim(adR.jrR.Chojae) <> "8") Or ((Trim(itR.Jaboyn) >= "1" Or Trim(adR.jrR.Jr2) >= "1") And Trim(adR.jrR.Chojae) = "9")) Then
            ' Gongdong is normalised before any branch runs, so every path below sees only "1" or
            ' "0".
            If Trim(adR.jrR.Gongdong) <> "1" Then adR.jrR.Gongdong = "0"
            If Trim(adR.jrR.Chojae) = "9" And ibwonAdd = False Then
                fIcu = False
                ' Dates are fixed-width yyyymmdd strings, so string comparison orders them by
                ' date.
                If Trim(adR.jrR.Ymd) >= "20140801" Then
                    ' From 2014-08-01 the code depends on site and kSetup4 and goes out with fIcu
                    ' True and a zero amount. Earlier days use ZZZ99190 priced from KiYs(190).
                    If UCase(WSREC.Local) = "M" Then
                        If UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
                            mCode = "11800"
                        Else
                            mCode = "11700"
                        End If
                    Else
                        mCode = "11900"
                    End If
                    mKiyshu = 0
                    fIcu = True
                Else
                    mCode = "ZZZ99190" : mKiyshu = adR.kbysR.KiYs(190)
                End If

                ' This branch passes adR.jrR.Jinchal, while every later call passes itR.Jinchal.
                If AddHanbangClaimItem(mCode, adR.jrR, jyR, fIcu, mKiyshu, "000", 0, 0, strHugyunchi, itR.dpCode, False, "0", "", adR.jrR.Jinchal, False, 0, False, False, Nothing, "", "", "", "", "") Then
                    ' Grows adR.jyR by one slot and stores the filled jyR. adR.jyR must already be
                    ' dimensioned, because UBound is read before ReDim. Nothing is stored when the
                    ' call returns False.
                    i = UBound(adR.jyR) + 1 : ReDim Preserve adR.jyR(i) : adR.jyR(i) = jyR
                End If

                ' Chojae 9 never reaches the daily room-charge logic below.
                Exit Sub
            End If

            If Trim(adR.jrR.Chojae) = "A" And ibwonAdd = False Then
                ' With kSetup4 Y from 2008-01-01 the code comes from LDRGGradeAdded on base 18500
                ' with no amount. Otherwise ZZZ99191 is priced from KiYs(191) and flagged True.
                If Trim(adR.jrR.Ymd) >= "20080101" And UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
                    mCode = LDRGGradeAdded(adR.hinfoR, "18500", adR.jrR.Ymd, "", False, "")
                    If AddHanbangClaimItem(mCode, adR.jrR, jyR, False, 0, "000", 0, 0, strHugyunchi, itR.dpCode, False, "0", "", itR.Jinchal, False, 0, False, False, Nothing, "", "", "", "", "") Then
                        i = UBound(adR.jyR) + 1 : ReDim Preserve adR.jyR(i) : adR.jyR(i) = jyR
                    End If
                    Exit Sub
                Else
                    mCode = "ZZZ99191" : mKiyshu = adR.kbysR.KiYs(191)
                    If AddHanbangClaimItem(mCode, adR.jrR, jyR, True, mKiyshu, "000", 0, 0, strHugyunchi, itR.dpCode, False, "0", "", itR.Jinchal, False, 0, False, False, Nothing, "", "", "", "", "") Then
                        i = UBound(adR.jyR) + 1 : ReDim Preserve adR.jyR(i) : adR.jyR(i) = jyR
                    End If
                    Exit Sub
                End If
            End If

            fibwon120day = False

            ' A same-day stay with Gubun 2 is billed only when it lasts at least six whole hours.
            ' Admitted 0900 and discharged 1530 is 390 minutes, 390 \ 60 = 6, so the flag is set.
            ' Discharged 1459 is 359 \ 60 = 5, which jumps to ExitHere with no item.
            If Trim(itR.Ibymd) = Trim(itR.Teymd) And Trim(itR.Gubun) = "2" Then
                ' Both times must be four numeric characters (hhmm). Anything else ends the method
                ' without billing.
                If IsNumeric(itR.Ibtime) And IsNumeric(itR.Tetime) And Len((itR.Ibtime)) = 4 And Len((itR.Tetime)) = 4 Then
                    ' Seconds "01" are appended to form yyyymmddhhmmss, and the mask shapes it
                    ' into a date-time string that is converted to Date.
                    mSdate = Format(myVal(itR.Ibymd & itR.Ibtime & "01"), "0000-00-00 00:00:00") : mEdate = Format(myVal(itR.Teymd & itR.Tetime & "01"), "0000-00-00 00:00:00")
                    If DateDiff("n", mSdate, mEdate) \ 60 >= 6 Then
                        fibwon120day = True
                    Else
                        GoTo ExitHere
                    End If
                Else
                    GoTo ExitHere
                End If
            End If

            ' This reads as: discharged on the claim day with a non-blank time before 1800, or
            ' with any non-blank time when the claim day is before 1999-11-15. Such days are not
            ' billed unless the six-hour rule above already qualified the stay.
            If (Trim(itR.Teymd) = adR.jrR.Ymd And (Trim(itR.Tetime) <> "" And Trim(itR.Tetime) < "1800" Or Trim(itR.Tetime) <> "" And Trim(adR.jrR.Ymd) < "19991115")) And Trim(itR.Gubun) = "2" And fibwon120day = False Then
                Exit Sub
            End If

            mCode = ""
            strHugyu = "000"

            ' Chooses the five-character base code. Chojae values other than 1 to 4 and 7 end the
            ' method here with no item.
            Select Case Trim(adR.jrR.Chojae)
                Case "1", "2", "7"
                    If UCase(WSREC.Local) = "M" Then
                        If Trim(adR.jrR.Ymd) >= "20040801" And UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
                            If Trim(adR.jrR.Ymd) >= "20080101" Then
                                mCode = LDRGGradeAdded(adR.hinfoR, "15500", adR.jrR.Ymd, "", False, "")
                            Else
                                ' Val of nurseGrade is stored as text. Grades 6 and up fall back
                                ' to 0, so "3" gives 15503 and "8" gives 15500.
                                mGrade = Val(adR.hinfoR.nurseGrade)
                                If Val(mGrade) >= 6 Then mGrade = 0
                                mCode = "1550" & mGrade
                            End If
                            ' Chojae 7 is forced to 15300 in this branch whatever the grade.
                            If Trim(adR.jrR.Chojae) = "7" Then
                                mCode = "15300"
                            End If
                        Else
                            mGrade = Val(adR.hinfoR.nurseGrade)
                            ' Grade 7 survives here. From 2008-02-01 it is coded by regionCheck1;
                            ' before that it gives "1530" & 7 = 15307.
                            If Val(mGrade) = 6 Or Val(mGrade) > 7 Then mGrade = 0
                            If Trim(adR.jrR.Ymd) >= "20080201" And Val(mGrade) = 7 Then
                                Select Case Trim(adR.hinfoR.regionCheck1)
                                    Case "1"
                                        mCode = "15300"
                                    Case "2"
                                        mCode = "15307"
                                    Case Else
                                        mCode = "15317"
                                End Select
                            Else
                                mCode = "1530" & mGrade
                            End If
                            If Trim(adR.jrR.Chojae) = "7" Then
                                mCode = "15300"
                            End If
                        End If
                    Else
                        ' Outside "M", grades 6 and up become 0, and Chojae 7 always uses 15400.
                        mGrade = Val(adR.hinfoR.nurseGrade)
                        If Val(mGrade) >= 6 Then mGrade = 0
                        mCode = "1540" & mGrade
                        If Trim(adR.jrR.Chojae) = "7" Then
                            mCode = "15400"
                        End If
                    End If
                Case "3", "4"
                    If UCase(WSREC.Local) = "M" Then
                        If Trim(adR.jrR.Ymd) >= "20080101" And UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
                            If Trim(adR.jrR.Ymd) >= "20080701" Then
                                ' ICU grades 1 to 9, except 7, become the fourth digit, so
                                ' icuGrade "2" gives 19520 here and 19320 in the other branch. Any
                                ' other grade gives 19500.
                                mGrade = adR.hinfoR.icuGrade
                                If Val(mGrade) < 1 Or Val(mGrade) > 9 Or Val(mGrade) = 7 Then mGrade = 0
                                mCode = "195" & mGrade & "0"
                            Else
                                mCode = "19500"
                            End If
                        Else
                            If Trim(adR.jrR.Ymd) >= "20080701" Then
                                mGrade = adR.hinfoR.icuGrade
                                If Val(mGrade) < 1 Or Val(mGrade) > 9 Or Val(mGrade) = 7 Then mGrade = 0
                                mCode = "193" & mGrade & "0"
                            Else
                                mCode = "19300"
                            End If
                        End If
                    Else
                        ' Outside "M", Chojae 3 and 4 share base 15500 with no grade digit.
                        mCode = "15500"
                    End If
                Case Else
                    Exit Sub
            End Select


            ' Chojae 7 adds one day and bills with no suffix, passing KiYs(63)/100 in the seventh
            ' argument. It skips the evening and early-admission checks.
            If Trim(adR.jrR.Chojae) = "7" Then
                itR.Ibwonilsu = itR.Ibwonilsu + 1
                If AddHanbangClaimItem(mCode, adR.jrR, jyR, False, 0, "000", adR.kbysR.KiYs(63) / 100, 0, strHugyunchi, itR.dpCode, False, "0", "", itR.Jinchal, False, 0, False, False, Nothing, "", "", "", "", "") Then
                    i = UBound(adR.jyR) + 1 : ReDim Preserve adR.jyR(i) : adR.jyR(i) = jyR
                End If
            Else
                ' Evening discharge requires a claim day after 1999-11-14 that is the discharge
                ' day, and a discharge time of 1800 or later. A blank Tetime sorts below "1800",
                ' so it fails this test.
                If adR.jrR.Ymd > "19991114" And Trim(itR.Teymd) = adR.jrR.Ymd And Trim(itR.Tetime) >= "1800" And fibwon120day = False Then
                    itR.Ibwonilsu = itR.Ibwonilsu + 1
                    Select Case Trim(adR.jrR.Chojae)
                        Case "1", "2"
                            ' Age 1 to 4 (Nai above 0 and below 5), or Kwamok or tKwamok of 01, 02
                            ' or 03, sets the last suffix digit to 4. Only Chojae 1 and 2 get it.
                            If adR.swR.Nai > 0 And adR.swR.Nai < 5 Or (Trim(adR.Kwamok) = "01" Or Trim(adR.Kwamok) = "02" Or Trim(adR.Kwamok) = "03") Or (Trim(adR.tKwamok) = "01" Or Trim(adR.tKwamok) = "02" Or Trim(adR.tKwamok) = "03") Then
                                strHugyu = Left(strHugyu, 2) & "4"
                            End If
                    End Select
                    ' The suffix becomes "200" or "204", always nonzero, so base 15503 turns into
                    ' 15503200 or 15503204.
                    strHugyu = "2" & Mid(strHugyu, 2, 2)
                    If myVal(strHugyu) > 0 Then
                        mCode = Left(mCode, 5) & Left(strHugyu, 3)
                    End If
                    If AddHanbangClaimItem(mCode, adR.jrR, jyR, False, 0, "000", 0, 0, strHugyunchi, itR.dpCode, False, "0", "", itR.Jinchal, False, 0, False, False, Nothing, "", "", "", "", "") Then
                        i = UBound(adR.jyR) + 1 : ReDim Preserve adR.jyR(i) : adR.jyR(i) = jyR
                    End If
                Else
                    ' Early admission requires admission on the claim day before 0601, after
                    ' 1999-05-07, with ibwonAdd True. Unlike the other daily branches, this one
                    ' does not raise Ibwonilsu.
                    If Trim(itR.Ibymd) = adR.jrR.Ymd And Trim(itR.Ibtime) <> "" And Trim(itR.Ibtime) < "0601" And Trim(itR.Ibymd) > "19990507" And ibwonAdd = True And fibwon120day = False Then
                        Select Case Trim(adR.jrR.Chojae)
                            Case "1", "2"
                                If adR.swR.Nai > 0 And adR.swR.Nai < 5 Or (Trim(adR.Kwamok) = "01" Or Trim(adR.Kwamok) = "02" Or Trim(adR.Kwamok) = "03") Or (Trim(adR.tKwamok) = "01" Or Trim(adR.tKwamok) = "02" Or Trim(adR.tKwamok) = "03") Then
                                    strHugyu = Left(strHugyu, 2) & "4"
                                End If
                        End Select
                        ' The suffix becomes "100" or "104", so 15503 turns into 15503100 or
                        ' 15503104.
                        strHugyu = "1" & Mid(strHugyu, 2, 2)
                        If myVal(strHugyu) > 0 Then
                            mCode = Left(mCode, 5) & Left(strHugyu, 3)
                        End If
                        If AddHanbangClaimItem(mCode, adR.jrR, jyR, False, 0, "000", 0, 0, strHugyunchi, itR.dpCode, False, "0", "", itR.Jinchal, False, 0, False, False, Nothing, "", "", "", "", "") Then
                            i = UBound(adR.jyR) + 1 : ReDim Preserve adR.jyR(i) : adR.jyR(i) = jyR
                        End If
                    Else
                        Select Case Trim(adR.jrR.Chojae)
                            Case "1", "2"
                                ' The counter rises before tiering, so the tier reflects a count
                                ' that includes this day.
                                itR.Ibwonilsu = itR.Ibwonilsu + 1
                                If adR.swR.Nai > 0 And adR.swR.Nai < 5 Or (Trim(adR.Kwamok) = "01" Or Trim(adR.Kwamok) = "02" Or Trim(adR.Kwamok) = "03") Or (Trim(adR.tKwamok) = "01" Or Trim(adR.tKwamok) = "02" Or Trim(adR.tKwamok) = "03") Then
                                    strHugyu = Left(strHugyu, 2) & "4"
                                End If
                                ' Yuhyung is compared as text, so "01" to "05" use the 181–360 /
                                ' over-360 tiers once the date and kSetup4 allow. For example, the
                                ' 200th counted day with the child flag gives suffix "604".
                                If Trim(adR.jrR.Ymd) >= "20040801" And UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" And Trim(adR.jrR.Yuhyung) <= "05" Then
                                    Select Case itR.Ibwonilsu
                                        Case 181 To 360 : strHugyu = "6" & Mid(strHugyu, 2, 2)
                                        Case Is > 360 : strHugyu = "7" & Mid(strHugyu, 2, 2)
                                    End Select
                                Else
                                    ' Without those conditions, Yuhyung 01, 05 or 09, and 04
                                    ' without Gongsang 1, 8 or 9, use short tiers: days 16 to 30
                                    ' give 8 and days over 30 give 9.
                                    If (Trim(adR.jrR.Yuhyung) = "01" Or Trim(adR.jrR.Yuhyung) = "05" Or Trim(adR.jrR.Yuhyung) = "09" Or (Trim(adR.jrR.Yuhyung) = "04" And Not (Trim(adR.jrR.Gongsang) = "1" Or Trim(adR.jrR.Gongsang) = "8" Or Trim(adR.jrR.Gongsang) = "9"))) Then
                                        Select Case itR.Ibwonilsu
                                            Case 16 To 30 : strHugyu = "8" & Mid(strHugyu, 2, 2)
                                            Case Is > 30 : strHugyu = "9" & Mid(strHugyu, 2, 2)
                                        End Select
                                    Else
                                        ' Yuhyung 07 keeps the 6/7 tiers under kSetup4 from
                                        ' 2004-08-01. Otherwise it tiers at 51 to 150 (8) and over
                                        ' 150 (9).
                                        If Trim(adR.jrR.Yuhyung) = "07" Then
                                            If Trim(adR.jrR.Ymd) >= "20040801" And UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
                                                Select Case itR.Ibwonilsu
                                                    Case 181 To 360 : strHugyu = "6" & Mid(strHugyu, 2, 2)
                                                    Case Is > 360 : strHugyu = "7" & Mid(strHugyu, 2, 2)
                                                End Select
                                            Else
                                                Select Case itR.Ibwonilsu
                                                    Case 51 To 150 : strHugyu = "8" & Mid(strHugyu, 2, 2)
                                                    Case Is > 150 : strHugyu = "9" & Mid(strHugyu, 2, 2)
                                                End Select
                                            End If
                                        Else
                                            ' Yuhyung 08, or 04 with Gongsang 1, 8 or 9, follows
                                            ' the same rules as 07.
                                            If Trim(adR.jrR.Yuhyung) = "08" Or (Trim(adR.jrR.Yuhyung) = "04" And (Trim(adR.jrR.Gongsang) = "1" Or Trim(adR.jrR.Gongsang) = "8" Or Trim(adR.jrR.Gongsang) = "9")) Then
                                                If Trim(adR.jrR.Ymd) >= "20040801" And UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
                                                    Select Case itR.Ibwonilsu
                                                        Case 181 To 360 : strHugyu = "6" & Mid(strHugyu, 2, 2)
                                                        Case Is > 360 : strHugyu = "7" & Mid(strHugyu, 2, 2)
                                                    End Select
                                                Else
                                                    Select Case itR.Ibwonilsu
                                                        Case 51 To 150 : strHugyu = "8" & Mid(strHugyu, 2, 2)
                                                        Case Is > 150 : strHugyu = "9" & Mid(strHugyu, 2, 2)
                                                    End Select
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            ' ICU days raise both Ibwonilsu and Icuilsu, but the tiers read only
                            ' Icuilsu. This branch has no kSetup4 tiers and no child flag.
                            Case "3", "4"
                                itR.Ibwonilsu = itR.Ibwonilsu + 1
                                itR.Icuilsu = itR.Icuilsu + 1

                                If Trim(adR.jrR.Yuhyung) = "01" Or Trim(adR.jrR.Yuhyung) = "05" Or Trim(adR.jrR.Yuhyung) = "09" Or (Trim(adR.jrR.Yuhyung) = "04" And Not (Trim(adR.jrR.Gongsang) = "1" Or Trim(adR.jrR.Gongsang) = "8" Or Trim(adR.jrR.Gongsang) = "9")) Then
                                    Select Case itR.Icuilsu
                                        Case 16 To 30 : strHugyu = "8" & Mid(strHugyu, 2, 2)
                                        Case Is > 30 : strHugyu = "9" & Mid(strHugyu, 2, 2)
                                    End Select
                                Else
                                    If Trim(adR.jrR.Yuhyung) = "07" Then
                                        Select Case itR.Icuilsu
                                            Case 51 To 150 : strHugyu = "8" & Mid(strHugyu, 2, 2)
                                            Case Is > 150 : strHugyu = "9" & Mid(strHugyu, 2, 2)
                                        End Select
                                    Else
                                        If Trim(adR.jrR.Yuhyung) = "08" Or (Trim(adR.jrR.Yuhyung) = "04" And (Trim(adR.jrR.Gongsang) = "1" Or Trim(adR.jrR.Gongsang) = "8" Or Trim(adR.jrR.Gongsang) = "9")) Then
                                            Select Case itR.Icuilsu
                                                Case 51 To 150 : strHugyu = "8" & Mid(strHugyu, 2, 2)
                                                Case Is > 150 : strHugyu = "9" & Mid(strHugyu, 2, 2)
                                            End Select
                                        End If
                                    End If
                                End If
                            Case "5", "6"
                                itR.Ibwonilsu = itR.Ibwonilsu + 1
                                itR.Isoilsu = itR.Isoilsu + 1

                                If Trim(adR.jrR.Yuhyung) = "01" Or Trim(adR.jrR.Yuhyung) = "05" Or Trim(adR.jrR.Yuhyung) = "09" Or (Trim(adR.jrR.Yuhyung) = "04" And Not (Trim(adR.jrR.Gongsang) = "1" Or Trim(adR.jrR.Gongsang) = "8" Or Trim(adR.jrR.Gongsang) = "9")) Then
                                    Select Case itR.Isoilsu
                                        Case 16 To 30 : strHugyu = "8" & Mid(strHugyu, 2, 2)
                                        Case Is > 30 : strHugyu = "9" & Mid(strHugyu, 2, 2)
                                    End Select
                                Else
                                    If Trim(adR.jrR.Yuhyung) = "07" Then
                                        Select Case itR.Isoilsu
                                            Case 51 To 150 : strHugyu = "8" & Mid(strHugyu, 2, 2)
                                            Case Is > 150 : strHugyu = "9" & Mid(strHugyu, 2, 2)
                                        End Select
                                    Else
                                        If Trim(adR.jrR.Yuhyung) = "08" Or (Trim(adR.jrR.Yuhyung) = "04" And (Trim(adR.jrR.Gongsang) = "1" Or Trim(adR.jrR.Gongsang) = "8" Or Trim(adR.jrR.Gongsang) = "9")) Then
                                            Select Case itR.Isoilsu
                                                Case 51 To 150 : strHugyu = "8" & Mid(strHugyu, 2, 2)
                                                Case Is > 150 : strHugyu = "9" & Mid(strHugyu, 2, 2)
                                            End Select
                                        End If
                                    End If
                                End If
                        End Select
                        ' A suffix still "000" leaves the base code unchanged. Any other suffix
                        ' replaces everything after the fifth character: day 20 under the short
                        ' tiers gives "800", so 15503 turns into 15503800.
                        If myVal(strHugyu) > 0 Then
                            mCode = Left(mCode, 5) & Left(strHugyu, 3)
                        End If
                        If AddHanbangClaimItem(mCode, adR.jrR, jyR, False, 0, "000", 0, 0, strHugyunchi, itR.dpCode, False, "0", "", itR.Jinchal, False, 0, False, False, Nothing, "", "", "", "", "") Then
                            i = UBound(adR.jyR) + 1 : ReDim Preserve adR.jyR(i) : adR.jyR(i) = jyR
                        End If
                    End If
                End If
            End If
        End If
' Reached from the same-day checks when the stay is too short or the times are invalid. It ends
' the method with no item added.
ExitHere:

    End Sub

End Class
