' Works out the room-and-board fee item for one claim day and appends it to the day's item list.
' The code takes one of several paths: an LDRG path when lDrg is "Y", two wDrg paths split by
' claim date, separate codes for Chojae "9" and "A", and a general path that picks a base code by
' Chojae. On most paths a three-character suffix is then added to the code. That suffix comes from
' the admission and discharge dates and times, or from day counters kept on itR. The counters grow
' on every call that counts a day, so a later call can fall into a higher stay-length tier. Each
' path reaches at most one ysAdd call. When that call reports success, the record it filled is
' appended to adR.jyR.
Option Strict Off
Option Explicit On

Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon
Imports agra = Microsoft.VisualBasic.Strings
Imports ado = MySql.Data.MySqlClient
Imports cpm = pelnodexModCommon.modCommon
Imports cvs = pelnodexVarSetup.VarSetupModule
Imports fs = System.IO.File
Imports cpmod = pelnodexModels.modules
Imports sw = System.IO.StreamWriter
Imports cpr = pelnodexRefInterface.clsCommonReference
Imports ERR = Microsoft.VisualBasic.ErrObject
Partial Public Class clsCalculate
    ''' <summary>
    ''' adR and itR are ByRef because the routine writes back into them: the counters on itR,
    ''' adR.jyR, and adR.jrR.Gongdong. ibwonAdd allows the early-admission surcharge case, and the
    ''' Chojae "9" and "A" codes are only used when it is False. lDrg and wDrg are compared
    ''' case-insensitively against "Y" to choose the LDRG or wDrg path.
    ''' </summary>
    Private Sub ibwonCode20070401(ByRef adR As calculateDateRecord, ByRef itR As ittRecord, Optional ByRef ibwonAdd As Boolean = False, Optional ByRef lDrg As String = "", Optional ByRef wDrg As String = "")
        Dim sCode As String
        Dim sWonhap As Double
        Dim sMinute As Long
        Dim stime1 As Date, stime2 As Date
        Dim aOk As Boolean, bOk As Boolean
        Dim jyIx As Integer
        Dim sGrade As String

        ' A single fresh record is handed to whichever ysAdd call runs. It is stored in adR.jyR
        ' only when that call returns True.
        Dim jyR As jyRecord = New jyRecord
        Dim sNai As String = ""
        Dim isAdded As Boolean
        Dim ityuhCode As String = ""
        ' When It12 holds any non-blank value, "05" is passed as the ityuhCode argument of every
        ' ysAdd call below; otherwise an empty string is passed.
        If Trim(itR.It12) <> "" Then ityuhCode = "05"
        ' These are string comparisons, so a blank or "0" Jaboyn counts as below "1". If neither
        ' half of the condition holds, the routine does nothing: it changes no counters and adds
        ' no item.
        If (Trim(itR.Jaboyn) < "1" And Trim(adR.jrR.Chojae) <> "8") Or ((Trim(itR.Jaboyn) >= "1" Or Trim(adR.jrR.Jr2) >= "1") And Trim(adR.jrR.Chojae) = "9") Then
            ' Any Gongdong value other than "1" is reset to "0". Because adR is ByRef, the caller
            ' sees this change.
            If Trim(adR.jrR.Gongdong) <> "1" Then adR.jrR.Gongdong = "0"
            ' The LDRG path needs both the lDrg flag and a non-blank adrgCode, because the base
            ' code is taken from adrgCode.
            If UCase(lDrg) = "Y" And Trim(adR.adrgCode) <> "" Then
                ' A discharge on the claim day before 18:00 is counted as a stay day but produces
                ' no item. Chojae "7" is left out of this early exit. Note that Teymd is compared
                ' with the untrimmed Ymd here.
                If Trim(itR.Teymd) = adR.jrR.Ymd And (Trim(itR.Tetime) <> "" And Trim(itR.Tetime) < "1800") And Trim(itR.Gubun) = "2" And Trim(adR.jrR.Chojae) <> "7" Then
                    itR.Ibwonilsu = itR.Ibwonilsu + 1
                    Exit Sub
                End If

                sCode = ""
                ' sNai is a three-character suffix. Each case replaces its first character and
                ' keeps characters 2–3 through Mid(sNai, 2, 2). When myVal(sNai) is above zero,
                ' the code becomes its first five characters plus the suffix. With "000" no suffix
                ' is added.
                sNai = "000" '퇴원외래 내과진찰료
                ' This is a discharge on the claim day at or after 18:00. Chojae "7" falls through
                ' without any counting or item.
                If Trim(itR.Gubun) = "2" And Trim(itR.Teymd) = Trim(adR.jrR.Ymd) And Trim(itR.Tetime) >= "1800" Then
                    If Trim(adR.jrR.Chojae) <> "7" Then
                        itR.Ibwonilsu = itR.Ibwonilsu + 1
                        sCode = adR.adrgCode
                        ' Here sNai becomes "200". For example, an adrgCode starting "AB123"
                        ' yields "AB123200".
                        sNai = "2" + Mid(sNai, 2, 2)
                        If myVal(sNai) > 0 Then sCode = Left(sCode, 5) + Left(sNai, 3)
                        ' Dates are fixed-width yyyymmdd strings, so a string comparison orders
                        ' them correctly. The only difference between the two calls is the
                        ' sixteenth argument: before 2008 it is KiYs(71) instead of 0.
                        If Trim(adR.jrR.Ymd) >= "20080101" Then
                            isAdded = ysAdd(sCode, adR.jrR, jyR, False, 0, "000", 0, 0, ityuhCode, itR.dpCode, False, "0", "", itR.Jinchal, True, 0, False, False, Nothing, 0, False, "", "", "", "", "", "", "")
                            If isAdded = True Then
                                ' This append pattern repeats throughout the routine. The new
                                ' index is one past the current UBound, and ReDim Preserve grows
                                ' the array while keeping existing items. This assumes adR.jyR is
                                ' already allocated. NotLDRG is set to "1" before storing, and
                                ' this happens only on the LDRG path.
                                jyIx = UBound(adR.jyR) + 1
                                ReDim Preserve adR.jyR(jyIx)
                                jyR.NotLDRG = "1"
                                adR.jyR(jyIx) = jyR
                                Exit Sub
                            End If
                        Else
                            isAdded = ysAdd(sCode, adR.jrR, jyR, False, 0, "000", 0, 0, ityuhCode, itR.dpCode, False, "0", "", itR.Jinchal, True, adR.kbysR.KiYs(71), False, False, Nothing, 0, False, "", "", "", "", "", "", "")
                            If isAdded = True Then
                                jyIx = UBound(adR.jyR) + 1
                                ReDim Preserve adR.jyR(jyIx)
                                jyR.NotLDRG = "1"
                                adR.jyR(jyIx) = jyR
                                Exit Sub
                            End If
                        End If
                    End If
                ElseIf Trim(itR.Ibymd) = Trim(adR.jrR.Ymd) And (Trim(itR.Ibtime) <> "" And Trim(itR.Ibtime) < "0601") And ibwonAdd = True Then
                    sCode = adR.adrgCode
                    ' sNai becomes "100", so the code keeps its first five characters and gets
                    ' "100" appended.
                    sNai = "1" + Mid(sNai, 2, 2)
                    If myVal(sNai) > 0 Then sCode = Left(sCode, 5) + Left(sNai, 3)
                    If Trim(adR.jrR.Ymd) >= "20080101" Then
                        isAdded = ysAdd(sCode, adR.jrR, jyR, False, 0, "000", 0, 0, ityuhCode, itR.dpCode, False, "0", "", itR.Jinchal, True, 0, False, False, Nothing, 0, False, "", "", "", "", "", "", "")
                        If isAdded = True Then
                            jyIx = UBound(adR.jyR) + 1
                            ReDim Preserve adR.jyR(jyIx)
                            jyR.NotLDRG = "1"
                            adR.jyR(jyIx) = jyR
                            Exit Sub
                        End If
                    Else
                        isAdded = ysAdd(sCode, adR.jrR, jyR, False, 0, "000", 0, 0, ityuhCode, itR.dpCode, False, "0", "", itR.Jinchal, True, adR.kbysR.KiYs(71), False, False, Nothing, 0, False, "", "", "", "", "", "", "")
                        If isAdded = True Then
                            jyIx = UBound(adR.jyR) + 1
                            ReDim Preserve adR.jyR(jyIx)
                            jyR.NotLDRG = "1"
                            adR.jyR(jyIx) = jyR
                            Exit Sub
                        End If
                    End If
                Else
                    ' An ordinary LDRG day counts one more stay day before tiering. The tier
                    ' therefore reflects the count including today.
                    itR.Ibwonilsu = itR.Ibwonilsu + 1
                    sCode = adR.adrgCode
                    If Trim(adR.jrR.Ymd) >= "20080101" And Trim(adR.jrR.Chojae) <> "7" Then
                        ' From 2008, and not for Chojae "7", day 181–360 gives "600" and day 361
                        ' onward gives "700". For example, day 200 makes the code its first five
                        ' characters plus "600". Earlier days keep "000" and get no suffix.
                        If itR.Ibwonilsu > 180 And itR.Ibwonilsu < 361 Then
                            sNai = "6" + Mid(sNai, 2, 2)
                        ElseIf itR.Ibwonilsu > 360 Then
                            sNai = "7" + Mid(sNai, 2, 2)
                        End If
                    End If
                    If myVal(sNai) > 0 Then sCode = Left(sCode, 5) + Left(sNai, 3)
                    ' This call always passes 0 as the sixteenth argument, whatever the claim
                    ' date.
                    isAdded = ysAdd(sCode, adR.jrR, jyR, False, 0, "000", 0, 0, ityuhCode, itR.dpCode, False, "0", "", itR.Jinchal, True, 0, False, False, Nothing, 0, False, "", "", "", "", "", "", "")
                    If isAdded = True Then
                        jyIx = UBound(adR.jyR) + 1
                        ReDim Preserve adR.jyR(jyIx)
                        jyR.NotLDRG = "1"
                        adR.jyR(jyIx) = jyR
                        Exit Sub
                    End If
                End If
            Else
                ' This wDrg window covers claim dates from 20091228 up to but not including
                ' 20110901. Later dates use the branch at the next Else.
                If UCase(wDrg) = "Y" And Trim(adR.jrR.Ymd) >= "20091228" And Trim(adR.jrR.Ymd) < "20110901" Then
                    If UCase(WSREC.Local) = "M" Then
                        sCode = "AP300"
                    Else
                        sCode = "AP400"
                    End If

                    ' The grade replaces characters 4–5: grade 1 turns "AP300" into "AP310", and
                    ' grade 2 turns it into "AP320". Any other value leaves the code as it is.
                    Dim wdrgGrade As Double = myVal(adR.hinfoR.wdrgGrade)
                    If wdrgGrade = 1 Then
                        sCode = Left(sCode, 3) + "10"  '당일로그
                    ElseIf wdrgGrade = 2 Then
                        sCode = Left(sCode, 3) + "20"  '익일로그
                    End If
                    ' This replaces only the fifth character. For example, "AP310" becomes
                    ' "AP311".
                    If Trim(adR.hinfoR.wdrgCheck1) = "1" Then
                        sCode = Left(sCode, 4) + "1" '행정수가적용
                    End If
                    ' Chojae "7" overwrites characters 4–5 with "09". This discards any grade or
                    ' check digit set just above.
                    If Trim(adR.jrR.Chojae) = "7" Then
                        sCode = Left(sCode, 3) + "09" '외래당일
                    End If

                    sNai = "000"
                    ' The late-discharge suffix "200" is set first. The early-admission test after
                    ' it overwrites the first character, so when both hold, "100" wins.
                    If Trim(itR.Gubun) = "2" And Trim(itR.Teymd) = adR.jrR.Ymd And Trim(itR.Tetime) >= "1800" And Trim(adR.jrR.Chojae) <> "7" Then
                        sNai = "2" + Mid(sNai, 2, 2)

                    End If

                    If Trim(itR.Ibymd) = adR.jrR.Ymd And (Trim(itR.Ibtime) <> "" And Trim(itR.Ibtime) < "0601") And ibwonAdd = True And Trim(adR.jrR.Chojae) <> "7" Then
                        sNai = "1" + Mid(sNai, 2, 2)
                    End If

                    aOk = False
                    ' Admission and discharge on the same day are measured in hours. This requires
                    ' numeric four-digit times; otherwise the step is skipped and aOk stays False.
                    If Trim(itR.Ibymd) = Trim(itR.Teymd) And Trim(itR.Gubun) = "2" And IsNumeric(itR.Ibtime) And IsNumeric(itR.Tetime) And Len(itR.Ibtime) = 4 And Len(itR.Tetime) = 4 Then
                        ' The date, the time and "01" seconds form a 14-digit number that the
                        ' format mask turns into a date-time string for CDate. For example,
                        ' "20100305" and "0930" give "2010-03-05 09:30:01".
                        stime1 = CDate(Format(myVal(itR.Ibymd & itR.Ibtime & "01"), "0000-00-00 00:00:00"))
                        stime2 = CDate(Format(myVal(itR.Teymd & itR.Tetime & "01"), "0000-00-00 00:00:00"))
                        sMinute = DateDiff("n", stime1, stime2)  ' # of minutes
                        ' Integer division drops any partial hour. For example, 09:30 to 16:00 is
                        ' 390 minutes, which is 6 hours.
                        sMinute = sMinute \ 60  ' # of hours
                        ' A same-day stay under 6 hours exits with no count and no item. From 6 up
                        ' to 11 hours the first suffix character becomes "3". At 12 hours or more
                        ' the earlier suffix is kept.
                        If sMinute < 6 Then Exit Sub
                        If sMinute >= 6 And sMinute < 12 Then
                            sNai = "3" + Mid(sNai, 2, 2)
                        End If
                        aOk = True
                    End If
                    ' The empty Then branch means that a claim-day discharge before 18:00, on a
                    ' stay that did not pass the same-day hour check, gets neither a count nor an
                    ' item.
                    If Trim(itR.Teymd) = Trim(adR.jrR.Ymd) And (Trim(itR.Tetime) <> "" And Trim(itR.Tetime) < "1800") And Trim(itR.Gubun) = "2" And aOk = False Then
                    Else
                        itR.Ibwonilsu = itR.Ibwonilsu + 1
                        If myVal(sNai) > 0 Then sCode = Left(sCode, 5) + Left(sNai, 3)
                        ' The wDrg calls pass True as the twenty-first argument, where the LDRG
                        ' and general paths pass False. NotLDRG is not set on this path.
                        isAdded = ysAdd(sCode, adR.jrR, jyR, False, 0, "000", 0, 0, ityuhCode, itR.dpCode, False, "0", "", itR.Jinchal, True, 0, False, False, Nothing, 0, True, "", "", "", "", "", "", "")
                        If isAdded = True Then
                            jyIx = UBound(adR.jyR) + 1
                            ReDim Preserve adR.jyR(jyIx)
                            adR.jyR(jyIx) = jyR
                            Exit Sub
                        End If
                    End If
                Else
                    ' From 20110901, the wDrg base code is built the same way. Day counting moves
                    ' to the separate wDrgIlsu counter.
                    If UCase(wDrg) = "Y" And Trim(adR.jrR.Ymd) >= "20110901" Then
                        If UCase(WSREC.Local) = "M" Then
                            sCode = "AP300"
                        Else
                            sCode = "AP400"
                        End If
                        Dim wdrgGrade As Double = myVal(adR.hinfoR.wdrgGrade)
                        If wdrgGrade = 1 Then
                            sCode = Left(sCode, 3) + "10"  '당일로그
                        ElseIf wdrgGrade = 2 Then
                            sCode = Left(sCode, 3) + "20"  '익일로그
                        End If
                        If Trim(adR.hinfoR.wdrgCheck1) = "1" Then
                            sCode = Left(sCode, 4) + "1" '행정수가적용
                        End If
                        ' Chojae "7" gets the "09" code and one wDrgIlsu day, then goes straight
                        ' to the shared add below with no suffix logic.
                        Dim chojae As String = UCase(Trim(adR.jrR.Chojae))
                        If chojae = "7" Then
                            sCode = Left(sCode, 3) + "09" '외래당일
                            itR.wDrgIlsu = itR.wDrgIlsu + 1
                        Else
                            sNai = "000"

                            ' This is a late discharge on the claim day that did not start the
                            ' same day. It is billed with "200" and does not add to wDrgIlsu.
                            If Trim(itR.Gubun) = "2" And Trim(itR.Teymd) = Trim(adR.jrR.Ymd) And Trim(itR.Tetime) >= "1800" And
                           (Trim(itR.Ibymd) = Trim(itR.Teymd)) = False Then
                                sNai = "2" + Mid(sNai, 2, 2)
                                If myVal(sNai) > 0 Then sCode = Left(sCode, 5) + Left(sNai, 3)

                                isAdded = ysAdd(sCode, adR.jrR, jyR, False, 0, "000", 0, 0, ityuhCode, itR.dpCode, False, "0", "", itR.Jinchal, True, 0, False, False, Nothing, 0, True, "", "", "", "", "", "", "")
                                If isAdded = True Then
                                    jyIx = UBound(adR.jyR) + 1
                                    ReDim Preserve adR.jyR(jyIx)
                                    adR.jyR(jyIx) = jyR
                                    Exit Sub
                                End If
                                ' The routine returns here whether or not ysAdd accepted the item,
                                ' so the shared add below is never attempted for this case.
                                Exit Sub
                            ElseIf Trim(itR.Ibymd) = adR.jrR.Ymd And (Trim(itR.Ibtime) <> "" And Trim(itR.Ibtime) < "0601") And ibwonAdd = True Then
                                sNai = "1" + Mid(sNai, 2, 2)
                                If myVal(sNai) > 0 Then sCode = Left(sCode, 5) + Left(sNai, 3)
                                isAdded = ysAdd(sCode, adR.jrR, jyR, False, 0, "000", 0, 0, ityuhCode, itR.dpCode, False, "0", "", itR.Jinchal, True, 0, False, False, Nothing, 0, True, "", "", "", "", "", "", "")
                                If isAdded = True Then
                                    jyIx = UBound(adR.jyR) + 1
                                    ReDim Preserve adR.jyR(jyIx)
                                    adR.jyR(jyIx) = jyR
                                    Exit Sub
                                End If
                                Exit Sub
                            Else

                                aOk = False
                                If Trim(itR.Ibymd) = Trim(itR.Teymd) And Trim(itR.Gubun) = "2" And IsNumeric(itR.Ibtime) And IsNumeric(itR.Tetime) And Len(itR.Ibtime) = 4 And Len(itR.Tetime) = 4 Then
                                    stime1 = CDate(Format(myVal(itR.Ibymd & itR.Ibtime & "01"), "0000-00-00 00:00:00"))
                                    stime2 = CDate(Format(myVal(itR.Teymd & itR.Tetime & "01"), "0000-00-00 00:00:00"))
                                    sMinute = DateDiff("n", stime1, stime2)  ' # of minutes
                                    sMinute = sMinute \ 60  ' # of hours
                                    ' The same-day rule matches the earlier wDrg window: under 6
                                    ' hours the routine exits with nothing, 6–11 hours sets the
                                    ' first character to "3", and 12 or more keeps the current
                                    ' suffix.
                                    If sMinute < 6 Then Exit Sub
                                    If sMinute >= 6 And sMinute < 12 Then
                                        sNai = "3" + Mid(sNai, 2, 2)
                                    End If
                                    aOk = True
                                End If

                                ' A claim-day discharge before 18:00, on a stay not measured as
                                ' same-day, ends the routine with no item.
                                If Trim(itR.Teymd) = Trim(adR.jrR.Ymd) And (Trim(itR.Tetime) <> "" And Trim(itR.Tetime) < "1800") And Trim(itR.Gubun) = "2" And aOk = False Then
                                    Exit Sub
                                Else

                                    itR.wDrgIlsu = itR.wDrgIlsu + 1

                                    ' Ordinary days use tiers on the running wDrgIlsu count: days
                                    ' 16–30 become "8xx" and day 31 onward "9xx". For example, day
                                    ' 16 gives "800". This overrides a "3" set by the same-day
                                    ' rule.
                                    If itR.wDrgIlsu > 15 And itR.wDrgIlsu < 31 Then
                                        sNai = "8" + Mid(sNai, 2, 2)
                                    ElseIf itR.wDrgIlsu > 30 Then
                                        sNai = "9" + Mid(sNai, 2, 2)
                                    End If
                                End If
                            End If

                        End If

                        ' This add is shared by Chojae "7" and by ordinary days. It is reached
                        ' only when none of the earlier Exit Sub statements was hit.
                        If myVal(sNai) > 0 Then sCode = Left(sCode, 5) + Left(sNai, 3)

                        isAdded = ysAdd(sCode, adR.jrR, jyR, False, 0, "000", 0, 0, ityuhCode, itR.dpCode, False, "0", "", itR.Jinchal, True, 0, False, False, Nothing, 0, True, "", "", "", "", "", "", "")
                        If isAdded = True Then
                            jyIx = UBound(adR.jyR) + 1
                            ReDim Preserve adR.jyR(jyIx)
                            adR.jyR(jyIx) = jyR
                            Exit Sub
                        End If
                    Else
                        ' Chojae "9" without ibwonAdd skips all day counting and time checks and
                        ' adds a single fixed item.
                        If Trim(adR.jrR.Chojae) = "9" And ibwonAdd = False Then
                            bOk = False
                            ' From 20140801 the code depends on WSREC.Local and the kSetup4 flag
                            ' of the work record. The amount is 0 and True is passed as the fourth
                            ' argument. Before that date, the code is "ZZZ99190", the amount is
                            ' KiYs(190), and False is passed.
                            If Trim(adR.jrR.Ymd) >= "20140801" Then
                                If UCase(WSREC.Local) = "M" Then
                                    If UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
                                        sCode = "AH800"
                                    Else
                                        sCode = "AH700"
                                    End If
                                Else
                                    sCode = "AH900"
                                End If
                                sWonhap = 0
                                bOk = True
                            Else
                                sCode = "ZZZ99190"
                                sWonhap = adR.kbysR.KiYs(190)
                            End If

                            ' This call takes Jinchal from adR.jrR rather than itR. It also passes
                            ' False as the fifteenth argument, where the LDRG and wDrg paths pass
                            ' True.
                            isAdded = ysAdd(sCode, adR.jrR, jyR, bOk, sWonhap, "000", 0, 0, ityuhCode, itR.dpCode, False, "0", "", adR.jrR.Jinchal, False, 0, False, False, Nothing, 0, False, "", "", "", "", "", "", "")
                            If isAdded = True Then
                                jyIx = UBound(adR.jyR) + 1

                                ReDim Preserve adR.jyR(jyIx)
                                adR.jyR(jyIx) = jyR
                                Exit Sub
                            End If
                        Else
                            ' Chojae "A" without ibwonAdd also adds a single item without day
                            ' counting.
                            If Trim(adR.jrR.Chojae) = "A" And ibwonAdd = False Then
                                If Trim(adR.jrR.Ymd) >= "20080101" And UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
                                    ' The code comes from LDRGGradeAdded, which is given the base
                                    ' "AF500", the hospital info record and the claim date.
                                    sCode = LDRGGradeAdded(adR.hinfoR, "AF500", adR.jrR.Ymd, "", False, "")
                                    isAdded = ysAdd(sCode, adR.jrR, jyR, False, 0, "000", 0, 0, ityuhCode, itR.dpCode, False, "0", "", itR.Jinchal, False, 0, False, False, Nothing, 0, False, "", "", "", "", "", "", "")
                                    If isAdded = True Then
                                        jyIx = UBound(adR.jyR) + 1

                                        ReDim Preserve adR.jyR(jyIx)
                                        adR.jyR(jyIx) = jyR
                                        Exit Sub
                                    End If
                                Else
                                    ' Otherwise a fixed code is used, with the amount KiYs(191)
                                    ' and True as the fourth argument.
                                    sCode = "ZZZ99191"
                                    sWonhap = adR.kbysR.KiYs(191)

                                    isAdded = ysAdd(sCode, adR.jrR, jyR, True, sWonhap, "000", 0, 0, ityuhCode, itR.dpCode, False, "0", "", itR.Jinchal, False, 0, False, False, Nothing, 0, False, "", "", "", "", "", "", "")
                                    If isAdded = True Then
                                        jyIx = UBound(adR.jyR) + 1

                                        ReDim Preserve adR.jyR(jyIx)
                                        adR.jyR(jyIx) = jyR
                                        Exit Sub
                                    End If
                                End If
                            Else

                                aOk = False
                                If Trim(itR.Ibymd) = Trim(itR.Teymd) And Trim(itR.Gubun) = "2" Then
                                    ' On this path, a same-day stay with non-numeric or
                                    ' non-four-digit times ends the routine, instead of just
                                    ' skipping the hour check as in the wDrg branches.
                                    If IsNumeric(itR.Ibtime) And IsNumeric(itR.Tetime) And Len(itR.Ibtime) = 4 And Len(itR.Tetime) = 4 Then
                                        stime1 = CDate(Format(myVal(itR.Ibymd & itR.Ibtime & "01"), "0000-00-00 00:00:00"))
                                        stime2 = CDate(Format(myVal(itR.Teymd & itR.Tetime & "01"), "0000-00-00 00:00:00"))
                                        sMinute = DateDiff("n", stime1, stime2)  ' # of minutes
                                        sMinute = sMinute \ 60  ' # of hours
                                        ' Under 6 hours nothing is added. Longer same-day stays
                                        ' set aOk but add no "3" suffix on this path.
                                        If sMinute < 6 Then Exit Sub
                                        aOk = True
                                    Else
                                        Exit Sub
                                    End If
                                End If

                                ' A claim-day discharge gets no item when it is before 18:00, or
                                ' at any recorded time when the claim date is before 19991115. A
                                ' same-day stay that passed the hour check (aOk) is exempt.
                                If Trim(itR.Teymd) = adR.jrR.Ymd And ((Trim(itR.Tetime) <> "" And Trim(itR.Tetime) < "1800") Or (Trim(itR.Tetime) <> "" And Trim(adR.jrR.Ymd) < "19991115")) And Trim(itR.Gubun) = "2" And aOk = False Then
                                Else
                                    sCode = ""
                                    sNai = "000"

                                    ' The base code is chosen by Chojae. Any value outside "1" to
                                    ' "7" exits with nothing added.
                                    Select Case Trim(adR.jrR.Chojae)
                                        Case "1", "2", "7"
                                            If UCase(WSREC.Local) = "M" Then
                                                ' With Local "M", from 20040801 and with kSetup4
                                                ' "Y", the code comes from LDRGGradeAdded from 2008
                                                ' onward, or from the nurse grade before 2008.
                                                If Trim(adR.jrR.Ymd) >= "20040801" And UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
                                                    If Trim(adR.jrR.Ymd) >= "20080101" Then
                                                        sCode = LDRGGradeAdded(adR.hinfoR, "AB500", adR.jrR.Ymd, "", False, "")
                                                    Else
                                                        ' The grade digit is appended directly. For example,
                                                        ' nurseGrade "3" gives "AB503", while grades of 6 or
                                                        ' more fall back to "0", giving "AB500".
                                                        sGrade = CStr(Val(adR.hinfoR.nurseGrade))
                                                        If Val(sGrade) >= 6 Then sGrade = CStr(0)
                                                        sCode = "AB50" + sGrade
                                                    End If
                                                    If Trim(adR.jrR.Chojae) = "7" Then sCode = "AB500"
                                                Else
                                                    sGrade = CStr(Val(adR.hinfoR.nurseGrade))
                                                    ' In this branch, grade 7 survives the fallback
                                                    ' while 6 and 8+ become "0". From 20080201, grade 7
                                                    ' is mapped through regionCheck1 instead of being
                                                    ' appended.
                                                    If Val(sGrade) = 6 Or Val(sGrade) > 7 Then sGrade = CStr(0)
                                                    If Trim(adR.jrR.Ymd) >= "20080201" And Val(sGrade) = 7 Then
                                                        Select Case Trim(adR.hinfoR.regionCheck1)
                                                            Case "1"
                                                                sCode = "AB300"
                                                            Case "2"
                                                                sCode = "AB307"
                                                            Case Else
                                                                sCode = "AB317"
                                                        End Select
                                                    Else
                                                        sCode = "AB30" + sGrade
                                                    End If
                                                    ' Chojae "7" always ends up with the plain base
                                                    ' code, whatever grade was applied above.
                                                    If Trim(adR.jrR.Chojae) = "7" Then sCode = "AB300"
                                                End If
                                            Else
                                                ' Outside Local "M", the same grade rule (6 or more
                                                ' becomes "0") applies to the "AB40" prefix.
                                                sGrade = CStr(Val(adR.hinfoR.nurseGrade))
                                                If Val(sGrade) >= 6 Then sGrade = CStr(0)
                                                sCode = "AB40" + sGrade
                                                If Trim(adR.jrR.Chojae) = "7" Then sCode = "AB400"
                                            End If
                                        Case "3", "4"
                                            If UCase(WSREC.Local) = "M" Then
                                                If Trim(adR.jrR.Ymd) >= "20080101" And UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
                                                    If Trim(adR.jrR.Ymd) >= "20080701" Then
                                                        sGrade = adR.hinfoR.icuGrade
                                                        ' icuGrade values 1–9, except 7, are placed as the
                                                        ' fourth character. For example, "4" gives "AJ540",
                                                        ' and anything else gives "AJ500". Before 20080701
                                                        ' the plain code is used.
                                                        If Val(sGrade) < 1 Or Val(sGrade) > 9 Or Val(sGrade) = 7 Then sGrade = CStr(0)
                                                        sCode = "AJ5" + sGrade + "0"
                                                    Else
                                                        sCode = "AJ500"
                                                    End If
                                                Else
                                                    If Trim(adR.jrR.Ymd) >= "20080701" Then
                                                        sGrade = adR.hinfoR.icuGrade
                                                        If Val(sGrade) < 1 Or Val(sGrade) > 9 Or Val(sGrade) = 7 Then sGrade = CStr(0)
                                                        sCode = "AJ3" + sGrade + "0"
                                                    Else
                                                        sCode = "AJ300"
                                                    End If
                                                End If
                                            Else
                                                sCode = "AJ400"
                                            End If
                                        ' Chojae "5" and "6" get a single fixed code per Local
                                        ' setting, with no grade.
                                        Case "5", "6"
                                            If UCase(WSREC.Local) = "M" Then
                                                sCode = "AK300"
                                            Else
                                                sCode = "AK400"
                                            End If
                                        Case Else
                                            Exit Sub
                                    End Select

                                    ' Chojae "7" counts one Ibwonilsu day and adds without any
                                    ' suffix. It passes KiYs(63) divided by 100 as the seventh
                                    ' argument; a stored 50, for example, becomes 0.5.
                                    If Trim(adR.jrR.Chojae) = "7" Then
                                        itR.Ibwonilsu = itR.Ibwonilsu + 1
                                        isAdded = ysAdd(sCode, adR.jrR, jyR, False, 0, "000", adR.kbysR.KiYs(63) / 100, 0, ityuhCode, itR.dpCode, False, "0", "", itR.Jinchal, False, 0, False, False, Nothing, 0, False, "", "", "", "", "", "", "")
                                        If isAdded = True Then
                                            jyIx = UBound(adR.jyR) + 1

                                            ReDim Preserve adR.jyR(jyIx)
                                            adR.jyR(jyIx) = jyR
                                            Exit Sub
                                        End If
                                    Else
                                        ' A late discharge on the claim day, for claim dates after
                                        ' 19991114, counts one Ibwonilsu day and is billed with
                                        ' the "2" suffix.
                                        If adR.jrR.Ymd > "19991114" And Trim(itR.Teymd) = adR.jrR.Ymd And Trim(itR.Tetime) >= "1800" And aOk = False Then
                                            itR.Ibwonilsu = itR.Ibwonilsu + 1
                                            Select Case Trim(adR.jrR.Chojae)
                                                Case "1", "2"  '상급종합,종합
                                                    ' For Chojae "1" and "2", a swR.Nai of 1–4, or a
                                                    ' Kwamok or tKwamok of "01" to "03", sets the third
                                                    ' suffix character to "4". The suffix then becomes
                                                    ' "204" instead of "200".
                                                    If (adR.swR.Nai > 0 And adR.swR.Nai < 5) Or (Trim(adR.Kwamok) = "01" Or Trim(adR.Kwamok) = "02" Or Trim(adR.Kwamok) = "03") Or (Trim(adR.tKwamok) = "01" Or Trim(adR.tKwamok) = "02" Or Trim(adR.tKwamok) = "03") Then
                                                        sNai = Left(sNai, 2) + "4" '상복부초음파 외래일 경우 내과 사용
                                                    End If
                                            End Select

                                            sNai = "2" + Mid(sNai, 2, 2)
                                            If myVal(sNai) > 0 Then sCode = Left(sCode, 5) + Left(sNai, 3)

                                            isAdded = ysAdd(sCode, adR.jrR, jyR, False, 0, "000", 0, 0, ityuhCode, itR.dpCode, False, "0", "", itR.Jinchal, False, 0, False, False, Nothing, 0, False, "", "", "", "", "", "", "")
                                            If isAdded = True Then
                                                jyIx = UBound(adR.jyR) + 1

                                                ReDim Preserve adR.jyR(jyIx)
                                                adR.jyR(jyIx) = jyR
                                                Exit Sub
                                            End If
                                        Else
                                            ' The early-admission case needs admission on the
                                            ' claim day before 06:01, an admission date after
                                            ' 19990507, ibwonAdd, and no same-day measurement. It
                                            ' counts no day.
                                            If Trim(itR.Ibymd) = adR.jrR.Ymd And (Trim(itR.Ibtime) <> "" And Trim(itR.Ibtime) < "0601") And Trim(itR.Ibymd) > "19990507" And ibwonAdd = True And aOk = False Then
                                                Select Case Trim(adR.jrR.Chojae)
                                                    Case "1", "2"  '상급종합,종합
                                                        If (adR.swR.Nai > 0 And adR.swR.Nai < 5) Or (Trim(adR.Kwamok) = "01" Or Trim(adR.Kwamok) = "02" Or Trim(adR.Kwamok) = "03") Or (Trim(adR.tKwamok) = "01" Or Trim(adR.tKwamok) = "02" Or Trim(adR.tKwamok) = "03") Then
                                                            sNai = Left(sNai, 2) + "4" '상복부초음파 외래일 경우 내과 사용
                                                        End If
                                                End Select
                                                ' The first character is set after the third, so
                                                ' this gives "104" or "100".
                                                sNai = "1" + Mid(sNai, 2, 2)
                                                If myVal(sNai) > 0 Then sCode = Left(sCode, 5) + Left(sNai, 3)

                                                isAdded = ysAdd(sCode, adR.jrR, jyR, False, 0, "000", 0, 0, ityuhCode, itR.dpCode, False, "0", "", itR.Jinchal, False, 0, False, False, Nothing, 0, False, "", "", "", "", "", "", "")
                                                If isAdded = True Then
                                                    jyIx = UBound(adR.jyR) + 1

                                                    ReDim Preserve adR.jyR(jyIx)
                                                    adR.jyR(jyIx) = jyR
                                                    Exit Sub
                                                End If
                                            Else
                                                Select Case Trim(adR.jrR.Chojae)
                                                    Case "1", "2"   '상급종합,종합
                                                        ' For Chojae "1" and "2" the day is counted before
                                                        ' tiering, so the tests below see today's number.
                                                        ' The third-character "4" rule applies as in the
                                                        ' admission and discharge cases.
                                                        itR.Ibwonilsu = itR.Ibwonilsu + 1   '내과
                                                        If (adR.swR.Nai > 0 And adR.swR.Nai < 5) Or (Trim(adR.Kwamok) = "01" Or Trim(adR.Kwamok) = "02" Or Trim(adR.Kwamok) = "03") Or (Trim(adR.tKwamok) = "01" Or Trim(adR.tKwamok) = "02" Or Trim(adR.tKwamok) = "03") Then
                                                            sNai = Left(sNai, 2) + "4" '상복부초음파 외래일 경우 내과 사용
                                                        End If
                                                        ' The first tier scheme is used from 20040801 with
                                                        ' kSetup4 "Y" and Yuhyung "05" or lower. Its
                                                        ' long-stay tiers are days 181–360 ("6") and 361
                                                        ' onward ("7").
                                                        If Trim(adR.jrR.Ymd) >= "20040801" And UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" And Trim(adR.jrR.Yuhyung) <= "05" Then
                                                            If Trim(itR.It5) = "1" Then  '특진
                                                                If Trim(itR.It6) = "3" Then  '100%
                                                                    ' Exit Select leaves the Chojae selection with no
                                                                    ' tier digit. Any "4" already set in the third
                                                                    ' character is still applied when the code is built.
                                                                    If Trim(adR.jrR.Ymd) < "20080101" Then
                                                                        Exit Select
                                                                    End If
                                                                    If itR.Ibwonilsu > 180 And itR.Ibwonilsu < 361 Then
                                                                        sNai = "6" + Mid(sNai, 2, 2)
                                                                    ElseIf itR.Ibwonilsu > 360 Then
                                                                        sNai = "7" + Mid(sNai, 2, 2)
                                                                    End If
                                                                Else
                                                                    ' Any It6 other than "0" gets no tier. So does
                                                                    ' Yuhyung "04" from 20050701 when Setup106 holds the
                                                                    ' listed date.
                                                                    If Trim(itR.It6) <> "0" Or (Trim(WSREC.Setup106) = "20050630" And (Trim(adR.jrR.Ymd) >= "20050701" And Trim(adR.jrR.Yuhyung) = "04")) Then   '산전
                                                                        Exit Select
                                                                    End If
                                                                    If itR.Ibwonilsu > 180 And itR.Ibwonilsu < 361 Then
                                                                        sNai = "6" + Mid(sNai, 2, 2)
                                                                    ElseIf itR.Ibwonilsu > 360 Then
                                                                        sNai = "7" + Mid(sNai, 2, 2)
                                                                    End If
                                                                End If
                                                            Else    '(default)
                                                                ' Without the It5 flag, the 181–360 and 361-plus
                                                                ' tiers always apply in this scheme.
                                                                If itR.Ibwonilsu > 180 And itR.Ibwonilsu < 361 Then
                                                                    sNai = "6" + Mid(sNai, 2, 2)
                                                                ElseIf itR.Ibwonilsu > 360 Then
                                                                    sNai = "7" + Mid(sNai, 2, 2)
                                                                End If
                                                            End If
                                                        Else
                                                            ' The remaining Yuhyung groups pick different tier
                                                            ' bounds. Yuhyung "01", "05" and "09", and "04"
                                                            ' whose Gongsang is not 1, 8 or 9, use the short
                                                            ' 16–30 and 31-plus tiers in most cases.
                                                            If Trim(adR.jrR.Yuhyung) = "01" Or Trim(adR.jrR.Yuhyung) = "05" Or Trim(adR.jrR.Yuhyung) = "09" Or (Trim(adR.jrR.Yuhyung) = "04" And (Trim(adR.jrR.Gongsang) <> "1" And Trim(adR.jrR.Gongsang) <> "8" And Trim(adR.jrR.Gongsang) <> "9")) Then
                                                                ' This case needs both the It5 flag and kSetup4 "Y".
                                                                ' It6 "3" before 2008, or any other non-"0" It6,
                                                                ' gets no tier.
                                                                If Trim(itR.It5) = "1" And UCase(WorkRecords(adR.jrR.Saup).kSetup4) = "Y" Then  '특진
                                                                    If Trim(itR.It6) = "3" Then  '100%
                                                                        If Trim(adR.jrR.Ymd) < "20080101" Then
                                                                            Exit Select
                                                                        End If
                                                                        If itR.Ibwonilsu > 15 And itR.Ibwonilsu < 31 Then
                                                                            sNai = "8" + Mid(sNai, 2, 2)
                                                                        ElseIf itR.Ibwonilsu > 30 Then
                                                                            sNai = "9" + Mid(sNai, 2, 2)
                                                                        End If
                                                                    Else
                                                                        If Trim(itR.It6) <> "0" Or (Trim(WSREC.Setup106) = "20050630" And Trim(adR.jrR.Yuhyung) = "04") Then   '산전
                                                                            Exit Select
                                                                        End If
                                                                        If itR.Ibwonilsu > 15 And itR.Ibwonilsu < 31 Then
                                                                            sNai = "8" + Mid(sNai, 2, 2)
                                                                        ElseIf itR.Ibwonilsu > 30 Then
                                                                            sNai = "9" + Mid(sNai, 2, 2)
                                                                        End If
                                                                    End If
                                                                Else '(default)
                                                                    ' Reaching here with kSetup4 "Y" from 20040801 means
                                                                    ' Yuhyung is above "05" (for example "09"), and the
                                                                    ' long 181/361 tiers are used. Otherwise the short
                                                                    ' 16/31 tiers apply.
                                                                    If Trim(adR.jrR.Ymd) >= "20040801" And UCase(WorkRecords(adR.jrR.Saup).kSetup4) = "Y" Then
                                                                        If itR.Ibwonilsu > 180 And itR.Ibwonilsu < 361 Then
                                                                            sNai = "6" + Mid(sNai, 2, 2)
                                                                        ElseIf itR.Ibwonilsu > 360 Then
                                                                            sNai = "7" + Mid(sNai, 2, 2)
                                                                        End If
                                                                    Else
                                                                        If itR.Ibwonilsu > 15 And itR.Ibwonilsu < 31 Then
                                                                            sNai = "8" + Mid(sNai, 2, 2)
                                                                        ElseIf itR.Ibwonilsu > 30 Then
                                                                            sNai = "9" + Mid(sNai, 2, 2)
                                                                        End If
                                                                    End If
                                                                End If
                                                            Else
                                                                ' Yuhyung "07" stays admitted before 19991008 have a
                                                                ' single tier: "8" after day 180.
                                                                If Trim(adR.jrR.Yuhyung) = "07" And Trim(itR.Ibymd) < "19991008" Then
                                                                    If itR.Ibwonilsu > 180 Then
                                                                        sNai = "8" + Mid(sNai, 2, 2)
                                                                    End If
                                                                ElseIf Trim(adR.jrR.Yuhyung) = "07" And Trim(itR.Ibymd) > "19991007" Then
                                                                    If Trim(adR.jrR.Ymd) >= "20040801" And UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
                                                                        If itR.Ibwonilsu > 180 And itR.Ibwonilsu < 361 Then
                                                                            sNai = "6" + Mid(sNai, 2, 2)
                                                                        ElseIf itR.Ibwonilsu > 360 Then
                                                                            sNai = "7" + Mid(sNai, 2, 2)
                                                                        End If
                                                                    Else
                                                                        If itR.Ibwonilsu > 50 And itR.Ibwonilsu < 151 Then
                                                                            sNai = "8" + Mid(sNai, 2, 2)
                                                                        ElseIf itR.Ibwonilsu > 150 Then
                                                                            sNai = "9" + Mid(sNai, 2, 2)
                                                                        End If
                                                                    End If
                                                                ElseIf Trim(adR.jrR.Yuhyung) = "08" Or (Trim(adR.jrR.Yuhyung) = "04" And (Trim(adR.jrR.Gongsang) = "1" Or Trim(adR.jrR.Gongsang) = "8" Or Trim(adR.jrR.Gongsang) = "9")) Then
                                                                    If Trim(adR.jrR.Ymd) >= "20040801" And UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
                                                                        If itR.Ibwonilsu > 180 And itR.Ibwonilsu < 361 Then
                                                                            sNai = "6" + Mid(sNai, 2, 2)
                                                                        ElseIf itR.Ibwonilsu > 360 Then
                                                                            sNai = "7" + Mid(sNai, 2, 2)
                                                                        End If
                                                                    Else
                                                                        If itR.Ibwonilsu > 50 And itR.Ibwonilsu < 151 Then
                                                                            sNai = "8" + Mid(sNai, 2, 2)
                                                                        ElseIf itR.Ibwonilsu > 150 Then
                                                                            sNai = "9" + Mid(sNai, 2, 2)
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    Case "3", "4"    '신경정신과
                                                        ' Chojae "3" and "4" advance both Ibwonilsu and
                                                        ' Icuilsu. Only Icuilsu drives the tiers here, so
                                                        ' earlier days of other types do not affect them.
                                                        itR.Ibwonilsu = itR.Ibwonilsu + 1  '내과
                                                        itR.Icuilsu = itR.Icuilsu + 1 '신경정신과
                                                        If Trim(adR.jrR.Yuhyung) = "01" Or Trim(adR.jrR.Yuhyung) = "05" Or Trim(adR.jrR.Yuhyung) = "09" Or (Trim(adR.jrR.Yuhyung) = "04" And (Trim(adR.jrR.Gongsang) <> "1" And Trim(adR.jrR.Gongsang) <> "8" And Trim(adR.jrR.Gongsang) <> "9")) Then
                                                            ' Yuhyung "01", "05" and "09", and "04" whose
                                                            ' Gongsang is not 1, 8 or 9, use days 16–30 for "8"
                                                            ' and day 31 onward for "9". For example, Icuilsu 31
                                                            ' gives "900".
                                                            If itR.Icuilsu > 15 And itR.Icuilsu < 31 Then
                                                                sNai = "8" + Mid(sNai, 2, 2)
                                                            ElseIf itR.Icuilsu > 30 Then
                                                                sNai = "9" + Mid(sNai, 2, 2)
                                                            End If
                                                        Else
                                                            ' The other Yuhyung groups use the same date split
                                                            ' and bounds as the Chojae "1"/"2" branch, without
                                                            ' the kSetup4 alternative.
                                                            If Trim(adR.jrR.Yuhyung) = "07" And Trim(itR.Ibymd) < "19991008" Then
                                                                If itR.Icuilsu > 180 Then
                                                                    sNai = "8" + Mid(sNai, 2, 2)
                                                                End If
                                                            ElseIf Trim(adR.jrR.Yuhyung) = "07" And Trim(itR.Ibymd) > "19991007" Then
                                                                If itR.Icuilsu > 50 And itR.Icuilsu < 151 Then
                                                                    sNai = "8" + Mid(sNai, 2, 2)
                                                                ElseIf itR.Icuilsu > 150 Then
                                                                    sNai = "9" + Mid(sNai, 2, 2)
                                                                End If
                                                            ElseIf Trim(adR.jrR.Yuhyung) = "08" Or (Trim(adR.jrR.Yuhyung) = "04" And (Trim(adR.jrR.Gongsang) = "1" Or Trim(adR.jrR.Gongsang) = "8" Or Trim(adR.jrR.Gongsang) = "9")) Then
                                                                If itR.Icuilsu > 50 And itR.Icuilsu < 151 Then
                                                                    sNai = "8" + Mid(sNai, 2, 2)
                                                                ElseIf itR.Icuilsu > 150 Then
                                                                    sNai = "9" + Mid(sNai, 2, 2)
                                                                End If
                                                            End If
                                                        End If
                                                    Case "5", "6"      '소아정신과 (병원급)
                                                        ' Chojae "5" and "6" advance Ibwonilsu together with
                                                        ' their own Isoilsu counter, and tier on Isoilsu
                                                        ' using the same bounds as Chojae "3"/"4".
                                                        itR.Ibwonilsu = itR.Ibwonilsu + 1  '내과
                                                        itR.Isoilsu = itR.Isoilsu + 1   '소아정신과
                                                        If Trim(adR.jrR.Yuhyung) = "01" Or Trim(adR.jrR.Yuhyung) = "05" Or Trim(adR.jrR.Yuhyung) = "09" Or (Trim(adR.jrR.Yuhyung) = "04" And (Trim(adR.jrR.Gongsang) <> "1" And Trim(adR.jrR.Gongsang) <> "8" And Trim(adR.jrR.Gongsang) <> "9")) Then
                                                            If itR.Isoilsu > 15 And itR.Isoilsu < 31 Then
                                                                sNai = "8" + Mid(sNai, 2, 2)
                                                            ElseIf itR.Isoilsu > 30 Then
                                                                sNai = "9" + Mid(sNai, 2, 2)
                                                            End If
                                                        ElseIf Trim(adR.jrR.Yuhyung) = "07" And Trim(itR.Ibymd) < "19991008" Then
                                                            If itR.Isoilsu > 180 Then
                                                                sNai = "8" + Mid(sNai, 2, 2)
                                                            End If
                                                        ElseIf Trim(adR.jrR.Yuhyung) = "07" And Trim(itR.Ibymd) > "19991007" Then
                                                            If itR.Isoilsu > 50 And itR.Isoilsu < 151 Then
                                                                sNai = "8" + Mid(sNai, 2, 2)
                                                            ElseIf itR.Isoilsu > 150 Then
                                                                sNai = "9" + Mid(sNai, 2, 2)
                                                            End If
                                                        ElseIf Trim(adR.jrR.Yuhyung) = "08" Or (Trim(adR.jrR.Yuhyung) = "04" And (Trim(adR.jrR.Gongsang) = "1" Or Trim(adR.jrR.Gongsang) = "8" Or Trim(adR.jrR.Gongsang) = "9")) Then
                                                            If itR.Isoilsu > 50 And itR.Isoilsu < 151 Then
                                                                sNai = "8" + Mid(sNai, 2, 2)
                                                            ElseIf itR.Isoilsu > 150 Then
                                                                sNai = "9" + Mid(sNai, 2, 2)
                                                            End If
                                                        End If
                                                End Select
                                                ' A zero suffix, such as "000" for a short stay,
                                                ' leaves the base code unchanged. Otherwise the tier
                                                ' or surcharge digits replace everything after the
                                                ' fifth character.
                                                If myVal(sNai) > 0 Then sCode = Left(sCode, 5) + Left(sNai, 3)

                                                ' This is the final add on the general path. The
                                                ' routine ends after it, so no Exit Sub is needed.
                                                isAdded = ysAdd(sCode, adR.jrR, jyR, False, 0, "000", 0, 0, ityuhCode, itR.dpCode, False, "0", "", itR.Jinchal, False, 0, False, False, Nothing, 0, False, "", "", "", "", "", "", "")
                                                If isAdded = True Then
                                                    jyIx = UBound(adR.jyR) + 1

                                                    ReDim Preserve adR.jyR(jyIx)
                                                    adR.jyR(jyIx) = jyR
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub
End Class
