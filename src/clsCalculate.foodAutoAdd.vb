' Turns one day's meal records into claim lines on a calculation date record. foodAutoAdd reads
' the besiklist row for the record's site, chart and date, and collects the code fields of each
' meal slot that is not cancelled. It then passes each code to foodCodeAdd, skipping slots
' according to the itR flags and dates. LDRGAddedCode builds one jyRecord through
' AddHanbangClaimItem or ysAdd and appends it to adR.jyR. Both methods take adR by reference, so
' each addition lands in the caller's record.
Imports pelnodexModCommon
Imports MySql.Data.MySqlClient

Partial Public Class clsCalculate

    ''' <summary>
    ''' tHanbang picks which builder runs. Each builder gets a fresh jyRecord and fixed default
    ''' arguments, and adR.jyR is left unchanged unless the builder returns True.
    ''' </summary>
    Public Sub LDRGAddedCode(ByRef adR As ixdeRelStructure.clsCalculateStructure.calculateDateRecord, ByRef ysCode As String, Optional ByVal tHanbang As Boolean = False)

        Dim newJy As ixdeRelStructure.clsCalculateStructure.jyRecord

        Dim dynamicIndex As Integer
        newJy = New ixdeRelStructure.clsCalculateStructure.jyRecord

        If tHanbang = True Then

            If AddHanbangClaimItem(ysCode, adR.jrR, newJy, False, 0, "000", 0, 0, "", "", False, "0", "", "", False, 0, False, False, Nothing, "", "", "", "", "") = True Then
                ' The array grows by exactly one slot. With UBound 4 the new index is 5: ReDim
                ' Preserve keeps entries 0 to 4, and the new record goes into slot 5.
                dynamicIndex = UBound(adR.jyR) + 1
                ReDim Preserve adR.jyR(dynamicIndex)
                adR.jyR(dynamicIndex) = newJy
            End If
        Else

            If ysAdd(ysCode, adR.jrR, newJy, False, 0, "000", 0, 0, "", "", False, "0", "", "", False, 0, False, False, Nothing, 0, False, "", "", "", "", "", "", "") = True Then
                dynamicIndex = UBound(adR.jyR) + 1
                ReDim Preserve adR.jyR(dynamicIndex)
                adR.jyR(dynamicIndex) = newJy

            End If
        End If


    End Sub
    ''' <summary>
    ''' Nothing is added when no besiklist row matches. Only the first returned row is read, even if
    ''' several match.
    ''' </summary>
    Public Sub foodAutoAdd(ByRef adR As ixdeRelStructure.clsCalculateStructure.calculateDateRecord, _
                          ByVal itR As ixdeRelStructure.clsCalculateStructure.ittRecord, _
                          ByRef Jongbl As String, ByRef Chungymd As String, Optional ByRef onGumsaek As Boolean = False, _
                          Optional ByVal tHanbang As Boolean = False, Optional ByVal otherIndex As String = "")

        Dim sqls As String

        Dim itDat As DataTable

        Dim bgubun(3) As String
        Dim bname(3) As String
        Dim gname(3) As String
        Dim ggubun(3) As String
        Dim bsaek(3) As String

        Dim i As Integer

        Dim itemGubun As String
        Dim dRegCk As String
        Dim itemCode As String

        Dim gcPrtDate As Boolean = False

        ' The check-flag filter turns on only when Setup123 is Y, Setup124 formats as a valid date
        ' and Setup124 is not after the record date. The last test compares trimmed strings, which
        ' orders correctly only for digit dates of equal length.
        If UCase(WSREC.Setup123) = "Y" And IsDate(Format(modCommon.myVal(WSREC.Setup124), "0000-00-00")) = True And Trim(WSREC.Setup124) <= Trim(adR.jrR.Ymd) Then

            gcPrtDate = True

        End If

        ' Each value is prefixed with "" so that a Nothing field becomes an empty string before it
        ' is escaped.
        sqls = " SELECT * FROM besiklist "
        sqls = sqls & " WHERE bl_saup = '" & MySqlHelper.EscapeString("" & adR.jrR.Saup) & "' "
        sqls = sqls & " AND bl_chart = '" & MySqlHelper.EscapeString("" & adR.jrR.Chart) & "' "
        sqls = sqls & " AND bl_ymd = '" & MySqlHelper.EscapeString("" & adR.jrR.Ymd) & "' "


        ' With the filter on, at least one slot's check flag must be 1.
        If gcPrtDate = True Then
            sqls = sqls & " AND ( bl_b_chk = '1' OR bl_l_chk = '1' OR bl_d_chk = '1' OR bl_k_chk = '1' ) "
        End If

        sqls = sqls & " AND ( bl_b_cancel <> '1' OR bl_l_cancel <> '1' OR bl_d_cancel <> '1' OR  bl_k_cancel <> '1' ) "

        itDat = modCommon.My_SELECT(modCommon.myCon, sqls, WSREC.DBDir)

        ' The table is disposed before the early exit so that it is not held when there is nothing
        ' to add.
        If itDat.Rows.Count = 0 Then

            itDat.Dispose()
            itDat = Nothing

            Exit Sub
        End If


        ' Slots 0 to 3 are breakfast, lunch, dinner and snack, in that order. bsaek defaults to 0,
        ' so a slot that is not loaded never counts as flagged.
        For i = 0 To 3

            bgubun(i) = ""
            bname(i) = ""
            bsaek(i) = "0"

        Next

        '아침 
        If Trim(itDat.Rows(0).Item("bl_b_cancel") & "") <> "1" And (gcPrtDate = False Or (gcPrtDate = True And _
           Trim(itDat.Rows(0).Item("bl_b_chk") & "") = "1")) Then

            ' A slot is loaded only if its cancel flag is not 1 and, when the filter is on, its
            ' check flag is 1. Concatenating each field with "" makes a database null read as an
            ' empty string.
            bgubun(0) = Trim(itDat.Rows(0).Item("bl_b_gubun") & "")
            gname(0) = Trim(itDat.Rows(0).Item("bl_b_name") & "")

            bname(0) = Trim(itDat.Rows(0).Item("bl_b_bgubun") & "")
            ggubun(0) = Trim(itDat.Rows(0).Item("bl_b_bname") & "")

            bsaek(0) = Trim(itDat.Rows(0).Item("bl_b_rein") & "")

        End If


        '점심 
        If Trim(itDat.Rows(0).Item("bl_l_cancel") & "") <> "1" And (gcPrtDate = False Or (gcPrtDate = True And _
           Trim(itDat.Rows(0).Item("bl_l_chk") & "") = "1")) Then

            bgubun(1) = Trim(itDat.Rows(0).Item("bl_l_gubun") & "")
            gname(1) = Trim(itDat.Rows(0).Item("bl_l_name") & "")

            bname(1) = Trim(itDat.Rows(0).Item("bl_l_bgubun") & "")
            ggubun(1) = Trim(itDat.Rows(0).Item("bl_l_bname") & "")

            bsaek(1) = Trim(itDat.Rows(0).Item("bl_l_rein") & "")

        End If


        '저녁 
        If Trim(itDat.Rows(0).Item("bl_d_cancel") & "") <> "1" And (gcPrtDate = False Or (gcPrtDate = True And _
           Trim(itDat.Rows(0).Item("bl_d_chk") & "") = "1")) Then

            bgubun(2) = Trim(itDat.Rows(0).Item("bl_d_gubun") & "")
            gname(2) = Trim(itDat.Rows(0).Item("bl_d_name") & "")

            bname(2) = Trim(itDat.Rows(0).Item("bl_d_bgubun") & "")
            ggubun(2) = Trim(itDat.Rows(0).Item("bl_d_bname") & "")

            bsaek(2) = Trim(itDat.Rows(0).Item("bl_d_rein") & "")

        End If

        '간식 
        If Trim(itDat.Rows(0).Item("bl_k_cancel") & "") <> "1" And (gcPrtDate = False Or (gcPrtDate = True And _
           Trim(itDat.Rows(0).Item("bl_k_chk") & "") = "1")) Then

            bgubun(3) = Trim(itDat.Rows(0).Item("bl_k_gubun") & "")
            gname(3) = Trim(itDat.Rows(0).Item("bl_k_name") & "")

            bname(3) = Trim(itDat.Rows(0).Item("bl_k_bgubun") & "")
            ggubun(3) = Trim(itDat.Rows(0).Item("bl_k_bname") & "")

            bsaek(3) = Trim(itDat.Rows(0).Item("bl_k_rein") & "")

        End If

        Dim feChk As Boolean

        Dim ychk As String

        ' This is read before the table is disposed, because the row cannot be read afterwards.
        ychk = Trim(itDat.Rows(0).Item("bl_ycheck") & "")


        itDat.Dispose()
        itDat = Nothing

        feChk = False

        ' When the first reInIndex character is 1 and Ibymd equals the record date, only slots
        ' whose bsaek is 1 are processed. When instead the second character is 1 and itTeymd
        ' equals the date, slots whose bsaek is 1 are skipped. Every other slot is processed.
        For i = 0 To 3

            If Left(itR.reInIndex, 1) = "1" And Trim(itR.Ibymd) = Trim(adR.jrR.Ymd) Then

                If Trim(bsaek(i)) = "1" Then

                    GoTo feAuto

                End If

                GoTo feNext

            ElseIf Mid(itR.reInIndex, 2, 1) = "1" And Trim(itR.itTeymd) = Trim(adR.jrR.Ymd) AndAlso Trim(bsaek(i)) = "1" Then

                GoTo feNext

            End If


feAuto:


            ' The code is split by position: for XY3AB, itemGubun is XY, itemCode is 3 and dRegCk
            ' is AB.
            If Trim(bgubun(i)) <> "" And Trim(gname(i)) <> "" Then

                itemGubun = Left(bgubun(i), 2)
                itemCode = Mid(bgubun(i), 3, 1)
                dRegCk = Mid(bgubun(i), 4, 2)

                foodCodeAdd(adR, Jongbl, Chungymd, itemGubun, itemCode, dRegCk, onGumsaek, feChk, ychk, tHanbang, otherIndex)

            End If

            ' This test runs after the first call and reads onGumsaek as it stands at that point.
            ' The second code is added with False flags, an empty ychk and an empty otherIndex.
            If onGumsaek = False And Trim(bname(i)) <> "" And Trim(ggubun(i)) <> "" Then

                itemGubun = Left(bname(i), 2)
                itemCode = Mid(bname(i), 3, 1)
                dRegCk = Mid(bname(i), 4, 2)

                foodCodeAdd(adR, Jongbl, Chungymd, itemGubun, itemCode, dRegCk, False, False, "", tHanbang, "")

            End If

feNext:

        Next

    End Sub


End Class
