Imports ixdeRel
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon

''' <summary>
''' The records the program reads and merges around the day calculation.
''' Patient and visit rows use charts starting "T2" (site 01); shared base rows are REPLACEd.
''' </summary>
Public Class RecordTests

    ' The data sets preloaded for a claim give what the direct reads give.
    <Fact>
    Public Sub DataSetReadsMatchDirectReads()
        Dim calc As clsCalculate = Start()
        ' Price slot 288 (no rule reads it) changes on 20231201; the doctor-grade setting (G) too.
        Db.Exec("REPLACE INTO cs2002.jk (jk_code, jk_ymd, jk_bodanga, jk_ildanga, jk_jbdanga) VALUES ('ZZZ91288', '20230101', 11, 12, 13), ('ZZZ91288', '20231201', 21, 22, 23)")
        Db.Exec("REPLACE INTO cs2002.foodstaff (fs_saup, fs_ymd, fs_gubun, fs_grade, fs_yes) VALUES ('01', '20231101', 'G', '2', 'N'), ('01', '20231201', 'G', '3', 'Y')")
        ' T2D1 is valid, T2D2 has no department, T2D3 stopped on 20231130.
        Db.Exec("REPLACE INTO cs2002.doctor (doctor_code, doctor_ymd, doctor_jungji, doctor_jinryogye, doctor_kwamok, doctor_myung, doctor_saup) VALUES " &
                "('T2D1', '20230101', '', '2', '01', 'Doctor T2', '01'), ('T2D2', '20230101', '', '1', '', 'No Dept', '01'), ('T2D3', '20230101', '20231130', '1', '01', 'Stopped', '01')")
        ' A stay from 20231120: period 20231120..20231210 (intensive care on 1125 and 1205), then from 20231211.
        Admission("T2DS01", "20231120", {"20231120", "20231210"}, {"20231211", ""})
        Visit("jr202311", "T2DS01", "20231125", "1", "3")
        Visit("jr202311", "T2DS01", "20231126", "1", "1")
        Visit("jr202312", "T2DS01", "20231205", "1", "4")
        Visit("jr202312", "T2DS01", "20231212", "1", "1")

        Dim cds As calculateDataSetRecord = calc.calculateDataSetSetting("01", "1", "T2DS01", "20231120", "20231211", "20231231")

        For Each c In {New With {.Ymd = "20231115", .Slot = 11.0, .Grade = "2"}, New With {.Ymd = "20231215", .Slot = 21.0, .Grade = "3"}}
            Dim kDirect As kibonRecord = calc.kibonRead("01", c.Ymd, "04", False, False, Nothing)
            Dim kDS As kibonRecord = calc.kibonRead("01", c.Ymd, "04", False, False, cds.baseDS)
            Assert.Equal(c.Slot, kDirect.KiYs(288))
            Assert.Equal(kDirect.KiYs, kDS.KiYs)
            Assert.Equal(kDirect.YsKi, kDS.YsKi)
            Dim hDirect As hospitalInfoDateRecord = calc.hospitalInfoRead("01", c.Ymd)
            Assert.Equal(c.Grade, hDirect.doctorGrade)
            Assert.Equal(hDirect, calc.hospitalInfoRead("01", c.Ymd, cds.baseDS))
        Next

        ' The doctor's row fills the visit's fields, also where the check fails (T2D2); T2D3 has none.
        For Each d In {New With {.Code = "T2D1", .Ok = True, .Name = "Doctor T2", .Gye = 2.0},
                       New With {.Code = "T2D2", .Ok = False, .Name = "No Dept", .Gye = 1.0},
                       New With {.Code = "T2D3", .Ok = False, .Name = "", .Gye = 0.0}}
            Dim jrDirect As New jrRecord
            jrDirect.Initialize() : jrDirect.Chart = "T2DS01" : jrDirect.Ymd = "20231215" : jrDirect.IJinchal = d.Code
            Dim jrDS As jrRecord = jrDirect
            Assert.Equal(d.Ok, calc.doctorValidateCheck(jrDirect, False, Nothing))
            Assert.Equal(d.Ok, calc.doctorValidateCheck(jrDS, False, cds.baseDS))
            Assert.Equal({d.Name, d.Name}, {jrDirect.jinchalName, jrDS.jinchalName})
            Assert.Equal({d.Gye, d.Gye}, {jrDirect.Jinryogye, jrDS.Jinryogye})
        Next

        ' Days before the claim start: 3 before the stay, then 11 in November and 10 in December, two of
        ' them in intensive care.
        Dim itDirect As New ittRecord
        Assert.True(calc.ibwonReadFromYmd(itDirect, "T2DS01", "04", "20231215"))
        Dim itDS As ittRecord = itDirect
        Assert.True(calc.ibwonIlsuCalculate(itDirect, "20231211", "20231231", "01"))
        Assert.True(calc.ibwonIlsuCalculate(itDS, "20231211", "20231231", "01", "N", False, False, cds))
        Assert.Equal({24.0, 2.0}, {CDbl(itDirect.Ibwonilsu), itDirect.Icuilsu})
        Assert.Equal({24.0, 2.0}, {CDbl(itDS.Ibwonilsu), itDS.Icuilsu})

        calc.calculateDataSetClear(cds)
        Assert.Null(cds.baseDS)
        Assert.Null(cds.ibwonDS)
        Assert.Null(cds.jinryoDS)
    End Sub

    ' A saved claim statement read back by its key.
    <Fact>
    Public Sub SavedDetailReadBack()
        Dim calc As clsCalculate = Start()
        Db.Exec("DELETE l, c, i, d FROM cs2002.detaillist l LEFT JOIN cs2002.detailcodelist c ON c.dcl_dlauto = l.dl_auto " &
                "LEFT JOIN cs2002.detailitemlist i ON i.dil_dlauto = l.dl_auto LEFT JOIN cs2002.detaildiseaselist d ON d.ddl_dlauto = l.dl_auto " &
                "WHERE l.dl_chart = @p0", "T2DT01")
        Db.Exec("INSERT INTO cs2002.detaillist (dl_saup, dl_weibgu, dl_chart, dl_yuhyung, dl_ymd, dl_ilsu, dl_chongkumak, dl_bonkumak, dl_chungkumak, dl_etc1, dl_etc2) " &
                "VALUES ('01', '2', @p0, '04', '20231204', 2, 23330, 6990, 16340, 'L12345', '1500')", "T2DT01")
        Dim auto As Double = CDbl(Db.Scalar("SELECT LAST_INSERT_ID()"))
        Db.Exec("INSERT INTO cs2002.detailcodelist (dcl_dlauto, dcl_seq, dcl_yscode, dcl_hcode, dcl_mcode, dcl_ilto, dcl_chongto, dcl_danga, dcl_kumak) VALUES " &
                "(@p0, 1, 'T2AA1', '01', '01', 1, 2, 10000, 20000), (@p0, 2, 'T2DR1', '03', '01', 3, 1, 1110, 3330)", auto)
        Db.Exec("INSERT INTO cs2002.detailitemlist (dil_dlauto, dil_gjin, dil_gjinchung, dil_ghansisul, dil_gchong, dil_bonindex, dil_ilsu) VALUES (@p0, 6000, 14000, 500, 6990, '1', 2)", auto)
        Db.Exec("INSERT INTO cs2002.detaildiseaselist (ddl_dlauto, ddl_seq, ddl_skcode) VALUES (@p0, 2, 'K29'), (@p0, 1, 'J00')", auto)

        Dim dlR As New detailListRecord
        Assert.True(calc.detailListReadFromAuto(auto, dlR))
        Assert.Equal({"T2DT01", "20231204", "L12345"}, {dlR.Chart, dlR.Ymd, dlR.Meonheo})
        Assert.Equal({2.0, 23330, 6990, 16340, 1500}, {dlR.Ilsu, dlR.chongKumak, dlR.bonKumak, dlR.chungKumak, dlR.coronaBigupKumak})

        Dim dclR() As detailCodeListRecord = Nothing
        Assert.True(calc.detailCodeListReadFromAuto(auto, dclR))
        Assert.Equal(2, UBound(dclR))
        Assert.Equal({"T2AA1", "T2DR1"}, dclR.Skip(1).OrderBy(Function(x) x.Seq).Select(Function(x) x.ysCode))
        Assert.Equal(3330.0, dclR.Single(Function(x) x.ysCode = "T2DR1").Kumak)

        Dim dilR As New detailItemListRecord
        Assert.True(calc.detailItemListReadFromAuto(auto, dilR))
        Assert.Equal({6000.0, 14000, 500, 6990}, {dilR.jinR.bonKumak, dilR.jinR.chungKumak, dilR.hsisulR.bonKumak, dilR.totalR.bonKumak})
        Assert.Equal("1", dilR.bonIndex)

        Dim ddlR() As detailDiseaseListRecord = Nothing
        Assert.True(calc.detailDiseaseListReadFromAuto(auto, ddlR))
        Assert.Equal({"J00", "K29"}, {ddlR(1).skCode, ddlR(2).skCode})

        ' A key that was never saved.
        Assert.False(calc.detailListReadFromAuto(-1, dlR))
        Assert.False(calc.detailCodeListReadFromAuto(-1, dclR))
        Assert.Equal(0, UBound(dclR))
    End Sub

    ' A fee code's price on a date, and the price in won at the point value.
    <Fact>
    Public Sub FeeCodePriceOnDate()
        Dim calc As clsCalculate = Start()
        ' T2FEE1: procedure in points, repriced on 20230601; T2FEE2: drug in won; T2FEE3: procedure priced in won (notJumsu).
        Db.Exec("REPLACE INTO cs2002.ys (ys_code, ys_hmcode, ys_yakgu, ys_etc4, ys_jungji) VALUES ('T2FEE1', '0101', '1', '', ''), ('T2FEE2', '0301', '3', '', '00000000'), ('T2FEE3', '0102', '1', '1', '')")
        Db.Exec("REPLACE INTO cs2002.jk (jk_code, jk_ymd, jk_ycode, jk_kormyung, jk_bodanga, jk_ildanga, jk_jbdanga, jk_bogasan) VALUES " &
                "('T2FEE1', '20230101', 'T2FEE1', 'fee one', 100, 120, 130, '1'), ('T2FEE1', '20230601', 'T2FEE1', 'fee one', 150.25, 160, 170, '1'), " &
                "('T2FEE2', '20230101', 'T2FEE2', 'drug two', 1234.5, 1234.5, 1234.5, '1'), ('T2FEE3', '20230101', 'T2FEE3', 'fee three', 1234.5, 1234.5, 1234.5, '')")

        Dim ys As wysRecord = calc.ysReadFromCode("T2FEE1", "20230515", "04")
        Assert.Equal({"", "20230101", "01", "01", "1", "0"}, {ys.ReadResult, ys.Ymd, ys.hCode, ys.mCode, ys.Yakgu, ys.notPayAdd})
        Assert.Equal(100.0, ys.Danga)
        Assert.Equal(150.25, calc.ysReadFromCode("T2FEE1", "20230715", "04").Danga)
        Assert.Equal(170.0, calc.ysReadFromCode("T2FEE1", "20230715", "07").Danga)
        Assert.Equal("", calc.ysReadFromCode("T2FEE1", "20221231", "04").Code)

        Dim notJumsu As String = "", myung As String = ""
        Assert.Equal(150.25, calc.jkDangaSeek("T2FEE1", "20230715", "04", "", 0, notJumsu, myung))
        Assert.Equal("fee one", myung)
        Assert.Equal(160.0, calc.jkDangaSeek("T2FEE1", "20230715", "04", "2", 0))
        Assert.Equal(0.0, calc.jkDangaSeek("T2FEE1", "20230715", "04", "9", 0))
        Assert.Equal(77.0, calc.jkDangaSeek("T2FEE1", "20221231", "04", "", 77))

        ' Points times the point value 80.5, to a tenth of a won: 150.25 * 80.5 = 12095.125.
        Dim danga As Double = 0, gu As String = ""
        Assert.Equal(12095.1, calc.codeDangaCalculate("T2FEE1", "20230715", "1", "", danga, 80.5, "04", gu))
        Assert.Equal(1235.0, calc.codeDangaCalculate("T2FEE2", "20230715", "3", "", danga, 80.5, "04", gu))

        ' The same through the order line; a procedure priced in won is rounded to tens, a drug to the won.
        For Each c In {New With {.Code = "T2FEE1", .Won = 12095.1}, New With {.Code = "T2FEE3", .Won = 1230.0}, New With {.Code = "T2FEE2", .Won = 1235.0}}
            Dim w As wysRecord = calc.ysReadFromCode(c.Code, "20230715", "04")
            Dim jyR As New jyRecord
            jyR.Initialize()
            jyR.ysCode = w.Code : jyR.Yakgu = w.Yakgu : jyR.NotJumsu = w.notJumsu : jyR.Gasan = w.Gasan
            jyR.hCode = w.hCode : jyR.mCode = w.mCode : jyR.Danga = w.Danga
            Assert.Equal(c.Won, calc.jumsudangDangaCalculate(jyR, "20230715", 80.5, 0))
            Assert.Equal(c.Won, jyR.Danga)
        Next
    End Sub

    ' An admission found by chart, date and start, and its days counted.
    <Fact>
    Public Sub AdmissionFoundAndDaysCounted()
        Dim calc As clsCalculate = Start()
        Dim chAuto() As Double = Admission("T2IB01", "20231120", {"20231120", "20231210"}, {"20231211", "20240110"})
        Visit("jr202311", "T2IB01", "20231125", "1", "3")
        Visit("jr202311", "T2IB01", "20231126", "1", "1")
        Visit("jr202311", "T2IB01", "20231128", "1", "3", "1")
        Visit("jr202312", "T2IB01", "20231205", "1", "4")
        Visit("jr202312", "T2IB01", "20231220", "1", "E")
        Visit("jr202401", "T2IB01", "20240105", "1", "3")

        ' On 20231215 the second period is in force; the 3 days of it_etc19 come before the stay.
        Dim itR As New ittRecord
        Assert.True(calc.ibwonReadFromYmd(itR, "T2IB01", "04", "20231215"))
        Assert.Equal({"20231211", "20240110"}, {itR.Chungymd, itR.Teymd})
        Assert.Equal(chAuto(1), itR.chAuto)
        Assert.Equal(3, itR.Ibwonilsu)

        Dim itA As New ittRecord
        Assert.True(calc.ibwonReadFromChart(itA, itR.itAuto, chAuto(0), "T2IB01", "20231120", "04"))
        Assert.Equal({"20231120", "20231210"}, {itA.Chungymd, itA.Teymd})

        Dim itB As New ittRecord, errs As String = ""
        Assert.True(calc.ibwonReadFromIbymd(itB, "T2IB01", "04", "20231120", "20231211", "", "", , , True, errs))
        Assert.Equal({"20231211", ""}, {itB.Chungymd, errs})
        Assert.False(calc.ibwonReadFromIbymd(itB, "T2IB01", "04", "20231120", "20231212", "", "", , , True, errs))
        Assert.Equal("09", errs.Split("|"c)(0))
        ' A period without an end date fails the check with code 27.
        Admission("T2IB02", "20231120", {"20231120", ""})
        Assert.False(calc.ibwonReadFromIbymd(itB, "T2IB02", "04", "20231120", "20231120", "", "", , , True, errs))
        Assert.Equal("27", errs.Split("|"c)(0))

        Dim it As New itRecord
        Assert.True(calc.itReadFromChart(it, "T2IB01", "20231120"))
        Assert.Equal({itR.itAuto, 43}, {it.Auto, it.Age})
        Assert.Equal({"Patient T2", "8003151234567"}, {it.Suname, it.Jumin})

        Dim ich As New ichRecord
        Assert.True(calc.ichReadFromAuto(chAuto(0), ich))
        Assert.Equal({"20231120", "20231210", "04", CStr(itR.itAuto)}, {ich.Startymd, ich.Endymd, ich.Yuhyung, ich.itAuto})

        ' Before the claim from 20231211: 21 days (11 + 10), intensive care on 1125 and 1205 (1128 is cancelled).
        Assert.True(calc.ibwonIlsuCalculate(itR, "20231211", "20231231", "01"))
        Assert.Equal({24.0, 2.0}, {CDbl(itR.Ibwonilsu), itR.Icuilsu})

        ' The second period across the year end: 21 + 10 days, one in intensive care, one in the last room.
        Dim itT As New ittRecord
        itT.Initialize() : itT.Chart = "T2IB01"
        calc.ibwonTermCalculate(itT, "01", "20231211", "20240110", "04")
        Assert.Equal({31.0, 1.0, 1.0}, {CDbl(itT.Ibwonilsu), itT.Icuilsu, itT.lastRoomIlsu})

        ' Isolation days (chojae 5 or 6) counted back from 20240502 stop at 20240429, the oldest
        ' day of April, which has none: 0501 and 0430 count, 0331 does not.
        modCommon.WorkRecords(1).kSetup4 = "Y"
        Admission("T2IS01", "20240320", {"20240320", ""})
        For Each v In {New With {.Ymd = "20240502", .Chojae = "5"}, New With {.Ymd = "20240501", .Chojae = "5"}, New With {.Ymd = "20240430", .Chojae = "6"},
                       New With {.Ymd = "20240429", .Chojae = "1"}, New With {.Ymd = "20240331", .Chojae = "5"}}
            Visit("jr" & Left(v.Ymd, 6), "T2IS01", v.Ymd, "1", v.Chojae)
        Next
        Dim itI As New ittRecord
        Assert.True(calc.ibwonReadFromYmd(itI, "T2IS01", "04", "20240502"))
        Assert.True(calc.ibwonIlsuCalculate(itI, "20240502", "20240531", "01"))
        Assert.Equal(2, itI.Isoilsu)
    End Sub

    ' Two days' results merged into the period's records.
    <Fact>
    Public Sub DaysMerged()
        Dim calc As clsCalculate = Start()
        Dim day1 As calculateDateRecord = DayResult("20231204", 13330, 3999, "1", {Line("T2DR1", "03", "3", 3, 3330, ""), Line("T2AA1", "01", "1", 1, 10000, "")}, {"J00", "I10"})
        Dim day2 As calculateDateRecord = DayResult("20231205", 11000, 3500, "2", {Line("T2AA1", "01", "1", 1, 10000, ""), Line("T2DRA", "03", "3", 1, 1000, "A")}, {"j00", "K29"})
        day1.hkR(1, 1).Kumak1 = 10000 : day1.hkR(3, 1).Kumak1 = 3330
        day2.hkR(1, 1).Kumak1 = 10000 : day2.hkR(3, 1).Kumak1 = 1000

        Dim adsR(0) As calculateDateRecord
        calc.adRecordJoin(adsR, {New calculateDateRecord, day1})
        calc.adRecordJoin(adsR, {New calculateDateRecord, day2})
        Assert.Equal({"20231204", "20231205"}, {adsR(1).jrR.Ymd, adsR(2).jrR.Ymd})

        Dim totR As New totalRecord, trR(0) As treatmentRecord, dsR(0) As diseaseRecord
        totR.Initialize()
        Dim hkR(20, 10) As hKumakRecord, sntR As New snTotalRecord
        sntR.Initialize()
        For Each d As calculateDateRecord In adsR.Skip(1)
            calc.totalRecordJoin(totR, d.totR)
            calc.treatmentRecordJoin(trR, d.trR)
            calc.diseaseRecordJoin(dsR, d.dsR)
            calc.hkRecordMerge(hkR, d.hkR, sntR, d.totR, d.jrR.Weibgu, d.jrR.Yuhyung, d.jrR.Ymd, "")
        Next
        ' Amounts add up, settings come from the last day.
        Assert.Equal({24330.0, 7499, 16831}, {totR.chongKumak, totR.bonKumak, totR.chungKumak})
        Assert.Equal("2", totR.bonIndex)
        ' The same consultation on two days is one line of two days; J00 is kept once.
        calc.treatmentSort(trR)
        Assert.Equal({"T2AA1", "T2DR1", "T2DRA"}, trR.Skip(1).Select(Function(t) t.ysCode))
        Assert.Equal({2.0, 20000, 1}, {CDbl(trR(1).Chongto), trR(1).Kumak1, CDbl(trR(1).Ilto)})
        Assert.Equal({"20231204", "20231205"}, {trR(1).Fymd, trR(1).Lymd})
        Assert.Equal({"J00", "I10", "K29"}, dsR.Skip(1).Select(Function(x) x.skCode))

        ' Patient share per line at 30 percent cut to the won (999 of 3330), 50 percent for Gu A.
        Dim kbysR As kibonRecord = calc.kibonRead("01", "20231205", "04", False, False, Nothing)
        calc.codeBonCalculateFromTreatment(trR, kbysR, totR, "2", "04", "20231205", 0)
        Assert.Equal({6000.0, 999, 500}, trR.Skip(1).Select(Function(t) t.bonKumak))
        Assert.Equal({14000.0, 2331, 500}, trR.Skip(1).Select(Function(t) t.chungKumak))

        ' The merged grid split by category: consultation 20000 and drugs 4330 at 30 percent, to the won.
        calc.snSubRecordMerge(hkR, sntR, totR, "04", "")
        Assert.Equal({20000.0, 6000, 14000}, {sntR.Jin.chongKumak, sntR.Jin.bonKumak, sntR.Jin.chungKumak})
        Assert.Equal({4330.0, 1299, 3031}, {sntR.Toyak1.chongKumak, sntR.Toyak1.bonKumak, sntR.Toyak1.chungKumak})
    End Sub

    ' The visits query of a period across a year end, a month without a table left out.
    <Fact>
    Public Sub VisitsQueryAcrossMonths()
        Dim calc As clsCalculate = Start()
        ' 200912 has no table; 200911 and 201002 are cut at the period's ends, 201001 is whole.
        Visit("jr200911", "T2JR01", "20091119", "2", "1")
        Visit("jr200911", "T2JR01", "20091120", "2", "1")
        Visit("jr201001", "T2JR01", "20100101", "2", "1")
        Visit("jr201001", "T2JR01", "20100131", "2", "1")
        Visit("jr201002", "T2JR01", "20100210", "2", "1")
        Visit("jr201002", "T2JR01", "20100211", "2", "1")
        Visit("jr201002", "T2JR01", "20100205", "2", "1", "1")
        Visit("jr201002", "T2JR01", "20100207", "1", "1")
        Visit("jr201002", "T2JR02", "20100206", "2", "1")
        Dim dbName As String = modCommon.WSREC.JinryoDir & "01"
        Assert.False(modCommon.TableExist(modCommon.myCon, "jinryo", dbName, "jr200912", False))

        Dim sql As String = calc.jrQueryMaking("01", "2", "T2JR01", "04", "", "20091120", "20100210", dbName, "jinryo", "", "")
        Assert.DoesNotContain("jr200912", sql)
        Dim days = modCommon.My_SELECT(modCommon.myCon, sql, modCommon.WSREC.DBDir).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("jr_ymd")))
        Assert.Equal({"20091120", "20100101", "20100131", "20100210"}, days)
        ' No month of the period has a table.
        Assert.Equal("", calc.jrQueryMaking("01", "2", "T2JR01", "04", "", "20091201", "20091231", dbName, "jinryo", "", ""))
        Assert.Empty(calc.calculateDataSetSetting("01", "2", "T2JR01", "", "20091201", "20091231").jinryoDS.Tables("jr").Rows)
    End Sub

