' Builds two delimited check messages from an accountCalculateRecord, and loads the database
' tables that the calculation reads into three DataSets. preCheckMessageMake and
' smartCheckMessageMake each turn the record's api, clinic, switch, disease and treatment parts
' into a header plus detail entries, and both write acR.preCheckMessage, so whichever runs last
' decides its value. calculateDataSetSetting fills the base, ibwon and jinryo DataSets through
' per-table loaders. Each loader runs a SELECT through My_SELECT (or builds an empty table), names
' the table, sets its primary key and adds it. The jinryo tables are read as a union of one table
' per month, and the Clear routines dispose what was loaded.
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon
Imports MySql.Data.MySqlClient
Imports ixdeRel.modCalculate

Partial Public Class clsCalculate

    ''' <summary>
    ''' Copies one detail-disease row into a new record after Initialize. Text columns get &amp; ""
    ''' so a null cell becomes an empty string before Trim, while ddl_dlauto and ddl_seq are
    ''' assigned as the cell holds them, without that step.
    ''' </summary>
    Public Function detailDiseaseListReadFromDr(dR As DataRow) As detailDiseaseListRecord
        detailDiseaseListReadFromDr = New detailDiseaseListRecord
        With detailDiseaseListReadFromDr
            .Initialize()
            .dlAuto = dR.Item("ddl_dlauto")
            .Seq = dR.Item("ddl_seq")
            .skCode = Trim(dR.Item("ddl_skcode") & "")
            .skMyung = Trim(dR.Item("ddl_skmyung") & "")
            .Part = Trim(dR.Item("ddl_part") & "")
            .Kwamok = Trim(dR.Item("ddl_kwamok") & "")
            .Symd = Trim(dR.Item("ddl_symd") & "")
            .Result = Trim(dR.Item("ddl_result") & "")
            .Sanghae = Trim(dR.Item("ddl_sanghae") & "")
            .specialCode = Trim(dR.Item("ddl_specialcode") & "")
            .docKind = Trim(dR.Item("ddl_dockind") & "")
            .docMeonheo = Trim(dR.Item("ddl_docmeonheo") & "")

        End With
    End Function

    ''' <summary>
    ''' Builds the pipe-delimited pre-check message: one header line of 17 fields in a fixed order,
    ''' then one CRLF-separated line for each entry that preDiseaseSetting and preTreatmentSetting
    ''' put in their lists from acR.dsR and acR.trR. The result replaces acR.preCheckMessage, and
    ''' the function returns True on every path.
    ''' </summary>
    Public Function preCheckMessageMake(ByRef acR As accountCalculateRecord) As Boolean
        Dim preR As New preCheckRecord
        Dim preDiseaseList As New List(Of String)
        Dim preTreatmentList As New List(Of String)
        Dim opString As String = ""
        preR.Initialize()

        preR.Gubun = "A"
        preR.Key = acR.apiR.Jinchal
        preR.Chart = acR.apiR.Chart
        preR.Suname = acR.apiR.Suname
        preR.Jumin = acR.apiR.Jumin
        preR.Yuhyung = preCheckYuhyungSeek(acR.apiR.Yuhyung)
        ' Weibgu from apiR is reduced to a letter: "1" after Trim gives "I", and any other value,
        ' blank included, gives "O".
        preR.Weibgu = If(Trim(acR.apiR.Weibgu) = "1", "I", "O")
        ' Jongbl is looked up only for Yuhyung "05". For any other Yuhyung it keeps whatever
        ' Initialize left, and it still takes its own slot in the header, so the field count stays
        ' 17.
        If Trim(acR.apiR.Yuhyung) = "05" Then
            preR.Jongbl = preCheckJongblSeek(acR.apiR.Jongbl, acR.apiR.Saup, acR.apiR.Weibgu)
        End If
        preR.Gongsang = acR.clR.Gongsang
        ' For Weibgu "1" the Ibymd field comes from the itR record and Ymd from clR.Symd;
        ' otherwise both fields carry clR.Symd.
        If Trim(acR.apiR.Weibgu) = "1" Then
            preR.Ibymd = acR.itR.Ibymd
            preR.Ymd = acR.clR.Symd
        Else
            preR.Ibymd = acR.clR.Symd
            preR.Ymd = acR.clR.Symd
        End If
        ' Weibgu "1" always sends "F" as Chojae; only other Weibgu values go through
        ' preCheckChojaeSeek.
        If Trim(acR.apiR.Weibgu) = "1" Then
            preR.Chojae = "F"
        Else
            preR.Chojae = preCheckChojaeSeek(acR.clR.Chojae)
        End If

        ' This call is the only step here that can set preR.docKind and preR.docMeonheo, so it has
        ' to run before opString is built.
        JinchalCheck2(acR.clR.Jinchal, acR.clR.Symd, preR.docKind, preR.docMeonheo, "", "")
        preR.Kwamok = acR.clR.Kwamok
        ' Sw8 is preferred; the switch record's vCode is used only when Sw8 is blank after Trim.
        preR.vCode = acR.swR.Sw8
        If Trim(preR.vCode) = "" Then
            preR.vCode = acR.swR.vCode
        End If

        ' Only a Pregnant value of exactly "1" gives "Y"; blank or any other value gives "N".
        preR.pregnantYN = If(acR.clR.Pregnant = "1", "Y", "N")

        ' The order of concatenation is the message layout: inserting or moving a field shifts the
        ' position of every field after it for whoever splits this string on "|".
        opString = preR.Gubun & "|" & preR.Key & "|" & preR.Chart & "|" & preR.Suname & "|" & preR.Jumin & "|" & preR.Yuhyung & "|" & preR.Weibgu & "|" & preR.Jongbl & "|" & preR.Gongsang & "|" & preR.Kwamok & "|" & preR.Ibymd & "|" & preR.Ymd & "|" & preR.Chojae & "|" & preR.pregnantYN & "|" & preR.docKind & "|" & preR.docMeonheo & "|" & preR.vCode

        preDiseaseSetting(preDiseaseList, acR.dsR)
        preTreatmentSetting(preTreatmentList, acR.trR)

        acR.preCheckMessage = opString
        ' Detail lines are appended only when a list has entries, so with no diseases and no
        ' treatments the message is the header alone with no trailing CRLF.
        If preDiseaseList.Count > 0 Then
            acR.preCheckMessage = acR.preCheckMessage & vbCrLf & Join(preDiseaseList.ToArray(), vbCrLf)
        End If
        If preTreatmentList.Count > 0 Then
            acR.preCheckMessage = acR.preCheckMessage & vbCrLf & Join(preTreatmentList.ToArray(), vbCrLf)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Builds the smart-check message: an 11-field pipe-delimited header followed by disease and
    ''' treatment entries, all joined with "^" on one line instead of CRLF lines. It writes the same
    ''' acR.preCheckMessage as preCheckMessageMake, replacing any earlier value, and returns True on
    ''' every path.
    ''' </summary>
    Public Function smartCheckMessageMake(ByRef acR As accountCalculateRecord) As Boolean
        Dim sR As New smartCheckPatientRecord
        Dim smartDiseaseList As New List(Of String)
        Dim smartTreatmentList As New List(Of String)
        Dim opString As String = ""
        sR.Initialize()

        sR.Gubun = "1"
        sR.Version = "M002"
        ' WorkRecords is indexed by clR.Saup, so that value must be a valid key or index for it.
        sR.Yoyangkiho = WorkRecords(acR.clR.Saup).Yoyangno
        sR.Jumin = acR.apiR.Jumin
        ' Unlike the pre-check header, Weibgu and Yuhyung come from clR here. With Weibgu "1",
        ' Yuhyung "04" gives Seosik "1" and "05" gives "3"; otherwise "04" gives "2" and "05"
        ' gives "4". Any other Yuhyung leaves Seosik at its initialized value.
        If Trim(acR.clR.Weibgu) = "1" Then
            Select Case Trim(acR.clR.Yuhyung)
                Case "04"
                    sR.Seosik = "1"
                Case "05"
                    sR.Seosik = "3"
            End Select
        Else
            Select Case Trim(acR.clR.Yuhyung)
                Case "04"
                    sR.Seosik = "2"
                Case "05"
                    sR.Seosik = "4"
            End Select
        End If
        ' Kwamok is resolved from the doctor and visit date through doctorKwamokSeek rather than
        ' taken from clR.Kwamok as the pre-check header does.
        sR.Kwamok = doctorKwamokSeek(acR.clR.Jinchal, acR.clR.Symd)
        sR.Symd = acR.clR.Symd

        ' Pads to at least three digits: jinryoIlsu 7 becomes "007" and 45 becomes "045", while
        ' 1234 keeps all four digits and widens the field.
        sR.Ilsu = Format(acR.jinryoIlsu, "000") ' 진료일수
        ' Same fallback as in the pre-check message: Sw8 first, the switch record's vCode only
        ' when Sw8 is blank.
        sR.VCode = acR.swR.Sw8
        If Trim(sR.VCode) = "" Then
            sR.VCode = acR.swR.vCode
        End If
        sR.Suname = acR.apiR.Suname
        sR.Chart = acR.apiR.Chart

        opString = sR.Gubun & "|" & sR.Version & "|" & sR.Yoyangkiho & "|" & sR.Jumin & "|" & sR.Seosik & "|" & sR.Kwamok & "|" & sR.Symd & "|" & sR.Ilsu & "|" & sR.VCode & "|" & sR.Suname & "|" & sR.Chart
        smartDiseaseSetting(smartDiseaseList, acR.dsR)
        smartTreatmentSetting(smartTreatmentList, acR.trR)

        acR.preCheckMessage = opString
        ' Each list is joined with "^" and gets one more "^" in front, so header, diseases and
        ' treatments form a single caret-separated line; an empty list adds nothing.
        If smartDiseaseList.Count > 0 Then
            acR.preCheckMessage = acR.preCheckMessage & "^" & Join(smartDiseaseList.ToArray(), "^")
        End If
        If smartTreatmentList.Count > 0 Then
            acR.preCheckMessage = acR.preCheckMessage & "^" & Join(smartTreatmentList.ToArray(), "^")
        End If

        Return True
    End Function

#If False Then ' the same sqlEscape stands in clsCalculate.ibwonReadFromIbymd.vb
    Private Shared Function sqlEscape(ByVal value As String) As String
        Return MySqlHelper.EscapeString(If(value, ""))
    End Function
#End If

    ''' <summary>
    ''' Loads gh rows matching whereString, which is placed after WHERE as written, so callers must
    ''' pass a complete SQL condition. The key of saup, ymd and movesu allows Rows.Find; setting it
    ''' fails if loaded rows repeat that combination or hold null in a key column.
    ''' </summary>
    Private Function ghDataSetSetting(ByVal odS As DataSet, Optional ByVal whereString As String = " gh_saup = '00' ") As DataSet
        Dim tempDt As DataTable = Nothing
        Dim opString As String = " SELECT * FROM gh "

        opString = opString & " WHERE " & whereString

        tempDt = My_SELECT(myCon, opString, WSREC.DBDir)
        tempDt.TableName = "gh"
        tempDt.PrimaryKey = {tempDt.Columns("gh_saup"), tempDt.Columns("gh_ymd"),
                             tempDt.Columns("gh_movesu")}
        odS.Tables.Add(tempDt)
        Return odS
    End Function

    ''' <summary>
    ''' Loads the whole doctor table unfiltered; keying on code plus ymd allows several dated rows
    ''' per doctor code.
    ''' </summary>
    Private Function doctorDataSetSetting(ByVal odS As DataSet) As DataSet
        Dim tempDt As DataTable = Nothing
        Dim opString As String = " SELECT * FROM doctor "
        tempDt = My_SELECT(myCon, opString, WSREC.DBDir)
        tempDt.TableName = "doctor"
        tempDt.PrimaryKey = {tempDt.Columns("doctor_code"), tempDt.Columns("doctor_ymd")}
        odS.Tables.Add(tempDt)
        Return odS
    End Function

    ''' <summary>
    ''' bs rows are keyed by dong, sil and symd, so one dong and sil pair can have several rows that
    ''' differ by symd.
    ''' </summary>
    Private Function bsDataSetSetting(ByVal odS As DataSet) As DataSet
        Dim tempDt As DataTable = Nothing
        Dim opString As String = " SELECT * FROM bs "
        tempDt = My_SELECT(myCon, opString, WSREC.DBDir)
        tempDt.TableName = "bs"
        tempDt.PrimaryKey = {tempDt.Columns("bs_dong"), tempDt.Columns("bs_sil"),
                             tempDt.Columns("bs_symd")}
        odS.Tables.Add(tempDt)
        Return odS
    End Function

    ''' <summary>
    ''' tHanbang picks hkt instead of kt, and both are keyed on the kt_code column, so hkt must
    ''' carry that column name too. The DataTable takes the source table's name, which is how the
    ''' two are told apart in one DataSet.
    ''' </summary>
    Private Function ktDataSetSetting(ByVal odS As DataSet, Optional ByVal tHanbang As Boolean = False) As DataSet
        Dim tempDt As DataTable = Nothing
        Dim tableString As String = If(tHanbang, "hkt", "kt")
        Dim opString As String = " SELECT * FROM " & tableString & " "
        tempDt = My_SELECT(myCon, opString, WSREC.DBDir)
        tempDt.TableName = tableString
        tempDt.PrimaryKey = {tempDt.Columns("kt_code")}
        odS.Tables.Add(tempDt)
        Return odS
    End Function

    ''' <summary>
    ''' Same pattern as the kt loader: tHanbang picks hbr over br, the key is br_code in both, and
    ''' the DataTable is named after the source table.
    ''' </summary>
    Private Function brDataSetSetting(ByVal odS As DataSet, Optional ByVal tHanbang As Boolean = False) As DataSet
        Dim tempDt As DataTable = Nothing
        Dim tableString As String = If(tHanbang, "hbr", "br")
        Dim opString As String = " SELECT * FROM " & tableString & " "
        tempDt = My_SELECT(myCon, opString, WSREC.DBDir)
        tempDt.TableName = tableString
        tempDt.PrimaryKey = {tempDt.Columns("br_code")}
        odS.Tables.Add(tempDt)
        Return odS
    End Function

    ''' <summary>
    ''' besikcode is keyed on seven columns, so two rows may share any six of them and still both
    ''' load; only a full seven-column repeat makes setting the key fail.
    ''' </summary>
    Private Function besikCodeDataSetSetting(ByVal odS As DataSet) As DataSet
        Dim tempDt As DataTable = Nothing
        Dim opString As String = " SELECT * FROM besikcode "
        tempDt = My_SELECT(myCon, opString, WSREC.DBDir)
        tempDt.TableName = "besikcode"
        tempDt.PrimaryKey = {tempDt.Columns("bc_yanghan"), tempDt.Columns("bc_index"),
                             tempDt.Columns("bc_yuhyung"), tempDt.Columns("bc_gubun"),
                             tempDt.Columns("bc_secode"), tempDt.Columns("bc_startymd"),
                             tempDt.Columns("bc_sgubun")}
        odS.Tables.Add(tempDt)
        Return odS
    End Function

    ''' <summary>
    ''' foodstaff is keyed on saup, ymd and gubun, allowing one row per gubun for each saup and ymd.
    ''' </summary>
    Private Function foodStaffDataSetSetting(ByVal odS As DataSet) As DataSet
        Dim tempDt As DataTable = Nothing
        Dim opString As String = " SELECT * FROM foodstaff "
        tempDt = My_SELECT(myCon, opString, WSREC.DBDir)
        tempDt.TableName = "foodstaff"
        tempDt.PrimaryKey = {tempDt.Columns("fs_saup"), tempDt.Columns("fs_ymd"),
                             tempDt.Columns("fs_gubun")}
        odS.Tables.Add(tempDt)
        Return odS
    End Function

    ''' <summary>
    ''' dp is keyed on gubun and code, so a code may repeat under a different gubun.
    ''' </summary>
    Private Function dpDataSetSetting(ByVal odS As DataSet) As DataSet
        Dim tempDt As DataTable = Nothing
        Dim opString As String = " SELECT * FROM dp "
        tempDt = My_SELECT(myCon, opString, WSREC.DBDir)
        tempDt.TableName = "dp"
        tempDt.PrimaryKey = {tempDt.Columns("dp_gubun"), tempDt.Columns("dp_code")}
        odS.Tables.Add(tempDt)
        Return odS
    End Function

    ''' <summary>
    ''' Reads only five columns, and only codes from 'ZZZ90001' to 'ZZZ93999' inclusive, compared as
    ''' strings. The table is named jkbase or hjkbase, so it cannot collide with a table named jk or
    ''' hjk in the same DataSet; the key of code and ymd allows several dated rows per code.
    ''' </summary>
    Private Function jkBaseDataSetSetting(ByVal odS As DataSet, Optional ByVal tHanbang As Boolean = False) As DataSet
        Dim tempDt As DataTable = Nothing
        Dim tableString As String = If(tHanbang, "hjk", "jk")
        Dim opString As String = " SELECT jk_code, jk_ymd, jk_bodanga, jk_jbdanga, jk_ildanga FROM " & tableString & " "
        opString = opString & " WHERE jk_code >= 'ZZZ90001' "
        opString = opString & " AND jk_code <= 'ZZZ93999' "
        tempDt = My_SELECT(myCon, opString, WSREC.DBDir)
        tempDt.TableName = tableString & "base"
        tempDt.PrimaryKey = {tempDt.Columns("jk_code"), tempDt.Columns("jk_ymd")}
        odS.Tables.Add(tempDt)
        Return odS
    End Function

