' Picks at most one claim item code from a record's grade, category and setup flags, then builds
' that item through a shared builder and appends it to the record's jyR array. The two public
' routines use the same decision tree and differ only in their code sets and builders: ysAdd for
' the AU codes and AddHanbangClaimItem for the numeric codes. The order of tests sets precedence:
' an excluded Chojae value first, then the kSetup4 flag, then WSREC.HanLocalYn, then
' hinfoSpecialCategory. A private helper splits a tab-separated string and removes a one-character
' kind prefix from one of its fields.
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon

Partial Public Class clsCalculate

    ''' <summary>
    ''' Because adR is passed ByRef, the grown jyR array reaches the caller.
    ''' </summary>
    Public Sub specialGradeAdd(ByRef adR As calculateDateRecord)

        ' cd stays empty when no branch matches, and the empty value makes the add step below do
        ' nothing.
        Dim cd As String = ""

        ' jRc starts as Nothing and is passed to the builder; whatever it holds after a True
        ' return is what gets appended.
        Dim jRc As jyRecord : jRc = Nothing
        Dim kLast As Integer

        ' Trimmed Weibgu "2" selects the first code family; any other value, blank included, falls
        ' to the Else family.
        If Trim(adR.jrR.Weibgu) = "2" Then
            Select Case UCase(adR.jrR.Chojae)
                ' Chojae "8" or "E" (UCase makes "e" match too, but there is no Trim) is left with
                ' no code, so nothing is added.
                Case "8", "E"
                Case Else
                    ' CInt(Saup) indexes WorkRecords, so a non-numeric Saup or an index outside
                    ' the array throws before any code is chosen.
                    If UCase(Trim(WorkRecords(CInt(adR.jrR.Saup)).kSetup4)) = "Y" Then
                        ' This Select has no Case Else, so a grade outside "1" to "3" adds
                        ' nothing.
                        Select Case Trim(adR.hinfoR.hinfoSpecialGrade)
                            Case "1"
                                cd = "AU911003"
                            Case "2"
                                cd = "AU912003"
                            Case "3"
                                cd = "AU913003"
                        End Select
                    Else
                        ' HanLocalYn is tested before the category, so when both hold, the local
                        ' codes win.
                        If WSREC.HanLocalYn = True Then
                            Select Case Trim(adR.hinfoR.hinfoSpecialGrade)
                                Case "1"
                                    cd = "AU951"
                                Case "2"
                                    cd = "AU952"
                                Case "3"
                                    cd = "AU953"
                                Case Else
                            End Select
                        ElseIf Trim(adR.hinfoR.hinfoSpecialCategory) = "1" Then
                            Select Case Trim(adR.hinfoR.hinfoSpecialGrade)
                                Case "1"
                                    cd = "AU931"
                                Case "2"
                                    cd = "AU932"
                                Case "3"
                                    cd = "AU933"
                                Case Else
                            End Select
                        Else
                            Select Case Trim(adR.hinfoR.hinfoSpecialGrade)
                                Case "1"
                                    cd = "AU911"
                                Case "2"
                                    cd = "AU912"
                                Case "3"
                                    cd = "AU913"
                                Case Else
                            End Select
                        End If
                    End If
            End Select
        Else
            ' The non-"2" family excludes only Chojae "7", so "8" and "E" get codes here.
            Select Case UCase(adR.jrR.Chojae)
                Case "7"
                Case Else
                    If UCase(Trim(WorkRecords(CInt(adR.jrR.Saup)).kSetup4)) = "Y" Then
                        Select Case Trim(adR.hinfoR.hinfoSpecialGrade)
                            Case "1"
                                cd = "AU901003"
                            Case "2"
                                cd = "AU902003"
                            Case "3"
                                cd = "AU903003"
                        End Select
                    Else
                        If WSREC.HanLocalYn = True Then
                            Select Case Trim(adR.hinfoR.hinfoSpecialGrade)
                                Case "1"
                                    cd = "AU941"
                                Case "2"
                                    cd = "AU942"
                                Case "3"
                                    cd = "AU943"
                                Case Else
                            End Select
                        ElseIf Trim(adR.hinfoR.hinfoSpecialCategory) = "1" Then
                            ' Example: Weibgu "1", Chojae "A", kSetup4 "n" (UCase gives "N"),
                            ' HanLocalYn False, category "1" and grade "2" reach this Select and
                            ' give cd "AU922".
                            Select Case Trim(adR.hinfoR.hinfoSpecialGrade)
                                Case "1"
                                    cd = "AU921"
                                Case "2"
                                    cd = "AU922"
                                Case "3"
                                    cd = "AU923"
                                Case Else
                            End Select
                        Else
                            Select Case Trim(adR.hinfoR.hinfoSpecialGrade)
                                Case "1"
                                    cd = "AU901"
                                Case "2"
                                    cd = "AU902"
                                Case "3"
                                    cd = "AU903"
                                Case Else
                            End Select
                        End If
                    End If
            End Select
        End If
        ' The padded fixed arguments pass through to ysAdd unchanged, and only the code and jrR
        ' vary per record.
        If Trim(cd) <> "" Then
            If Me.ysAdd(cd, adR.jrR, jRc, False, 0,
                        "000", 0, 0, "", "", False, "0",
                        "", "", False, 0, False, False, Nothing,
                        0, False, "", "", "", "", "", "", "") Then

                ' jyR must already be an allocated array, because UBound on Nothing throws. If
                ' UBound is 4, kLast is 5 and the array grows to six slots.
                kLast = UBound(adR.jyR) + 1

                ' Preserve keeps the existing items, and the new item goes in the single added
                ' slot.
                ReDim Preserve adR.jyR(kLast)
                adR.jyR(kLast) = jRc
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the same branching and precedence as specialGradeAdd but with the numeric code set, and
    ''' builds the item through AddHanbangClaimItem, which takes a shorter argument list.
    ''' </summary>
    Public Sub specialGradeAddH(ByRef adR As calculateDateRecord)

        Dim cd As String = ""

        Dim jRc As jyRecord : jRc = Nothing
        Dim kLast As Integer

        If Trim(adR.jrR.Weibgu) = "2" Then
            Select Case UCase(adR.jrR.Chojae)
                Case "8", "E"
                Case Else
                    ' As in the AU routine, a kSetup4 of "Y" on the WorkRecords entry overrides
                    ' the local flag and the category, and a grade outside "1" to "3" yields no
                    ' code.
                    If UCase(Trim(WorkRecords(CInt(adR.jrR.Saup)).kSetup4)) = "Y" Then
                        Select Case Trim(adR.hinfoR.hinfoSpecialGrade)
                            Case "1"
                                cd = "13911003"
                            Case "2"
                                cd = "13912003"
                            Case "3"
                                cd = "13913003"
                        End Select
                    Else
                        If WSREC.HanLocalYn = True Then
                            Select Case Trim(adR.hinfoR.hinfoSpecialGrade)
                                Case "1"
                                    cd = "13951"
                                Case "2"
                                    cd = "13952"
                                Case "3"
                                    cd = "13953"
                                Case Else
                            End Select
                        ElseIf Trim(adR.hinfoR.hinfoSpecialCategory) = "1" Then
                            Select Case Trim(adR.hinfoR.hinfoSpecialGrade)
                                Case "1"
                                    cd = "13931"
                                Case "2"
                                    cd = "13932"
                                Case "3"
                                    cd = "13933"
                                Case Else
                            End Select
                        Else
                            Select Case Trim(adR.hinfoR.hinfoSpecialGrade)
                                Case "1"
                                    cd = "13911"
                                Case "2"
                                    cd = "13912"
                                Case "3"
                                    cd = "13913"
                                Case Else
                            End Select
                        End If
                    End If
            End Select
        Else
            Select Case UCase(adR.jrR.Chojae)
                Case "7"
                Case Else
                    If UCase(Trim(WorkRecords(CInt(adR.jrR.Saup)).kSetup4)) = "Y" Then
                        Select Case Trim(adR.hinfoR.hinfoSpecialGrade)
                            Case "1"
                                cd = "13901003"
                            Case "2"
                                cd = "13902003"
                            Case "3"
                                cd = "13903003"
                        End Select
                    Else
                        If WSREC.HanLocalYn = True Then
                            Select Case Trim(adR.hinfoR.hinfoSpecialGrade)
                                Case "1"
                                    cd = "13941"
                                Case "2"
                                    cd = "13942"
                                Case "3"
                                    cd = "13943"
                                Case Else
                            End Select
                        ElseIf Trim(adR.hinfoR.hinfoSpecialCategory) = "1" Then
                            Select Case Trim(adR.hinfoR.hinfoSpecialGrade)
                                Case "1"
                                    cd = "13921"
                                Case "2"
                                    cd = "13922"
                                Case "3"
                                    cd = "13923"
                                Case Else
                            End Select
                        Else
                            Select Case Trim(adR.hinfoR.hinfoSpecialGrade)
                                Case "1"
                                    cd = "13901"
                                Case "2"
                                    cd = "13902"
                                Case "3"
                                    cd = "13903"
                                Case Else
                            End Select
                        End If
                    End If
            End Select
        End If
        If Trim(cd) <> "" Then
            ' A False return leaves jyR untouched even though cd was set.
            If Me.AddHanbangClaimItem(cd, adR.jrR, jRc, False, 0,
                         "000", 0, 0, "", "", False, "0",
                         "", "", False, 0, False, False, Nothing,
                         "", "", "", "", "") Then

                ' The same append-by-one growth as specialGradeAdd, so jyR must already be
                ' allocated.
                kLast = UBound(adR.jyR) + 1

                ReDim Preserve adR.jyR(kLast)
                adR.jyR(kLast) = jRc
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the chosen field without its first character and reports that character through
    ''' baseKind. The second tab-separated field is used when isSisul is True, and the first field
    ''' otherwise.
    ''' </summary>
    Private Function meonheoSlice(ByVal jrEtc9 As String, ByRef baseKind As String, Optional ByVal isSisul As Boolean = False) As String


        Dim retV As String = ""
        Dim sp() As String


        ' A string with no tab still gives a one-element array, so sp(0) is always present for
        ' non-empty input.
        sp = Split(jrEtc9, vbTab)
        ' In this branch the default kind is "7". If there is no second field, that default stands
        ' and the return value stays empty.
        If isSisul = True Then
            baseKind = "7"
            If UBound(sp) >= 1 Then
                baseKind = Left(sp(1), 1)
                ' Val of a non-digit character, an empty string and "0" are all 0, so each of
                ' these falls back to "7". Example: sp(1) = "3ABC" gives baseKind "3" and returns
                ' "ABC".
                If Val(baseKind) = 0 Then
                    baseKind = "7"
                End If
                retV = Mid(sp(1), 2)
            End If
        Else
            baseKind = "6"
            ' Only the first character is tested, so "12X" yields kind "1" and returns "2X".
            baseKind = Left(sp(0), 1)
            ' A leading "0", a letter or an empty field each falls back to kind "6".
            If Val(baseKind) = 0 Then
                baseKind = "6"
            End If
            ' Mid from position 2 drops the kind character. For a one-character or empty field it
            ' returns an empty string.
            retV = Mid(sp(0), 2)
        End If

        Return retV

    End Function

End Class