#Region "rows and records"

    ' Settings and connection as the example loads them, message boxes off.
    Private Function Start() As clsCalculate
        Db.Setup()
        Dim calc As New clsCalculate
        calc.dllSetting(modCommon.myCon, modCommon.WSREC, modCommon.WorkRecords, False, False, False, False, False, False, True)
        Return calc
    End Function

    ' A visit row of site 01, type 04, in the Western database's month table.
    Private Sub Visit(ByVal table As String, ByVal chart As String, ByVal ymd As String, ByVal weibgu As String, ByVal chojae As String, Optional ByVal dc As String = "")
        Dim dbName As String = modCommon.WSREC.JinryoDir & "01"
        modCommon.TableCreate(modCommon.myCon, "jinryo", dbName, table)
        Db.Exec("DELETE FROM " & dbName & "." & table & " WHERE jr_chart = @p0 AND jr_ymd = @p1 AND jr_weibgu = @p2", chart, ymd, weibgu)
        Db.Exec("INSERT INTO " & dbName & "." & table & " (jr_saup, jr_weibgu, jr_chart, jr_yuhyung, jr_jinchal, jr_ymd, jr_chojae, jr_dc) VALUES ('01', @p0, @p1, '04', 'T2D1', @p2, @p3, @p4)",
                weibgu, chart, ymd, chojae, dc)
    End Sub

    ' An admission of site 01 with its type 04 periods (start, end); returns the periods' ch_auto.
    Private Function Admission(ByVal chart As String, ByVal ibymd As String, ParamArray periods As String()()) As Double()
        Db.Exec("DELETE FROM cs2002.ich WHERE ch_chart = @p0", chart)
        Db.Exec("DELETE FROM cs2002.it WHERE it_chart = @p0", chart)
        Db.Exec("INSERT INTO cs2002.it (it_chart, it_ibymd, it_fymd, it_saup, it_suname, it_jumin, it_birthday, it_etc19) VALUES (@p0, @p1, @p1, '01', 'Patient T2', '8003151234567', '19800315', '3')", chart, ibymd)
        Dim itAuto As Object = Db.Scalar("SELECT LAST_INSERT_ID()")
        Return periods.Select(Function(p)
                                  Db.Exec("INSERT INTO cs2002.ich (ch_itauto, ch_chart, ch_ibymd, ch_saup, ch_yuhyung, ch_kwamok, ch_startymd, ch_endymd) VALUES (@p0, @p1, @p2, '01', '04', '01', @p3, @p4)",
                                          itAuto, chart, ibymd, p(0), p(1))
                                  Return CDbl(Db.Scalar("SELECT LAST_INSERT_ID()"))
                              End Function).ToArray()
    End Function

    ' One priced outpatient day (type 04, 30 percent patient share): its totals, treatment lines and diagnoses.
    Private Function DayResult(ByVal ymd As String, ByVal chong As Double, ByVal bon As Double, ByVal bonIndex As String, ByVal lines As treatmentRecord(), ByVal codes As String()) As calculateDateRecord
        Dim adR As New calculateDateRecord
        adR.Initialize()
        adR.jrR.Saup = "01" : adR.jrR.Weibgu = "2" : adR.jrR.Yuhyung = "04" : adR.jrR.Ymd = ymd
        adR.totR.chongKumak = chong : adR.totR.bonKumak = bon : adR.totR.chungKumak = chong - bon
        adR.totR.bonIndex = bonIndex : adR.totR.bonPercent = 0.3
        For i As Integer = 0 To lines.Length - 1
            lines(i).Ymd = ymd : lines(i).Fymd = ymd : lines(i).Lymd = ymd
        Next
        adR.trR = adR.trR.Concat(lines).ToArray()
        adR.dsR = adR.dsR.Concat(codes.Select(Function(c) New diseaseRecord With {.skCode = c, .specialCode = ""})).ToArray()
        Return adR
    End Function

    Private Function Line(ByVal code As String, ByVal hCode As String, ByVal yakgu As String, ByVal ilto As Double, ByVal kumak As Double, ByVal gu As String) As treatmentRecord
        Dim t As New treatmentRecord
        t.Initialize()
        t.Key = code : t.ysCode = code : t.hCode = hCode : t.mCode = "01" : t.Yakgu = yakgu
        t.Ilto = ilto : t.Chongto = 1 : t.Kumak1 = kumak : t.Gu = gu : t.Gasan = "1"
        Return t
    End Function

#End Region

End Class