#Region "ibwon datasetSetting"
    ''' <summary>
    ''' Loads only the it rows of one chart, with the chart passed through sqlEscape before it is
    ''' quoted into the SQL.
    ''' </summary>
    Private Function itDataSetSetting(ByVal odS As DataSet, ByVal Chart As String) As DataSet
        Dim tempDt As DataTable = Nothing
        Dim opString As String = " SELECT * FROM it "
        opString = opString & " WHERE it_chart = '" & sqlEscape(Chart) & "' "
        tempDt = My_SELECT(myCon, opString, WSREC.DBDir)
        tempDt.TableName = "it"
        tempDt.PrimaryKey = {tempDt.Columns("it_chart"), tempDt.Columns("it_ibymd"),
                             tempDt.Columns("it_auto")}
        odS.Tables.Add(tempDt)
        Return odS
    End Function

    ''' <summary>
    ''' Loads the ich rows of one chart, keyed on chart, ibymd, startymd and auto so several ch rows
    ''' can share an ibymd.
    ''' </summary>
    Private Function ichDataSetSetting(ByVal odS As DataSet, ByVal Chart As String) As DataSet
        Dim tempDt As DataTable = Nothing
        Dim opString As String = " SELECT * FROM ich "
        opString = opString & " WHERE ch_chart = '" & sqlEscape(Chart) & "' "
        tempDt = My_SELECT(myCon, opString, WSREC.DBDir)
        tempDt.TableName = "ich"
        tempDt.PrimaryKey = {tempDt.Columns("ch_chart"), tempDt.Columns("ch_ibymd"),
                             tempDt.Columns("ch_startymd"), tempDt.Columns("ch_auto")}
        odS.Tables.Add(tempDt)
        Return odS
    End Function

    ''' <summary>
    ''' Joins it and ich on it_auto = ch_itauto for one chart, so each it row appears once for every
    ''' matching ich row and it rows with no ich row are dropped. The seven-column key mixes columns
    ''' of both tables; setting it fails if two join rows repeat that combination.
    ''' </summary>
    Private Function ittDataSetSetting(ByVal odS As DataSet, ByVal Chart As String) As DataSet
        Dim tempDt As DataTable = Nothing
        Dim opString As String = " SELECT * FROM it, ich "
        opString = opString & " WHERE it_auto = ch_itauto "
        opString = opString & " AND it_chart = '" & sqlEscape(Chart) & "' "
        tempDt = My_SELECT(myCon, opString, WSREC.DBDir)
        tempDt.TableName = "itt"
        tempDt.PrimaryKey = {tempDt.Columns("it_chart"), tempDt.Columns("it_ibymd"),
                             tempDt.Columns("ch_yuhyung"), tempDt.Columns("ch_jabo"), tempDt.Columns("ch_startymd"),
                             tempDt.Columns("it_auto"), tempDt.Columns("ch_auto")}
        odS.Tables.Add(tempDt)
        Return odS
    End Function

    ''' <summary>
    ''' Loads the bsh rows of one chart, keyed on chart, ibymd, ymd, itauto and auto.
    ''' </summary>
    Private Function bshDataSetSetting(ByVal odS As DataSet, ByVal Chart As String) As DataSet
        Dim tempDt As DataTable = Nothing
        Dim opString As String = " SELECT * FROM bsh "
        opString = opString & " WHERE bsh_chart = '" & sqlEscape(Chart) & "' "
        tempDt = My_SELECT(myCon, opString, WSREC.DBDir)
        tempDt.TableName = "bsh"
        tempDt.PrimaryKey = {tempDt.Columns("bsh_chart"), tempDt.Columns("bsh_ibymd"),
                             tempDt.Columns("bsh_ymd"),
                             tempDt.Columns("bsh_itauto"), tempDt.Columns("bsh_auto")}
        odS.Tables.Add(tempDt)
        Return odS
    End Function
