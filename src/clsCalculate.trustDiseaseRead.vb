' Builds a query for the disease rows attached to trust-list entries matching a chart, collects
' the rows that pass validation and filter rules, and appends them to a caller-supplied jsRecord
' array. The itR record steers both the SQL (which tl_dpindex values qualify) and the in-memory
' filtering by Sanghae, while checkTrue and notSkCheck turn optional checks on. Rejected rows add
' codes to errorCodes through errorCodeMerge. The Boolean result reports whether jsR ended up with
' at least one usable slot.
Option Strict Off
Option Explicit On

Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon
Imports MySql.Data.MySqlClient
Partial Public Class clsCalculate

    ''' <summary>
    ''' jsR is passed ByRef and grown in place, so existing entries are kept and new rows are
    ''' appended after them. Returns False on the early exclusion, on any exception, or when jsR
    ''' holds nothing past index 0 and notSkCheck is off.
    ''' </summary>
    Function trustDiseaseRead(ByRef jsR() As jsRecord, Saup As String, Weibgu As String,
                            Chart As String, Yuhyung As String, Jinchal As String, Ymd As String,
                            ByRef itR As ittRecord, ByRef swR As swRecord,
                            Optional Sex As String = "", Optional checkTrue As Boolean = False,
                            Optional ByRef errorCodes As String = "", Optional notSkCheck As Boolean = False,
                            Optional Eymd As String = "") As Boolean

        Dim rssTl As DataTable
        Dim strSql As String
        Dim jsS As Integer
        Dim lSS As jsRecord

        Dim strSkcode As String
        errorCodes = ""

        ' These vCode values under Jaboyn "3" return False without querying or touching jsR.
        If Trim(itR.Jaboyn) = "3" AndAlso (UCase(itR.vCode) = "Z002" Or UCase(itR.vCode) = "Z007" Or
            UCase(itR.vCode) = "Z008" Or UCase(itR.vCode) = "Z009") Then
            trustDiseaseRead = False
            Exit Function
        End If

        Try
            strSql = " SELECT * FROM trustlist, trustdisease, sk "
            strSql = strSql & " WHERE tl_auto = td_tlauto "
            strSql = strSql & " AND tl_ymd = td_ymd "
            ' The correlated subquery joins each disease code to its latest sk row dated on or
            ' before td_ymd, so one sk version is used per disease row.
            strSql = strSql & " AND td_skcode = sk_code AND sk_ymd = ( SELECT sk_ymd FROM sk WHERE sk_code = td_skcode AND sk_ymd <= td_ymd ORDER BY sk_ymd DESC LIMIT 1 ) "
            strSql = strSql & " AND tl_saup = '" & MySqlHelper.EscapeString(If(Saup, "")) & "' "
            strSql = strSql & " AND tl_chart = '" & MySqlHelper.EscapeString(If(Chart, "")) & "' "
            strSql = strSql & " AND tl_yuhyung = '" & MySqlHelper.EscapeString(If(Yuhyung, "")) & "' "
            ' A non-blank Eymd switches to range mode, Ymd to Eymd inclusive, and ignores Jinchal.
            ' Otherwise both Jinchal and an exact Ymd must match.
            If Trim(Eymd) <> "" Then
                strSql = strSql & " AND tl_ymd >= '" & MySqlHelper.EscapeString(If(Ymd, "")) & "' "
                strSql = strSql & " AND tl_ymd <= '" & MySqlHelper.EscapeString(If(Eymd, "")) & "' "
            Else
                strSql = strSql & " AND tl_jinchal = '" & MySqlHelper.EscapeString(If(Jinchal, "")) & "' "
                strSql = strSql & " AND tl_ymd = '" & MySqlHelper.EscapeString(If(Ymd, "")) & "' "
            End If
            If Trim(itR.Jaboyn) = "3" Then
                Select Case UCase(itR.vCode)
                    Case "Z000"
                        strSql = strSql & " AND tl_dpindex = '3' "
                    Case "Z001"
                        strSql = strSql & " AND tl_dpindex = '4' "
                    Case Else
                        ' Kwamok is compared as a string, so "55" falls inside the "49" to "61"
                        ' range.
                        If Trim(itR.Kwamok) >= "49" And
                        Trim(itR.Kwamok) <= "61" Then
                            strSql = strSql & " AND tl_dpindex IN ( '1', '2' ) "
                        Else
                            strSql = strSql & " AND tl_dpindex = '1' "
                        End If
                End Select
            Else
                ' This is a string comparison, so only tl_dpindex values sorting before "1"
                ' qualify when Jaboyn is not "3".
                strSql = strSql & " AND tl_dpindex < '1' "
            End If
            strSql = strSql & " AND tl_dc <> '1' "
            strSql = strSql & " AND td_dc <> '1' "
            ' The sort order fixes the order in which accepted rows are appended to jsR.
            strSql = strSql & " ORDER BY td_ymd ASC, td_dup ASC "
            rssTl = My_SELECT(myCon, strSql, WSREC.DBDir)
            If rssTl.Rows.Count = 0 Then
                rssTl.Dispose()
                rssTl = Nothing
            Else
                jsS = UBound(jsR)
                ' A single slot with an empty skCode is treated as an unused placeholder. For
                ' example, UBound 1 with a blank jsR(1) gives jsS = 0, so the first accepted row
                ' overwrites jsR(1) and the next goes to jsR(2).
                If jsS = 1 AndAlso jsR(1).skCode = "" Then
                    jsS = 0
                End If

                For Each acBRow As DataRow In rssTl.Rows
                    lSS = tdReadFromRs(acBRow)
                    lSS.skGubun = "2"
                    lSS.skSex = Trim(acBRow("sk_sex") & "")
                    lSS.Imperfect = Trim(acBRow("sk_imperfect") & "")
                    lSS.Jungji = Trim(acBRow("sk_etc1") & "")
                    lSS.skDRG = Trim(acBRow("sk_etc2") & "")
                    lSS.notMain = Trim(acBRow("sk_notmain") & "")

                    ' With checkTrue, skCode is replaced by sk_chcode and the route fields come
                    ' from itR before validation.
                    If checkTrue Then
                        strSkcode = Trim(acBRow("sk_chcode") & "")
                        lSS.skCode = strSkcode
                        lSS.Chakgyungro = itR.Doload
                        lSS.Ibgyungro = itR.Ibload

                        ' Each failed check merges one code and skips the row, so a row records
                        ' only the first check it fails.
                        If Not notSkCheck Then
                            If Val(lSS.Kwamok) < 0 Or Not IsNumeric(lSS.Kwamok) Then
                                errorCodes = errorCodeMerge(errorCodes, "24", "", lSS.skCode, strSkcode, lSS.skMyung)
                                GoTo nextRS
                            End If
                            If ktMyungSeek("16" & lSS.Kwamok) = "" Then
                                errorCodes = errorCodeMerge(errorCodes, "24", "", lSS.skCode, strSkcode, lSS.skMyung)
                                GoTo nextRS
                            End If
                            ' Jungji and Ymd are compared as strings, so a non-blank Jungji dated
                            ' on or before the row's Ymd rejects it.
                            If Trim(lSS.Jungji) <> "" And Trim(lSS.Jungji) <= Trim(lSS.Ymd) Then
                                errorCodes = errorCodeMerge(errorCodes, "56", "", lSS.skCode, strSkcode, lSS.skMyung)
                                GoTo nextRS
                            End If
                            ' A mismatch is flagged only when both sexes are explicitly M or F. A
                            ' blank on either side passes.
                            If (UCase(Sex) = "M" And UCase(lSS.skSex) = "F") Or
                                (UCase(Sex) = "F" And UCase(lSS.skSex) = "M") Then
                                errorCodes = errorCodeMerge(errorCodes, "45", "", lSS.skCode, strSkcode, lSS.skMyung)
                                GoTo nextRS
                            End If
                            If Trim(lSS.Imperfect) = "1" Then
                                errorCodes = errorCodeMerge(errorCodes, "48", "", lSS.skCode, strSkcode, lSS.skMyung)
                                GoTo nextRS
                            End If
                        End If
                    End If

                    ' Sanghae filtering depends on Jaboyn. "2" keeps only "E", "3" keeps the
                    ' listed set and then applies the vCode rules, "5" keeps only "2", and any
                    ' other value rejects that same listed set.
                    Select Case Trim(itR.Jaboyn)
                        Case "2"
                            If UCase(lSS.Sanghae) <> "E" Then
                                GoTo nextRS
                            End If
                        Case "3"
                            Select Case UCase(lSS.Sanghae)
                                Case "D", "F", "I", "M", "N", "E", "R", "S", "T", "2", "4"
                                Case Else
                                    GoTo nextRS
                            End Select
                            Select Case UCase(itR.vCode)
                                Case "Z000", "Z001"
                                    If UCase(lSS.Sanghae) <> "M" Then
                                        GoTo nextRS
                                    End If
                                Case "Z002", "Z007", "Z008", "Z009"
                                    If UCase(lSS.Sanghae) <> "4" Then
                                        GoTo nextRS
                                    End If
                                Case Else
                                    ' A non-blank It7 that sorts at or after "1" requires Sanghae
                                    ' to equal It7, ignoring case.
                                    If Trim(itR.It7) >= "1" And UCase(itR.It7) <> UCase(lSS.Sanghae) Then
                                        GoTo nextRS
                                    End If
                            End Select
                        Case "5"
                            Select Case UCase(lSS.Sanghae)
                                Case "2"
                                Case Else
                                    GoTo nextRS
                            End Select
                        Case Else
                            Select Case UCase(lSS.Sanghae)
                                Case "D", "E", "F", "I", "M", "N", "2", "R", "S", "T", "4"
                                    GoTo nextRS
                            End Select
                    End Select

                    ' A row is appended only when skCodeExist returns False. Each append grows the
                    ' array by one element with ReDim Preserve.
                    If Not skCodeExist(jsR, lSS, jsS) Then
                        jsS = jsS + 1
                        ReDim Preserve jsR(jsS)
                        jsR(jsS) = lSS
                    End If
nextRS:
                Next
                rssTl.Dispose()
                rssTl = Nothing
            End If

            ' When nothing was added to an empty array, jsR is still resized to hold index 1 so
            ' callers can index it. The result is then True only when notSkCheck is set.
            If UBound(jsR) < 1 Then
                ReDim Preserve jsR(1)
                If notSkCheck Then
                    trustDiseaseRead = True
                    Exit Function
                End If
                trustDiseaseRead = False
                Exit Function
            End If
            trustDiseaseRead = True
        Catch ex As Exception
            ' Any failure during the query or the loop is logged and returns False. Rows appended
            ' before the failure stay in jsR.
            ErrLog2(ex.Message, True)
            trustDiseaseRead = False
        End Try

    End Function

End Class
