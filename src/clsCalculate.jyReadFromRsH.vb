' Converts one DataRow of jy_ columns into a jyRecord value, copying the columns field by field.
' The record is reset with Initialize and then filled by column name. Text columns are trimmed and
' read as empty strings when null. Numeric columns go through CDbl or CInt, and some text columns
' also pass through GetStr. Apart from Initialize coming first, the only required order is that
' JunyongMyung is copied after Etc23 is read.
Imports pelnodexModCommon.modCommon

Partial Public Class clsCalculate

    ''' <summary>
    ''' The row must contain every column named below, because DataRow.Item throws when a column
    ''' name is missing.
    ''' </summary>
    Public Function jyReadFromRsH(ByVal dR As DataRow) As ixdeRelStructure.clsCalculateStructure.jyRecord
        ' With targets the function's own return variable, so the record is built in place and
        ' returned implicitly without a Return statement.
        With jyReadFromRsH
            ' Initialize runs before any assignment so the row's values overwrite it; fields not
            ' assigned below keep whatever state Initialize leaves.
            .Initialize()
            ' Numeric columns are converted directly, so they must not hold DBNull, since CDbl and
            ' CInt throw on it.
            .Auto = CDbl(dR.Item("jy_auto"))
            .jrAuto = CDbl(dR.Item("jy_jrauto"))
            ' Concatenating with an empty string before Trim turns DBNull into "" instead of
            ' failing; for example "  A1 " becomes "A1", and a null becomes "".
            .Saup = Trim(dR.Item("jy_saup") & "")
            .Weibgu = Trim(dR.Item("jy_weibgu") & "")
            .Chart = Trim(dR.Item("jy_chart") & "")
            .Yuhyung = Trim(dR.Item("jy_yuhyung") & "")
            .Jinchal = Trim(dR.Item("jy_jinchal") & "")
            .Dd = Trim(dR.Item("jy_dd") & "")
            .Ymd = Trim(dR.Item("jy_ymd") & "")
            ' CInt rounds halves to the nearest even number, so a stored 2.5 becomes 2 while 3.5
            ' becomes 4.
            .Dup = CInt(dR.Item("jy_dup"))
            .mcAuto = CDbl(dR.Item("jy_mcauto"))
            .ysCode = Trim(dR.Item("jy_yscode") & "")
            .Basis = Trim(dR.Item("jy_basis") & "")
            .seCode = Trim(dR.Item("jy_secode") & "")
            ' Myung and a few other free-text fields (Yongbup, Extendcode, Chamgo and their
            ' o-prefixed counterparts) are trimmed first and then passed through GetStr with 0.
            .Myung = GetStr(Trim(dR.Item("jy_myung") & ""), 0)
            .Gu = Trim(dR.Item("jy_gu") & "")
            .Wecode = Trim(dR.Item("jy_wecode") & "")
            .hCode = Trim(dR.Item("jy_hcode") & "")
            .mCode = Trim(dR.Item("jy_mcode") & "")
            .Danga = CDbl(dR.Item("jy_danga"))
            .Jumsu = CDbl(dR.Item("jy_jumsu"))
            .Ilto = CDbl(dR.Item("jy_ilto"))
            .Haesu = CInt(dR.Item("jy_haesu"))
            .Chongto = CInt(dR.Item("jy_chongto"))
            .Htoyak = CDbl(dR.Item("jy_htoyak"))
            .Yongbup = GetStr(Trim(dR.Item("jy_yongbup") & ""), 0)
            .Chim = Trim(dR.Item("jy_chim") & "")
            .Hyul1 = Trim(dR.Item("jy_hyul1") & "")
            .Hyul2 = Trim(dR.Item("jy_hyul2") & "")
            .Hyul3 = Trim(dR.Item("jy_hyul3") & "")
            .Simya = Trim(dR.Item("jy_simya") & "")
            .Extendcode = GetStr(Trim(dR.Item("jy_extendcode") & ""), 0)
            .Gyobu = CInt(dR.Item("jy_gyobu"))
            .Kumak = CDbl(dR.Item("jy_kumak"))
            ' Gumsaymd is filled from jy_gumymd, so the field and column names differ here.
            .Gumsaymd = Trim(dR.Item("jy_gumymd") & "")
            .Changeymd = Trim(dR.Item("jy_changeymd") & "")
            .gsChk = Trim(dR.Item("jy_gschk") & "")
            .Username = Trim(dR.Item("jy_username") & "")
            .Giwang = Trim(dR.Item("jy_giwang") & "")
            .dpGubun = Trim(dR.Item("jy_dpgubun") & "")
            .dpCode = Trim(dR.Item("jy_dpcode") & "")
            .SutakKiho = Trim(dR.Item("jy_sutakkiho") & "")
            .Send = Trim(dR.Item("jy_send") & "")
            .bCode = Trim(dR.Item("jy_bcode") & "")
            .jCode = Trim(dR.Item("jy_jcode") & "")
            .Chamgo = GetStr(Trim(dR.Item("jy_chamgo") & ""), 0)

            .Bs = Trim(dR.Item("jy_bs") & "")
            .rIlto = CDbl(dR.Item("jy_rilto"))
            .mIlto = CDbl(dR.Item("jy_milto"))
            .dIlto = CDbl(dR.Item("jy_dilto"))
            .bIlto = CDbl(dR.Item("jy_bilto"))
            .ybChasu = Trim(dR.Item("jy_ybchasu") & "")
            .Etc1 = Trim(dR.Item("jy_etc1") & "")
            .Etc2 = Trim(dR.Item("jy_etc2") & "")
            .Etc3 = Trim(dR.Item("jy_etc3") & "")
            .Etc4 = Trim(dR.Item("jy_etc4") & "")
            .Etc5 = Trim(dR.Item("jy_etc5") & "")
            .DC = Trim(dR.Item("jy_dc") & "")

            .OrderDay = Trim(dR.Item("jy_orderday") & "")
            .OrderChongto = CInt(dR.Item("jy_orderchongto"))
            .TewonYak = Trim(dR.Item("jy_tewonyak") & "")

            ' Columns with the jy_o prefix fill a parallel set of fields and get the same null and
            ' trim handling as their unprefixed counterparts.
            .oBasis = Trim(dR.Item("jy_obasis") & "")
            .oSeCode = Trim(dR.Item("jy_osecode") & "")
            .oGu = Trim(dR.Item("jy_ogu") & "")
            .oWecode = Trim(dR.Item("jy_owecode") & "")
            .oIlto = CDbl(dR.Item("jy_oilto"))
            .oHaesu = CInt(dR.Item("jy_ohaesu"))
            .oChongto = CInt(dR.Item("jy_ochongto"))
            .oYongbup = GetStr(Trim(dR.Item("jy_oyongbup") & ""), 0)
            .oChim = Trim(dR.Item("jy_ochim") & "")
            .oHyul1 = Trim(dR.Item("jy_ohyul1") & "")
            .oHyul2 = Trim(dR.Item("jy_ohyul2") & "")
            .oHyul3 = Trim(dR.Item("jy_ohyul3") & "")
            .oSimya = Trim(dR.Item("jy_osimya") & "")
            .oGonghyu = Trim(dR.Item("jy_ogonghyu") & "")
            .oStat = Trim(dR.Item("jy_ostat") & "")
            .oGsChk = Trim(dR.Item("jy_ogschk") & "")
            .oExtendcode = GetStr(Trim(dR.Item("jy_oextendcode") & ""), 0)
            .oChamgo = GetStr(Trim(dR.Item("jy_ochamgo") & ""), 0)

            .oGiwang = Trim(dR.Item("jy_ogiwang") & "")
            .odpGubun = Trim(dR.Item("jy_odpgubun") & "")
            .odpCode = Trim(dR.Item("jy_odpcode") & "")
            .oSend = Trim(dR.Item("jy_osend") & "")

            ' Dates stay as trimmed text; no parsing or format check happens here.
            .docDate = Trim(dR.Item("jy_docdate") & "")
            .dcDate = Trim(dR.Item("jy_dcdate") & "")
            .puDate = Trim(dR.Item("jy_pudate") & "")
            .actDate = Trim(dR.Item("jy_actdate") & "")

            .docUser = Trim(dR.Item("jy_docuser") & "")
            .upUser = Trim(dR.Item("jy_upuser") & "")
            .dcUser = Trim(dR.Item("jy_dcuser") & "")
            .puUser = Trim(dR.Item("jy_puuser") & "")
            .actUser = Trim(dR.Item("jy_actuser") & "")

            .inCert = Trim(dR.Item("jy_incert") & "")
            .docCert = Trim(dR.Item("jy_doccert") & "")
            .upCert = Trim(dR.Item("jy_upcert") & "")
            .dcCert = Trim(dR.Item("jy_dccert") & "")
            .puCert = Trim(dR.Item("jy_pucert") & "")
            .actCert = Trim(dR.Item("jy_actcert") & "")

            .Etc6 = Trim(dR.Item("jy_etc6") & "")
            .Etc7 = Trim(dR.Item("jy_etc7") & "")
            .Etc8 = Trim(dR.Item("jy_etc8") & "")
            .Etc9 = Trim(dR.Item("jy_etc9") & "")
            .Etc10 = Trim(dR.Item("jy_etc10") & "")
            .Etc11 = Trim(dR.Item("jy_etc11") & "")
            .Etc12 = Trim(dR.Item("jy_etc12") & "")
            .Etc13 = Trim(dR.Item("jy_etc13") & "")
            .Etc14 = Trim(dR.Item("jy_etc14") & "")
            .Etc15 = Trim(dR.Item("jy_etc15") & "")
            .orderNumber = Trim(dR.Item("jy_ordernumber") & "")
            .durNumber = Trim(dR.Item("jy_durnumber") & "")
            .Etc16 = Trim(dR.Item("jy_etc16") & "")
            .Etc17 = Trim(dR.Item("jy_etc17") & "")
            .Etc18 = Trim(dR.Item("jy_etc18") & "")
            .Etc19 = Trim(dR.Item("jy_etc19") & "")
            .Etc20 = Trim(dR.Item("jy_etc20") & "")
            ' dayCnt is trimmed before CInt, so a text value such as " 7 " converts to 7. A null
            ' or blank value becomes an empty string, which CInt cannot convert.
            .dayCnt = CInt(Trim(dR.Item("jy_daycnt") & ""))
            .ChangeOrder = Trim(dR.Item("jy_changeorder") & "")
            .NotPulv = Trim(dR.Item("jy_notpulv") & "")
            .oNotPulv = Trim(dR.Item("jy_onotpulv") & "")
            .Etc21 = Trim(dR.Item("jy_etc21") & "")
            .Etc22 = Trim(dR.Item("jy_etc22") & "")
            .Etc23 = Trim(dR.Item("jy_etc23") & "")
            ' JunyongMyung copies Etc23, so this assignment has to stay after Etc23 is set; placed
            ' earlier, it would not receive the row's value.
            .JunyongMyung = .Etc23
            .Etc24 = Trim(dR.Item("jy_etc24") & "")
            .Etc25 = Trim(dR.Item("jy_etc25") & "")
        End With
    End Function


End Class