#End Region

#Region "jinryo datasetSetting"

    ''' <summary>
    ''' Returns SQL that UNION ALLs one parenthesized SELECT per month from Symd's month to Eymd's
    ''' month, using only month tables that TableExist reports, and an empty string when none is
    ''' found. Both dates need a six-digit yyyymm prefix because months are compared as fixed-width
    ''' strings. Rows with jr_dc '1' are excluded.
    ''' </summary>
    Private Function jrTableUnion(ByVal Saup As String, ByVal Weibgu As String, ByVal Chart As String,
                                  ByVal Symd As String, ByVal Eymd As String, Optional tHanbang As Boolean = False,
                                  Optional checkTrue As Boolean = False) As String
        Dim readDir As String = If(tHanbang, WSREC.MisDir & Saup, WSREC.JinryoDir & Saup)
        Dim tableString As String = If(tHanbang, "hjinryo", "jinryo")
        ' checkTrue together with Setup4 "Y" (any case) switches both the name handed to
        ' TableExist and the table prefix from jr to cjr, while readDir stays the same.
        Dim jrTableName As String = If(checkTrue And UCase(WSREC.Setup4) = "Y", If(tHanbang, "hchung", "chung"), tableString)
        Dim iString As String = Left(Symd, 6)
        Dim tableList As String = ""
        Dim iYear, iMon As Integer
        Dim tableName, selectString As String
        ' Example: with Symd in month 11 of a year and Eymd in month 02 of the next, iString runs
        ' through 11, 12, then 01 and 02 of the following year, and the loop stops once it passes
        ' Eymd's prefix. If Eymd's month is earlier than Symd's, the loop never runs.
        While Trim(iString) <= Left(Eymd, 6)
            iYear = Val(Left(iString, 4))
            iMon = Val(Mid(iString, 5, 2))
            tableName = If(checkTrue And UCase(WSREC.Setup4) = "Y", "cjr", "jr") & iString
            If TableExist(myCon, jrTableName, readDir, tableName, False) Then
                selectString = " ( SELECT jr_auto, jr_saup, jr_weibgu, jr_chart, jr_yuhyung, jr_jinchal, jr_ymd, jr_chojae FROM " & readDir & "." & tableName & "  "
                selectString = selectString & " WHERE jr_saup = '" & sqlEscape(Saup) & "' "
                selectString = selectString & " AND jr_weibgu = '" & sqlEscape(Weibgu) & "' "
                selectString = selectString & " AND jr_chart = '" & sqlEscape(Chart) & "' "
                selectString = selectString & " AND jr_ymd >= '" & sqlEscape(Symd) & "' "
                selectString = selectString & " AND jr_ymd <= '" & sqlEscape(Eymd) & "' "
                selectString = selectString & " AND jr_dc <> '1' "
                selectString = selectString & " ORDER BY jr_ymd ASC, jr_yuhyung ASC, jr_jinchal ASC ) "

                ' The first piece is preceded by a line feed and a space, and each later one by
                ' UNION ALL; a missing month adds nothing and leaves no gap in the syntax.
                tableList = tableList & If(Trim(tableList) <> "", " UNION ALL ", vbLf & " ") & selectString
            End If
            ' Month 13 rolls back to 1 of the next year, and Format rebuilds the zero-padded
            ' yyyymm string used in both the loop test and the table name.
            iMon = iMon + 1
            If iMon > 12 Then
                iMon = 1
                iYear = iYear + 1
            End If
            iString = Format(iYear, "0000") & Format(iMon, "00")
        End While
        Return tableList
    End Function
    ''' <summary>
    ''' When no month table exists, an empty table with the eight selected columns is built, so the
    ''' key can still be set and lookups on a table named jr still work. A union that returns the
    ''' same seven-column key combination twice makes setting the key fail.
    ''' </summary>
    Private Function jrDataSetSetting(ByVal odS As DataSet, ByVal Saup As String, ByVal Weibgu As String, ByVal Chart As String,
                                      ByVal Symd As String, ByVal Eymd As String, Optional tHanbang As Boolean = False,
                                      Optional checkTrue As Boolean = False) As DataSet
        Dim tempDt As DataTable = Nothing
        Dim opString As String = jrTableUnion(Saup, Weibgu, Chart, Symd, Eymd, tHanbang, checkTrue)

        If opString = "" Then
            tempDt = New DataTable
            For Each colName As String In {"jr_auto", "jr_saup", "jr_weibgu", "jr_chart", "jr_yuhyung", "jr_jinchal", "jr_ymd", "jr_chojae"}
                tempDt.Columns.Add(colName)
            Next
        Else
            tempDt = My_SELECT(myCon, opString, WSREC.DBDir)
        End If
        tempDt.TableName = "jr"
        tempDt.PrimaryKey = {tempDt.Columns("jr_chart"), tempDt.Columns("jr_yuhyung"),
                             tempDt.Columns("jr_jinchal"), tempDt.Columns("jr_saup"), tempDt.Columns("jr_weibgu"),
                             tempDt.Columns("jr_ymd"), tempDt.Columns("jr_auto")}
        odS.Tables.Add(tempDt)
        Return odS
    End Function

    ''' <summary>
    ''' Walks the months the same way as jrTableUnion over jc or cjc tables, but selects every
    ''' column and applies no dc filter; the first piece gets only a leading space.
    ''' </summary>
    Private Function jcTableUnion(ByVal Saup As String, ByVal Weibgu As String, ByVal Chart As String,
                                  ByVal Symd As String, ByVal Eymd As String, Optional tHanbang As Boolean = False,
                                  Optional checkTrue As Boolean = False) As String
        Dim readDir As String = If(tHanbang, WSREC.MisDir & Saup, WSREC.JinryoDir & Saup)
        Dim jcTableName As String = If(checkTrue And UCase(WSREC.Setup4) = "Y", If(tHanbang, "hchung", "chung"), If(tHanbang, "hjinryo", "jinryo"))
        Dim iString As String = Left(Symd, 6)
        Dim tableList As String = ""
        Dim iYear, iMon As Integer
        Dim tableName, selectString As String
        While Trim(iString) <= Left(Eymd, 6)
            iYear = Val(Left(iString, 4))
            iMon = Val(Mid(iString, 5, 2))
            tableName = If(checkTrue And UCase(WSREC.Setup4) = "Y", "cjc", "jc") & iString
            If TableExist(myCon, jcTableName, readDir, tableName, False) Then
                selectString = " ( SELECT * FROM " & readDir & "." & tableName & "  "
                selectString = selectString & " WHERE jc_saup = '" & sqlEscape(Saup) & "' "
                selectString = selectString & " AND jc_weibgu = '" & sqlEscape(Weibgu) & "' "
                selectString = selectString & " AND jc_chart = '" & sqlEscape(Chart) & "' "
                selectString = selectString & " AND jc_ymd >= '" & sqlEscape(Symd) & "' "
                selectString = selectString & " AND jc_ymd <= '" & sqlEscape(Eymd) & "' "
                selectString = selectString & " ORDER BY jc_ymd ASC, jc_yuhyung ASC, jc_jinchal ASC ) "

                tableList = tableList & If(Trim(tableList) <> "", " UNION ALL ", " ") & selectString
            End If
            iMon = iMon + 1
            If iMon > 12 Then
                iMon = 1
                iYear = iYear + 1
            End If
            iString = Format(iYear, "0000") & Format(iMon, "00")
        End While
        Return tableList
    End Function
    Private Function jcDataSetSetting(ByVal odS As DataSet, ByVal Saup As String, ByVal Weibgu As String, ByVal Chart As String,
                                      ByVal Symd As String, ByVal Eymd As String, Optional tHanbang As Boolean = False,
                                      Optional checkTrue As Boolean = False) As DataSet
        Dim tempDt As DataTable = Nothing
        Dim opString As String = jcTableUnion(Saup, Weibgu, Chart, Symd, Eymd, tHanbang, checkTrue)
        ' The empty fallback holds only the seven key columns, not every column the SELECT * would
        ' return, so code reading other jc columns gets none of them when no month table existed.
        If opString = "" Then
            tempDt = New DataTable
            For Each colName As String In {"jc_chart", "jc_yuhyung", "jc_jinchal", "jc_saup", "jc_weibgu", "jc_ymd", "jc_dup"}
                tempDt.Columns.Add(colName)
            Next
        Else
            tempDt = My_SELECT(myCon, opString, WSREC.DBDir)
        End If
        tempDt.TableName = "jc"
        tempDt.PrimaryKey = {tempDt.Columns("jc_chart"), tempDt.Columns("jc_yuhyung"),
                             tempDt.Columns("jc_jinchal"), tempDt.Columns("jc_saup"), tempDt.Columns("jc_weibgu"),
                             tempDt.Columns("jc_ymd"),
                             tempDt.Columns("jc_dup")}
        odS.Tables.Add(tempDt)
        Return odS
    End Function
#End Region


    ''' <summary>
    ''' Fills the three DataSets of a new record in the order base, ibwon, jinryo; Ibymd is used
    ''' only by the jinryo load when Weibgu is "1". An exception from any loader propagates to the
    ''' caller.
    ''' </summary>
    Public Function calculateDataSetSetting(ByVal Saup As String, ByVal Weibgu As String, ByVal Chart As String, ByVal Ibymd As String,
                                            ByVal Symd As String, ByVal Eymd As String, Optional tHanbang As Boolean = False, Optional checkTrue As Boolean = False) As calculateDataSetRecord
        calculateDataSetSetting = New calculateDataSetRecord
        calculateDataSetSetting.Initialize()
        calculateDataSetSetting.baseDS = baseDataSetSetting(calculateDataSetSetting.baseDS)
        calculateDataSetSetting.ibwonDS = ibwonDataSetSetting(calculateDataSetSetting.ibwonDS, Chart)
        calculateDataSetSetting.jinryoDS = jinryoDataSetSetting(calculateDataSetSetting.jinryoDS, Saup, Weibgu,
                                                              Chart, Ibymd, Symd, Eymd, tHanbang, checkTrue)
    End Function

    ''' <summary>
    ''' Starts a new DataSet when given Nothing. Adding a table whose name already exists in a
    ''' DataSet throws, so the DataSet passed in must not already hold these tables. The hkt, hbr
    ''' and hjkbase tables are added only when WSREC.HanbangYn is set.
    ''' </summary>
    Public Function baseDataSetSetting(ByVal baseDS As DataSet) As DataSet
        If baseDS Is Nothing Then baseDS = New DataSet
        baseDS = ghDataSetSetting(baseDS, " gh_saup = '00' ")

        baseDS = doctorDataSetSetting(baseDS)
        baseDS = bsDataSetSetting(baseDS)
        baseDS = ktDataSetSetting(baseDS)
        baseDS = brDataSetSetting(baseDS)
        baseDS = jkBaseDataSetSetting(baseDS)
        If WSREC.HanbangYn Then
            baseDS = ktDataSetSetting(baseDS, True)
            baseDS = brDataSetSetting(baseDS, True)
            baseDS = jkBaseDataSetSetting(baseDS, True)
        End If
        baseDS = besikCodeDataSetSetting(baseDS)

        baseDS = foodStaffDataSetSetting(baseDS)

        baseDS = dpDataSetSetting(baseDS)
        Return baseDS
    End Function

    ''' <summary>
    ''' Adds the it, ich, itt and bsh tables for one chart; the same duplicate-name rule applies, so
    ''' a DataSet that already holds them must be cleared first.
    ''' </summary>
    Public Function ibwonDataSetSetting(ByVal ibwonDS As DataSet, ByVal Chart As String) As DataSet
        If ibwonDS Is Nothing Then
            ibwonDS = New DataSet
        End If
        ibwonDS = itDataSetSetting(ibwonDS, Chart)
        ibwonDS = ichDataSetSetting(ibwonDS, Chart)
        ibwonDS = ittDataSetSetting(ibwonDS, Chart)

        ibwonDS = bshDataSetSetting(ibwonDS, Chart)
        Return ibwonDS
    End Function

    ''' <summary>
    ''' For Weibgu "1" the jr range starts at Ibymd instead of Symd. The jc table always starts at
    ''' Symd and is loaded only when checkTrue is set, so without checkTrue the DataSet has no jc
    ''' table.
    ''' </summary>
    Public Function jinryoDataSetSetting(ByVal jinryoDS As DataSet, ByVal Saup As String, ByVal Weibgu As String, ByVal Chart As String,
                                         ByVal Ibymd As String, ByVal Symd As String, ByVal Eymd As String,
                                         Optional tHanbang As Boolean = False, Optional checkTrue As Boolean = False) As DataSet
        If jinryoDS Is Nothing Then jinryoDS = New DataSet
        jinryoDS = jrDataSetSetting(jinryoDS, Saup, Weibgu, Chart, If(Trim(Weibgu) = "1", Ibymd, Symd), Eymd, tHanbang, checkTrue)
        If checkTrue Then
            jinryoDS = jcDataSetSetting(jinryoDS, Saup, Weibgu, Chart, Symd, Eymd, tHanbang, checkTrue)
        End If
        Return jinryoDS
    End Function
    ''' <summary>
    ''' Disposes each DataSet present and sets its field to Nothing. ByRef lets the caller's record
    ''' see the cleared fields, and a second call has no effect because Nothing entries are skipped.
    ''' </summary>
    Public Sub calculateDataSetClear(ByRef cdsR As calculateDataSetRecord)
        With cdsR
            If .baseDS IsNot Nothing Then
                .baseDS.Dispose()
                .baseDS = Nothing
            End If
            If .ibwonDS IsNot Nothing Then
                .ibwonDS.Dispose()
                .ibwonDS = Nothing
            End If
            If .jinryoDS IsNot Nothing Then
                .jinryoDS.Dispose()
                .jinryoDS = Nothing
            End If
        End With
    End Sub
    ''' <summary>
    ''' Same pattern for one DataSet: ByRef sets the caller's variable to Nothing, so a later
    ''' baseDataSetSetting call on it starts a new DataSet instead of re-adding tables to the old
    ''' one.
    ''' </summary>
    Public Sub baseDataSetClear(ByRef baseDS As DataSet)
        If baseDS IsNot Nothing Then
            baseDS.Dispose()
            baseDS = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Clears the ibwon DataSet the same way, so ibwonDataSetSetting can be called again on the
    ''' same variable.
    ''' </summary>
    Public Sub ibwonDataSetClear(ByRef ibwonDS As DataSet)
        If ibwonDS IsNot Nothing Then
            ibwonDS.Dispose()
            ibwonDS = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Clears the jinryo DataSet the same way, so jinryoDataSetSetting can be called again on the
    ''' same variable.
    ''' </summary>
    Public Sub jinryoDataSetClear(ByRef jinryoDS As DataSet)
        If jinryoDS IsNot Nothing Then
            jinryoDS.Dispose()
            jinryoDS = Nothing
        End If
    End Sub

End Class
