' Adds date-limited supplementary claim items to one calculated visit record, adR, and each public
' Sub works on its own. Each Sub picks an item code from the visit fields in adR.jrR and, for
' some, from WSREC. It then asks ysAdd, or AddHanbangClaimItem for the variant ending in H, to
' build a jyRecord. The record is appended to the growable adR.jyR array only when that call
' returns True. Dates and times are compared as fixed-width digit strings, so lexical order
' matches chronological order only for 8-digit yyyymmdd dates and 4-digit HHmm times.
Imports System.Math
Imports pelnodexModCommon.modCommon
Imports ixdeRelStructure

Partial Public Class clsCalculate
    Public Sub homePhoneCounselSupervisionAdd(ByRef adR As clsCalculateStructure.calculateDateRecord)
        Dim oJyR As New clsCalculateStructure.jyRecord
        Dim aHCode As String

        ' The whole Sub does nothing for visits dated 20230601 or later. Within the window, the
        ' code depends on Jr1, then Chojae and the date, and then whether WSREC.Local is "M"; any
        ' unlisted value exits without adding.
        If Trim(adR.jrR.Ymd) < "20230601" Then
            Select Case Trim(adR.jrR.Jr1)
                Case "7"
                    Select Case Trim(adR.jrR.Chojae)
                        Case "1", "3", "5"
                            aHCode = IIf(UCase(WSREC.Local) = "M", "AH221", "AH222")
                        Case "2", "4", "6"
                            aHCode = IIf(UCase(WSREC.Local) = "M", "AH223", "AH224")
                        Case Else
                            Exit Sub
                    End Select

                Case "8"
                    ' For Jr1 "8", visits from 20220503 get separate codes for the odd and even
                    ' Chojae groups. Earlier visits get a single code pair for all six values.
                    If Trim(adR.jrR.Ymd) >= "20220503" Then
                        Select Case Trim(adR.jrR.Chojae)
                            Case "1", "3", "5"
                                aHCode = IIf(UCase(WSREC.Local) = "M", "AH270", "AH271")
                            Case "2", "4", "6"
                                aHCode = IIf(UCase(WSREC.Local) = "M", "AH272", "AH273")
                            Case Else
                                Exit Sub
                        End Select
                    Else
                        Select Case Trim(adR.jrR.Chojae)
                            Case "1", "3", "5", "2", "4", "6"
                                aHCode = IIf(UCase(WSREC.Local) = "M", "AH233", "AH234")
                            Case Else
                                Exit Sub
                        End Select

                    End If

                Case "9"
                    ' Jr1 "9" has three date tiers, from 20220801, from 20220503, and earlier, and
                    ' each later tier splits the code choice more finely.
                    If Trim(adR.jrR.Ymd) >= "20220801" Then
                        Select Case Trim(adR.jrR.Chojae)
                            Case "1"
                                ' The date is formatted from Ymd with the 0000-00-00 pattern and
                                ' parsed by CDate. Weekday's default week starts on Sunday, so 7
                                ' means Saturday; this branch is therefore taken only for non-"M"
                                ' sites on a Saturday. Example: Ymd "20220815", Chojae "1",
                                ' non-"M" site falls on a Monday, so the Else branch gives AH275.
                                If UCase(WSREC.Local) <> "M" And Weekday(CDate(Format(myVal(adR.jrR.Ymd), "0000-00-00"))) = 7 Then
                                    aHCode = IIf(UCase(WSREC.Local) = "M", "AH266", "AH267")
                                Else
                                    aHCode = IIf(UCase(WSREC.Local) = "M", "AH274", "AH275")
                                End If
                            Case "2"
                                If UCase(WSREC.Local) <> "M" And Weekday(CDate(Format(myVal(adR.jrR.Ymd), "0000-00-00"))) = 7 Then
                                    aHCode = IIf(UCase(WSREC.Local) = "M", "AH266", "AH267")
                                Else
                                    aHCode = IIf(UCase(WSREC.Local) = "M", "AH276", "AH277")
                                End If
                            ' From 20220801, Chojae values 3 to 6 share the same code pair that
                            ' the Saturday branches above use.
                            Case "3", "5", "4", "6"
                                aHCode = IIf(UCase(WSREC.Local) = "M", "AH266", "AH267")
                            Case Else
                                Exit Sub
                        End Select
                    ElseIf (Trim(adR.jrR.Ymd) >= "20220503") Then
                        Select Case Trim(adR.jrR.Chojae)
                            Case "1", "3", "5"
                                aHCode = IIf(UCase(WSREC.Local) = "M", "AH274", "AH275")
                            Case "2", "4", "6"
                                aHCode = IIf(UCase(WSREC.Local) = "M", "AH276", "AH277")
                            Case Else
                                Exit Sub
                        End Select
                    Else
                        Select Case Trim(adR.jrR.Chojae)
                            Case "1", "3", "5", "2", "4", "6"
                                aHCode = IIf(UCase(WSREC.Local) = "M", "AH237", "AH238")
                            Case Else
                                Exit Sub
                        End Select
                    End If

                Case Else
                    Exit Sub
            End Select
            ' The new record is appended only when ysAdd returns True. Growing by UBound+1 assumes
            ' adR.jyR is already allocated, since UBound on Nothing throws.
            If ysAdd(aHCode, adR.jrR, oJyR, False, 0, "000", 0, 0, "", "", False, "0", "", "", False, 0, False, False, Nothing, 0, False, "", "", "", "", "", "", "") Then
                Dim nJy As Integer
                nJy = UBound(adR.jyR) + 1
                ReDim Preserve adR.jyR(nJy)
                adR.jyR(nJy) = oJyR
                With adR.jyR(nJy)
                    ' The new entry's Jy9 is set from its own Jkymd.
                    .Jy9 = adR.jyR(nJy).Jkymd
                    ' The override below needs Jr1 "8" or "9", a date from 20220801, an hCode of
                    ' "01", and one of the eight listed codes. In this Sub, AH270 to AH273 can
                    ' only come from the Jr1 "8" tier and AH274 to AH277 from the Jr1 "9" tiers.
                    ' When all of these hold, mCode, Jy40 and omCode are all forced to "77".
                    If ((Trim(adR.jrR.Jr1) = "8" Or Trim(adR.jrR.Jr1) = "9") And Trim(adR.jrR.Ymd) >= "20220801") Then
                        If Trim(.hCode) = "01" Then
                            ' UCase makes the code match case-insensitive.
                            Select Case UCase(.yCode)
                                Case "AH270", "AH271", "AH272", "AH273", "AH274", "AH275", "AH276", "AH277"
                                    .mCode = "77"
                                    .Jy40 = "77"
                                    .omCode = "77"
                            End Select
                        End If
                    End If
                End With
            End If
        End If
    End Sub
    Public Sub coronaOneStopTherapyAdd(ByRef adR As clsCalculateStructure.calculateDateRecord)
        Dim aHCode As String
        Dim oJyR As New clsCalculateStructure.jyRecord

        ' Adds one item for visits before 20230831 only. The non-short-circuiting IIf used
        ' elsewhere is not needed here, so If() picks AH046 for "M" sites and AH045 otherwise.
        If Trim(adR.jrR.Ymd) < "20230831" Then
            aHCode = If(UCase(WSREC.Local) = "M", "AH046", "AH045")
            If ysAdd(aHCode, adR.jrR, oJyR, False, 0, "000", 0, 0, "", "", False, "0", "", "", False, 0, False, False, Nothing, 0, False, "", "", "", "", "", "", "") Then
                With oJyR
                    Dim nJy As Integer
                    nJy = UBound(adR.jyR) + 1
                    ReDim Preserve adR.jyR(nJy)
                    adR.jyR(nJy) = oJyR
                    ' As in the other Subs, the appended entry's Jy9 is copied from its Jkymd.
                    adR.jyR(nJy).Jy9 = adR.jyR(nJy).Jkymd
                End With
            End If
        End If
    End Sub
    Public Sub coronaConfrontationTherapyAdd(ByRef adR As clsCalculateStructure.calculateDateRecord)
        Dim aHCode As String
        Dim oJyR As New clsCalculateStructure.jyRecord

        ' Visits whose Jr2 is "D" are skipped, as are visits dated 20230831 or later.
        If Trim(adR.jrR.Ymd) < "20230831" AndAlso UCase(adR.jrR.Jr2) <> "D" Then
            If UCase(WSREC.Local) = "M" Then
                ' A patient under 6, or a female patient with Gongje "1", gets the 20-series code;
                ' anyone else gets the 10-series code. For example, Age 30, Sex "F", Gongje "1" at
                ' an "M" site gives AH421.
                If adR.jrR.Age < 6 Or (UCase(adR.jrR.Sex) = "F" And Trim(adR.jrR.Gongje) = "1") Then
                    aHCode = "AH421"
                Else
                    aHCode = "AH411"
                End If
            Else
                If adR.jrR.Age < 6 Or (UCase(adR.jrR.Sex) = "F" And Trim(adR.jrR.Gongje) = "1") Then
                    aHCode = "AH420"
                Else
                    aHCode = "AH410"
                End If
            End If

            If Trim(aHCode) <> "" Then
                If ysAdd(aHCode, adR.jrR, oJyR, False, 0, "000", 0, 0, "", "", False, "0", "", "", False, 0, False, False, Nothing, 0, False, "", "", "", "", "", "", "") Then
                    With oJyR
                        Dim nJy As Integer
                        nJy = UBound(adR.jyR) + 1
                        ReDim Preserve adR.jyR(nJy)
                        adR.jyR(nJy) = oJyR
                        adR.jyR(nJy).Jy9 = adR.jyR(nJy).Jkymd
                    End With
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Follows the same date, Jr2 and patient rules as coronaConfrontationTherapyAdd. The code pair
    ''' is chosen by WSREC.HanLocalYn instead of Local, and the item is built through
    ''' AddHanbangClaimItem, which takes a shorter argument list than ysAdd.
    ''' </summary>
    Public Sub coronaConfrontationTherapyAddH(ByRef adR As clsCalculateStructure.calculateDateRecord)
        Dim aHCode As String
        Dim oJyR As New clsCalculateStructure.jyRecord

        If Trim(adR.jrR.Ymd) < "20230831" AndAlso UCase(adR.jrR.Jr2) <> "D" Then
            If WSREC.HanLocalYn Then
                ' With HanLocalYn True, the under-6 or female-with-Gongje-"1" case gives 90225 and
                ' other patients give 90221. With HanLocalYn False, the same cases give 90224 and
                ' 90220.
                If adR.jrR.Age < 6 Or (UCase(adR.jrR.Sex) = "F" And Trim(adR.jrR.Gongje) = "1") Then
                    aHCode = "90225"
                Else
                    aHCode = "90221"
                End If
            Else
                If adR.jrR.Age < 6 Or (UCase(adR.jrR.Sex) = "F" And Trim(adR.jrR.Gongje) = "1") Then
                    aHCode = "90224"
                Else
                    aHCode = "90220"
                End If
            End If

            If Trim(aHCode) <> "" Then
                If AddHanbangClaimItem(aHCode, adR.jrR, oJyR, False, 0, "000", 0, 0, "", "", False, "0", "", "", False, 0, False, False, Nothing, "", "", "", "", "") Then
                    With oJyR
                        Dim nJy As Integer
                        nJy = UBound(adR.jyR) + 1
                        ReDim Preserve adR.jyR(nJy)
                        adR.jyR(nJy) = oJyR
                        adR.jyR(nJy).Jy9 = adR.jyR(nJy).Jkymd
                    End With
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Unlike the other Subs, this one has no date cut-off.
    ''' </summary>
    Public Sub nonConfrontTherapyAdd(ByRef adR As clsCalculateStructure.calculateDateRecord)
        Dim aHCode As String
        Dim oJyR As New clsCalculateStructure.jyRecord

        ' A Ghyn flag of "Y" in adR.swR takes priority and always gives IC004, whatever the Chojae
        ' and Time values are.
        If UCase(adR.swR.Ghyn) = "Y" Then
            aHCode = "IC004"
        Else
            Select Case UCase(adR.jrR.Chojae)
                Case "3", "4"
                    ' For Chojae 3 to 6, a visit from 2000 onward or before 0700 gets IC003. For
                    ' example, Time "2130" or "0645" gives IC003, while "1400" gives IC002.
                    If Trim(adR.jrR.Time) >= "2000" Or Trim(adR.jrR.Time) < "0700" Then
                        aHCode = "IC003"
                    Else
                        aHCode = "IC002"
                    End If
                Case "5", "6"
                    If Trim(adR.jrR.Time) >= "2000" Or Trim(adR.jrR.Time) < "0700" Then
                        aHCode = "IC003"
                    Else
                        aHCode = "IC002"
                    End If
                ' Any other Chojae, including an empty value, falls back to IC001.
                Case Else
                    aHCode = "IC001"
            End Select
        End If

        If Trim(aHCode) <> "" Then
            ' Appends in the same way as the other Subs, copying Jkymd into Jy9 on the new last
            ' element.
            If ysAdd(aHCode, adR.jrR, oJyR, False, 0, "000", 0, 0, "", "", False, "0", "", "", False, 0, False, False, Nothing, 0, False, "", "", "", "", "", "", "") Then
                With oJyR
                    Dim nJy As Integer
                    nJy = UBound(adR.jyR) + 1
                    ReDim Preserve adR.jyR(nJy)
                    adR.jyR(nJy) = oJyR
                    adR.jyR(nJy).Jy9 = adR.jyR(nJy).Jkymd
                End With
            End If
        End If
    End Sub
End Class
