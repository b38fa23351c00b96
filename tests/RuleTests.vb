Imports ixdeRel
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon

''' <summary>
''' The pharmacy fee (clsCalculate.phamCalculate), and the rules, branches and error paths the
''' jobs rest on. The rows are the tests' own: charts T3..., doctors T3 and T3X, site 01, visits in
''' 2022 and 2023 priced from the rows StorePrices REPLACEs with a start of 20220701, before the
''' shared 2024 prices. DrgTests uses the same helpers.
''' </summary>
Public Class RuleTests

    ' RoundD itself, as no first-commit caller passes all its modes: half up by default, "-" cuts
    ' and "+" raises, on the amount's size; intPlace counts whole places (1 = tens). 12345 * 0.2
    ' is 2469.0000000000005 as a Double and must stay 2469.
    <Theory>
    <InlineData(1234.5678, 2, False, "", 1234.57)>
    <InlineData(2.5, 0, False, "", 3.0)>
    <InlineData(1234.5678, 2, False, "-", 1234.56)>
    <InlineData(1234.561, 2, False, "+", 1234.57)>
    <InlineData(12345.0, 1, True, "", 12350.0)>
    <InlineData(12349.0, 2, True, "-", 12300.0)>
    <InlineData(12301.0, 2, True, "+", 12400.0)>
    <InlineData(-15.0, 1, True, "", -20.0)>
    <InlineData(-19.0, 1, True, "-", -10.0)>
    <InlineData(12345 * 0.2, 0, False, "+", 2469.0)>
    Public Sub RoundDRoundsCutsAndRaises(ByVal value As Double, ByVal digits As Integer, ByVal intPlace As Boolean, ByVal mode As String, ByVal expected As Double)
        Assert.Equal(expected, modCommon.RoundD(value, digits, intPlace, mode))
    End Sub

    ' An outpatient day of 12345 won on 20220701, rates from the stored slots: 30% (slot 003) for
    ' type 04, 15% (slot 005) for medical aid kind 4. Type 04 cuts the share to the hundred won,
    ' the others to the ten won; Gongsang 1 puts it all on the claim, H moves the share to support,
    ' C pays nothing outpatient; car accident (07) site 88 and general (06) pay all, industrial
    ' accident (08) nothing, its claim cut to the ten won.
    <Theory>
    <InlineData("04", "", "", "", 3700.0, 8645.0)>
    <InlineData("04", "1", "", "", 0.0, 12345.0)>
    <InlineData("04", "H", "", "", 0.0, 8645.0)>
    <InlineData("04", "C", "", "", 0.0, 12345.0)>
    <InlineData("05", "", "4", "", 1850.0, 10495.0)>
    <InlineData("07", "", "", "88", 12345.0, 0.0)>
    <InlineData("08", "", "", "", 0.0, 12340.0)>
    <InlineData("06", "", "", "", 12345.0, 0.0)>
    Public Sub CopayFollowsTypeAndGongsang(ByVal yuhyung As String, ByVal gongsang As String, ByVal jongbl As String, ByVal saupKiho As String,
                                           ByVal patient As Double, ByVal insurer As Double)
        Db.Setup()
        StorePrices()
        Dim calc As New clsCalculate
        calc.dllSetting(modCommon.myCon, modCommon.WSREC, modCommon.WorkRecords, False, False, False, False, False, False, True)
        Dim totR As New totalRecord, swR As New swRecord, wjR As New wjtRecord, itR As New ittRecord
        totR.Initialize() : swR.Initialize() : wjR.Initialize() : itR.Initialize()
        totR.chongKumak = 12345
        wjR.Jongbl = jongbl
        Dim kbysR As kibonRecord = calc.kibonRead("01", "20220701", yuhyung, False, False, Nothing)
        calc.bonCalculateByYuhyung(totR, swR, kbysR, wjR, itR, "2", yuhyung, "20220701", "", gongsang, "1", saupKiho, "01")
        Assert.Equal({patient, insurer}, {totR.bonKumak, totR.chungKumak})
    End Sub

    ' A prescription filled on Wednesday 20221116 (pharmacy slots, 90 won a point): management fee
    ' 10 + 5 + 3 points, 3-day dispensing fee 25 points and drug keeping fee 8 points, i.e. 4590,
    ' plus the drug 125.5 won x 2 x 3 = 753 gives 5343, cut to 5340. The share is 30% (slot 002),
    ' 1602, cut to the hundred won; Sw6 "S" takes 5%; from 65 years (here 72) the share is a flat
    ' 1000 up to 10000 won; Gongsang C pays none, medical aid kind 2 the flat 500 of slot 004; a drug given
    ' in the clinic (Wecode) or a procedure (Yakgu 1) is not the pharmacy's, which then charges nothing.
    ' On Saturday 20221119 the fees keep their base and the share is the same.
    <Theory>
    <InlineData("04", "", "8001011234560", "", "", "3", 1600.0, "20221116")>
    <InlineData("04", "", "8001011234560", "", "", "3", 1600.0, "20221119")>
    <InlineData("04", "", "8001011234560", "S", "", "3", 200.0, "20221116")>
    <InlineData("04", "", "5001011234567", "", "", "3", 1000.0, "20221116")>
    <InlineData("04", "C", "8001011234560", "", "", "3", 0.0, "20221116")>
    <InlineData("05", "", "8001011234560", "", "", "3", 500.0, "20221116")>
    <InlineData("04", "", "8001011234560", "", "1", "3", 0.0, "20221116")>
    <InlineData("04", "", "8001011234560", "", "", "1", 0.0, "20221116")>
    Public Sub PharmacyFeeAndShare(ByVal yuhyung As String, ByVal gongsang As String, ByVal jumin As String, ByVal sw6 As String,
                                   ByVal wecode As String, ByVal yakgu As String, ByVal expected As Double, ByVal ymd As String)
        Db.Setup()
        For Each slot In {({"002", 30.0}), ({"004", 500.0}), ({"007", 10.0}), ({"008", 5.0}), ({"009", 3.0}), ({"013", 25.0}), ({"030", 8.0}), ({"031", 90.0})}
            Db.Exec("REPLACE INTO cs2002.jk (jk_code, jk_ymd, jk_bodanga, jk_ildanga, jk_jbdanga) VALUES (@p0, '20221116', @p1, @p1, @p1)", "ZZZ90" & CStr(slot(0)), slot(1))
        Next
        Dim calc As New clsCalculate
        calc.dllSetting(modCommon.myCon, modCommon.WSREC, modCommon.WorkRecords, False, False, False, False, False, False, True)
        Dim jrR As New jrRecord, wjR As New wjtRecord, swR As New swRecord
        jrR.Initialize() : wjR.Initialize() : swR.Initialize()
        jrR.Saup = "01" : jrR.Weibgu = "2" : jrR.Chart = "T3P01" : jrR.Yuhyung = yuhyung : jrR.Ymd = ymd : jrR.Time = "1000"
        jrR.Chojae = "1" : jrR.Gongsang = gongsang
        wjR.Jumin = jumin : wjR.Jongbl = If(yuhyung = "05", "2", "")
        swR.Sw6 = sw6
        Dim jyR(1) As jyRecord
        jyR(0).Initialize() : jyR(1).Initialize()
        With jyR(1)
            .ysCode = "T3PD1" : .hCode = "03" : .mCode = "03" : .Gu = "0" : .Gasan = "1" : .Yakgu = yakgu : .Wecode = wecode
            .Jumsu = 125.5 : .Ilto = 2 : .Chongto = 3
        End With
        Assert.Equal(expected, calc.phamCalculate(jrR, wjR, jyR, "", swR))
    End Sub

    ' Checked without messages (checkTrue): a chart with no patient row fails with code 22, a
    ' stored one is read without codes (its made-up resident number not checked).
    <Theory>
    <InlineData("T3999", "False", "22||||")>
    <InlineData("T3001", "True", "")>
    Public Sub MissingPatientGivesCode22(ByVal chart As String, ByVal found As String, ByVal codes As String)
        Db.Setup()
        Clear()
        Patient("T3001")
        Dim calc As New clsCalculate
        calc.dllSetting(modCommon.myCon, modCommon.WSREC, modCommon.WorkRecords, False, False, False, False, False, False, True)
        Dim wjR As New wjtRecord, errorCodes As String = "x"
        wjR.Initialize()
        Assert.Equal(found, calc.injukReadFromChart(wjR, chart, "04", "20221228", True, errorCodes, True, "", "", ""))
        Assert.Equal(codes, errorCodes)
    End Sub

    ' Visits of 28 and 30 December 2022 and 3 January 2023 (first visit AA154 150 points, then AA254
    ' 100 points, 80 won a point) are priced in their months and saved, each year's lines in its
    ' own rvtr table.
    <Fact>
    Public Sub PeriodAcrossYearEndWalksEveryDayAndMonth()
        Db.Setup()
        Clear()
        StorePrices()
        Months("202212", "202301")
        Patient("T3001")
        Visit("T3001", "20221228", "1", "T3")
        Visit("T3001", "20221230", "2", "T3")
        Visit("T3001", "20230103", "2", "T3")
        Assert.True(New clsCalculateDetail().jinryoCalculateStart(Subject("T3001", "20221201", "20230131")))
        Assert.Equal({"20221228", "20221230", "20230103"}, Rows("SELECT rl_ymd FROM review.rvlist WHERE rl_chart = @p0 AND rl_dc < '1' ORDER BY rl_ymd", "T3001"))
        Assert.Equal({"20221228 AA154 12000", "20221230 AA254 8000"}, Lines("2022", "T3001"))
        Assert.Equal({"20230103 AA254 8000"}, Lines("2023", "T3001"))
    End Sub

    ' July and October 2022 have both month tables; August has its visit table but no order table,
    ' September neither: those two months are passed over and the walk goes on.
    <Fact>
    Public Sub MonthWithoutTablesIsSkipped()
        Db.Setup()
        Clear()
        StorePrices()
        Months("202207", "202210")
        Db.Exec("CREATE TABLE IF NOT EXISTS jinryo01.jr202208 LIKE layout.jinryo_jr")
        Assert.Equal(0L, CLng(Db.Scalar("SELECT COUNT(*) FROM information_schema.tables WHERE table_schema = 'jinryo01' AND table_name IN ('jy202208', 'jr202209', 'jy202209')")))
        Patient("T3002")
        Visit("T3002", "20220720", "1", "T3")
        Visit("T3002", "20220810", "2", "T3")
        Visit("T3002", "20221005", "2", "T3")
        Assert.True(New clsCalculateDetail().jinryoCalculateStart(Subject("T3002", "20220701", "20221031")))
        Assert.Equal({"20220720", "20221005"}, Rows("SELECT rl_ymd FROM review.rvlist WHERE rl_chart = @p0 AND rl_dc < '1' ORDER BY rl_ymd", "T3002"))
    End Sub

    ' The second visit's doctor T3X has no site, so doctorValidateCheck fails (without a message):
    ' the period returns False and not even the first, valid day is saved.
    <Fact>
    Public Sub InvalidDoctorStopsThePeriodUnsaved()
        Db.Setup()
        Clear()
        StorePrices()
        Months("202212")
        Patient("T3003")
        Visit("T3003", "20221205", "1", "T3")
        Visit("T3003", "20221207", "2", "T3X")
        Assert.False(New clsCalculateDetail().jinryoCalculateStart(Subject("T3003", "20221201", "20221231")))
        Assert.Empty(Rows("SELECT rl_ymd FROM review.rvlist WHERE rl_chart = @p0", "T3003"))
        Assert.Empty(Lines("2022", "T3003"))
    End Sub

    ''' <summary>The shared rows these visits are priced from, REPLACEd with a start of 20220701.</summary>
    Friend Shared Sub StorePrices()
        For Each p In {({"ZZZ91003", 30.0}), ({"ZZZ91005", 15.0}), ({"ZZZ91008", 20.0}), ({"ZZZ91114", 80.0}), ({"AA154", 150.0}), ({"AA254", 100.0})}
            Db.Exec("REPLACE INTO cs2002.jk (jk_code, jk_ymd, jk_ycode, jk_kormyung, jk_bodanga, jk_ildanga, jk_jbdanga, jk_bogasan) VALUES (@p0, '20220701', @p0, @p0, @p1, @p1, @p1, '1')", p(0), p(1))
        Next
        Db.Exec("REPLACE INTO cs2002.ys (ys_code, ys_hmcode, ys_yakgu) VALUES ('AA154', '0110', '1'), ('AA254', '0110', '1')")
        Db.Exec("REPLACE INTO cs2002.sk (sk_code, sk_ymd) VALUES ('K359', '20000101')")
        Db.Exec("REPLACE INTO cs2002.doctor (doctor_code, doctor_ymd, doctor_dockind, doctor_docmeonheo, doctor_kwamok, doctor_myung, doctor_saup) VALUES ('T3', '20000101', '1', '12345', '01', 'Doctor T3', '01'), ('T3X', '20000101', '1', '12346', '01', 'Doctor T3X', '')")
    End Sub

    ''' <summary>The month tables of site 01 for the months given (created when missing).</summary>
    Friend Shared Sub Months(ByVal ParamArray yyyymm As String())
        For Each ym In yyyymm
            For Each kind In {"jr", "jy", "js"}
                Db.Exec("CREATE TABLE IF NOT EXISTS jinryo01." & kind & ym & " LIKE layout.jinryo_" & kind)
            Next
        Next
    End Sub

    Friend Shared Sub Patient(ByVal chart As String)
        Db.Exec("INSERT INTO cs2002.wj (wj_chart, wj_suname, wj_jumin) VALUES (@p0, @p1, '8001011234560')", chart, "Test " & chart)
        Db.Exec("INSERT INTO cs2002.bh (bh_chart, bh_chymd, bh_yuhyung, bh_piboname, bh_jungno) VALUES (@p0, '20220101', '04', @p1, '12345678901')", chart, "Test " & chart)
    End Sub

    Private Shared Sub Visit(ByVal chart As String, ByVal ymd As String, ByVal chojae As String, ByVal jinchal As String)
        Db.Exec("INSERT INTO jinryo01.jr" & Left(ymd, 6) & " (jr_saup, jr_weibgu, jr_chart, jr_yuhyung, jr_ymd, jr_jinchal, jr_kwamok, jr_chojae) VALUES ('01', '2', @p0, '04', @p1, @p2, '01', @p3)",
                chart, ymd, jinchal, chojae)
    End Sub

    Private Shared Function Subject(ByVal chart As String, ByVal symd As String, ByVal eymd As String) As rvSubjectListStructure
        Dim s As New rvSubjectListStructure
        s.Initialize()
        s.Saup = "01" : s.Weibgu = "2" : s.Yuhyung = "04" : s.Chart = chart : s.Symd = symd : s.Eymd = eymd
        Return s
    End Function

    ''' <summary>Removes the rows of charts T3... from the tables these tests write.</summary>
    Friend Shared Sub Clear()
        Dim tables As New List(Of String) From {"cs2002.wj wj", "cs2002.bh bh", "cs2002.it it", "cs2002.ich ch", "cs2002.adllist adl", "review.rvinlist ril", "review.rvlist rl", "review.rvdis rd", "review.rvref rr", "review.rvtr2022 rt", "review.rvtr2023 rt", "review.rvpr2022 rp", "review.rvpr2023 rp"}
        For Each t As DataRow In Db.Table("SELECT table_name FROM information_schema.tables WHERE table_schema = 'jinryo01' AND table_name REGEXP '^j[rys]20(22|23)'").Rows
            tables.Add("jinryo01." & CStr(t(0)) & " " & Left(CStr(t(0)), 2))
        Next
        For Each t In tables
            Db.Exec("DELETE FROM " & t.Split(" "c)(0) & " WHERE " & t.Split(" "c)(1) & "_chart LIKE 'T3%'")
        Next
    End Sub

    ''' <summary>A chart's live treatment lines of a year: day, code and amount.</summary>
    Private Shared Function Lines(ByVal year As String, ByVal chart As String) As String()
        Return Rows("SELECT CONCAT_WS(' ', rt_ymd, rt_yscode, rt_kumak) FROM review.rvtr" & year & " WHERE rt_chart = @p0 AND rt_dc < '1' ORDER BY rt_ymd, rt_yscode", chart)
    End Function

    Friend Shared Function Rows(ByVal sql As String, ByVal ParamArray args As Object()) As String()
        Return Db.Table(sql, args).Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray()
    End Function

End Class
