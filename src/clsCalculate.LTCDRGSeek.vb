' Looks up a long-term-care classification code for a stay, and turns one database row into a
' jsRecord. LTCDRGSeek chooses a path by type and date. From 2008 it hands the lookup to a class
' loaded by reflection. Before that it writes a fixed-width request file, starts an external
' program and polls the output file with LtcRunning, then appends an ADL step found through two
' queries. skCodeExist matches a record against a list, and tdReadFromRs maps a row into a record.
Option Strict Off
Option Explicit On

Imports MySql.Data.MySqlClient
Imports pelnodexModCommon.modCommon

Partial Public Class clsCalculate

    ''' <summary>
    ''' Returns the long-term-care classification code, or "" when none can be found. Types 05, 07
    ''' and 08 before 2008 have none. From 2008 the lookup goes to pelnodexDRG.dll. Older dates use
    ''' ltcdrg.exe and then append an ADL step.
    ''' </summary>
    Public Function LTCDRGSeek(ByVal Yoyangkiho As String,
                               ByVal Saup As String,
                               ByVal Chart As String,
                               ByVal Yuhyung As String,
                               ByVal Jumin As String,
                               ByVal Ibymd As String,
                               ByVal Startymd As String,
                               ByVal Ymd As String,
                               ByRef jsR() As ixdeRelStructure.clsCalculateStructure.jsRecord,
                               Optional ByVal tappPath As String = "",
                               Optional ByRef Insertymd As String = "",
                               Optional ByRef Beginymd As String = "",
                               Optional ByVal tHanbang As Boolean = False) As String

        Dim RetStr As String
        Dim Rs As DataTable
        Dim SqlStmt As String


        Dim DrgObj As Object
        ' The object is created on every call, even when only the pre-2008 path runs; its
        ' late-bound calls compile only because Option Strict is Off.
        DrgObj = DllReflection("pelnodexDRG.dll", "clsDRG")

        ' A blank tappPath becomes the startup folder; the value is passed only to the 2008 path.
        If Trim(tappPath) = "" Then
            tappPath = Application.StartupPath
        End If


        ' Dates are compared as strings, so they must be eight-digit yyyymmdd; for example type 05
        ' with Ymd "20071231" sorts below "20080101" and returns "".
        If (Trim(Yuhyung) = "05" Or Trim(Yuhyung) = "07" Or Trim(Yuhyung) = "08") And Trim(Ymd) < "20080101" Then
            RetStr = ""
        ElseIf Trim(Ymd) >= "20080101" Then
            ' Yoyangkiho, Jumin and jsR are not used on this path.
            RetStr = DrgObj.LtcDRGSeek(myCon, WSREC, Ymd, Saup, Chart, Yuhyung, Ibymd, Startymd, , Insertymd, tHanbang, , tappPath, Beginymd)
            DrgObj = Nothing
        Else
            Dim InFName As String
            Dim OutFName As String
            Dim WriteStr As String
            Dim WData As String
            Dim Wdata2 As String

            Dim DirLen As Integer


            Dim li As Integer

            Dim tSkCode As String

            Dim TotalAdl As Integer

            ' Counts the days from Ibymd to Ymd; Ibymd 20070101 and Ymd 20070111 give 10, written
            ' below as "010".
            DirLen = DateDiff("d", Format(myVal(Ibymd), "0000-00-00"), Format(myVal(Ymd), "0000-00-00"))
            ' The folder in Setup105 is joined directly to the file names, so it has to end with a
            ' path separator.
            InFName = Trim(WSREC.Setup105) & "kdrg30.in"
            OutFName = Trim(WSREC.Setup105) & "kdrg30.out"
            WriteStr = ""
            ' The request line is built from fields with widths 8, 13, 8, 3 and 1, then ten of 5,
            ' then 216.
            WriteStr = HLeft(Yoyangkiho, 8, False)
            WriteStr = WriteStr & HLeft(Jumin, 13)
            WriteStr = WriteStr & HLeft(Startymd, 8)
            WriteStr = WriteStr & HLeft(Format(DirLen, "000"), 3)
            ' jsR must hold at least index 1; index 0 is never read.
            WriteStr = WriteStr & HLeft(jsR(1).Result, 1)
            ' Exactly ten code slots are written: slots past UBound stay blank, and records after
            ' the tenth are ignored.
            For li = 1 To 10
                If li > UBound(jsR) Then
                    WriteStr = WriteStr & HLeft("", 5)
                Else
                    WriteStr = WriteStr & HLeft(jsR(li).skCode, 5)
                End If
            Next li
            WriteStr = WriteStr & HLeft("", 216)
            Try
                Dim sw As New IO.StreamWriter(InFName, False)
                sw.WriteLine(WriteStr)
                sw.Close()
            Catch ex As Exception
                ErrLog2(ex.Message)
                LTCDRGSeek = ""
                Exit Function
            End Try

            Try
                ' Recreating the output file empty discards any earlier result, so the polling
                ' loop cannot read a stale line.
                Dim sw As New IO.StreamWriter(OutFName, False)
                sw.Close()
            Catch ex As Exception
                ErrLog2(ex.Message)
                LTCDRGSeek = ""
                Exit Function
            End Try

            If Not IO.File.Exists(WSREC.Setup105 & "ltcdrg.exe") Then
                RetStr = ""
                GoTo ExitLine
            End If

            ' Changes the process-wide current directory so that Shell finds ltcdrg.exe there; the
            ' directory is not restored afterwards.
            ChDir(Trim(WSREC.Setup105))

            ' Shell returns without waiting for the program to finish. The loop keeps rereading
            ' the output until its first line is non-blank or the program has ended, and any read
            ' error ends the lookup with "".
            Dim LtcPid As Integer = Shell("ltcdrg.exe", AppWinStyle.Hide)
            Dim LtcDone As Boolean
            WData = ""
            Do While Trim(WData) = ""
                ' The process state is sampled before the read, so one last read still happens
                ' after the program exits and picks up output written just before it ended.
                LtcDone = Not LtcRunning(LtcPid)
                Try
                    Dim sr As New IO.StreamReader(OutFName)
                    WData = sr.ReadLine()
                    sr.Close()
                Catch ex As Exception
                    ErrLog2(ex.Message)
                    LTCDRGSeek = ""
                    Exit Function
                End Try
                If LtcDone Then Exit Do
            Loop

            If Trim(WData) = "" Then
                RetStr = ""
                GoTo ExitLine
            End If

            Wdata2 = HMid(WData, 278, 4)
            ' The code is taken from the four characters at position 297 of the first output line.
            tSkCode = HMid(WData, 297, 4)

            If Trim(tSkCode) = "" Then
                RetStr = ""
                GoTo ExitLine
            End If

            SqlStmt = " SELECT * FROM adllist "
            SqlStmt = SqlStmt & " WHERE adl_chart = '" & MySqlHelper.EscapeString(Chart & "") & "' "
            SqlStmt = SqlStmt & " AND adl_yuhyung = '" & MySqlHelper.EscapeString(Yuhyung & "") & "' "
            SqlStmt = SqlStmt & " AND adl_ibymd = '" & MySqlHelper.EscapeString(Ibymd & "") & "' "
            SqlStmt = SqlStmt & " AND adl_startymd = '" & MySqlHelper.EscapeString(Startymd & "") & "' "

            Rs = My_SELECT(myCon, SqlStmt, WSREC.DBDir)
            ' With no adllist row the ADL total defaults to 4.
            If Rs.Rows.Count = 0 Then
                TotalAdl = 4
            Else
                TotalAdl = Rs.Rows(0).Item("adl_totaladl")
            End If
            Rs.Dispose()
            Rs = Nothing

            ' A stored total outside 4 to 18 is also replaced with 4; for example, 20 becomes 4.
            If TotalAdl < 4 Or TotalAdl > 18 Then
                TotalAdl = 4
            End If

            ' Picks the step whose min to max range contains the total; a total of 10 matches a
            ' row with min 8 and max 12.
            SqlStmt = " SELECT adrg_adlstep FROM adrg "
            SqlStmt = SqlStmt & " WHERE adrg_index = 'C' "
            SqlStmt = SqlStmt & " AND adrg_ldrgcode = '" + MySqlHelper.EscapeString(tSkCode & "") + "' "
            SqlStmt = SqlStmt & " AND ( adrg_adlmin <= " & TotalAdl & " "
            SqlStmt = SqlStmt & " AND adrg_adlmax >= " & TotalAdl & " ) "

            Rs = My_SELECT(myCon, SqlStmt, WSREC.DBDir)

            ' With no matching range, step "1" is appended, so the result is always the
            ' four-character code plus a step.
            If Rs.Rows.Count = 0 Then
                tSkCode = tSkCode & "1"
            Else
                tSkCode = tSkCode & Trim(Rs.Rows(0).Item("adrg_adlstep") & "")
            End If

            Rs.Dispose()
            Rs = Nothing

            RetStr = tSkCode

        End If

ExitLine:
        LTCDRGSeek = RetStr

    End Function

    ''' <summary>
    ''' Returns True only while the process can be found and has not exited; any exception, such as
    ''' an unknown pid, counts as ended.
    ''' </summary>
    Private Function LtcRunning(ByVal pid As Integer) As Boolean
        Try
            Using p As Process = Process.GetProcessById(pid)
                Return Not p.HasExited
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Scans jsR(1) to jsR(skCnt) for entries with the same skCode and SpecialCode, also requiring
    ''' the same Kwamok when Setup72 is "Y" in any case. The loop does not stop at the first hit.
    ''' Every matching entry keeps the earlier of its own Ymd and tjsR.Ymd by string comparison, and
    ''' the caller sees this because the array is shared. Returns True if any entry matched.
    ''' </summary>
    Private Function skCodeExist(jsR() As ixdeRelStructure.clsCalculateStructure.jsRecord, tjsR As ixdeRelStructure.clsCalculateStructure.jsRecord, skCnt As Integer) As Boolean
        Dim li As Integer
        skCodeExist = False
        For li = 1 To skCnt

            If UCase(Trim(WSREC.Setup72)) = "Y" Then
                If Trim(jsR(li).skCode) = Trim(tjsR.skCode) And Trim(jsR(li).SpecialCode) = Trim(tjsR.SpecialCode) And Trim(jsR(li).Kwamok) = Trim(tjsR.Kwamok) Then
                    If Trim(jsR(li).Ymd) > tjsR.Ymd Then
                        jsR(li).Ymd = tjsR.Ymd
                    End If
                    skCodeExist = True
                End If
            Else
                If Trim(jsR(li).skCode) = Trim(tjsR.skCode) And Trim(jsR(li).SpecialCode) = Trim(tjsR.SpecialCode) Then
                    If Trim(jsR(li).Ymd) > tjsR.Ymd Then
                        jsR(li).Ymd = tjsR.Ymd
                    End If
                    skCodeExist = True
                End If
            End If
        Next li
    End Function

    Public Function tdReadFromRs(tdR As DataRow) As ixdeRelStructure.clsCalculateStructure.jsRecord
        tdReadFromRs = New ixdeRelStructure.clsCalculateStructure.jsRecord
        ' A missing column or failed conversion skips that assignment, so the field keeps the
        ' value set by Initialize.
        On Error Resume Next


        tdReadFromRs.Initialize()
        tdReadFromRs.jrAuto = tdR.Item("tl_auto")
        tdReadFromRs.Saup = Trim(tdR.Item("tl_saup") & "")
        tdReadFromRs.Weibgu = "1"
        tdReadFromRs.Chart = Trim(tdR.Item("tl_chart") & "")
        tdReadFromRs.Yuhyung = Trim(tdR.Item("tl_yuhyung") & "")
        tdReadFromRs.Jinchal = Trim(tdR.Item("tl_jinchal") & "")
        tdReadFromRs.Ymd = Trim(tdR.Item("tl_ymd") & "")
        ' The day comes from characters 7 and 8 of a yyyymmdd date; "20070315" gives "15".
        tdReadFromRs.Dd = Mid(tdReadFromRs.Ymd, 7, 2)
        tdReadFromRs.Dup = tdR.Item("td_dup")
        ' Dots are removed from the code.
        tdReadFromRs.skCode = Replace(Trim(tdR.Item("td_skcode") & ""), ".", "")
        tdReadFromRs.Kwamok = Trim(tdR.Item("td_kwamok") & "")
        tdReadFromRs.Symd = Trim(tdR.Item("td_symd") & "")
        tdReadFromRs.Sanghae = Trim(tdR.Item("td_sanghae") & "")
        tdReadFromRs.SpecialCode = Trim(tdR.Item("td_specialcode") & "")
        tdReadFromRs.Result = Trim(tdR.Item("td_result") & "")
        ' Result is cut to its first character, matching the one-character field that LTCDRGSeek
        ' writes from jsR(1).Result.
        If Len(tdReadFromRs.Result) > 1 Then
            tdReadFromRs.Result = Left(tdReadFromRs.Result, 1)
        End If
        tdReadFromRs.Username = Trim(tdR.Item("td_inuser") & "")
        tdReadFromRs.Part = Trim(tdR.Item("td_part") & "")
        tdReadFromRs.Js1 = "2"
        tdReadFromRs.Js2 = ""
        tdReadFromRs.Etc3 = ""
        tdReadFromRs.docKind = Trim(tdR.Item("td_dockind") & "")
        tdReadFromRs.docMeonheo = Trim(tdR.Item("td_docmeonheo") & "")
        tdReadFromRs.skMyung = Trim(tdR.Item("td_skmyung") & "")
        ' A blank stored name is looked up with skMyungSeek for the record's date.
        If Trim(tdReadFromRs.skMyung) = "" Then
            tdReadFromRs.skMyung = skMyungSeek(tdReadFromRs.skCode, tdReadFromRs.Ymd, HANBANG)
        End If

        tdReadFromRs.Etc4 = tdReadFromRs.skMyung
        tdReadFromRs.Etc5 = ""
        tdReadFromRs.inDate = Trim(tdR.Item("td_indate") & "")
        tdReadFromRs.Etc6 = ""
        tdReadFromRs.Etc7 = ""
        tdReadFromRs.Etc8 = ""
        tdReadFromRs.Etc9 = ""
        tdReadFromRs.Etc10 = ""
        ' Restores normal error handling before the function returns.
        On Error GoTo 0
    End Function

End Class
