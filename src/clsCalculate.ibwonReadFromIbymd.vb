' Loads records by joining the it and ich tables on it_auto = ch_itauto and returns the first
' matching row as an ittRecord through ittReadFromRs. The lookup key varies: record numbers, chart
' with admission day and segment start, or chart with a reference day. Each query is built as
' text, with string inputs mostly passed through sqlEscape, and run by My_SELECT on the shared
' myCon connection. A failure either shows a message box unless NONMSGBOX is set or, in
' ibwonReadFromIbymd's check mode, adds codes through errorCodeMerge. Smaller helpers read a
' single ich row, earlier or later ich segments, a per-person value in nmsgdis and a child-age
' rule.
Imports pelnodexRefInterface
Imports MySql.Data.MySqlClient
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexVarSetup.modVarSetupFunc
Imports pelnodexModCommon.modCommon
Imports System.Windows.Forms
Imports pelnodexModels.mdYeyakConfirm
Partial Public Class clsCalculate
    ''' <summary>
    ''' Finds one it/ich pair by both its it_auto and ch_auto keys, then also requires chart,
    ''' admission day, ch_jabo and ch_etc7 to match, so those filters only confirm the pair. Returns
    ''' True with itR filled from the first row, or False when nothing matches or an exception is
    ''' logged.
    ''' </summary>
    Public Function ibwonReadFromChart(ByRef itR As ittRecord, ByRef itAuto As Double, ByRef chAuto As Double, ByRef Chart As String, ByRef Ibymd As String, ByRef Yuhyung As String, Optional ByRef Jumin As String = "", Optional ByRef Suname As String = "", Optional ByVal Kwamok As String = "", Optional ByVal itJabo As String = "", Optional ByVal itVCode As String = "", Optional ByVal Sanghae As String = "") As Boolean
        Dim mySQL As String = "", i As Integer
        Dim tDt As DataTable
        Dim tDr As DataRow
        Try
            mySQL = " SELECT it.* ,ich.* FROM it,ich "
            mySQL &= " WHERE it_auto = ch_itauto "
            mySQL &= " AND it_auto = " & itAuto & " "
            mySQL &= " AND ch_auto = " & chAuto & " "
            mySQL &= " AND it_chart = '" & sqlEscape(Chart) & "' "
            mySQL &= " AND it_ibymd = '" & sqlEscape(Ibymd) & "' "
            mySQL &= " AND ch_jabo = '" & sqlEscape(itJabo) & "' "
            mySQL &= " AND ch_etc7 = '" & sqlEscape(itVCode) & "' "
            ' ch_etc5 is filtered only when itJabo is "3". A Sanghae that is blank or below "1" as
            ' text matches any ch_etc5 below '1' instead of an exact value, so a call without
            ' Sanghae still finds rows.
            If Trim(itJabo) = "3" Then
                '20230208 자보는 청구받을 상해등급이 다를 수 도 있음
                If Trim(Sanghae) < "1" Then
                    mySQL &= " AND ch_etc5 < '1' "
                Else
                    mySQL &= " AND ch_etc5 = '" & sqlEscape(Sanghae) & "' "
                End If
            End If
            ' ch_kwamok is split at '80' by text comparison. With no Kwamok the shared HANBANG
            ' flag picks the side; otherwise Val(Kwamok) does, so "81" selects >= '80' and "12"
            ' selects < '80'.
            If Trim(Kwamok) = "" Then
                If HANBANG = True Then
                    mySQL &= " AND ch_kwamok >= '80' "
                Else
                    mySQL &= " AND ch_kwamok < '80' "
                End If
            Else
                If Val(Kwamok) >= 80 Then
                    mySQL &= " AND ch_kwamok >= '80' "
                Else
                    mySQL &= " AND ch_kwamok < '80' "
                End If
            End If
            tDt = My_SELECT(myCon, mySQL, WSREC.DBDir)
            If tDt.Rows.Count = 0 Then
                tDt.Dispose() : tDt = Nothing
                If NONMSGBOX = False Then
                    Msg("입퇴원등록된 자료가 아닙니다.확인하세요.", MessageBoxButtons.OK, 1, "")
                End If
                Return False
            End If

            ' Only the first row is read. This query has no ORDER BY, so when several rows match,
            ' the database decides which one comes first.
            tDr = tDt.Rows(0)
            itR = ittReadFromRs(tDr, Jumin, Suname, "", False)

            tDt.Dispose() : tDt = Nothing

            ' When NONMSGBOX is False, a blank Yuhyung or Chungymd on the loaded record shows a
            ' message and returns False.
            If Trim(itR.Yuhyung) = "" Then
                If NONMSGBOX = False Then
                    Msg("유형이 없습니다. 확인하세요.", MessageBoxButtons.OK, 1, "")
                    Return False
                End If
            End If

            If Trim(itR.Chungymd) = "" Then
                If NONMSGBOX = False Then
                    Msg("시작일자가 없습니다. 확인하세요", MessageBoxButtons.OK, 1, "")
                    Return False
                End If
            End If
            Return True
        Catch ex2 As Exception
            ErrLog2(ex2.Message, True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads one ich row by ch_auto into ichR and returns True only when a row exists. When nothing
    ''' matches, ichR is left as passed in. An exception is logged and returns False.
    ''' </summary>
    Public Function ichReadFromAuto(ByVal chAuto As Double, ByRef ichR As ichRecord) As Boolean
        Dim mySQL As String
        Dim tDt As DataTable
        Dim tDr As DataRow
        Try
            mySQL = " SELECT * FROM ich "
            mySQL &= " WHERE ch_auto = " & chAuto & " "

            tDt = My_SELECT(myCon, mySQL, WSREC.DBDir)
            If tDt.Rows.Count = 0 Then
                ichReadFromAuto = False
            Else
                tDr = tDt.Rows(0)
                ichR = ichReadFromRs(tDr)
                ichReadFromAuto = True
            End If

            tDt.Dispose() : tDt = Nothing
        Catch ex As Exception
            ErrLog2(ex.Message, True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Finds the it/ich pair for Chart and Yuhyung that is in effect on Ymd. The it row must start
    ''' by Ymd, or on Ibymd exactly when Ibymd is given, and have a blank or later it_teymd. The ich
    ''' row must start by Ymd and have a blank or later ch_endymd.
    ''' </summary>
    Public Function ibwonReadFromYmd(ByRef itR As ittRecord, ByRef Chart As String, ByRef Yuhyung As String, ByRef Ymd As String, Optional ByRef Jumin As String = "", Optional ByRef Suname As String = "", Optional ByVal Kwamok As String = "", Optional ByVal fromYongsu As Boolean = False, Optional ByVal Ibymd As String = "") As Boolean
        Dim mySQL As String = "", i As Integer
        Dim tDt As DataTable
        Dim tDr As DataRow
        ' itR is reset before any query, so every failure path leaves callers an initialized
        ' record.
        itR.Initialize()
        Try
            mySQL = " SELECT it.* ,ich.* FROM it,ich "
            mySQL &= " WHERE it_auto = ch_itauto "

            mySQL &= " AND it_chart = '" & sqlEscape(Chart) & "' "
            mySQL &= " AND ch_yuhyung = '" & sqlEscape(Yuhyung) & "' "
            If Trim(Ibymd) <> "" Then
                mySQL &= " AND it_ibymd = '" & sqlEscape(Ibymd) & "' "
            Else
                mySQL &= " AND it_ibymd <= '" & sqlEscape(Ymd) & "' "
            End If
            mySQL &= " AND ( it_teymd = '' OR ( it_teymd <> '' AND it_teymd >= '" & sqlEscape(Ymd) & "' ) ) "
            mySQL &= " AND ch_startymd <= '" & sqlEscape(Ymd) & "' "
            mySQL &= " AND ( ch_endymd = '' OR ( ch_endymd <> '' AND ch_endymd >= '" & sqlEscape(Ymd) & "' ) ) "

            If Trim(Kwamok) = "" Then
                If HANBANG = True Then
                    mySQL &= " AND ch_kwamok >= '80' "
                Else
                    mySQL &= " AND ch_kwamok < '80' "
                End If
            Else
                If Val(Kwamok) >= 80 Then
                    mySQL &= " AND ch_kwamok >= '80' "
                Else
                    mySQL &= " AND ch_kwamok < '80' "
                End If
            End If

            '2023.02.08추가
            mySQL &= " ORDER BY ch_jabo "

            tDt = My_SELECT(myCon, mySQL, WSREC.DBDir)
            If tDt.Rows.Count = 0 Then
                tDt.Dispose() : tDt = Nothing

                ' With fromYongsu, a second query drops the it_teymd and ch_endymd limits and the
                ' exact Ibymd match, so periods that have already ended also qualify. Ordering by
                ' ch_startymd DESC then reads the segment that started last.
                If fromYongsu = True Then
                    mySQL = " SELECT it.* ,ich.* FROM it,ich "
                    mySQL &= " WHERE it_auto = ch_itauto "

                    mySQL &= " AND it_chart = '" & sqlEscape(Chart) & "' "
                    mySQL &= " AND ch_yuhyung = '" & sqlEscape(Yuhyung) & "' "
                    mySQL &= " AND it_ibymd <= '" & sqlEscape(Ymd) & "' "
                    mySQL &= " AND ch_startymd <= '" & sqlEscape(Ymd) & "' "

                    If Trim(Kwamok) = "" Then
                        If HANBANG = True Then
                            mySQL &= " AND ch_kwamok >= '80' "
                        Else
                            mySQL &= " AND ch_kwamok < '80' "
                        End If
                    Else
                        If Val(Kwamok) >= 80 Then
                            mySQL &= " AND ch_kwamok >= '80' "
                        Else
                            mySQL &= " AND ch_kwamok < '80' "
                        End If
                    End If

                    mySQL &= " ORDER BY ch_startymd DESC "

                    tDt = My_SELECT(myCon, mySQL, WSREC.DBDir)
                    If tDt.Rows.Count > 0 Then
                    Else
                        tDt.Dispose() : tDt = Nothing
                        If NONMSGBOX = False Then
                            Msg("입퇴원등록된 자료가 아닙니다.확인하세요.", MessageBoxButtons.OK, 1, "")
                        End If
                        Return False
                    End If
                Else
                    If NONMSGBOX = False Then
                        Msg("입퇴원등록된 자료가 아닙니다.확인하세요.", MessageBoxButtons.OK, 1, "")
                    End If
                    Return False
                End If


            End If

            '2023.02.08 시작
            tDr = tDt.Rows(0)
            ' Unlike the other readers here, which pass an empty string, this one passes Ymd on to
            ' ittReadFromRs.
            itR = ittReadFromRs(tDr, Jumin, Suname, Ymd, False)

            tDt.Dispose() : tDt = Nothing

            If Trim(itR.Yuhyung) = "" Then
                If NONMSGBOX = False Then
                    Msg("유형이 없습니다. 확인하세요.", MessageBoxButtons.OK, 1, "")
                    Return False
                End If
            End If

            If Trim(itR.Chungymd) = "" Then
                If NONMSGBOX = False Then
                    Msg("시작일자가 없습니다. 확인하세요", MessageBoxButtons.OK, 1, "")
                    Return False
                End If
            End If
            Return True
        Catch ex As Exception
            ErrLog2(ex.Message, True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Finds the it/ich pair by exact chart, type, admission day and segment start, plus ch_jabo
    ''' and ch_etc7. With checkTrue, the row is also checked field by field. Each failed check adds
    ''' a code to errorCodes through errorCodeMerge and clears the result, but checking continues,
    ''' so one call can report several codes.
    ''' </summary>
    Public Function ibwonReadFromIbymd(ByRef itR As ittRecord, ByRef Chart As String, ByRef Yuhyung As String, ByRef Ibymd As String, ByRef Startymd As String, ByRef Jabo As String, ByRef Kwamok As String, Optional ByRef Jumin As String = "", Optional ByRef Suname As String = "", Optional checkTrue As Boolean = False, Optional ByRef errorCodes As String = "", Optional dbYm As String = "", Optional vCode As String = "", Optional Sanghae As String = "") As Boolean
        Dim mySQL As String = "", i As Integer
        Dim tDt As DataTable
        Dim tDr As DataRow
        itR.Initialize()
        ' errorCodes is emptied first so that codes from an earlier call do not carry over.
        errorCodes = ""
        Try
            mySQL = " SELECT it.* ,ich.* FROM it,ich "
            mySQL &= " WHERE it_auto = ch_itauto "

            mySQL &= " AND it_chart = '" & sqlEscape(Chart) & "' "
            mySQL &= " AND ch_yuhyung = '" & sqlEscape(Yuhyung) & "' "
            mySQL &= " AND it_ibymd = '" & sqlEscape(Ibymd) & "' "
            mySQL &= " AND ch_startymd = '" & sqlEscape(Startymd) & "' "
            ' Jabo is compared as text. Blank or "0" falls below "1" and selects rows with ch_jabo
            ' below '1', while "1" and higher must match exactly.
            If Trim(Jabo) >= "1" Then
                mySQL &= " AND ch_jabo = '" & sqlEscape(Jabo) & "' "
                '2023.02.03 : 상해로 조회하는데 상해 입력없이 들어오면 쿼리문에 상해등급이 ''가 들어가는데 이때는 데이터가 조회되지 않음. 
                If Trim(Jabo) = "3" Then
                    '20230208 자보는 청구받을 상해등급이 다를 수 도 있음
                    If Trim(Sanghae) < "1" Then
                        mySQL &= " AND ch_etc5 < '1' "
                    Else
                        mySQL &= " AND ch_etc5 = '" & sqlEscape(Sanghae) & "' "
                    End If
                End If
            Else
                mySQL &= " AND ch_jabo < '1' "
            End If
            mySQL &= " AND ch_etc7 = '" & sqlEscape(vCode) & "' "

            tDt = My_SELECT(myCon, mySQL, WSREC.DBDir)
            If tDt.Rows.Count = 0 Then
                tDt.Dispose() : tDt = Nothing
                ' With checkTrue set, or with message boxes turned off, a missing row is recorded
                ' as code "09" in errorCodes instead of being shown.
                If checkTrue = False AndAlso NONMSGBOX = False Then
                    Msg("입퇴원등록된 자료가 아닙니다.확인하세요.", MessageBoxButtons.OK, 1, "")
                Else
                    errorCodes = errorCodeMerge(errorCodes, "09", "", "", "", "")
                End If
                Return False
            End If

            tDr = tDt.Rows(0)
            itR = ittReadFromRs(tDr, Jumin, Suname, "", checkTrue)
            ' The function's own return variable is set to True here. It then serves as the
            ' running result that each check below may clear.
            ibwonReadFromIbymd = True

            tDt.Dispose() : tDt = Nothing

            If checkTrue = False Then
                If Trim(itR.Yuhyung) = "" Then
                    If NONMSGBOX = False Then
                        Msg("유형이 없습니다. 확인하세요.", MessageBoxButtons.OK, 1, "")
                        Return False
                    End If
                End If

                If Trim(itR.Chungymd) = "" Then
                    If NONMSGBOX = False Then
                        Msg("시작일자가 없습니다. 확인하세요", MessageBoxButtons.OK, 1, "")
                        Return False
                    End If
                End If
            Else
                If Trim(itR.Chart) = "" Then
                    errorCodes = errorCodeMerge(errorCodes, "09", "", "", "", "")
                    ibwonReadFromIbymd = False
                End If

                ' A day field passes only when it has eight numeric characters and its value,
                ' formatted by Format as 0000-00-00, parses as a date. For example, a month part
                ' of 13 becomes ####-13-## and adds code "26".
                If Trim(itR.Ibymd) = "" Or Len(itR.Ibymd) <> 8 Or IsNumeric(itR.Ibymd) = False Or IsDate(Format(myVal(itR.Ibymd), "0000-00-00")) = False Then
                    errorCodes = errorCodeMerge(errorCodes, "26", "", "", "", "")
                    ibwonReadFromIbymd = False
                End If

                If Trim(itR.Teymd) = "" Or Len(itR.Teymd) <> 8 Or IsNumeric(itR.Teymd) = False Or IsDate(Format(myVal(itR.Teymd), "0000-00-00")) = False Then
                    errorCodes = errorCodeMerge(errorCodes, "27", "", "", "", "")
                    ibwonReadFromIbymd = False
                End If

                If Trim(itR.Chungymd) = "" Or Len(itR.Chungymd) <> 8 Or IsNumeric(itR.Chungymd) = False Or IsDate(Format(myVal(itR.Chungymd), "0000-00-00")) = False Then
                    errorCodes = errorCodeMerge(errorCodes, "28", "", "", "", "")
                    ibwonReadFromIbymd = False
                End If

                ' Eight-digit day strings sort like the days they hold, so this text comparison
                ' catches an Ibymd later than Chungymd. It reuses code "26".
                If Trim(itR.Ibymd) > Trim(itR.Chungymd) Then
                    errorCodes = errorCodeMerge(errorCodes, "26", "", "", "", "")
                    ibwonReadFromIbymd = False
                End If

                ' Doload and Ibload are required only when WSREC.Local is "M", ignoring case and
                ' spaces.
                If (Trim(itR.Doload) = "" Or Trim(itR.Ibload) = "") And UCase(Trim(WSREC.Local)) = "M" Then
                    errorCodes = errorCodeMerge(errorCodes, "29", "", "", "", "")
                    ibwonReadFromIbymd = False
                End If

                ' Kwamok must be present, numeric and not "00".
                If Trim(itR.Kwamok) = "" Or IsNumeric(itR.Kwamok) = False Or Trim(itR.Kwamok) = "00" Then
                    errorCodes = errorCodeMerge(errorCodes, "42", "", "", "", "")
                    ibwonReadFromIbymd = False
                End If

                ' For Yuhyung "07" with a dbYm at or after the fixed month, a period whose
                ' Chungymd falls before the fixed cutoff day and whose Teymd falls on or after it
                ' gets code "304". That is, the period spans the cutoff.
                If Trim(itR.Yuhyung) = "07" And Trim(dbYm) >= "201307" Then
                    If Trim(itR.Chungymd) < "20130701" And Trim(itR.Teymd) >= "20130701" Then
                        errorCodes = errorCodeMerge(errorCodes, "304", "", "", "", "")
                        ibwonReadFromIbymd = False
                    End If
                End If
            End If


            Return ibwonReadFromIbymd
        Catch ex As Exception
            ErrLog2(ex.Message, True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns the earliest ch_startymd among this admission's ich rows that have ch_etc4 '1',
    ''' ch_jabo below 1 and a start on or after a fixed cutoff. An empty string means no such row
    ''' exists or an error was logged.
    ''' </summary>
    Private Function wdrgFirstymdSeek(ByVal itAuto As Double, ByVal Chart As String, ByVal Ibymd As String) As String
        Dim mySQL As String
        Dim tDt As DataTable
        Try
            mySQL = " SELECT ch_startymd FROM ich "
            mySQL &= " WHERE ch_itauto = " & itAuto & " "
            mySQL &= " AND ch_chart = '" & sqlEscape(Chart) & "' "
            mySQL &= " AND ch_ibymd = '" & sqlEscape(Ibymd) & "' "
            mySQL &= " AND ch_startymd >= '20150715' "
            mySQL &= " AND ch_etc4 = '1' "
            mySQL &= " AND ch_jabo < 1 "
            mySQL &= " ORDER BY ch_startymd ASC "

            tDt = My_SELECT(myCon, mySQL, WSREC.DBDir)
            If tDt.Rows.Count = 0 Then
                wdrgFirstymdSeek = ""
            Else
                wdrgFirstymdSeek = Trim(tDt.Rows(0)("ch_startymd") & "")
            End If

            tDt.Dispose() : tDt = Nothing
        Catch ex As Exception
            ErrLog2(ex.Message, True)
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Looks at the earliest ich segment of the same admission and type that starts after Endymd.
    ''' It returns "1" when that segment's ch_etc4 is anything but "3". A next segment with ch_etc4
    ''' "3", no later segment at all, or a logged error each give "0".
    ''' </summary>
    Private Function nextLDRGSeek(ByVal itAuto As Double, ByVal Chart As String, ByVal Ibymd As String, ByVal Yuhyung As String, ByVal Endymd As String) As String
        Dim mySQL As String
        Dim tDt As DataTable
        Try
            mySQL = " SELECT ch_etc4 FROM ich "
            mySQL &= " WHERE ch_itauto = " & itAuto & " "
            mySQL &= " AND ch_chart = '" & sqlEscape(Chart) & "' "
            mySQL &= " AND ch_ibymd = '" & sqlEscape(Ibymd) & "' "
            mySQL &= " AND ch_yuhyung = '" & sqlEscape(Yuhyung) & "' "
            mySQL &= " AND ch_startymd > '" & sqlEscape(Endymd) & "' "
            mySQL &= " AND ch_jabo < 1 "
            mySQL &= " ORDER BY ch_startymd ASC "

            tDt = My_SELECT(myCon, mySQL, WSREC.DBDir)
            If tDt.Rows.Count = 0 Then
                nextLDRGSeek = "0"
            ElseIf Trim(Trim(tDt.Rows(0)("ch_etc4") & "")) <> "3" Then
                nextLDRGSeek = "1"
            Else
                nextLDRGSeek = "0"
            End If

            tDt.Dispose() : tDt = Nothing
        Catch ex As Exception
            ErrLog2(ex.Message, True)
            Return "0"
        End Try
    End Function
    ''' <summary>
    ''' Only nInx "1" or "3" triggers a lookup. Any other index returns Gongsang unchanged without
    ''' touching the database.
    ''' </summary>
    Public Function nGongsangSeek(ByVal nInx As String, ByVal Gongsang As String, ByVal Fymd As String, ByVal Jumin As String, Optional ByVal Suname As String = "") As String
        Dim mySQL As String
        Dim tDt As DataTable
        Dim markVal As String
        If Trim(nInx) <> "1" And Trim(nInx) <> "3" Then
            Return Gongsang
        End If
        markVal = babyCheck(Jumin)
        Try
            mySQL = " SELECT ndis_gongsang FROM nmsgdis "
            mySQL &= " WHERE ndis_index = '" & sqlEscape(nInx) & "' "
            mySQL &= " AND ndis_jumin = " & Encryptsql(Jumin) & " "
            '임산부는 출산일에 따라서 이름이 
            If Trim(markVal) = "1" Then
                mySQL &= " AND ndis_suname = '" & sqlEscape(Suname) & "' "
            End If
            ' A row is in effect when ndis_symd <= Fymd < ndis_eymd. When several are, the one
            ' with the latest ndis_symd is read.
            mySQL &= " AND ndis_symd <= '" & sqlEscape(Fymd) & "' "
            mySQL &= " AND ndis_eymd > '" & sqlEscape(Fymd) & "' "
            mySQL &= " ORDER BY ndis_symd DESC "
            tDt = My_SELECT(myCon, mySQL, WSREC.DBDir)
            If tDt.Rows.Count = 0 Then
                tDt.Dispose() : tDt = Nothing
                ' When no row covers Fymd, this second query drops the date range. If the person
                ' has rows only for other periods, the result is "0"; with no rows at all,
                ' Gongsang is returned unchanged.
                mySQL = " SELECT ndis_gongsang FROM nmsgdis "
                mySQL &= " WHERE ndis_index = '" & sqlEscape(nInx) & "' "
                mySQL &= " AND ndis_jumin = " & Encryptsql(Jumin) & " "
                If Trim(markVal) = "1" Then
                    mySQL &= " AND ndis_suname = '" & sqlEscape(Suname) & "' "
                End If
                tDt = My_SELECT(myCon, mySQL, WSREC.DBDir)
                If tDt.Rows.Count = 0 Then
                    nGongsangSeek = Gongsang
                Else
                    nGongsangSeek = "0"
                End If
            Else
                nGongsangSeek = Trim(tDt.Rows(0)("ndis_gongsang") & "")
            End If
            tDt.Dispose() : tDt = Nothing
        Catch ex As Exception
            ErrLog2(ex.Message, True)
            ' An error is logged and returns "0", not Gongsang.
            Return "0"
        End Try
    End Function
    ''' <summary>
    ''' Returns "1" only when Jumin's seventh character is "3", "4", "7" or "8" and characters eight
    ''' to twelve are "00000". For example, "4" followed by "00000" gives "1", while a seventh
    ''' character "1", or any non-zero digit in the next five, gives "0".
    ''' </summary>
    Private Function babyCheck(ByVal Jumin As String) As String
        Dim markVal As String
        markVal = Trim(Mid(Jumin, 7, 1))
        If markVal <> "3" And markVal <> "4" And markVal <> "7" And markVal <> "8" Then
            Return "0"
        End If
        If Mid(Jumin, 8, 5) <> "00000" Then
            Return "0"
        Else
            Return "1"
        End If
    End Function
    Private Function sqlEscape(ByVal value As String) As String
        ' Nothing becomes an empty string before MySqlHelper.EscapeString escapes quotes and other
        ' special characters. Callers still add the surrounding quotes in the SQL text.
        Return MySqlHelper.EscapeString(If(value, ""))
    End Function
    ''' <summary>
    ''' Reads the start and end ages as the first three characters of NaiGaesan for Symd and Eymd,
    ''' and returns the start age through Age. Returns True only for the boundary cases below and
    ''' False otherwise.
    ''' </summary>
    Public Function childNotSeparateCheck(ByVal Jumin As String, ByVal Yuhyung As String, ByVal Gongsang As String, ByVal Jonbl As String, _
                                          ByVal Symd As String, ByVal Eymd As String, Optional ByRef Age As Integer = 0) As Boolean
        Dim sAge As Integer, eAge As Integer, chlSym As String
        Dim chlSIlsu As Long, chlEIlsu As Long, chlClass As clsCalculate
        chlClass = New clsCalculate
        sAge = myVal(Left(NaiGaesan(Symd, Jumin), 3))
        eAge = myVal(Left(NaiGaesan(Eymd, Jumin), 3))
        Age = sAge
        childNotSeparateCheck = False
        ' For start age 1, True comes from any of three cases. The first is ChildIlsu, taken from
        ' a separate clsCalculate instance, crossing 28 between Symd and Eymd (20 then 30 gives
        ' True, 30 then 40 does not). The second is an end age from 6 to 15. The third is an end
        ' age above 15 with Eymd on or after a fixed cutoff.
        If sAge = 1 Then
            chlSIlsu = chlClass.ChildIlsu(Jumin, Symd)
            chlEIlsu = chlClass.ChildIlsu(Jumin, Eymd)
            If chlSIlsu < 28 And chlEIlsu >= 28 Then
                childNotSeparateCheck = True
            ElseIf eAge >= 6 And eAge <= 15 Then
                childNotSeparateCheck = True
            ElseIf eAge > 15 Then
                If Trim(Eymd) >= "20171001" Then
                    childNotSeparateCheck = True
                End If
            End If
        ElseIf sAge < 6 And (eAge >= 6 And eAge <= 15) Then
            Select Case Trim(Yuhyung)
                Case "04"
                    If UCase(Gongsang) = "E" Or UCase(Gongsang) = "F" Then
                        childNotSeparateCheck = True
                    End If
                Case "05"
                    Select Case Trim(Jonbl)
                        Case "2", "7"
                            childNotSeparateCheck = True
                    End Select
            End Select
        ElseIf sAge <= 15 And eAge > 15 Then
            ' Passing above 15 counts only when Eymd, compared as text, is on or after the fixed
            ' cutoff.
            If Trim(Eymd) >= "20171001" Then
                childNotSeparateCheck = True
            End If
        End If

        chlClass = Nothing
    End Function
    ''' <summary>
    ''' Reads the it row for Chart and Ibymd together with the jumin decrypted by Decryptsql as
    ''' column itjumin, and fills titR from the first row via itReadFromRs. There is no Try block,
    ''' so database exceptions reach the caller. When no row matches, it returns False and leaves
    ''' titR untouched.
    ''' </summary>
    Public Function itReadFromChart(ByRef titR As ixdeRelStructure.clsCalculateStructure.itRecord, ByVal Chart As String, ByVal Ibymd As String) As Boolean
        Dim mySQL As String = "", tDt As DataTable
        mySQL = ""
        mySQL &= vbLf & " SELECT *, " & Decryptsql("it_jumin", "itjumin") & " "
        mySQL &= vbLf & " FROM it "
        mySQL &= vbLf & " WHERE it_chart = '" & sqlEscape(Chart) & "' "
        mySQL &= vbLf & " AND it_ibymd = '" & sqlEscape(Ibymd) & "' "

        tDt = My_SELECT(myCon, mySQL, WSREC.DBDir)
        If tDt.Rows.Count < 1 Then
            tDt.Dispose() : tDt = Nothing
            Return False
        End If
        titR = itReadFromRs(tDt.Rows(0), "")
        tDt.Dispose() : tDt = Nothing
        Return True
    End Function
End Class
