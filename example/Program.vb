' The caller's part of ixdeRel, as the program that loads the library does it: open the
' connection, fill the settings, call the library's entry points and show what they wrote.
Imports ixdeRel
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon
Imports MySql.Data.MySqlClient

Public Module Settings

    ''' <summary>
    ''' Reads "Name=Value" lines: Connection (IXDEREL_CONNECTION overrides it), Site, a WSREC
    ''' field by name, or "Site.Field" for WorkRecords(Site). Opens modCommon.myCon.
    ''' </summary>
    Public Sub Load(ByVal path As String)
        Dim conStr As String = "", site As Integer = 1
        ' ValueType, not Object: VB copies a boxed structure on every pass as Object, so the fields
        ' set below would land on copies.
        Dim ws As ValueType = New modCommon.SuRec
        ReDim modCommon.WorkRecords(99)
        For Each line As String In File.ReadAllLines(path)
            Dim i As Integer = line.IndexOf("="c)
            If line.Trim() = "" OrElse line.TrimStart().StartsWith("#") OrElse i < 0 Then Continue For
            Dim k As String = line.Substring(0, i).Trim(), v As String = line.Substring(i + 1).Trim()
            If k = "Connection" Then
                conStr = v
            ElseIf k = "Site" Then
                site = CInt(v)
            ElseIf k.StartsWith("Site.") Then
                Dim kw As ValueType = modCommon.WorkRecords(site)
                SetField(kw, k.Substring(5), v)
                modCommon.WorkRecords(site) = CType(kw, modCommon.KwaSuRec)
            Else
                SetField(ws, k, v)
            End If
        Next
        modCommon.WSREC = CType(ws, modCommon.SuRec)
        conStr = If(Environment.GetEnvironmentVariable("IXDEREL_CONNECTION"), conStr)
        modCommon.myCon = New MySqlConnection(conStr)
        modCommon.myCon.Open()
    End Sub

    ''' <summary>Sets a public field of a boxed record from text, by its name.</summary>
    Public Sub SetField(ByVal target As ValueType, ByVal name As String, ByVal value As String)
        Dim f As FieldInfo = target.GetType().GetField(name, BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
        If f Is Nothing Then Throw New ArgumentException("unknown setting: " & name)
        f.SetValue(target, Convert.ChangeType(value, f.FieldType))
    End Sub

End Module

Public Module Program

    Private Const usage As String = "usage: ixdeRelExample subject Name=Value ... (rvSubjectListStructure fields: Saup Weibgu Chart Yuhyung Symd Eymd Ibymd Hanbang ...)" & vbLf &
                                    "       ixdeRelExample day Saup=.. Weibgu=.. Chart=.. Yuhyung=.. Ymd=.. [Ibymd=..]"

    Public Function Main(ByVal args As String()) As Integer
        If args.Length < 2 Then Console.Error.WriteLine(usage) : Return 2
        Settings.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "example.settings"))
        Try
            Select Case args(0)
                Case "subject" : Return Subject(args)
                Case "day" : Return Day(args)
            End Select
        Finally
            modCommon.myCon.Close()
        End Try
        Console.Error.WriteLine(usage)
        Return 2
    End Function

    ''' <summary>Prices a claim subject with clsCalculateDetail.jinryoCalculateStart and prints the review rows written.</summary>
    Private Function Subject(ByVal args As String()) As Integer
        Dim rvslS As New rvSubjectListStructure
        rvslS.Initialize()
        Dim box As ValueType = rvslS
        For Each a As String In args.Skip(1)
            Settings.SetField(box, a.Split("="c)(0), a.Substring(a.IndexOf("="c) + 1))
        Next
        rvslS = CType(box, rvSubjectListStructure)
        If Not New clsCalculateDetail().jinryoCalculateStart(rvslS) Then
            Console.Error.WriteLine("jinryoCalculateStart returned False")
            Return 1
        End If
        ' The live rows (dc below "1") of this subject's days, Western or Oriental-medicine, and their details.
        Dim p As New With {.chart = rvslS.Chart, .weibgu = rvslS.Weibgu, .hanbang = If(rvslS.Hanbang, "Y", ""), .s = rvslS.Symd, .e = rvslS.Eymd}
        Const days As String = " SELECT rl_auto FROM review.rvlist WHERE rl_chart = @chart AND rl_weibgu = @weibgu AND rl_hanbang = @hanbang AND rl_ymd BETWEEN @s AND @e AND rl_dc < '1' "
        Print("rvlist", "SELECT rl_ymd, rl_weibgu, rl_yuhyung, rl_jinchal, rl_chojae, rl_suname FROM review.rvlist WHERE rl_auto IN (" & days & ") ORDER BY rl_ymd", p)
        For y As Integer = CInt(Left(rvslS.Symd, 4)) To CInt(Left(rvslS.Eymd, 4))
            Print("rvtr" & y, "SELECT rt_ymd, rt_yscode, rt_ysmyung, rt_danga, rt_ilto, rt_chongto, rt_kumak FROM review.rvtr" & y & " WHERE rt_rlauto IN (" & days & ") AND rt_dc < '1' ORDER BY rt_ymd, rt_seq", p)
        Next
        Print("rvdis", "SELECT rd_ymd, rd_seq, rd_skcode, rd_korname FROM review.rvdis WHERE rd_rlauto IN (" & days & ") AND rd_dc < '1' ORDER BY rd_ymd, rd_seq", p)
        Return 0
    End Function

    ''' <summary>Prices one visit day with clsCalculate.dateCalculate, as the cashier does, and prints its totals.</summary>
    Private Function Day(ByVal args As String()) As Integer
        Dim a As Dictionary(Of String, String) = args.Skip(1).ToDictionary(Function(x) x.Split("="c)(0), Function(x) x.Substring(x.IndexOf("="c) + 1), StringComparer.OrdinalIgnoreCase)
        Dim msg As String = "", failed As String = ""
        Dim days As List(Of calculateDateRecord) = PriceDay(a("Saup"), a("Weibgu"), a("Chart"), a("Yuhyung"), a("Ymd"), If(a.ContainsKey("Ibymd"), a("Ibymd"), ""), modCommon.WSREC.preCheckUsing, msg, failed)
        If days Is Nothing Then Return Fail(failed)
        For Each adR As calculateDateRecord In days
            Console.WriteLine("{0} {1} chart {2}: total {3}, patient {4}, insurer {5}", adR.jrR.Ymd, adR.jrR.Jinchal, adR.jrR.Chart, adR.totR.chongKumak, adR.totR.bonKumak, adR.totR.chungKumak)
        Next
        If msg <> "" Then Console.WriteLine("pre-check: " & msg)
        Return 0
    End Function

    ''' <summary>
    ''' The cashier's steps for each Western-medicine visit of the day (an inpatient day with
    ''' Ibymd): patient, admission, the visit, its settings, diagnoses and orders, then
    ''' dateCalculate. Nothing, with the step in failed, when a call returns False.
    ''' </summary>
    Public Function PriceDay(ByVal saup As String, ByVal weibgu As String, ByVal chart As String, ByVal yuhyung As String, ByVal ymd As String, ByVal ibymd As String,
                             ByVal preCheckStart As Boolean, ByRef msg As String, ByRef failed As String) As List(Of calculateDateRecord)
        Dim db As String = modCommon.WSREC.JinryoDir & saup
        Dim calc As New clsCalculate
        Dim wjR As New wjtRecord, itR As New ittRecord, swR As New swRecord, cdsR As New calculateDataSetRecord
        Dim days As New List(Of calculateDateRecord)
        wjR.Initialize()
        itR.Initialize()
        swR.Initialize()
        calc.dllSetting(modCommon.myCon, modCommon.WSREC, modCommon.WorkRecords, False, False, False, False, False, False, True)
        ' injukReadFromChart returns its Boolean as text, so it is compared as the library compares it.
        If calc.injukReadFromChart(wjR, chart, yuhyung, ymd, False, "", False, "", "", "") = False Then failed = "injukReadFromChart" : Return Nothing
        If ibymd <> "" AndAlso Not calc.ibwonReadFromYmd(itR, chart, yuhyung, ymd, wjR.Jumin, wjR.Suname, "", False, ibymd) Then failed = "ibwonReadFromYmd" : Return Nothing
        Dim sql As String = calc.jrQueryMaking(saup, weibgu, chart, yuhyung, "", ymd, ymd, db, "jinryo", itR.Kwamok, itR.Jaboyn)
        If sql = "" Then failed = "jrQueryMaking (no visit table for " & ymd & ")" : Return Nothing
        For Each row As DataRow In modCommon.My_SELECT(modCommon.myCon, sql, modCommon.WSREC.DBDir).Rows
            Dim adR As New calculateDateRecord
            adR.Initialize()
            adR.jrR = calc.jrReadFromRs(row, wjR.Jumin, itR, False, db, "jr" & Left(ymd, 6), cdsR)
            adR.kbysR = calc.kibonRead(adR.jrR.Saup, ymd, adR.jrR.Yuhyung, False, False, Nothing)
            adR.hinfoR = calc.hospitalInfoRead(adR.jrR.Saup, ymd)
            ' The day's diagnoses and the patient's conditions come before the orders, as in jinryoCalculateStart.
            calc.skReadFromTerm(adR.jsR, saup, weibgu, chart, yuhyung, ymd, ymd, itR, swR, False, "", "", False, adR.jrR.Jinchal, "", "", "0")
            calc.patientConditionCheck(adR, swR, wjR, itR, False, False)
            calc.jyReadDate(adR, db, "jy" & Left(ymd, 6), itR, False, False, "", False, "", "0")
            If Not calc.dateCalculate(adR, wjR, itR, False, preCheckStart, msg) Then failed = "dateCalculate" : Return Nothing
            days.Add(adR)
        Next
        Return days
    End Function

    Private Function Fail(ByVal what As String) As Integer
        Console.Error.WriteLine(what & " returned False")
        Return 1
    End Function

    Private Sub Print(ByVal title As String, ByVal sql As String, ByVal p As Object)
        Console.WriteLine("== " & title)
        Using cmd As New MySqlCommand(sql, modCommon.myCon)
            For Each pi As PropertyInfo In p.GetType().GetProperties()
                cmd.Parameters.AddWithValue("@" & pi.Name, pi.GetValue(p))
            Next
            Using r As MySqlDataReader = cmd.ExecuteReader()
                While r.Read()
                    Console.WriteLine(String.Join(" | ", Enumerable.Range(0, r.FieldCount).Select(Function(i) r.GetValue(i).ToString())))
                End While
            End Using
        End Using
    End Sub

End Module
