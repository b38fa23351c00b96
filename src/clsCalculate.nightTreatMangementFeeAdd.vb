' Each routine picks one claim code from the visit record adR.jrR, adR.swR, adR.hinfoR or the
' WorkRecords setup entry. It passes that code to ysAdd or AddHanbangClaimItem, which fill a fresh
' jyRecord. When the call returns True, the record is appended to adR.jyR by growing the array one
' slot, and its Jkymd is copied into Jy9. Because adR is passed ByRef, the appended items reach
' the caller. When the compile constant taco is "1", the add calls in nonConfrontTherapyAddH and
' both quality routines are left out entirely.
Option Strict Off
Option Explicit On

Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon

Partial Public Class clsCalculate
    ''' <summary>
    ''' Ghyn "Y" always gives 91004, whatever Chojae is. Otherwise Chojae 3–6 splits on Time,
    ''' compared as text, so Time needs four zero-padded digits. For example, "2130" or "0630" gives
    ''' 91003 and "1200" gives 91002. Any other Chojae gives 91001.
    ''' </summary>
    Sub nonConfrontTherapyAddH(ByRef adR As calculateDateRecord)
        Dim s1cy As String
        Dim yR As New jyRecord
        Dim recCnt As Integer
        If UCase(adR.swR.Ghyn) = "Y" Then
            s1cy = "91004"
        Else
            Select Case UCase(adR.jrR.Chojae)
                Case "3", "4"
                    If Trim(adR.jrR.Time) >= "2000" Or Trim(adR.jrR.Time) < "0700" Then
                        s1cy = "91003"
                    Else
                        s1cy = "91002"
                    End If
                Case "5", "6"
                    If Trim(adR.jrR.Time) >= "2000" Or Trim(adR.jrR.Time) < "0700" Then
                        s1cy = "91003"
                    Else
                        s1cy = "91002"
                    End If
                Case Else
                    s1cy = "91001"
            End Select
        End If
        If Trim(s1cy) <> "" Then
#If taco <> "1" Then
            If AddHanbangClaimItem(s1cy, adR.jrR, yR, (False), (0), ("000"), _
                     (0), 0, "", "", False, "0", "", "", False, 0, False, False, Nothing, "", "", "", "", "") Then
                ' Appending uses UBound, so adR.jyR must already be dimensioned. Calling UBound on
                ' an unallocated array raises an error.
                recCnt = UBound(adR.jyR) + 1
                ReDim Preserve adR.jyR(recCnt)
                adR.jyR(recCnt) = yR
                adR.jyR(recCnt).Jy9 = adR.jyR(recCnt).Jkymd
            End If
#End If
        End If
    End Sub

    ''' <summary>
    ''' A quality level of "1", "2" or "3" maps to AB003, AB004 or AB005. The string test &gt;= "1"
    ''' lets other text through, but Case Else then exits without adding anything.
    ''' </summary>
    Sub ldrgQualityAdd(ByRef adR As calculateDateRecord, itR As ittRecord)
        Dim s1cy As String
        Dim yR As New jyRecord
        Dim recCnt As Integer
        If Trim(adR.hinfoR.hinfoLDRGQuality) >= "1" Then
            ' Applies only to Chojae 1, 2, A or E. It is skipped when itR.Gubun is "2", itR.Teymd
            ' equals the visit Ymd and itR.Tetime is non-empty.
            If (Trim(adR.jrR.Chojae) = "1" Or Trim(adR.jrR.Chojae) = "2" Or (UCase(adR.jrR.Chojae)) = "A" _
                   Or (UCase(adR.jrR.Chojae)) = "E") _
                    AndAlso Not (Trim(itR.Gubun) = "2" And Trim(adR.jrR.Ymd) = Trim(itR.Teymd) And Trim(itR.Tetime) <> "") Then
                ' Etc15 "1" suppresses the fee even when every other condition matches.
                If Trim(adR.jrR.Etc15) = "1" Then Exit Sub

                Select Case Trim(adR.hinfoR.hinfoLDRGQuality)
                    Case "1"
                        s1cy = "AB003"
                    Case "2"
                        s1cy = "AB004"
                    Case "3"
                        s1cy = "AB005"
                    Case Else
                        Exit Sub
                End Select
                If Trim(s1cy) <> "" Then
#If taco <> "1" Then
                    If ysAdd(s1cy, adR.jrR, yR, (False), (0), ("000"), _
                        (0), 0, "", "", False, "0", "", "", False, 0, False, False, Nothing, 0, False, "", "", "", "", "", "", "") Then
                        recCnt = UBound(adR.jyR) + 1
                        ReDim Preserve adR.jyR(recCnt)
                        adR.jyR(recCnt) = yR
                        ' NotLDRG "1" is stamped after the copy, so it overrides whatever ysAdd
                        ' placed in yR.
                        adR.jyR(recCnt).NotLDRG = "1"
                        adR.jyR(recCnt).Jy9 = adR.jyR(recCnt).Jkymd
                    End If
#End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same gating as ldrgQualityAdd, but it emits 15003–15005 through AddHanbangClaimItem, which
    ''' takes a shorter argument list.
    ''' </summary>
    Sub ldrgQualityAddH(ByRef adR As calculateDateRecord, itR As ittRecord)
        Dim s1cy As String
        Dim yR As New jyRecord
        Dim recCnt As Integer
        If Trim(adR.hinfoR.hinfoLDRGQuality) >= "1" Then
            If (Trim(adR.jrR.Chojae) = "1" Or Trim(adR.jrR.Chojae) = "2" Or (UCase(adR.jrR.Chojae)) = "A" _
                   Or (UCase(adR.jrR.Chojae)) = "E") _
                    AndAlso Not (Trim(itR.Gubun) = "2" And Trim(adR.jrR.Ymd) = Trim(itR.Teymd) And Trim(itR.Tetime) <> "") Then
                If Trim(adR.jrR.Etc15) = "1" Then Exit Sub

                Select Case Trim(adR.hinfoR.hinfoLDRGQuality)
                    Case "1"
                        s1cy = "15003"
                    Case "2"
                        s1cy = "15004"
                    Case "3"
                        s1cy = "15005"
                    Case Else
                        Exit Sub
                End Select
                If Trim(s1cy) <> "" Then
#If taco <> "1" Then
                    If AddHanbangClaimItem(s1cy, adR.jrR, yR, (False), (0), ("000"), _
                        (0), 0, "", "", False, "0", "", "", False, 0, False, False, Nothing, "", "", "", "", "") Then
                        recCnt = UBound(adR.jyR) + 1
                        ReDim Preserve adR.jyR(recCnt)
                        adR.jyR(recCnt) = yR
                        adR.jyR(recCnt).NotLDRG = "1"
                        adR.jyR(recCnt).Jy9 = adR.jyR(recCnt).Jkymd
                    End If
#End If
                End If
            End If
        End If
    End Sub

    Sub nightTreatMangementFeeAdd(ByRef adR As calculateDateRecord)
        Dim s1cy As String
        Dim yR As New jyRecord
        Dim recCnt As Integer
        Dim commKbn As Integer
        Dim yobiKbn As Boolean
        yobiKbn = False
        ' Ymd is read as a yyyymmdd number, and Format inserts the dashes so CDate can parse it.
        ' Weekday then returns 1 for Sunday through 7 for Saturday, and commKbn later indexes
        ' hiIIWeekDays with that value.
        commKbn = Weekday(CDate(Format(Val(adR.jrR.Ymd), "0000-00-00")))
        If commKbn = 1 Or commKbn = 7 Or UCase(adR.swR.Ghyn) = "Y" Then
            yobiKbn = True
        End If
        ' On weekdays that are not flagged by Ghyn, only Chojae 3 or 4 with Time from "1800" to
        ' "2359" continues. Every other Chojae jumps to resExit. On weekends or Ghyn days, Chojae
        ' 7–9 and A–E stop, and all others continue.
        If yobiKbn = False Then
            Select Case UCase(adR.jrR.Chojae)
                Case "3", "4"
                    If Trim(adR.jrR.Time) < "1800" Or Trim(adR.jrR.Time) > "2359" Then Exit Sub
                Case Else
                    GoTo resExit
            End Select
        Else
            Select Case UCase(adR.jrR.Chojae)
                Case "7", "8", "9", "A", "B", "C", "D", "E"
                    GoTo resExit
                Case Else
            End Select
        End If
        ' hiIIWeekDays is read one character per weekday, so position 1 is Sunday. The fee is
        ' added only when that day's character is "1".
        If Mid(adR.hinfoR.hiIIWeekDays, commKbn, 1) = "1" Then
            ' A night-treatment level of 1–5 maps to AC011–AC015. Any other value exits without
            ' adding a record.
            Select Case Trim(adR.hinfoR.hiIINightTreat)
                Case "1"
                    s1cy = "AC011"
                Case "2"
                    s1cy = "AC012"
                Case "3"
                    s1cy = "AC013"
                Case "4"
                    s1cy = "AC014"
                Case "5"
                    s1cy = "AC015"
                Case Else
                    Exit Sub
            End Select

            If Trim(s1cy) <> "" Then
                ' This add is not wrapped in the taco conditional, so it runs in every build.
                If ysAdd(s1cy, adR.jrR, yR, (False), (0), ("000"), _
                         (0), 0, "", "", False, "0", "", "", False, 0, False, False, Nothing, 0, False, "", "", "", "", "", "", "") Then
                    recCnt = UBound(adR.jyR) + 1
                    ReDim Preserve adR.jyR(recCnt)
                    adR.jyR(recCnt) = yR
                    adR.jyR(recCnt).Jy9 = adR.jyR(recCnt).Jkymd
                End If
            End If
        End If
resExit:
        Exit Sub
    End Sub

    ''' <summary>
    ''' WorkRecords is indexed by the visit's Saup. A kSetup10 of "M" (case-insensitive) selects
    ''' AP704, and anything else selects AP804. No further condition is checked before the add.
    ''' </summary>
    Sub lockWardManagementFeeAdd(ByRef adR As calculateDateRecord, itR As ittRecord)
        Dim s1cy As String
        Dim recCnt As Integer
        Dim yR As New jyRecord
        If UCase(WorkRecords(adR.jrR.Saup).kSetup10) = "M" Then
            s1cy = "AP704"
        Else
            s1cy = "AP804"
        End If

        If Trim(s1cy) <> "" Then
            If ysAdd(s1cy, adR.jrR, yR, (False), (0), ("000"), _
                     (0), 0, "", "", False, "0", "", "", False, 0, False, False, Nothing, 0, False, "", "", "", "", "", "", "") Then
                recCnt = UBound(adR.jyR) + 1
                ReDim Preserve adR.jyR(recCnt)
                adR.jyR(recCnt) = yR
                adR.jyR(recCnt).Jy9 = adR.jyR(recCnt).Jkymd
                ' npNot is forced to "0" on the appended copy after it is stored.
                adR.jyR(recCnt).npNot = "0"
            End If
        End If
    End Sub

End Class
