Imports ixdeRel
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon

''' <summary>
''' A claim period priced and saved for review (clsCalculateDetail.jinryoCalculateStart), and
''' one visit day priced for the cashier (clsCalculate.dateCalculate). The visits are the
''' tests' own (charts T1..., site 01, June 2024, doctor T1); the shared price rows are REPLACEd
''' with the values the expected amounts are worked out from: 100 won a point, patient share 30%
''' outpatient and 20% inpatient.
''' </summary>
Public Class PricingTests

    ' Outpatient T10001 on 20240610: first visit (AA154 150 points = 15000), T1DRUG 40 won x 2 a day
    ' x 3 days = 240, T1INJ 2000, and the fees the calculation adds: 3-day dispensing (slot 142, 20
    ' points = 2000) and injection (slot 024, 15 points = 1500). Total 20740.
    Private Shared ReadOnly outpatientLines As String() = {
        "20240610 AA154 15000", "20240610 T1DRUG 240", "20240610 T1INJ 2000", "20240610 ZZZ91024 1500", "20240610 ZZZ91142 2000"}

    <Theory>
    <InlineData("outpatient")>
    <InlineData("inpatient")>
    <InlineData("oriental")>
    Public Sub ClaimPeriodIsPricedAndSavedForReview(ByVal kind As String)
        Db.Setup()
        Dim s As rvSubjectListStructure = StoreCase(kind)
        Dim lines As String(), days As String(), diseases As String()
        Select Case kind
            Case "outpatient"
                lines = outpatientLines
                days = {"20240610"}
                diseases = {"20240610 J00"}
            Case "inpatient"
                ' Admitted 20240611 (first visit), charged days 11 to 13, discharged 20240614: the
                ' ward fee AB4A6 (300 points) each day, T1DRUG 40 x 3 once and its inpatient
                ' dispensing fee (slot 061, 10 points).
                lines = {"20240611 AA154 15000", "20240611 AB4A6 30000", "20240611 T1DRUG 120", "20240611 ZZZ91061 1000",
                         "20240612 AB4A6 30000", "20240613 AB4A6 30000"}
                days = {"20240611", "20240612", "20240613"}
                diseases = {"20240611 J189", "20240612 J189", "20240613 J189"}
            Case Else
                ' Oriental medicine: consultation 10100 (120 points), the herbal preparation priced
                ' from its prescription, (4 x 150 + 6 x 50) x 2 = 1800 a day for 10 days, and the
                ' herbal dispensing fee 90411 (50 points) it brings.
                lines = {"20240612 10100 12000", "20240612 90411 5000", "20240612 T1HERB 18000"}
                days = {"20240612"}
                diseases = {"20240612 M545"}
        End Select

        Assert.True(New clsCalculateDetail().jinryoCalculateStart(s))

        Assert.Equal(days, Rows("SELECT rl_ymd FROM review.rvlist WHERE rl_chart = @p0 AND rl_dc < '1' ORDER BY rl_ymd", s.Chart))
        Assert.Equal(lines, Rows("SELECT CONCAT_WS(' ', rt_ymd, rt_yscode, rt_kumak) FROM review.rvtr2024, review.rvlist " &
                                 "WHERE rt_rlauto = rl_auto AND rt_chart = @p0 AND rt_dc < '1' ORDER BY rt_ymd, rt_yscode", s.Chart))
        Assert.Equal(diseases, Rows("SELECT CONCAT_WS(' ', rd_ymd, rd_skcode) FROM review.rvdis, review.rvlist " &
                                    "WHERE rd_rlauto = rl_auto AND rd_chart = @p0 AND rd_dc < '1' ORDER BY rd_ymd", s.Chart))
    End Sub

    ' Outpatient: 30% of 20740 = 6222, cut to the hundred won below. Inpatient day 20240612: the
    ' ward fee 30000, 20% = 6000.
    <Theory>
    <InlineData("outpatient", "20240610", 20740.0R, 6200.0R, 14540.0R)>
    <InlineData("inpatient", "20240612", 30000.0R, 6000.0R, 24000.0R)>
    Public Sub VisitDayIsPricedForTheCashier(ByVal kind As String, ByVal ymd As String, ByVal total As Double, ByVal patient As Double, ByVal insurer As Double)
        Db.Setup()
        Dim s As rvSubjectListStructure = StoreCase(kind)
        Dim msg As String = ""
        Dim adR As calculateDateRecord = PriceDay(s, ymd, False, msg)
        Assert.Equal({total, patient, insurer}, {adR.totR.chongKumak, adR.totR.bonKumak, adR.totR.chungKumak})
        Assert.Equal("", msg)
    End Sub

    ' With preCheckUsing on, site 2 sends the pipe-separated form (header, diagnoses "B|", orders
    ' "C|" by line) and site 1 the "^"-joined smart form; without preCheckStart there is none.
    <Theory>
    <InlineData("2", True, "A|T1|T10001|Test T10001|8001011234560|1|O|||01|20240610|20240610|F|N|1|12345|" & vbCrLf & "B|1|1|J00" & vbCrLf & "C|1|3|T1DRUG|03|01|40|2|3|1|I|1||1|", 5)>
    <InlineData("1", True, "1|M002|11100011|8001011234560|2|01|20240610|001||Test T10001|T10001^2|J00|1^3|0001|0301|3|T1DRUG|T1DRUG|", 5)>
    <InlineData("2", False, "", 0)>
    Public Sub PreCheckMessageIsMadeWhenAsked(ByVal site As String, ByVal start As Boolean, ByVal head As String, ByVal orders As Integer)
        Db.Setup()
        modCommon.WSREC.preCheckUsing = True
        modCommon.WSREC.preCheckSite = site
        Dim msg As String = ""
        PriceDay(StoreCase("outpatient"), "20240610", start, msg)
        Assert.StartsWith(head, msg)
        Assert.Equal(orders, msg.Split({vbCrLf & "C|", "^3|"}, StringSplitOptions.None).Length - 1)
    End Sub

    ''' <summary>The cashier's steps, through the example's day command.</summary>
    Private Shared Function PriceDay(ByVal s As rvSubjectListStructure, ByVal ymd As String, ByVal preCheckStart As Boolean, ByRef msg As String) As calculateDateRecord
        Dim failed As String = ""
        Dim days As List(Of calculateDateRecord) = ixdeRelExample.Program.PriceDay("01", s.Weibgu, s.Chart, "04", ymd, If(s.Weibgu = "1", s.Ibymd, ""), preCheckStart, msg, failed)
        Assert.Equal("", failed)
        Return days(0)
    End Function

    ''' <summary>Stores one case's rows (after removing every T1 row) and returns its claim subject.</summary>
    Private Shared Function StoreCase(ByVal kind As String) As rvSubjectListStructure
        Clear()
        ' kibonRead's slots (ZZZ91 and the slot): 003/008 patient share %, 114 won a point, and the
        ' prices in points of the fees the calculation adds (024 injection, 061 inpatient and 142
        ' 3-day dispensing)
        Code(False, "ZZZ91003", "", "1", 30)
        Code(False, "ZZZ91008", "", "1", 20)
        Code(False, "ZZZ91114", "", "1", 100)
        Code(False, "ZZZ91024", "0420", "1", 15)
        Code(False, "ZZZ91061", "0320", "1", 10)
        Code(False, "ZZZ91142", "0320", "1", 20)
        Code(True, "ZZZ91003", "", "1", 30)
        Code(True, "ZZZ91114", "", "1", 100)
        Code(False, "AA154", "0110", "1", 150)
        Code(False, "AB4A6", "0210", "1", 300)
        Code(False, "T1DRUG", "0310", "3", 40)
        Code(False, "T1INJ", "0410", "3", 2000)
        Code(True, "10100", "0110", "1", 120)
        Code(True, "90411", "0320", "1", 50)
        Code(True, "T1HERB", "0311", "3", 0)
        Db.Exec("REPLACE INTO cs2002.herbspres (pres_code, pres_ymd, pres_danga) VALUES ('T1HERB', '20240101', 20000)")
        Db.Exec("REPLACE INTO cs2002.doctor (doctor_code, doctor_ymd, doctor_dockind, doctor_docmeonheo, doctor_kwamok, doctor_myung, doctor_saup) VALUES ('T1', '20000101', '1', '12345', '01', 'Doctor T1', '01')")
        Db.Exec("REPLACE INTO cs2002.sk (sk_code, sk_ymd) VALUES ('J00', '20000101'), ('J189', '20000101')")
        Db.Exec("REPLACE INTO cs2002.hsk (sk_code, sk_ymd) VALUES ('M545', '20000101')")

        Dim s As New rvSubjectListStructure
        s.Initialize()
        s.Saup = "01" : s.Yuhyung = "04" : s.Weibgu = "2"
        Select Case kind
            Case "outpatient"
                s.Chart = "T10001" : s.Symd = "20240610" : s.Eymd = "20240610"
                Dim jr As Long = Visit("jinryo01", "2", s.Chart, "20240610", "01", "1", "J00")
                Order("jinryo01", "2", s.Chart, "20240610", jr, "T1DRUG", 2, 3)
                Order("jinryo01", "2", s.Chart, "20240610", jr, "T1INJ", 1, 1)
            Case "inpatient"
                s.Chart = "T10002" : s.Weibgu = "1" : s.Symd = "20240611" : s.Eymd = "20240614" : s.Ibymd = "20240611"
                Patient(s.Chart)
                Db.Exec("INSERT INTO cs2002.it (it_saup, it_chart, it_ibymd, it_fymd, it_teymd, it_jinchal, it_chojae) VALUES ('01', @p0, '20240611', '20240611', '20240614', 'T1', '1')", s.Chart)
                s.itAuto = CDbl(Db.Scalar("SELECT LAST_INSERT_ID()"))
                Db.Exec("INSERT INTO cs2002.ich (ch_itauto, ch_saup, ch_chart, ch_ibymd, ch_startymd, ch_endymd, ch_yuhyung, ch_kwamok) VALUES (@p0, '01', @p1, '20240611', '20240611', '20240614', '04', '01')", s.itAuto, s.Chart)
                s.chAuto = CDbl(Db.Scalar("SELECT LAST_INSERT_ID()"))
                Dim jr As Long = Visit("jinryo01", "1", s.Chart, "20240611", "01", "1", "J189", False)
                Order("jinryo01", "1", s.Chart, "20240611", jr, "T1DRUG", 3, 1)
                Visit("jinryo01", "1", s.Chart, "20240612", "01", "2", "", False)
                Visit("jinryo01", "1", s.Chart, "20240613", "01", "2", "", False)
            Case Else
                s.Chart = "T10003" : s.Symd = "20240612" : s.Eymd = "20240612" : s.Hanbang = True
                Dim jr As Long = Visit("hjinryo01", "2", s.Chart, "20240612", "80", "1", "M545")
                Dim jy As Long = Order("hjinryo01", "2", s.Chart, "20240612", jr, "T1HERB", 1, 10, "0311")
                Db.Exec("INSERT INTO hjinryo01.herbsrx (rx_ymd, rx_jyauto, rx_code, rx_gubun, rx_chongto) VALUES ('20240612', @p0, 'T1HERB', '01', 10)", jy)
                Db.Exec("INSERT INTO hjinryo01.herbsrxl (rxl_rxauto, rxl_amount, rxl_danga) VALUES (LAST_INSERT_ID(), 4, 150), (LAST_INSERT_ID(), 6, 50)")
        End Select
        Return s
    End Function

    ''' <summary>A fee code in ys/jk (hys/hjk for Oriental medicine): claim item, kind and price from 20240101.</summary>
    Private Shared Sub Code(ByVal oriental As Boolean, ByVal code As String, ByVal hmCode As String, ByVal yakgu As String, ByVal danga As Double)
        Dim h As String = If(oriental, "h", "")
        Db.Exec("REPLACE INTO cs2002." & h & "ys (ys_code, ys_hmcode, ys_yakgu) VALUES (@p0, @p1, @p2)", code, hmCode, yakgu)
        Db.Exec("REPLACE INTO cs2002." & h & "jk (jk_code, jk_ymd, jk_ycode, jk_kormyung, jk_bodanga, jk_ildanga, jk_jbdanga, jk_bogasan) VALUES (@p0, '20240101', @p0, @p0, @p1, @p1, @p1, '1')", code, danga)
    End Sub

    Private Shared Sub Patient(ByVal chart As String)
        Db.Exec("INSERT INTO cs2002.wj (wj_chart, wj_suname, wj_jumin) VALUES (@p0, @p1, '8001011234560')", chart, "Test " & chart)
        Db.Exec("INSERT INTO cs2002.bh (bh_chart, bh_chymd, bh_yuhyung, bh_piboname, bh_jungno) VALUES (@p0, '20240101', '04', @p1, '12345678901')", chart, "Test " & chart)
    End Sub

    ''' <summary>A visit row (the patient too, unless told not to) with its diagnosis; returns jr_auto.</summary>
    Private Shared Function Visit(ByVal dbName As String, ByVal weibgu As String, ByVal chart As String, ByVal ymd As String, ByVal kwamok As String,
                                  ByVal chojae As String, ByVal skCode As String, Optional ByVal newPatient As Boolean = True) As Long
        If newPatient Then Patient(chart)
        Db.Exec("INSERT INTO " & dbName & ".jr202406 (jr_saup, jr_weibgu, jr_chart, jr_yuhyung, jr_ymd, jr_jinchal, jr_kwamok, jr_chojae, jr_herbs) VALUES ('01', @p0, @p1, '04', @p2, 'T1', @p3, @p4, @p5)",
                weibgu, chart, ymd, kwamok, chojae, If(kwamok = "80", "1", ""))
        Dim jr As Long = CLng(Db.Scalar("SELECT LAST_INSERT_ID()"))
        If skCode <> "" Then
            Db.Exec("INSERT INTO " & dbName & ".js202406 (js_saup, js_weibgu, js_chart, js_yuhyung, js_ymd, js_symd, js_jinchal, js_kwamok, js_jrauto, js_dup, js_skcode) VALUES ('01', @p0, @p1, '04', @p2, @p2, 'T1', @p3, @p4, 1, @p5)",
                    weibgu, chart, ymd, kwamok, jr, skCode)
        End If
        Return jr
    End Function

    ''' <summary>An order dispensed in the clinic (jy_wecode set); Oriental orders carry their claim item. Returns jy_auto.</summary>
    Private Shared Function Order(ByVal dbName As String, ByVal weibgu As String, ByVal chart As String, ByVal ymd As String, ByVal jr As Long,
                                  ByVal code As String, ByVal ilto As Double, ByVal chongto As Integer, Optional ByVal hmCode As String = "") As Long
        Db.Exec("INSERT INTO " & dbName & ".jy202406 (jy_saup, jy_weibgu, jy_chart, jy_yuhyung, jy_ymd, jy_jinchal, jy_jrauto, jy_yscode, jy_myung, jy_hcode, jy_mcode, jy_ilto, jy_haesu, jy_chongto, jy_wecode) " &
                "VALUES ('01', @p0, @p1, '04', @p2, 'T1', @p3, @p4, @p4, @p5, @p6, @p7, @p7, @p8, '1')",
                weibgu, chart, ymd, jr, code, Left(hmCode, 2), Mid(hmCode, 3), ilto, chongto)
        Return CLng(Db.Scalar("SELECT LAST_INSERT_ID()"))
    End Function

    ''' <summary>Removes every row of charts T1..., and makes the June 2024 month tables.</summary>
    Private Shared Sub Clear()
        For Each site In {"jinryo01", "hjinryo01"}
            For Each kind In {"jr", "jy", "js"}
                Db.Exec("CREATE TABLE IF NOT EXISTS " & site & "." & kind & "202406 LIKE layout." & site.TrimEnd("0"c, "1"c) & "_" & kind)
            Next
        Next
        Db.Exec("DELETE l FROM hjinryo01.herbsrxl l, hjinryo01.herbsrx, hjinryo01.jy202406 WHERE rxl_rxauto = rx_auto AND rx_jyauto = jy_auto AND jy_chart LIKE 'T1%'")
        Db.Exec("DELETE x FROM hjinryo01.herbsrx x, hjinryo01.jy202406 WHERE rx_jyauto = jy_auto AND jy_chart LIKE 'T1%'")
        For Each t In {"cs2002.wj wj", "cs2002.bh bh", "cs2002.it it", "cs2002.ich ch", "jinryo01.jr202406 jr", "jinryo01.jy202406 jy", "jinryo01.js202406 js",
                       "hjinryo01.jr202406 jr", "hjinryo01.jy202406 jy", "hjinryo01.js202406 js", "review.rvinlist ril", "review.rvlist rl",
                       "review.rvdis rd", "review.rvref rr", "review.rvtr2024 rt", "review.rvpr2024 rp"}
            Db.Exec("DELETE FROM " & t.Split(" "c)(0) & " WHERE " & t.Split(" "c)(1) & "_chart LIKE 'T1%'")
        Next
    End Sub

    Private Shared Function Rows(ByVal sql As String, ByVal ParamArray args As Object()) As String()
        Return Db.Table(sql, args).Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray()
    End Function

End Class
