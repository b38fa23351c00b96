' Maps database rows into record structures and loads related rows for a calculation. Each row
' reader copies named columns into a js, jc or kb record, trimming text and appending "" so a
' DBNull becomes an empty string. kbReadDate builds a filtered query from the key fields of
' adR.jrR, runs it through My_SELECT on the shared myCon connection, and appends each row, mapped
' by kbReadFromRs, to adR.kbR. errorCodeMerge builds up delimited error entries, and two private
' lookups query single tables through My_Reader.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon
Imports MySql.Data.MySqlClient

Partial Public Class clsCalculate


    Public Function jsReadFromRs(ByVal tdR As DataRow) As jsRecord

        ' Any failing read, such as a missing column or a value that cannot convert to its field's
        ' type, is skipped, so that field keeps its prior value and the remaining columns are
        ' still mapped.
        On Error Resume Next
        jsReadFromRs.Initialize()

        jsReadFromRs.jrAuto = tdR("js_jrauto")
        jsReadFromRs.Saup = Trim(tdR("js_saup") & "")
        jsReadFromRs.Weibgu = Trim(tdR("js_weibgu") & "")
        jsReadFromRs.Chart = Trim(tdR("js_chart") & "")
        jsReadFromRs.Yuhyung = Trim(tdR("js_yuhyung") & "")
        jsReadFromRs.Jinchal = Trim(tdR("js_jinchal") & "")
        jsReadFromRs.Dd = Trim(tdR("js_dd") & "")
        jsReadFromRs.Ymd = Trim(tdR("js_ymd") & "")
        jsReadFromRs.Dup = tdR("js_dup")
        ' Dots are removed after trimming, so " A01.2 " becomes "A012"; skMyungSeek below receives
        ' this stripped form.
        jsReadFromRs.skCode = Replace(Trim(tdR("js_skcode") & ""), ".", "")
        jsReadFromRs.Kwamok = Trim(tdR("js_kwamok") & "")
        jsReadFromRs.Symd = Trim(tdR("js_symd") & "")
        jsReadFromRs.Sanghae = Trim(tdR("js_sanghae") & "")
        jsReadFromRs.SpecialCode = Trim(tdR("js_specialcode") & "")
        jsReadFromRs.Result = Trim(tdR("js_result") & "")

        ' Only the first character of Result is kept, so "AB" becomes "A"; empty and one-character
        ' values pass unchanged.
        If Len(jsReadFromRs.Result) > 1 Then
            jsReadFromRs.Result = Left(jsReadFromRs.Result, 1)
        End If

        jsReadFromRs.Username = Trim(tdR("js_username") & "")

        jsReadFromRs.Part = Trim(tdR("js_part") & "")
        jsReadFromRs.Js1 = Trim(tdR("js_etc1") & "")
        ' The js_etc1 and js_etc2 values are each stored under two field names, so readers of
        ' either name see the same text.
        jsReadFromRs.Etc1 = jsReadFromRs.Js1
        jsReadFromRs.Js2 = Trim(tdR("js_etc2") & "")
        jsReadFromRs.Etc2 = jsReadFromRs.Js2
        jsReadFromRs.Etc3 = Trim(tdR("js_etc3") & "")
        jsReadFromRs.docKind = Trim(tdR("js_dockind") & "")
        jsReadFromRs.docMeonheo = Trim(tdR("js_docmeonheo") & "")
        jsReadFromRs.skMyung = Trim(tdR("js_etc4") & "")

        ' When js_etc4 is blank, the name is looked up from skCode and Ymd with HANBANG, and Etc4
        ' then mirrors whichever value resulted.
        If Trim(jsReadFromRs.skMyung) = "" Then
            jsReadFromRs.skMyung = skMyungSeek(jsReadFromRs.skCode, jsReadFromRs.Ymd, HANBANG)
        End If

        jsReadFromRs.Etc4 = jsReadFromRs.skMyung

        jsReadFromRs.Etc5 = Trim(tdR("js_etc5") & "")

        ' engMyung mirrors Etc5, and Rein below mirrors Etc6, in the same way.
        jsReadFromRs.engMyung = jsReadFromRs.Etc5

        jsReadFromRs.inDate = Trim(tdR("js_indate") & "")

        jsReadFromRs.Etc6 = Trim(tdR("js_etc6") & "")
        jsReadFromRs.Rein = jsReadFromRs.Etc6

        jsReadFromRs.Etc7 = Trim(tdR("js_etc7") & "")
        jsReadFromRs.Etc8 = Trim(tdR("js_etc8") & "")
        jsReadFromRs.Etc9 = Trim(tdR("js_etc9") & "")
        jsReadFromRs.Etc10 = Trim(tdR("js_etc10") & "")

        ' Normal error handling is restored before returning.
        On Error GoTo 0

    End Function

    ''' <summary>
    ''' Unlike jsReadFromRs, this reader traps no errors, so a missing column raises to the caller.
    ''' </summary>
    Public Function jcReadFromRs(ByVal tdR As DataRow) As jcRecord

        jcReadFromRs.Initialize()

        jcReadFromRs.jrAuto = tdR("jc_jrauto")
        jcReadFromRs.Saup = Trim(tdR("jc_saup") & "")
        jcReadFromRs.Weibgu = Trim(tdR("jc_weibgu") & "")
        jcReadFromRs.Chart = Trim(tdR("jc_chart") & "")
        jcReadFromRs.Yuhyung = Trim(tdR("jc_yuhyung") & "")
        jcReadFromRs.Jinchal = Trim(tdR("jc_jinchal") & "")
        jcReadFromRs.Dd = Trim(tdR("jc_dd") & "")
        jcReadFromRs.Ymd = Trim(tdR("jc_ymd") & "")
        jcReadFromRs.Dup = tdR("jc_dup")
        jcReadFromRs.chGubun = Trim(tdR("jc_chgubun") & "")
        jcReadFromRs.spGubun = Trim(tdR("jc_spgubun") & "")
        jcReadFromRs.spCode = Trim(tdR("jc_spcode") & "")
        jcReadFromRs.ysCode = Trim(tdR("jc_yscode") & "")
        jcReadFromRs.jyDup = tdR("jc_jydup")
        jcReadFromRs.Chamgo = Trim(tdR("jc_chamgo") & "")
        jcReadFromRs.Username = Trim(tdR("jc_username") & "")
        jcReadFromRs.inDate = Trim(tdR("jc_indate") & "")
        jcReadFromRs.Etc1 = Trim(tdR("jc_etc1") & "")
        jcReadFromRs.Etc2 = Trim(tdR("jc_etc2") & "")
        jcReadFromRs.Etc3 = Trim(tdR("jc_etc3") & "")
        jcReadFromRs.Etc4 = Trim(tdR("jc_etc4") & "")
        jcReadFromRs.Etc5 = Trim(tdR("jc_etc5") & "")

        jcReadFromRs = jcReadFromRs

    End Function

    'Read kbTbl's records for the date
    Public Function kbReadDate(ByRef adR As calculateDateRecord,
                               ByRef dbName As String,
                               ByRef kbTbl As String) As Boolean

        Try

            ' dbName and kbTbl form the qualified table name, while each filter value from adR.jrR
            ' is escaped and quoted.
            Dim tStr As String = " SELECT * FROM " & dbName & "." & kbTbl & " "

            tStr = tStr & " WHERE kb_saup = '" & MySqlHelper.EscapeString(adR.jrR.Saup & "") & "' "
            tStr = tStr & " And kb_weibgu = '" & MySqlHelper.EscapeString(adR.jrR.Weibgu & "") & "' "
            tStr = tStr & " And kb_chart = '" & MySqlHelper.EscapeString(adR.jrR.Chart & "") & "' "
            tStr = tStr & " And kb_yuhyung = '" & MySqlHelper.EscapeString(adR.jrR.Yuhyung & "") & "' "
            tStr = tStr & " And kb_jinchal = '" & MySqlHelper.EscapeString(adR.jrR.Jinchal & "") & "' "
            tStr = tStr & " And kb_ymd = '" & MySqlHelper.EscapeString(adR.jrR.Ymd & "") & "' "
            ' Sorting by kb_gyobu means the appended records reach adR.kbR in ascending Gyobu
            ' order.
            tStr = tStr & " ORDER BY kb_gyobu ASC "

            Dim tR As DataTable = My_SELECT(myCon, tStr, WSREC.DBDir)

            ' adR.kbR must already be allocated, because UBound on an unallocated array throws,
            ' and the Catch then turns that into False.
            Dim gIndex As Integer = UBound(adR.kbR)

            For Each tdr As DataRow In tR.Rows

                ' DoEvents keeps the window responsive during long loads, but it also lets other
                ' UI events run in the middle of the loop.
                Application.DoEvents()

                ' Each row grows adR.kbR by one while keeping earlier entries, so rows are
                ' appended after existing ones: with UBound 2, three rows fill indices 3, 4 and 5.
                gIndex = UBound(adR.kbR) + 1
                ReDim Preserve adR.kbR(gIndex)

                adR.kbR(gIndex) = kbReadFromRs(tdr)

            Next
            tR.Dispose()
            tR = Nothing

            Return True
        Catch ex As Exception
            ' A failure in the query or in mapping is logged and reported as False, and any rows
            ' appended before it remain in adR.kbR.
            ErrLog2(ex.Message, True)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Gyobu, Gigan and Chongto are copied as raw column values without trimming, and a missing
    ''' column raises to the caller.
    ''' </summary>
    Public Function kbReadFromRs(ByVal tdR As DataRow) As kbRecord

        kbReadFromRs.Initialize()

        kbReadFromRs.jrAuto = tdR("kb_jrauto")
        kbReadFromRs.Saup = Trim(tdR("kb_saup") & "")
        kbReadFromRs.Weibgu = Trim(tdR("kb_weibgu") & "")
        kbReadFromRs.Chart = Trim(tdR("kb_chart") & "")
        kbReadFromRs.Yuhyung = Trim(tdR("kb_yuhyung") & "")
        kbReadFromRs.Jinchal = Trim(tdR("kb_jinchal") & "")
        kbReadFromRs.Dd = Trim(tdR("kb_dd") & "")
        kbReadFromRs.Ymd = Trim(tdR("kb_ymd") & "")
        kbReadFromRs.Gyobu = tdR("kb_gyobu")
        kbReadFromRs.Gigan = tdR("kb_gigan")
        kbReadFromRs.Chongto = tdR("kb_chongto")
        kbReadFromRs.inDate = Trim(tdR("kb_indate") & "")
        kbReadFromRs.Etc1 = Trim(tdR("kb_etc1") & "")
        kbReadFromRs.Etc2 = Trim(tdR("kb_etc2") & "")
        kbReadFromRs.Etc3 = Trim(tdR("kb_etc3") & "")
        kbReadFromRs.Etc4 = Trim(tdR("kb_etc4") & "")
        kbReadFromRs.Etc5 = Trim(tdR("kb_etc5") & "")

        kbReadFromRs = kbReadFromRs

    End Function

    ''' <summary>
    ''' Entries are separated by a tab and their fields by a pipe: starting from "", errorCode "E1"
    ''' with Jy "2" gives "E1|2|||", and a second call with "E2" appends a tab and "E2||||".
    ''' </summary>
    Public Function errorCodeMerge(errorCodes As String,
                                   errorCode As String,
                                   Optional Jy As String = "",
                                   Optional ysCode As String = "",
                                   Optional yCode As String = "",
                                   Optional ysMyung As String = "") As String

        ' A whitespace-only errorCodes gets no tab, yet its spaces are still kept in front of the
        ' new entry.
        If Trim(errorCodes) <> "" Then errorCodes = errorCodes & vbTab
        errorCodes = errorCodes & errorCode & "|" & Jy & "|" & ysCode & "|" & yCode & "|" & ysMyung

        errorCodeMerge = errorCodes

    End Function

    ''' <summary>
    ''' Returns the trimmed jh_etc1 of the first matching jh row, or "" when no row matches; the
    ''' reader is closed in both cases.
    ''' </summary>
    Private Function saupkihoSeek(Saupkiho As String) As String

        Dim tStr As String = String.Format(" SELECT jh_etc1 FROM jh
                   WHERE jh_saupkiho = '{0}' ", MySqlHelper.EscapeString(Saupkiho & ""))

        Dim tR As MySqlDataReader = My_Reader(myCon, tStr, WSREC.DBDir)

        If tR.HasRows = False Then
            saupkihoSeek = ""
        Else
            tR.Read()
            saupkihoSeek = Trim(tR("jh_etc1") & "")
        End If
        tR.Close()

    End Function

    ''' <summary>
    ''' Returns Sisul unchanged when some bo row with that kiho has bo_etc1 other than '1',
    ''' otherwise "". Under SQL comparison rules, rows whose bo_etc1 is NULL also fail the &lt;&gt;
    ''' test.
    ''' </summary>
    Private Function sisulSeek(Sisul As String) As String
        Dim tStr As String = String.Format(" SELECT 1 FROM bo 
                   WHERE bo_kiho = '{0}' 
                     AND bo_etc1 <> '1'", MySqlHelper.EscapeString(Sisul & ""))

        Dim tR As MySqlDataReader = My_Reader(myCon, tStr, WSREC.DBDir)

        If tR.HasRows = False Then
            sisulSeek = ""
        Else
            sisulSeek = Sisul
        End If
        tR.Close()

    End Function

End Class
