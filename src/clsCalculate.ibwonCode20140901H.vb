' Builds at most one inpatient daily claim row for a single calculation date, appends it to
' adR.jyR, and advances the day counters kept on itR. Control first filters on the Jaboyn, Jr2 and
' Chojae fields. Chojae "9" and "A" take a short path with a fixed code or an LDRGGradeAdded code.
' Other Chojae values get a five-character base code chosen from Chojae, WSREC.Local, the kSetup4
' setting, nurse or ICU grade, It23 and the date. A three-character ibwonBuyn suffix built from
' admission or discharge timing, age, department and running stay length is appended when it is
' non-zero, and AddHanbangClaimItem fills tempJy, which is appended only when that call returns
' True.
Option Strict Off
Option Explicit On

Imports pelnodexModCommon.modCommon
Imports ixdeRelStructure.clsCalculateStructure
Imports System.Data.SqlClient
Imports pelnodexModels.models
Imports pelnodexModels.tableModels

Partial Public Class clsCalculate
    ''' <summary>
    ''' adR supplies the day's context (jrR, hinfoR, swR, kbysR) and receives the new row in jyR.
    ''' itR is changed in place: Ibwonilsu, Icuilsu, Isoilsu, bedGradeIlsu and the bedReason fields
    ''' carry over between calls, so the stay-length bands below depend on how many earlier calls
    ''' counted a day. ibwonAdd = True suppresses the Chojae "9" and "A" short paths and is required
    ''' for the early-morning admission branch.
    ''' </summary>
    Private Sub ibwonCode20140901H(ByRef adR As calculateDateRecord _
                              , ByRef itR As ittRecord _
                              , Optional ByRef ibwonAdd As Boolean = False _
                              , Optional ByRef lDrg As String = "" _
                              , Optional ByRef wDrg As String = "" _
                              , Optional ByRef wDrgAdd As String = "" _
                              , Optional ByRef Drg As String = "")
        ' These are all Strings, yet they are also given numbers (Val results, 0). Under Option
        ' Strict Off a 0 becomes "0", so it concatenates into codes as a single digit.
        Dim G_Nurse, g_jojul, G_IcuGrade, regionCheck1, statusYuhyung1 As String
        ' Three-digit suffix. The first digit records admission/discharge timing or the
        ' stay-length band, the second becomes "9" under the It23 9–14 rule, and the third becomes
        ' "4" under the age/department rule. It stays "" on the short paths and "000" otherwise,
        ' which Val reads as 0, so no suffix is added.
        Dim ibwonBuyn As String
        Dim giYs As Double, ibwonAddS As Boolean
        Dim ibwonIdx As Integer
        Dim tempJy As jyRecord

        Dim ImPreDateStr, ImPreTimeStr, chojae As String
        Dim ImPreDate, ImPreTime As Date
        ' Starts at "0" and is set to "1" or "2" only in some stay-length bands. It is passed to
        ' AddHanbangClaimItem on every path except the Chojae "9" and "A" ones, which pass a
        ' literal "0".
        Dim varLowHigh As String
        Dim regionCheck3 As String
        Dim precessSub As String
        Dim ptMng1 As String
        Dim ImTimeIsu As Integer
        Dim Grade1V As String
        Dim m_Codest As String

        ' A single record is enough because every path appends at most one row per call.
        ' AddHanbangClaimItem fills it, and it is then stored as the last element of adR.jyR.
        tempJy = New jyRecord
        ibwonBuyn = ""
        ptMng1 = ""
        ' ptMng1 is "05" when It12 has content and "" otherwise. It is passed unchanged to every
        ' AddHanbangClaimItem call.
        If Trim(itR.It12) <> "" Then
            ptMng1 = "05"
        End If
        varLowHigh = "0"
        ' And binds tighter than Or, so this reads (Jaboyn < "1" And Chojae <> "8") Or ((Jaboyn >=
        ' "1" Or Jr2 >= "1") And Chojae = "9"). The comparisons are string comparisons, not
        ' numeric ones. When it fails, the method does nothing at all.
        If Trim(itR.Jaboyn) < "1" And Trim(adR.jrR.Chojae) <> "8" Or (Trim(itR.Jaboyn) >= "1" Or Trim(adR.jrR.Jr2) >= "1") And Trim(adR.jrR.Chojae) = "9" Then
            ' Normalises Gongdong so that any value other than "1" is stored as "0" on the
            ' caller's jrR.
            If Trim(adR.jrR.Gongdong) <> "1" Then
                adR.jrR.Gongdong = "0"
            End If
            ' Chojae "9" path: a fixed code is chosen from the Local flag and the kSetup4 setting
            ' of this jrR.Saup work record, and no day counters change.
            If Trim(adR.jrR.Chojae) = "9" And ibwonAdd = False Then
                If UCase(WSREC.Local) = "M" Then
                    If UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
                        G_IcuGrade = "11800"
                    Else
                        G_IcuGrade = "11700"
                    End If
                Else
                    G_IcuGrade = "11900"
                End If
                ' On True the filled tempJy is appended and the method ends. On False the If
                ' simply closes, control reaches the end of the method, and no row is added.
                If AddHanbangClaimItem(G_IcuGrade, adR.jrR, tempJy, False, 0, "000", 0, 0, ptMng1, itR.dpCode, False, "0", "", adR.jrR.Jinchal, False, 0, False, False, Nothing, "", "", "", "", "") = True Then
                    ' Grows jyR by exactly one slot while keeping existing rows. adR.jyR must
                    ' already be an allocated array, because UBound is read before the resize.
                    ibwonIdx = UBound(adR.jyR) + 1
                    ReDim Preserve adR.jyR(ibwonIdx)
                    adR.jyR(ibwonIdx) = tempJy

                    Exit Sub
                End If
            ElseIf Trim(adR.jrR.Chojae) = "A" And ibwonAdd = False Then
                If UCase(WSREC.Local) = "M" Then
                    If UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
                        G_IcuGrade = LDRGGradeAdded(adR.hinfoR, "18500", adR.jrR.Ymd, "", False, "")
                    Else
                        G_IcuGrade = "18300"
                    End If
                Else
                    G_IcuGrade = "18400"
                End If
                If AddHanbangClaimItem(G_IcuGrade, adR.jrR, tempJy, False, 0, "000", 0, 0, ptMng1, itR.dpCode, False, "0", "", itR.Jinchal, False, 0, False, False, Nothing, "", "", "", "", "") = True Then
                    ibwonIdx = UBound(adR.jyR) + 1
                    ReDim Preserve adR.jyR(ibwonIdx)
                    adR.jyR(ibwonIdx) = tempJy

                    Exit Sub
                End If
            Else
                ' ibwonAddS marks a same-day stay (admitted and discharged on It10's date with
                ' Gubun "2") that lasted at least six hours. Such a stay skips the timing branches
                ' below and falls through to the general day-count branch.
                ibwonAddS = False
                If Trim(itR.Ibymd) = Trim(itR.Teymd) And Trim(itR.Gubun) = "2" And Trim(itR.It10) = Trim(itR.Ibymd) And Trim(itR.Ibymd) = Trim(itR.Teymd) Then
                    If IsNumeric(itR.Ibtime) And IsNumeric(itR.Tetime) And Len(itR.Ibtime) = 4 And Len(itR.Tetime) = 4 Then
                        ' Joins date, HHMM time and "01" seconds into one 14-digit number. Format
                        ' then lays it out as yyyy-mm-dd hh:mm:ss, which is implicitly converted
                        ' to Date. For example, "20230105" & "0930" & "01" becomes 2023-01-05
                        ' 09:30:01.
                        ImPreDateStr = itR.Ibymd & itR.Ibtime & "01"
                        ImPreDate = Format(myVal(ImPreDateStr), "0000-00-00 00:00:00")
                        ImPreTimeStr = itR.Teymd & itR.Tetime & "01"
                        ImPreTime = Format(myVal(ImPreTimeStr), "0000-00-00 00:00:00")

                        ' Whole minutes are integer-divided by 60. For example, 09:30 to 15:45 is
                        ' 375 minutes, which gives 6 hours and qualifies. 09:30 to 15:00 is 330
                        ' minutes, which gives 5, so no row is produced.
                        ImTimeIsu = DateDiff("n", ImPreDate, ImPreTime) \ 60
                        If ImTimeIsu >= 6 Then
                            ibwonAddS = True
                        Else
                            Exit Sub
                        End If
                    Else
                        ' When either time is not a numeric four-character HHMM value, the
                        ' same-day stay still counts only if It20 is "1". ibwonAddS then stays
                        ' False.
                        If Trim(itR.It20) = "1" Then
                        Else
                            Exit Sub
                        End If
                    End If
                End If

                ' Discharge on this date before 18:00 (with a non-blank time) counts the day in
                ' Ibwonilsu but produces no claim row. A same-day stay already flagged by
                ' ibwonAddS is exempt.
                If Trim(itR.Teymd) = Trim(adR.jrR.Ymd) And (Trim(itR.Tetime) <> "" And Trim(itR.Tetime) < "1800") And Trim(itR.Gubun) = "2" And ibwonAddS = False Then
                    itR.Ibwonilsu = itR.Ibwonilsu + 1
                    Exit Sub
                End If
                ' From here on, ibwonBuyn starts as "000" so that later steps can overwrite single
                ' digits by position.
                chojae = adR.jrR.Chojae
                G_IcuGrade = ""
                ibwonBuyn = "000"

                ' Chojae "1", "2" and "7" pick a ward code, and "3" and "4" pick an ICU-style
                ' code. Any other value (including "5" and "6") leaves without a row or counter
                ' change.
                Select Case UCase(chojae)
                    Case "1", "2", "7"
                        If UCase(WSREC.Local) = "M" Then
                            If UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
                                ' The LDRGGradeAdded result is treated as a code whose 4th and 5th
                                ' characters are grade digits, which may be trimmed below.
                                g_jojul = LDRGGradeAdded(adR.hinfoR, "15500", adR.jrR.Ymd, "", False, "")
                                ' From 20200101, when Etc15 is "1", the 4th and 5th characters are
                                ' kept only for allowed values and zeroed otherwise.
                                If Trim(adR.jrR.Ymd) >= "20200101" And Trim(adR.jrR.Etc15) = "1" Then
                                    Grade1V = Mid(g_jojul, 4, 1)
                                    G_Nurse = Mid(g_jojul, 5, 1)

                                    ' From 20210101 only "5" survives in position 4. Between
                                    ' 20200101 and 20201231, "3", "4" and "5" survive.
                                    If Trim(adR.jrR.Ymd) >= "20210101" Then
                                        m_Codest = Trim(Grade1V)
                                        If m_Codest <> "5" Then
                                            Grade1V = "0"
                                        End If
                                    Else
                                        precessSub = Trim(Grade1V)
                                        Select Case precessSub
                                            Case "3", "4", "5"

                                            Case Else
                                                Grade1V = "0"
                                        End Select
                                    End If

                                    ' Position 5 survives only when it is "6".
                                    precessSub = Trim(G_Nurse)
                                    Select Case precessSub
                                        Case "6"

                                        Case Else
                                            G_Nurse = "0"
                                    End Select

                                    ' Rebuilds the code with the filtered digits. For example,
                                    ' "15536" in 2021 gives Grade1V "3"→"0" and G_Nurse "6" kept,
                                    ' so the result is "15506".
                                    g_jojul = Left(g_jojul, 3) & Grade1V & G_Nurse
                                End If

                                ' For Chojae "7" the grade digits are dropped entirely, whatever
                                ' LDRGGradeAdded returned.
                                If Trim(adR.jrR.Chojae) = "7" Then
                                    g_jojul = "15500"
                                End If
                            Else
                                ' The numeric grade is stored in a String. A non-numeric or blank
                                ' nurseGrade gives Val 0, so the result is "0".
                                G_Nurse = Val(adR.hinfoR.nurseGrade)


                                ' From 20200101, grades 6 and 8 and anything above 9 are zeroed,
                                ' and 9 is also zeroed when hinfoR.regionCheck1 is "1". Before
                                ' 20200101, grades 6 and 8 and above are zeroed. In both periods 7
                                ' survives and is handled by the region tables below.
                                If Trim(adR.jrR.Ymd) >= "20200101" Then
                                    If myVal(G_Nurse) = 6 Or myVal(G_Nurse) = 8 Or myVal(G_Nurse) > 9 Then
                                        G_Nurse = 0
                                    End If
                                    If myVal(G_Nurse) = 9 And Trim(adR.hinfoR.regionCheck1) = "1" Then
                                        G_Nurse = 0
                                    End If
                                Else
                                    If myVal(G_Nurse) = 6 Or myVal(G_Nurse) > 7 Then
                                        G_Nurse = 0
                                    End If
                                End If

                                If Trim(adR.jrR.Ymd) >= "20190701" Then
                                    ' For Yuhyung "07", It23 of "2" or "3" forces bedReason to "W"
                                    ' unless it is already "M", "E" or "W", and adds a day to
                                    ' bedGradeIlsu. Any other It23 clears both bedReason fields.
                                    If Trim(adR.jrR.Yuhyung) = "07" Then
                                        regionCheck1 = Trim(itR.It23)
                                        Select Case regionCheck1
                                            Case "2", "3"
                                                Select Case UCase(itR.bedReason)
                                                    Case "M", "E", "W"
                                                    Case Else
                                                        itR.bedReason = "W"
                                                End Select
                                                itR.bedGradeIlsu += 1
                                            Case Else
                                                itR.bedReason = ""
                                                itR.bedReasonText = ""
                                        End Select
                                    End If

                                    ' It23 "1" with Yuhyung "04", "05" or "08" takes a fixed code
                                    ' chosen by HanLocalYn. The exception is before 20200701 when
                                    ' the patient is aged 1–3 or It18 is "O".
                                    regionCheck3 = Trim(itR.It23)
                                    Select Case regionCheck3
                                        Case "1"
                                            If Not (Trim(adR.jrR.Ymd) < "20200701" And (adR.swR.Nai >= 1 And adR.swR.Nai <= 3 Or UCase(itR.It18) = "O")) Then
                                                If Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05" Or Trim(adR.jrR.Yuhyung) = "08" Then
                                                    If WSREC.HanLocalYn Then
                                                        g_jojul = "15903"
                                                    Else
                                                        g_jojul = "15902"
                                                    End If
                                                    ' This path counts the day itself and jumps straight
                                                    ' to the common add step. It skips the Chojae "7"
                                                    ' override and all suffix logic, so the code goes
                                                    ' out unsuffixed (ibwonBuyn is still "000") with
                                                    ' varLowHigh "0".
                                                    itR.Ibwonilsu += 1
                                                    GoTo nextD5000511
                                                End If
                                            End If
                                    End Select

                                    ' Grade 7 uses a full lookup table keyed on
                                    ' hinfoR.regionCheck1 ("1", "2" or other) and It23 ("2", "3",
                                    ' "4", "5" or other). It does not substitute the grade digit.
                                    If myVal(G_Nurse) = 7 Then
                                        Select Case Trim(adR.hinfoR.regionCheck1)
                                            Case "1"
                                                Select Case Trim(itR.It23)
                                                    Case "2"
                                                        g_jojul = "15370"
                                                    Case "3"
                                                        g_jojul = "15360"
                                                    Case "5"
                                                        g_jojul = "15320"
                                                    Case "4"
                                                        g_jojul = "15340"
                                                    Case Else
                                                        g_jojul = "15300"
                                                End Select
                                            Case "2"
                                                Select Case Trim(itR.It23)
                                                    Case "2"
                                                        g_jojul = "15377"
                                                    Case "3"
                                                        g_jojul = "15367"
                                                    Case "5"
                                                        g_jojul = "15327"
                                                    Case "4"
                                                        g_jojul = "15347"
                                                    Case Else
                                                        g_jojul = "15307"
                                                End Select
                                            Case Else
                                                Select Case Trim(itR.It23)
                                                    Case "2"
                                                        g_jojul = "15397"
                                                    Case "3"
                                                        g_jojul = "15387"
                                                    Case "5"
                                                        g_jojul = "15337"
                                                    Case "4"
                                                        g_jojul = "15357"
                                                    Case Else
                                                        g_jojul = "15317"
                                                End Select
                                        End Select
                                    Else
                                        ' Other grades take a base from It23 and replace its 5th
                                        ' character with the grade digit. For example, It23 "4"
                                        ' with grade 3 gives "15340" → "15343", and grade 0 leaves
                                        ' "15340".
                                        Select Case Trim(itR.It23)
                                            Case "2"
                                                g_jojul = "15370"
                                            Case "3"
                                                g_jojul = "15360"
                                            Case "5"
                                                g_jojul = "15320"
                                            Case "4"
                                                g_jojul = "15340"
                                            Case Else
                                                g_jojul = "15300"
                                        End Select
                                        g_jojul = Left(g_jojul, 4) & G_Nurse
                                    End If

                                    ' Chojae "7" overrides the computed code with the plain base,
                                    ' whatever the grade and It23.
                                    If Trim(adR.jrR.Chojae) = "7" Then
                                        g_jojul = "15300"
                                    End If
                                Else
                                    ' Before 20190701 the grade-7 tables have no separate codes
                                    ' for It23 "2" and "3", which fall to each region's default.
                                    ' The other-grade table still has them.
                                    If myVal(G_Nurse) = 7 Then
                                        Select Case Trim(adR.hinfoR.regionCheck1)
                                            Case "1"
                                                Select Case Trim(itR.It23)
                                                    Case "5"
                                                        g_jojul = "15320"
                                                    Case "4"
                                                        g_jojul = "15340"
                                                    Case Else
                                                        g_jojul = "15300"
                                                End Select
                                            Case "2"
                                                Select Case Trim(itR.It23)
                                                    Case "5"
                                                        g_jojul = "15327"
                                                    Case "4"
                                                        g_jojul = "15347"
                                                    Case Else
                                                        g_jojul = "15307"
                                                End Select
                                            Case Else
                                                Select Case Trim(itR.It23)
                                                    Case "5"
                                                        g_jojul = "15337"
                                                    Case "4"
                                                        g_jojul = "15357"
                                                    Case Else
                                                        g_jojul = "15317"
                                                End Select
                                        End Select
                                    Else
                                        Select Case Trim(itR.It23)
                                            Case "2"
                                                g_jojul = "15370"
                                            Case "3"
                                                g_jojul = "15360"
                                            Case "5"
                                                g_jojul = "15320"
                                            Case "4"
                                                g_jojul = "15340"
                                            Case Else
                                                g_jojul = "15300"
                                        End Select
                                        g_jojul = Left(g_jojul, 4) & G_Nurse
                                    End If
                                    If Trim(adR.jrR.Chojae) = "7" Then
                                        g_jojul = "15300"
                                    End If
                                End If
                            End If
                        Else
                            ' When Local is not "M", grades 6 and above are zeroed, and the base
                            ' code depends only on It23 "5", "4" or other. The grade is placed as
                            ' the 5th character in the same way.
                            G_Nurse = Val(adR.hinfoR.nurseGrade)
                            If myVal(G_Nurse) >= 6 Then
                                G_Nurse = 0
                            End If

                            Select Case Trim(itR.It23)
                                Case "5"
                                    g_jojul = "15420"
                                Case "4"
                                    g_jojul = "15440"
                                Case Else
                                    g_jojul = "15400"
                            End Select
                            g_jojul = Left(g_jojul, 4) & G_Nurse
                            If Trim(adR.jrR.Chojae) = "7" Then
                                g_jojul = "15400"
                            End If
                        End If
                    Case "3", "4"
                        If UCase(WSREC.Local) = "M" Then
                            If UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
                                ' ICU grade must be 1–9 and not 7, otherwise it becomes "0". The
                                ' code is then prefix, grade and "0", so grade "4" with kSetup4
                                ' "Y" gives "19540".
                                G_IcuGrade = adR.hinfoR.icuGrade
                                If myVal(G_IcuGrade) < 1 Or myVal(G_IcuGrade) > 9 Or myVal(G_IcuGrade) = 7 Then
                                    G_IcuGrade = 0
                                End If
                                g_jojul = "195" & G_IcuGrade & "0"
                            Else
                                G_IcuGrade = adR.hinfoR.icuGrade
                                If myVal(G_IcuGrade) < 1 Or myVal(G_IcuGrade) > 9 Or myVal(G_IcuGrade) = 7 Then
                                    G_IcuGrade = 0
                                End If
                                g_jojul = "193" & G_IcuGrade & "0"
                            End If
                        Else
                            ' When Local is not "M", ICU-type Chojae values all use one fixed code
                            ' with no grade.
                            g_jojul = "15500"
                        End If
                    Case Else
                        Exit Sub
                End Select

                ' Chojae "7" always counts a day and adds a row. Only this path passes a non-zero
                ' seventh argument to AddHanbangClaimItem.
                If Trim(adR.jrR.Chojae) = "7" Then
                    itR.Ibwonilsu += 1

                    ' The KiYs entry is scaled down by 100 before it is passed. Other paths pass 0
                    ' in this position.
                    giYs = adR.kbysR.KiYs(63) / 100

                    ' When kSetup4 is "Y", from 20220101, for It23 between 9 and 14 and deferBed
                    ' not "1", the middle suffix digit becomes "9": "000" → "090".
                    If UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" And Trim(adR.jrR.Ymd) >= "20220101" And Val(itR.It23) >= 9 And Val(itR.It23) <= 14 And Trim(itR.deferBed) <> "1" Then
                        ibwonBuyn = Left(ibwonBuyn, 1) & "9" & Mid(ibwonBuyn, 3, 1)
                    End If
                    ' A non-zero suffix turns the five-character code into eight characters. For
                    ' example, "15500" with "090" gives "15500090", while "000" leaves the code
                    ' unchanged.
                    If Val(ibwonBuyn) > 0 Then g_jojul = Left(g_jojul, 5) & Left(ibwonBuyn, 3)

                    ' If the add fails the method returns, but the Ibwonilsu increment above has
                    ' already been applied.
                    If AddHanbangClaimItem(g_jojul, adR.jrR, tempJy, False, 0, "000", giYs, 0, ptMng1, itR.dpCode, False, varLowHigh, "", itR.Jinchal, False, 0, False, False, Nothing, itR.It23, itR.bedReason, itR.bedReasonText, itR.bedYmd, itR.bedGradeIlsu) = False Then Exit Sub
                    ibwonIdx = UBound(adR.jyR) + 1
                    ReDim Preserve adR.jyR(ibwonIdx)
                    adR.jyR(ibwonIdx) = tempJy

                ElseIf Trim(itR.Teymd) = Trim(adR.jrR.Ymd) And Trim(itR.Tetime) >= "1800" And ibwonAddS = False Then
                    ' Discharge on this date at or after 18:00 (not a same-day stay) counts the
                    ' day and marks the first suffix digit "2".
                    itR.Ibwonilsu += 1
                    Select Case Trim(adR.jrR.Chojae)
                        Case "1", "2"
                            ' And binds tighter than Or. The third digit becomes "4" when age
                            ' (Nai) is 1–4, or when either Kwamok or tKwamok is "80" or "84". This
                            ' check applies only to Chojae "1" and "2".
                            If adR.swR.Nai > 0 And adR.swR.Nai < 5 Or (Trim(adR.Kwamok) = "80" Or Trim(adR.Kwamok) = "84") Or (Trim(adR.tKwamok) = "80" Or Trim(adR.tKwamok) = "84") Then
                                ibwonBuyn = Left(ibwonBuyn, 2) & "4"
                            End If
                    End Select

                    ' Only the first digit is replaced, so an earlier "4" survives: "004" → "204".
                    ibwonBuyn = "2" & Mid(ibwonBuyn, 2, 2)
                    If UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" And Trim(adR.jrR.Ymd) >= "20220101" And Val(itR.It23) >= 9 And Val(itR.It23) <= 14 And Trim(itR.deferBed) <> "1" Then
                        ibwonBuyn = Left(ibwonBuyn, 1) & "9" & Mid(ibwonBuyn, 3, 1)
                    End If
                    If Val(ibwonBuyn) > 0 Then g_jojul = Left(g_jojul, 5) & Left(ibwonBuyn, 3)
                    If AddHanbangClaimItem(g_jojul, adR.jrR, tempJy, False, 0, "000", 0, 0, ptMng1, itR.dpCode, False, varLowHigh, "", itR.Jinchal, False, 0, False, False, Nothing, itR.It23, itR.bedReason, itR.bedReasonText, itR.bedYmd, itR.bedGradeIlsu) = False Then Exit Sub
                    ibwonIdx = UBound(adR.jyR) + 1
                    ReDim Preserve adR.jyR(ibwonIdx)
                    adR.jyR(ibwonIdx) = tempJy
                ElseIf Trim(itR.Ibymd) = Trim(adR.jrR.Ymd) And (Trim(itR.Ibtime) <> "" And Trim(itR.Ibtime) < "0601") And ibwonAdd = True And ibwonAddS = False Then
                    ' Admission on this date before 06:01, allowed only when ibwonAdd is True,
                    ' marks the first digit "1". Unlike the other branches, this one does not add
                    ' to Ibwonilsu.
                    Select Case Trim(adR.jrR.Chojae)
                        Case "1", "2"
                            If adR.swR.Nai > 0 And adR.swR.Nai < 5 Or (Trim(adR.Kwamok) = "80" Or Trim(adR.Kwamok) = "84") Or (Trim(adR.tKwamok) = "80" Or Trim(adR.tKwamok) = "84") Then
                                ibwonBuyn = Left(ibwonBuyn, 2) & "4"
                            End If
                    End Select

                    ' For example, "004" becomes "104". With the It23 rule below it then becomes
                    ' "194".
                    ibwonBuyn = "1" & Mid(ibwonBuyn, 2, 2)
                    If UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" And Trim(adR.jrR.Ymd) >= "20220101" And Val(itR.It23) >= 9 And Val(itR.It23) <= 14 And Trim(itR.deferBed) <> "1" Then
                        ibwonBuyn = Left(ibwonBuyn, 1) & "9" & Mid(ibwonBuyn, 3, 1)
                    End If
                    If Val(ibwonBuyn) > 0 Then g_jojul = Left(g_jojul, 5) & Left(ibwonBuyn, 3)
                    If AddHanbangClaimItem(g_jojul, adR.jrR, tempJy, False, 0, "000", 0, 0, ptMng1, itR.dpCode, False, varLowHigh, "", itR.Jinchal, False, 0, False, False, Nothing, itR.It23, itR.bedReason, itR.bedReasonText, itR.bedYmd, itR.bedGradeIlsu) = False Then Exit Sub

                    ibwonIdx = UBound(adR.jyR) + 1
                    ReDim Preserve adR.jyR(ibwonIdx)
                    adR.jyR(ibwonIdx) = tempJy
                Else
                    ' General day branch: the day is counted first, so the stay-length bands test
                    ' the count including today.
                    Select Case Trim(adR.jrR.Chojae)
                        Case "1", "2"
                            itR.Ibwonilsu += 1
                            If adR.swR.Nai > 0 And adR.swR.Nai < 5 Or (Trim(adR.Kwamok) = "80" Or Trim(adR.Kwamok) = "84") Or (Trim(adR.tKwamok) = "80" Or Trim(adR.tKwamok) = "84") Then
                                ' Same age/department rule as in the timing branches, and it is
                                ' applied before the bands so that the "4" survives the
                                ' first-digit rewrite.
                                ibwonBuyn = Left(ibwonBuyn, 2) & "4"
                            End If
                            ' Yuhyung <= "05" is a string comparison, so "01" through "05" qualify
                            ' and "07", "08" and "09" do not.
                            If (UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" And Trim(adR.jrR.Yuhyung) <= "05") Then
                                ' From 20200101, days 181–270 give first digit "3", 271–360 give
                                ' "4" and over 360 give "5". Before 20200101, days 181–360 give
                                ' "6" and over 360 give "7". At 180 days or fewer the digit stays
                                ' "0".
                                If Trim(adR.jrR.Ymd) >= "20200101" Then
                                    If itR.Ibwonilsu > 180 And itR.Ibwonilsu < 271 Then
                                        ibwonBuyn = "3" & Mid(ibwonBuyn, 2, 2)
                                    ElseIf itR.Ibwonilsu > 270 And itR.Ibwonilsu < 361 Then
                                        ibwonBuyn = "4" & Mid(ibwonBuyn, 2, 2)
                                    ElseIf itR.Ibwonilsu > 360 Then
                                        ibwonBuyn = "5" & Mid(ibwonBuyn, 2, 2)
                                    End If
                                    ' The It23 9–14 middle-digit rule applies here as well, so day
                                    ' 200 in 2022 with It23 "10" gives "300" → "390".
                                    If Trim(adR.jrR.Ymd) >= "20220101" And Val(itR.It23) >= 9 And Val(itR.It23) <= 14 And Trim(itR.deferBed) <> "1" Then
                                        ibwonBuyn = Left(ibwonBuyn, 1) & "9" & Mid(ibwonBuyn, 3, 1)
                                    End If
                                Else
                                    If itR.Ibwonilsu > 180 And itR.Ibwonilsu < 361 Then
                                        ibwonBuyn = "6" & Mid(ibwonBuyn, 2, 2)
                                    ElseIf itR.Ibwonilsu > 360 Then
                                        ibwonBuyn = "7" & Mid(ibwonBuyn, 2, 2)
                                    End If
                                End If
                            ElseIf Trim(adR.jrR.Yuhyung) = "01" Or Trim(adR.jrR.Yuhyung) = "05" Or Trim(adR.jrR.Yuhyung) = "09" _
                            Or (Trim(adR.jrR.Yuhyung) = "04" And Not (Trim(adR.jrR.Gongsang) = "1" Or Trim(adR.jrR.Gongsang) = "8" Or Trim(adR.jrR.Gongsang) = "9")) Then
                                ' This branch covers Yuhyung "01", "05", "09", or "04" without
                                ' Gongsang "1", "8" or "9". With kSetup4 "Y" it is effectively
                                ' reached only for "09", because the branch above already took
                                ' "01", "04" and "05".
                                If UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
                                    If Trim(adR.jrR.Ymd) >= "20200101" Then
                                        If itR.Ibwonilsu > 180 And itR.Ibwonilsu < 271 Then
                                            ibwonBuyn = "3" & Mid(ibwonBuyn, 2, 2)
                                        ElseIf itR.Ibwonilsu > 270 And itR.Ibwonilsu < 361 Then
                                            ibwonBuyn = "4" & Mid(ibwonBuyn, 2, 2)
                                        ElseIf itR.Ibwonilsu > 360 Then
                                            ibwonBuyn = "5" & Mid(ibwonBuyn, 2, 2)
                                        End If
                                        If Trim(adR.jrR.Ymd) >= "20220101" And Val(itR.It23) >= 9 And Val(itR.It23) <= 14 And Trim(itR.deferBed) <> "1" Then
                                            ibwonBuyn = Left(ibwonBuyn, 1) & "9" & Mid(ibwonBuyn, 3, 1)
                                        End If
                                    Else
                                        If itR.Ibwonilsu > 180 And itR.Ibwonilsu < 361 Then
                                            ibwonBuyn = "6" & Mid(ibwonBuyn, 2, 2)
                                        ElseIf itR.Ibwonilsu > 360 Then
                                            ibwonBuyn = "7" & Mid(ibwonBuyn, 2, 2)
                                        End If
                                    End If
                                Else
                                    ' Without kSetup4 "Y", days 16–30 give "8" and over 30 give
                                    ' "9". varLowHigh becomes "1" or "2" when It23 is "2"/"3" with
                                    ' Yuhyung "04"/"05" from 20200101. It also becomes "1" or "2"
                                    ' when It23 is otherwise, for Yuhyung "04" that is not It21
                                    ' "F014", with It10 from 20160701 and no ICU or isolation
                                    ' days.
                                    If itR.Ibwonilsu > 15 And itR.Ibwonilsu < 31 Then
                                        ibwonBuyn = "8" & Mid(ibwonBuyn, 2, 2)
                                        statusYuhyung1 = Trim(itR.It23)
                                        Select Case statusYuhyung1
                                            Case "2", "3"
                                                If (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And Trim(adR.jrR.Ymd) >= "20200101" Then
                                                    varLowHigh = "1"
                                                End If
                                            Case Else
                                                If Trim(adR.jrR.Yuhyung) = "04" And UCase(itR.It21) <> "F014" And Trim(itR.It10) >= "20160701" And itR.Icuilsu = 0 And itR.Isoilsu = 0 Then
                                                    varLowHigh = "1"
                                                End If
                                        End Select
                                    ElseIf itR.Ibwonilsu > 30 Then
                                        ibwonBuyn = "9" & Mid(ibwonBuyn, 2, 2)
                                        statusYuhyung1 = Trim(itR.It23)
                                        Select Case statusYuhyung1
                                            Case "2", "3"
                                                If (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And Trim(adR.jrR.Ymd) >= "20200101" Then
                                                    varLowHigh = "2"
                                                End If
                                            Case Else
                                                If Trim(adR.jrR.Yuhyung) = "04" And UCase(itR.It21) <> "F014" And Trim(itR.It10) >= "20160701" And itR.Icuilsu = 0 And itR.Isoilsu = 0 Then
                                                    varLowHigh = "2"
                                                End If
                                        End Select
                                    End If
                                End If
                            ElseIf Trim(adR.jrR.Yuhyung) = "07" Then
                                ' Yuhyung "07" with kSetup4 "Y" from 20040801 uses the same
                                ' 180/270/360-day bands, but without the It23 middle-digit rule.
                                If Trim(adR.jrR.Ymd) >= "20040801" And UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
                                    If Trim(adR.jrR.Ymd) >= "20200101" Then
                                        If itR.Ibwonilsu > 180 And itR.Ibwonilsu < 271 Then
                                            ibwonBuyn = "3" & Mid(ibwonBuyn, 2, 2)
                                        ElseIf itR.Ibwonilsu > 270 And itR.Ibwonilsu < 361 Then
                                            ibwonBuyn = "4" & Mid(ibwonBuyn, 2, 2)
                                        ElseIf itR.Ibwonilsu > 360 Then
                                            ibwonBuyn = "5" & Mid(ibwonBuyn, 2, 2)
                                        End If
                                    Else
                                        If itR.Ibwonilsu > 180 And itR.Ibwonilsu < 361 Then
                                            ibwonBuyn = "6" & Mid(ibwonBuyn, 2, 2)
                                        ElseIf itR.Ibwonilsu > 360 Then
                                            ibwonBuyn = "7" & Mid(ibwonBuyn, 2, 2)
                                        End If
                                    End If
                                ElseIf itR.Ibwonilsu > 50 And itR.Ibwonilsu < 151 Then
                                    ' Otherwise, days 51–150 give "8" and over 150 give "9", and
                                    ' varLowHigh is set to "1" or "2" only from 20200101 onward.
                                    ibwonBuyn = "8" & Mid(ibwonBuyn, 2, 2)
                                    If Trim(adR.jrR.Ymd) < "20200101" Then
                                    Else
                                        varLowHigh = "1"
                                    End If
                                ElseIf itR.Ibwonilsu > 150 Then
                                    ibwonBuyn = "9" & Mid(ibwonBuyn, 2, 2)
                                    If Trim(adR.jrR.Ymd) < "20200101" Then
                                    Else
                                        varLowHigh = "2"
                                    End If
                                End If
                            ElseIf Trim(adR.jrR.Yuhyung) = "08" Or (Trim(adR.jrR.Yuhyung) = "04" And (Trim(adR.jrR.Gongsang) = "1" Or Trim(adR.jrR.Gongsang) = "8" Or Trim(adR.jrR.Gongsang) = "9")) Then
                                ' Yuhyung "08", or "04" with Gongsang "1", "8" or "9", uses the
                                ' same bands as "07" but never changes varLowHigh.
                                If Trim(adR.jrR.Ymd) >= "20040801" And UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
                                    If Trim(adR.jrR.Ymd) >= "20200101" Then
                                        If itR.Ibwonilsu > 180 And itR.Ibwonilsu < 271 Then
                                            ibwonBuyn = "3" & Mid(ibwonBuyn, 2, 2)
                                        ElseIf itR.Ibwonilsu > 270 And itR.Ibwonilsu < 361 Then
                                            ibwonBuyn = "4" & Mid(ibwonBuyn, 2, 2)
                                        ElseIf itR.Ibwonilsu > 360 Then
                                            ibwonBuyn = "5" & Mid(ibwonBuyn, 2, 2)
                                        End If
                                    Else
                                        If itR.Ibwonilsu > 180 And itR.Ibwonilsu < 361 Then
                                            ibwonBuyn = "6" & Mid(ibwonBuyn, 2, 2)
                                        ElseIf itR.Ibwonilsu > 360 Then
                                            ibwonBuyn = "7" & Mid(ibwonBuyn, 2, 2)
                                        End If
                                    End If
                                Else
                                    If itR.Ibwonilsu > 50 And itR.Ibwonilsu < 151 Then
                                        ibwonBuyn = "8" & Mid(ibwonBuyn, 2, 2)
                                    ElseIf itR.Ibwonilsu > 150 Then
                                        ibwonBuyn = "9" & Mid(ibwonBuyn, 2, 2)
                                    End If
                                End If

                            End If
                        Case "3", "4"
                            ' ICU-type days count toward both the total stay and Icuilsu, and
                            ' receive no suffix, so the grade code goes out unchanged.
                            itR.Ibwonilsu = itR.Ibwonilsu + 1
                            itR.Icuilsu += 1
                        Case "5", "6"
                            itR.Ibwonilsu = itR.Ibwonilsu + 1
                            itR.Isoilsu += 1
                    End Select

' Reached both by normal flow and by the jump from the It23 "1" fixed-code path.
nextD5000511:
                    ' Appends the suffix only when at least one digit was set. For example,
                    ' "15343" with "304" gives "15343304".
                    If Val(ibwonBuyn) > 0 Then g_jojul = Left(g_jojul, 5) & Left(ibwonBuyn, 3)

                    ' The day counters above have already been updated, whether or not the row is
                    ' added here.
                    If AddHanbangClaimItem(g_jojul, adR.jrR, tempJy, False, 0, "000", 0, 0, ptMng1, itR.dpCode, False, varLowHigh, "", itR.Jinchal, False, 0, False, False, Nothing, itR.It23, itR.bedReason, itR.bedReasonText, itR.bedYmd, itR.bedGradeIlsu) = True Then
                        ibwonIdx = UBound(adR.jyR) + 1
                        ReDim Preserve adR.jyR(ibwonIdx)
                        adR.jyR(ibwonIdx) = tempJy
                    End If
                End If
            End If
        End If

    End Sub
End Class
