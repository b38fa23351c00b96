' Looks up one saved nmessage4 row that matches a set of key values and copies its columns into a
' message4Record. The function builds the SELECT text, runs it through My_SELECT on the shared
' myCon connection, and maps only the first row it gets back. The business settings in
' WorkRecords(Saup) decide whether the jinchal column is part of the filter. Two private helpers
' follow: one reads jh_etc3 for a business code, and one scans a jsRecord array for a Sanghae
' value.
Imports MySql.Data.MySqlClient
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon
Partial Public Class clsCalculate


    ''' <summary>
    ''' The ByRef key arguments are only read, never changed. The result is the initialized record
    ''' when no row matches. When an exception is thrown, the result is whatever was filled in
    ''' before the failure, so callers cannot tell "no row" from "error" by the result alone.
    ''' </summary>
    Public Function message4ReadFromChart(ByRef Saup As String, ByRef Weibgu As String, ByRef Chart As String,
                                          ByRef Yuhyung As String, ByRef Jinchal As String, ByRef Ymd As String, Optional ByRef Jongbl As String = "0", Optional ByVal onGumsaek As Boolean = False) As message4Record
        Dim msg4row As System.Data.DataTable
        Dim strSelect As String
        Dim rtnRecord As New message4Record

        ' Initialize runs first so that every early return, including the one in the Catch block,
        ' hands back a record with its default values.
        rtnRecord.Initialize()
        Try
            ' Decryptsql adds one extra select expression under the name msg4jumin, and that is
            ' the column the Jumin mapping reads below; the raw msg4_jumin column still arrives
            ' through the asterisk.
            strSelect = " SELECT *, " & Decryptsql("msg4_jumin", "msg4jumin") & " FROM nmessage4 "
            ' Each key goes through If(x, "") and then MySqlHelper.EscapeString, so a Nothing
            ' argument becomes an empty-string match rather than an IS NULL test.
            strSelect = strSelect & " WHERE msg4_saup = '" & MySqlHelper.EscapeString(If(Saup, "")) & "' "
            strSelect = strSelect & " AND msg4_weibgu = '" & MySqlHelper.EscapeString(If(Weibgu, "")) & "' "
            strSelect = strSelect & " AND msg4_chart = '" & MySqlHelper.EscapeString(If(Chart, "")) & "' "
            strSelect = strSelect & " AND msg4_yuhyung = '" & MySqlHelper.EscapeString(If(Yuhyung, "")) & "' "
            ' The jinchal filter is added only when the trimmed, upper-cased kSetup10 is "M" or
            ' kSetup28 is "Y". Without it, rows that differ only in jinchal all match and the
            ' first one returned wins.
            If UCase(Trim(WorkRecords(Saup).kSetup10)) = "M" Or UCase(Trim(WorkRecords(Saup).kSetup28)) = "Y" Then
                strSelect = strSelect & " AND msg4_jinchal = '" & MySqlHelper.EscapeString(If(Jinchal, "")) & "' "
            End If
            strSelect = strSelect & " AND msg4_ymd = '" & MySqlHelper.EscapeString(If(Ymd, "")) & "' "
            ' With onGumsaek set to True, only gubun '1' rows qualify. Otherwise '0', '1' and '2'
            ' are all accepted, and any other gubun value is never read here.
            If onGumsaek = True Then
                strSelect = strSelect & " AND msg4_gubun = '1'"
            Else
                strSelect = strSelect & " AND msg4_gubun IN ( '0', '1', '2' ) "
            End If

            msg4row = My_SELECT(myCon, strSelect, WSREC.DBDir)
            ' An empty result is not an error: the table is disposed and the defaults from
            ' Initialize are returned.
            If msg4row.Rows.Count = 0 Then
                msg4row.Dispose()
                msg4row = Nothing

                Return rtnRecord

            Else
                ' The query has no ORDER BY, so when several rows match, the order in which MySQL
                ' returns them decides which one is mapped. Numeric columns like this one are
                ' assigned straight from the row, so a DBNull in any of them throws, and the Catch
                ' block then returns the partly filled record.
                rtnRecord.Auto = msg4row.Rows(0).Item("msg4_auto")
                ' yoyangKiho comes from the in-memory business settings, not from the table row.
                rtnRecord.yoyangKiho = WorkRecords(Saup).Yoyangno

                ' The key fields echo the caller's arguments rather than the stored column values.
                ' Jinchal is copied even when it was left out of the filter.
                rtnRecord.Saup = Saup
                rtnRecord.Weibgu = Weibgu
                rtnRecord.Chart = Chart
                rtnRecord.Yuhyung = Yuhyung
                rtnRecord.Jinchal = Jinchal
                rtnRecord.Ymd = Ymd
                ' Appending "" turns a DBNull into an empty string before Trim, so text columns
                ' never throw on NULL.
                rtnRecord.Kwamok = Trim(msg4row.Rows(0).Item("msg4_kwamok") & "")
                rtnRecord.Gubun = Trim(msg4row.Rows(0).Item("msg4_gubun") & "")
                ' The decrypted msg4jumin value is decrypted again by DecryptValue, using the
                ' row's own msg4_enctype as the method selector.
                rtnRecord.Jumin = DecryptValue(Trim(msg4row.Rows(0).Item("msg4jumin") & ""), Trim(msg4row.Rows(0).Item("msg4_enctype") & ""))
                rtnRecord.Suname = Trim(msg4row.Rows(0).Item("msg4_suname") & "")
                rtnRecord.Jongbl = Trim(msg4row.Rows(0).Item("msg4_jongbl") & "")
                rtnRecord.m2Resymd = Trim(msg4row.Rows(0).Item("msg4_m2resymd") & "")
                rtnRecord.m2Specialcode = Trim(msg4row.Rows(0).Item("msg4_m2specialcode") & "")
                rtnRecord.m2dmdRest = msg4row.Rows(0).Item("msg4_m2dmdrest")

                rtnRecord.m2yKiho1 = Trim(msg4row.Rows(0).Item("msg4_m2ykiho1") & "")
                rtnRecord.m2yKiho2 = Trim(msg4row.Rows(0).Item("msg4_m2ykiho2") & "")
                rtnRecord.m2yKiho3 = Trim(msg4row.Rows(0).Item("msg4_m2ykiho3") & "")
                rtnRecord.m2yKiho4 = Trim(msg4row.Rows(0).Item("msg4_m2ykiho4") & "")

                rtnRecord.m2yMyung1 = Trim(msg4row.Rows(0).Item("msg4_m2ymyung1") & "")
                rtnRecord.m2yMyung2 = Trim(msg4row.Rows(0).Item("msg4_m2ymyung2") & "")
                rtnRecord.m2yMyung3 = Trim(msg4row.Rows(0).Item("msg4_m2ymyung3") & "")
                rtnRecord.m2yMyung4 = Trim(msg4row.Rows(0).Item("msg4_m2ymyung4") & "")
                rtnRecord.m2requestYn = Trim(msg4row.Rows(0).Item("msg4_m2requestyn") & "")

                rtnRecord.bonGubun = Trim(msg4row.Rows(0).Item("msg4_bongubun") & "")
                rtnRecord.Ilsu = msg4row.Rows(0).Item("msg4_ilsu")
                rtnRecord.Toyakilsu = msg4row.Rows(0).Item("msg4_toyakilsu")

                rtnRecord.bonKumak = msg4row.Rows(0).Item("msg4_bonkumak")
                rtnRecord.dmdKumak = msg4row.Rows(0).Item("msg4_dmdkumak")
                rtnRecord.chungKumak = msg4row.Rows(0).Item("msg4_chungkumak")
                rtnRecord.dmdRest = msg4row.Rows(0).Item("msg4_dmdrest")
                rtnRecord.skCode = Trim(msg4row.Rows(0).Item("msg4_skcode") & "")

                rtnRecord.outKiho = Trim(msg4row.Rows(0).Item("msg4_outykiho") & "")
                rtnRecord.inGubun = Trim(msg4row.Rows(0).Item("msg4_ingubun") & "")
                rtnRecord.GyobuYN = Trim(msg4row.Rows(0).Item("msg4_gyobuyn") & "")
                rtnRecord.Gyobu = Trim(msg4row.Rows(0).Item("msg4_gyobu") & "")
                rtnRecord.disNumber = Trim(msg4row.Rows(0).Item("msg4_disnumber") & "")
                rtnRecord.Specialcode = Trim(msg4row.Rows(0).Item("msg4_specialcode") & "")
                rtnRecord.requestYn = Trim(msg4row.Rows(0).Item("msg4_requestyn") & "")
                rtnRecord.clientInfo = Trim(msg4row.Rows(0).Item("msg4_clientinfo") & "")
                rtnRecord.clientJumin = Trim(msg4row.Rows(0).Item("msg4_clientjumin") & "")
                rtnRecord.sendDate = Trim(msg4row.Rows(0).Item("msg4_senddate") & "")
                rtnRecord.admType = Trim(msg4row.Rows(0).Item("msg4_admtype") & "")
                rtnRecord.admNumber = Trim(msg4row.Rows(0).Item("msg4_admnumber") & "")
                rtnRecord.admbonGubun = Trim(msg4row.Rows(0).Item("msg4_admbongubun") & "")
                rtnRecord.admIlsu = msg4row.Rows(0).Item("msg4_admilsu")
                rtnRecord.admToyakIlsu = msg4row.Rows(0).Item("msg4_admtoyakilsu")

                rtnRecord.admbonKumak = msg4row.Rows(0).Item("msg4_admbonkumak")
                rtnRecord.admdmdKumak = msg4row.Rows(0).Item("msg4_admdmdkumak")
                rtnRecord.admchungKumak = msg4row.Rows(0).Item("msg4_admchungkumak")
                rtnRecord.admdmdRest = msg4row.Rows(0).Item("msg4_admdmdrest")
                rtnRecord.admskCode = Trim(msg4row.Rows(0).Item("msg4_admskcode") & "")
                rtnRecord.adminGubun = Trim(msg4row.Rows(0).Item("msg4_admingubun") & "")

                rtnRecord.admGyobuYN = Trim(msg4row.Rows(0).Item("msg4_admgyobuyn") & "")
                rtnRecord.admGyobu = Trim(msg4row.Rows(0).Item("msg4_admgyobu") & "")
                rtnRecord.admdisNumber = Trim(msg4row.Rows(0).Item("msg4_admdisnumber") & "")
                rtnRecord.admSpecialcode = Trim(msg4row.Rows(0).Item("msg4_admspecialcode") & "")
                rtnRecord.admrequestYn = Trim(msg4row.Rows(0).Item("msg4_admrequestyn") & "")
                rtnRecord.admDate = Trim(msg4row.Rows(0).Item("msg4_admdate") & "")
                rtnRecord.admProgram = Trim(msg4row.Rows(0).Item("msg4_admprogram") & "")
                rtnRecord.canType = Trim(msg4row.Rows(0).Item("msg4_cantype") & "")
                rtnRecord.candmdRest = msg4row.Rows(0).Item("msg4_candmdrest")
                rtnRecord.canDate = Trim(msg4row.Rows(0).Item("msg4_candate") & "")
                rtnRecord.canclientInfo = Trim(msg4row.Rows(0).Item("msg4_canclientinfo") & "")
                rtnRecord.canclientJumin = Trim(msg4row.Rows(0).Item("msg4_canclientjumin") & "")
                rtnRecord.Etc1 = Trim(msg4row.Rows(0).Item("msg4_etc1") & "")
                rtnRecord.Etc2 = Trim(msg4row.Rows(0).Item("msg4_etc2") & "")
                rtnRecord.Etc3 = Trim(msg4row.Rows(0).Item("msg4_etc3") & "")
                rtnRecord.Etc4 = Trim(msg4row.Rows(0).Item("msg4_etc4") & "")
                rtnRecord.Etc5 = Trim(msg4row.Rows(0).Item("msg4_etc5") & "")
                rtnRecord.Baby = Trim(msg4row.Rows(0).Item("msg4_baby") & "")
                rtnRecord.motherJumin = Trim(msg4row.Rows(0).Item("msg4_motherjumin") & "")
                rtnRecord.Etc6 = Trim(msg4row.Rows(0).Item("msg4_etc6") & "")
                rtnRecord.Etc7 = Trim(msg4row.Rows(0).Item("msg4_etc7") & "")
                rtnRecord.Etc8 = Trim(msg4row.Rows(0).Item("msg4_etc8") & "")
                rtnRecord.Etc9 = Trim(msg4row.Rows(0).Item("msg4_etc9") & "")
                rtnRecord.Etc10 = Trim(msg4row.Rows(0).Item("msg4_etc10") & "")
                rtnRecord.m2pregYn = Trim(msg4row.Rows(0).Item("msg4_m2pregyn") & "")
                rtnRecord.m2pregRest = msg4row.Rows(0).Item("msg4_m2pregrest")
                rtnRecord.pregYn = Trim(msg4row.Rows(0).Item("msg4_pregyn") & "")
                rtnRecord.pregKumak = msg4row.Rows(0).Item("msg4_pregkumak")
                rtnRecord.pregBigup = msg4row.Rows(0).Item("msg4_pregbigup")
                rtnRecord.pregRest = msg4row.Rows(0).Item("msg4_pregrest")
                rtnRecord.admpregYn = Trim(msg4row.Rows(0).Item("msg4_admpregyn") & "")
                rtnRecord.admpregKumak = msg4row.Rows(0).Item("msg4_admpregkumak")
                rtnRecord.admpregBigup = msg4row.Rows(0).Item("msg4_admpregbigup")
                rtnRecord.admpregRest = msg4row.Rows(0).Item("msg4_admpregrest")
                rtnRecord.canpregRest = msg4row.Rows(0).Item("msg4_canpregrest")

                rtnRecord.Etc11 = Trim(msg4row.Rows(0).Item("msg4_etc11") & "")
                rtnRecord.Etc12 = Trim(msg4row.Rows(0).Item("msg4_etc12") & "")
                rtnRecord.Etc13 = Trim(msg4row.Rows(0).Item("msg4_etc13") & "")
                rtnRecord.Etc14 = Trim(msg4row.Rows(0).Item("msg4_etc14") & "")
                rtnRecord.Etc15 = Trim(msg4row.Rows(0).Item("msg4_etc15") & "")

                ' Unless the caller passes Jongbl "1" or the row's pregYn is "1", the bonGubun,
                ' dmdRest, admbonKumak, admdmdKumak, pregYn and pregRest fields are cleared. For
                ' example, with the default Jongbl "0" and a stored pregYn of "", all six are
                ' reset. With Jongbl "1", the stored values are kept. Related fields such as
                ' bonKumak, dmdKumak and admpregRest are never touched by this reset.
                If (Trim(Jongbl) <> "1" And Trim(rtnRecord.pregYn) <> "1") Then
                    rtnRecord.bonGubun = ""
                    rtnRecord.dmdRest = 0
                    rtnRecord.admbonKumak = 0
                    rtnRecord.admdmdKumak = 0
                    rtnRecord.pregYn = 0
                    rtnRecord.pregRest = 0
                End If

                ' The DataTable is released before returning, because the record already holds
                ' plain copies of the values it needs.
                msg4row.Dispose()
                msg4row = Nothing

                Return rtnRecord

            End If

        Catch ex As Exception
            ' The error is logged through ErrLog2 and not rethrown, so callers continue with the
            ' record as it stood when the exception occurred.
            ErrLog2(ex.Message, True)
            Return rtnRecord
        End Try
    End Function

    ''' <summary>
    ''' Returns the trimmed jh_etc3 value of the first jh row whose jh_saupkiho equals the given
    ''' code, or "" when there is no such row. There is no Try block here, so database exceptions
    ''' from My_SELECT reach the caller.
    ''' </summary>
    Private Function saupKihoGasanSeek(ByVal saupKiho As String) As String
        Dim saupCode As System.Data.DataTable
        Dim strSelect As String

        strSelect = " SELECT jh_etc3 FROM jh "
        strSelect = strSelect & " WHERE jh_saupkiho = '" & MySqlHelper.EscapeString(If(saupKiho, "")) & "' "

        saupCode = My_SELECT(myCon, strSelect, WSREC.DBDir)

        ' A missing row and a row whose jh_etc3 is NULL both yield "", because of the & ""
        ' conversion in the other branch.
        If saupCode.Rows.Count < 1 Then
            saupKihoGasanSeek = ""
        Else
            saupKihoGasanSeek = Trim(saupCode.Rows(0).Item("jh_etc3") & "")
        End If

        saupCode.Dispose()
        saupCode = Nothing

    End Function

    ''' <summary>
    ''' Returns True as soon as any element's Sanghae equals the given value, ignoring case. For
    ''' example, "ab" matches "AB". The loop starts at index 1, so element 0 is never compared. An
    ''' array holding only element 0 therefore yields False.
    ''' </summary>
    Private Function sanghaeExist(ByVal jsR() As jsRecord, ByVal Sanghae As String) As Boolean
        Dim ix As Integer

        sanghaeExist = False

        ' UBound makes the scan cover every element from 1 to the last one; Exit For stops at the
        ' first match, because only existence matters.
        For ix = 1 To UBound(jsR)
            If UCase(jsR(ix).Sanghae) = UCase(Sanghae) Then
                sanghaeExist = True
                Exit For
            End If
        Next


    End Function


End Class
