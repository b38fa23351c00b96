Imports ixdeRel
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon

''' <summary>
''' Rules of the parts the jobs read through: resident numbers stored encrypted or plain, the
''' herbal prescription price, the split-dose daily dose from the month's charge table, the
''' upgraded room fee of a stay and the prenatal add-on of a Korean-medicine consultation. The
''' rows are the tests' own: charts T4..., codes T4....
''' </summary>
Public Class PartTests

    ' Patient 8506152345674 (born 15 June 1985, a valid check digit) stored encrypted (enctype 1, in
    ' the form Encryptsql writes: HEX(AES_ENCRYPT(number, EncKey))) or plain: read on 20240610
    ' without messages, both give the plain number, no error codes and the age 38 (the birthday
    ' not yet reached).
    <Theory>
    <InlineData("T4E01", "1")>
    <InlineData("T4P01", "")>
    Public Sub ResidentNumberIsReadEncryptedOrPlain(ByVal chart As String, ByVal encType As String)
        Db.Setup()
        Db.Exec("DELETE FROM cs2002.wj WHERE wj_chart LIKE 'T4%'")
        Db.Exec("DELETE FROM cs2002.bh WHERE bh_chart LIKE 'T4%'")
        Db.Exec("INSERT INTO cs2002.wj (wj_chart, wj_suname, wj_jumin, wj_enctype) VALUES (@p0, @p1, IF(@p3 = '1', HEX(AES_ENCRYPT(@p2, @p4)), @p2), @p3)",
                chart, "Test " & chart, "8506152345674", encType, modCommon.WSREC.EncKey)
        Db.Exec("INSERT INTO cs2002.bh (bh_chart, bh_chymd, bh_yuhyung, bh_piboname, bh_jungno) VALUES (@p0, '20240101', '04', @p1, '12345678901')", chart, "Test " & chart)
        Assert.Equal(encType = "1", CStr(Db.Scalar("SELECT wj_jumin FROM cs2002.wj WHERE wj_chart = @p0", chart)) <> "8506152345674")
        Dim calc As New clsCalculate
        calc.dllSetting(modCommon.myCon, modCommon.WSREC, modCommon.WorkRecords, False, False, False, False, False, False, True)
        Dim wjR As New wjtRecord, errorCodes As String = "x"
        wjR.Initialize()
        Assert.Equal("True", calc.injukReadFromChart(wjR, chart, "04", "20240610", True, errorCodes, False, "", "", ""))
        Assert.Equal({"8506152345674", "038", ""}, {wjR.Jumin, modCommon.NaiGaesan("20240610", wjR.Jumin), errorCodes})
    End Sub

    ' Lines "amount:danga:gagam" priced on 20240610, each amount x danga x 2 rounded to the won:
    ' 3 x 100 + 1.5 x 33.3 = 600 + 100 = 700 under the price in force (2000, from 20240101; the
    ' older 3000 and the later 500 not); 10 x 100 + 2 x 50 = 2200 capped at 2000; Gagam O and p
    ' lines subtracted, 1000 - 100 - 200 = 700; Gubun 03 has no price.
    <Theory>
    <InlineData("01", "3:100:|1.5:33.3:", 700.0)>
    <InlineData("01", "10:100:|2:50:", 2000.0)>
    <InlineData("02", "5:100:|1:50:O|1:100:p", 700.0)>
    <InlineData("03", "3:100:", 0.0)>
    Public Sub HerbalPriceAddsLinesUpToThePrescriptionPrice(ByVal gubun As String, ByVal lines As String, ByVal expected As Double)
        Db.Setup()
        Db.Exec("DELETE FROM cs2002.herbspres WHERE pres_code LIKE 'T4%'")
        Db.Exec("INSERT INTO cs2002.herbspres (pres_code, pres_ymd, pres_danga) VALUES ('T4HERB', '20230101', 3000), ('T4HERB', '20240101', 2000), ('T4HERB', '20240701', 500)")
        Dim rx As New HerbsRxModel With {.Code = "T4HERB", .Gubun = gubun}
        For Each l In lines.Split("|"c)
            Dim p As String() = l.Split(":"c)
            rx.Rxls.Add(New HerbsRxlModel With {.Amount = Val(p(0)), .Danga = Val(p(1)), .Gagam = p(2)})
        Next
        Dim calc As New clsCalculate
        calc.dllSetting(modCommon.myCon, modCommon.WSREC, modCommon.WorkRecords, True, False, False, False, False, False, True)
        Assert.Equal(expected, calc.herbsDangaCalculate(rx, "20240610"))
    End Sub

    ' A month's charge table made from its layout (kind cs2002): the row of a split-dose line with
    ' daily dose 3 gives 1 back (ch_haesu), so the dose counts 2; a cancelled row (ch_dc 1) or
    ' another dose matches none and keeps the dose.
    <Theory>
    <InlineData(False, "ch202406")>
    <InlineData(True, "hch202406")>
    Public Sub SplitDoseTakesOffWhatTheMonthTableGivesBack(ByVal hanbang As Boolean, ByVal table As String)
        Db.Setup()
        modCommon.TableCreate(modCommon.myCon, "cs2002", "cs2002", table)
        Db.Exec("DELETE FROM cs2002." & table & " WHERE ch_chart LIKE 'T4%'")
        Db.Exec("INSERT INTO cs2002." & table & " (ch_saup, ch_weibgu, ch_chart, ch_yuhyung, ch_jinchal, ch_ymd, ch_yscode, ch_ilto, ch_haesu, ch_dc) VALUES " &
                "('01', '2', 'T4C01', '04', 'T4', '20240610', 'T4DRUG', 3, 1, ''), ('01', '2', 'T4C01', '04', 'T4', '20240611', 'T4DRUG', 3, 1, '1')")
        Dim calc As New clsCalculate
        calc.dllSetting(modCommon.myCon, modCommon.WSREC, modCommon.WorkRecords, hanbang, False, False, False, False, False, True)
        Dim jrR As New jrRecord
        jrR.Initialize()
        jrR.Saup = "01" : jrR.Weibgu = "2" : jrR.Chart = "T4C01" : jrR.Yuhyung = "04"
        Assert.Equal({2.0, 3.0, 4.0}, {calc.JiwonIltoSeek(jrR, "20240610", "T4DRUG", 3, "T4", hanbang),
                                       calc.JiwonIltoSeek(jrR, "20240611", "T4DRUG", 3, "T4", hanbang),
                                       calc.JiwonIltoSeek(jrR, "20240610", "T4DRUG", 4, "T4", hanbang)})
    End Sub

    ' A stay from 20240610 to 20240614 in room T4B0001 (grade 1, fee T4ROOM): the fee is added on
    ' every day, and on the discharge day too when no discharge time is set or the stay is one
    ' day; not on the discharge day of a longer stay with a discharge time (Gubun 2).
    <Theory>
    <InlineData("20240612", "20240610", "1000", 1)>
    <InlineData("20240614", "20240610", "", 1)>
    <InlineData("20240614", "20240614", "1000", 1)>
    <InlineData("20240614", "20240610", "1000", 0)>
    Public Sub UpgradedRoomFeeSkipsTheTimedDischargeDay(ByVal ymd As String, ByVal ibymd As String, ByVal tetime As String, ByVal added As Integer)
        Db.Setup()
        Db.Exec("REPLACE INTO cs2002.bs (bs_dong, bs_sil, bs_symd, bs_eymd, bs_gubun, bs_yscode) VALUES ('T4B', '0001', '20240101', '99991231', '1', 'T4ROOM')")
        Db.Exec("REPLACE INTO cs2002.ys (ys_code, ys_hmcode, ys_yakgu) VALUES ('T4ROOM', '0210', '1')")
        Db.Exec("REPLACE INTO cs2002.jk (jk_code, jk_ymd, jk_ycode, jk_kormyung, jk_bodanga, jk_ildanga, jk_jbdanga, jk_bogasan) VALUES ('T4ROOM', '20240101', 'T4ROOM', 'T4ROOM', 500, 500, 500, '1')")
        Dim calc As New clsCalculate
        calc.dllSetting(modCommon.myCon, modCommon.WSREC, modCommon.WorkRecords, False, False, False, False, False, False, True)
        Dim adR As New calculateDateRecord, itR As New ittRecord
        adR.Initialize() : itR.Initialize()
        adR.jrR.Saup = "01" : adR.jrR.Weibgu = "1" : adR.jrR.Chart = "T4I01" : adR.jrR.Yuhyung = "04" : adR.jrR.Ymd = ymd
        itR.Gubun = "2" : itR.Ibymd = ibymd : itR.Teymd = "20240614" : itR.Tetime = tetime : itR.Bscode = "T4B0001"
        calc.bigupIbwonAutoAdd(adR, itR)
        Assert.Equal(added, adR.jyR.Skip(1).Count(Function(j) j.ysCode = "T4ROOM"))
    End Sub

    ' A Korean-medicine consultation line (item 50) of 10000 at night (C) before 20140801 takes the
    ' prenatal add-on for the patient (flag 7 "1"), KiYs(46) 30 percent: 13000; from then on none.
    <Theory>
    <InlineData("20140731", 13000.0R, "1")>
    <InlineData("20140801", 10000.0R, "")>
    Public Sub PrenatalAddOnEndsInAugust2014(ByVal ymd As String, ByVal danga As Double, ByVal flag As String)
        Dim adR As New calculateDateRecord, ojyR As New jyRecord
        adR.Initialize() : ojyR.Initialize()
        adR.jrR.Weibgu = "1" : adR.jrR.Ymd = ymd : adR.kbysR.KiYs(46) = 30
        ojyR.hCode = "01" : ojyR.mCode = "50" : ojyR.Yakgu = "1" : ojyR.Danga = 10000
        Call New clsCalculate().sugaCalculateCheckH(adR, ojyR, "C")
        Assert.Equal({danga.ToString(), flag}, {ojyR.Danga.ToString(), ojyR.Sanjung(7) & ""})
    End Sub

End Class
