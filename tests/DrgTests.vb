Imports ixdeRel
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon

''' <summary>
''' A DRG stay priced for the cashier (dateCalculate with Sw1 "Y", through drgBonCalculate
''' and drgCalculate20120701) and a long-term-care stay grouped through the pelnodexDRG stand-in
''' (LTCDRGSeek, reached from jinryoCalculateStart). Type 04 stays of charts T3D... and T3L... at
''' site 01 in March 2023, priced from RuleTests.StorePrices (20% inpatient share, slot 008).
''' </summary>
Public Class DrgTests

    ' Stay 6 to 9 March 2023, 3 days, in group T3G01 (tariff from 20230101): 10000 points, average
    ' stay 4 days, 500 points a day off the average, 2 to 6 days without change, 80 won a point.
    ' The flat rate takes 20% of the points by the average (10000 - 500 = 9500) and 80% of the
    ' points within the range (10000): (1900 + 8000) x 80 = 792000; the patient pays 20% of the
    ' first, 9500 x 0.2 x 80 = 152000. It is charged on the discharge day only, and a group
    ' without a tariff charges nothing.
    <Theory>
    <InlineData("T3G01", "20230309", 792000.0, 152000.0, 640000.0, "T3G01 3 T3 group")>
    <InlineData("T3G01", "20230307", 0.0, 0.0, 0.0, " 0 ")>
    <InlineData("T3G99", "20230309", 0.0, 0.0, 0.0, " 0 ")>
    Public Sub DrgStayIsChargedOnItsDischargeDay(ByVal group As String, ByVal ymd As String, ByVal total As Double, ByVal patient As Double,
                                                 ByVal insurer As Double, ByVal drg As String)
        Db.Setup()
        RuleTests.Clear()
        RuleTests.StorePrices()
        Db.Exec("REPLACE INTO cs2002.drgbase (db_drgcode, db_ymd, db_drgname, db_avg, db_down, db_up, db_jumsu4, db_b_jumsu4, db_ljumdanga) VALUES ('T3G01', '20230101', 'T3 group', 4, 2, 6, 500, 10000, 80)")
        ' it_np 4 and ch_etc4 1 make a type 04 stay from 20120701 a DRG stay (Sw1 "Y").
        Stay("T3D01", "4", group, "")
        Dim adR As calculateDateRecord = PriceDay("T3D01", ymd)
        Assert.Equal("Y", adR.swR.Sw1)
        Assert.Equal({total, patient, insurer}, {adR.totR.chongKumak, adR.totR.bonKumak, adR.totR.chungKumak})
        Assert.Equal(drg, adR.totR.drgCode & " " & adR.totR.drgIlsu & " " & adR.totR.drgName)
    End Sub

    ' Stay 13 to 16 March 2023 with Setup104 "Y", it_etc2 1 and ch_etc4 1: the stand-in groups it
    ' by the total ADL score stored for the stay, T3A for 9 to 12 and T3B for 13 to 18, and every
    ' ward day is charged under the group's code with the site's doctor and nurse grades (none
    ' stored: "00"). Without a score there is no group ("") and the days take the general ward fee.
    <Theory>
    <InlineData(11, "T3A00")>
    <InlineData(15, "T3B00")>
    <InlineData(-1, "AB400004")>
    Public Sub LongTermCareStayTakesItsGroupFromTheStandIn(ByVal adl As Integer, ByVal wardCode As String)
        Db.Setup()
        RuleTests.Clear()
        RuleTests.StorePrices()
        modCommon.WSREC.Setup104 = "Y"
        Db.Exec("REPLACE INTO cs2002.adrg (adrg_index, adrg_ldrgcode, adrg_adlstep, adrg_adlmin, adrg_adlmax) VALUES ('C', 'T3A', '2', 9, 12), ('C', 'T3B', '1', 13, 18)")
        If adl >= 0 Then
            Db.Exec("INSERT INTO cs2002.adllist (adl_chart, adl_yuhyung, adl_ibymd, adl_startymd, adl_totaladl) VALUES ('T3L01', '04', '20230313', '20230313', @p0)", adl)
        End If
        Dim s As New rvSubjectListStructure
        s.Initialize()
        s.Saup = "01" : s.Weibgu = "1" : s.Yuhyung = "04" : s.Chart = "T3L01" : s.Symd = "20230313" : s.Eymd = "20230316" : s.Ibymd = "20230313"
        Dim autos As Double() = Stay("T3L01", "", "", "1")
        s.itAuto = autos(0) : s.chAuto = autos(1)
        Assert.True(New clsCalculateDetail().jinryoCalculateStart(s))
        Assert.Equal({"20230313", "20230314", "20230315", "20230316"},
                     RuleTests.Rows("SELECT rt_ymd FROM review.rvtr2023 WHERE rt_chart = @p0 AND rt_yscode = @p1 AND rt_dc < '1' ORDER BY rt_ymd", s.Chart, wardCode))
    End Sub

    ''' <summary>
    ''' A type 04 stay of doctor T3 with its admission (it, ich), its daily visits and the admission
    ''' day's diagnosis: 6 to 9 March 2023 for the DRG charts, 13 to 16 for the others. Returns
    ''' it_auto and ch_auto.
    ''' </summary>
    Private Shared Function Stay(ByVal chart As String, ByVal np As String, ByVal drgCode As String, ByVal ltc As String) As Double()
        Dim days As String() = If(chart.StartsWith("T3D"), {"20230306", "20230307", "20230308", "20230309"}, {"20230313", "20230314", "20230315", "20230316"})
        RuleTests.Months("202303")
        RuleTests.Patient(chart)
        Db.Exec("INSERT INTO cs2002.it (it_saup, it_chart, it_ibymd, it_fymd, it_teymd, it_jinchal, it_chojae, it_np, it_drgcode, it_etc2) VALUES ('01', @p0, @p1, @p1, @p2, 'T3', '1', @p3, @p4, @p5)",
                chart, days(0), days(3), np, drgCode, ltc)
        Dim itAuto As Double = CDbl(Db.Scalar("SELECT LAST_INSERT_ID()"))
        Db.Exec("INSERT INTO cs2002.ich (ch_itauto, ch_saup, ch_chart, ch_ibymd, ch_startymd, ch_endymd, ch_yuhyung, ch_kwamok, ch_etc4) VALUES (@p0, '01', @p1, @p2, @p2, @p3, '04', '01', '1')",
                itAuto, chart, days(0), days(3))
        Dim chAuto As Double = CDbl(Db.Scalar("SELECT LAST_INSERT_ID()"))
        For Each d In days
            Db.Exec("INSERT INTO jinryo01.jr202303 (jr_saup, jr_weibgu, jr_chart, jr_yuhyung, jr_ymd, jr_jinchal, jr_kwamok, jr_chojae) VALUES ('01', '1', @p0, '04', @p1, 'T3', '01', @p2)",
                    chart, d, If(d = days(0), "1", "2"))
        Next
        Db.Exec("INSERT INTO jinryo01.js202303 (js_saup, js_weibgu, js_chart, js_yuhyung, js_ymd, js_symd, js_jinchal, js_kwamok, js_dup, js_skcode) VALUES ('01', '1', @p0, '04', @p1, @p1, 'T3', '01', 1, 'K359')",
                chart, days(0))
        Return {itAuto, chAuto}
    End Function

    ''' <summary>One inpatient day priced through the example's day command.</summary>
    Private Shared Function PriceDay(ByVal chart As String, ByVal ymd As String) As calculateDateRecord
        Dim msg As String = "", failed As String = ""
        Dim days As List(Of calculateDateRecord) = ixdeRelExample.Program.PriceDay("01", "1", chart, "04", ymd, "20230306", False, msg, failed)
        Assert.Equal("", failed)
        Return days(0)
    End Function

End Class
