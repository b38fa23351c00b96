' Copies one database row into a jyRecord by reading each "jy_"-prefixed column into its matching
' member, one by one. Text columns use the same pattern: append an empty string, then trim, so a
' DBNull cell becomes an empty string instead of failing. The other columns are assigned straight
' from the cell object. A few trimmed columns are also passed through GetStr with 0. The method
' keeps no state of its own and returns the filled record.
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon
Imports MySql.Data.MySqlClient
Imports pelnodexModels.ServerModels
Imports pelnodexModels.pelnodexModels
Imports pelnodexModels

Partial Public Class clsCalculate

    ''' <summary>
    ''' DataRow를 jyRecord 구조체로 변환합니다.
    ''' DataTable 조회 결과를 구조체로 변환
    ''' </summary>
    ''' <param name="dR">DataRow</param>
    ''' <returns>jyRecord 구조체</returns>
    Public Function jiReadFromRs(dR As DataRow) As jyRecord
#Disable Warning BC42016
        'DRECORDSET       To       jyRecord       대입
        Dim jyObject As jyRecord

        ' Every dR.Item lookup is by column name, so the row's table must contain every column
        ' listed below; a missing one makes the indexer throw and no record is returned.
        With jyObject

            ' Initialize runs before any column is copied, so each member assigned below ends up
            ' with the row's value instead of whatever Initialize set.
            .Initialize()

            ' Direct assignment with no empty-string append or trimming: the cell object is
            ' converted to the member's own type, so a DBNull here is not turned into an empty
            ' string the way the text columns are.
            .Auto = dR.Item("jy_auto")
            .oAuto = dR.Item("jy_oauto")
            .jrAuto = dR.Item("jy_jrauto")
            ' For example, a cell holding "  A1 " becomes "A1", and a DBNull cell becomes ""
            ' because appending "" to DBNull yields an empty string before Trim runs.
            .Saup = Trim(dR.Item("jy_saup") & "")
            .Weibgu = Trim(dR.Item("jy_weibgu") & "")
            .Chart = Trim(dR.Item("jy_chart") & "")
            .Yuhyung = Trim(dR.Item("jy_yuhyung") & "")
            .Jinchal = Trim(dR.Item("jy_jinchal") & "")
            .Dd = Trim(dR.Item("jy_dd") & "")
            .Ymd = Trim(dR.Item("jy_ymd") & "")
            .Dup = dR.Item("jy_dup")
            .mcAuto = dR.Item("jy_mcauto")

            .ysCode = Trim(dR.Item("jy_yscode") & "")

            ' The value is trimmed first and only then handed to GetStr with 0; Yongbup,
            ' Extendcode, Chamgo, oYongbup, oExtendcode and oChamgo follow the same two steps.
            .Myung = GetStr(Trim(dR.Item("jy_myung") & ""), 0)

            .Gu = Trim(dR.Item("jy_gu") & "")
            .Wecode = Trim(dR.Item("jy_wecode") & "")
            .hCode = Trim(dR.Item("jy_hcode") & "")
            .mCode = Trim(dR.Item("jy_mcode") & "")
            .Danga = dR.Item("jy_danga")
            .Jumsu = dR.Item("jy_jumsu")

            .Ilto = dR.Item("jy_ilto")
            .Haesu = dR.Item("jy_haesu")
            .Chongto = dR.Item("jy_chongto")
            .Htoyak = dR.Item("jy_htoyak")

            .Yongbup = GetStr(Trim(dR.Item("jy_yongbup") & ""), 0)
            .Simya = Trim(dR.Item("jy_simya") & "")

            .Extendcode = GetStr(Trim(dR.Item("jy_extendcode") & ""), 0)
            .Gyobu = dR.Item("jy_gyobu")
            .Kumak = dR.Item("jy_kumak")

            ' Member and column names differ here: Gumsaymd is filled from jy_gumymd, so searching
            ' for the column by the member's name finds nothing.
            .Gumsaymd = Trim(dR.Item("jy_gumymd") & "")
            .Changeymd = Trim(dR.Item("jy_changeymd") & "")


            .gsChk = Trim(dR.Item("jy_gschk") & "")			'0은 기성일때 기초일자조회여부
            .Username = Trim(dR.Item("jy_username") & "")
            .Giwang = Trim(dR.Item("jy_giwang") & "")
            .dpGubun = Trim(dR.Item("jy_dpgubun") & "")
            .dpCode = Trim(dR.Item("jy_dpcode") & "")
            .SutakKiho = Trim(dR.Item("jy_sutakkiho") & "")
            .Send = Trim(dR.Item("jy_send") & "")
            .bCode = Trim(dR.Item("jy_bcode") & "")
            .jCode = Trim(dR.Item("jy_jcode") & "")      'X000101
            .Chamgo = GetStr(Trim(dR.Item("jy_chamgo") & ""), 0)
            .Bs = Trim(dR.Item("jy_bs") & "")            '본,별공종
            .rIlto = dR.Item("jy_rilto")          '실행일도
            .mIlto = dR.Item("jy_milto")          '월력일도            
            .dIlto = dR.Item("jy_dilto")
            .bIlto = dR.Item("jy_bilto")
            .ybChasu = Trim(dR.Item("jy_ybchasu") & "")

            .Etc1 = Trim(dR.Item("jy_etc1") & "")
            .Etc2 = Trim(dR.Item("jy_etc2") & "")
            .Etc3 = Trim(dR.Item("jy_etc3") & "")
            .Etc4 = Trim(dR.Item("jy_etc4") & "")
            .Etc5 = Trim(dR.Item("jy_etc5") & "")


            ' The o-prefixed members read matching jy_o columns alongside their unprefixed members
            ' above; oIlto, oHaesu and oChongto are copied raw like their counterparts, and the
            ' rest use the text pattern.
            .oGu = Trim(dR.Item("jy_ogu") & "")
            .oWecode = Trim(dR.Item("jy_owecode") & "")
            .oIlto = dR.Item("jy_oilto")
            .oHaesu = dR.Item("jy_ohaesu")
            .oChongto = dR.Item("jy_ochongto")
            .oYongbup = GetStr(Trim(dR.Item("jy_oyongbup") & ""), 0)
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
            .Changed = Trim(dR.Item("jy_changed") & "")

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
            .Etc16 = Trim(dR.Item("jy_etc16") & "")
            .Etc17 = Trim(dR.Item("jy_etc17") & "")
            .Etc18 = Trim(dR.Item("jy_etc18") & "")
            .Etc19 = Trim(dR.Item("jy_etc19") & "")
            .Etc20 = Trim(dR.Item("jy_etc20") & "")
            .DC = Trim(dR.Item("jy_dc") & "")

            .OrderDay = Trim(dR.Item("jy_orderday") & "")						'발주예정일자
            ' OrderChongto is the only raw copy in this group; the columns on either side of it
            ' are trimmed text.
            .OrderChongto = dR.Item("jy_orderchongto")				'발주예정총토
            .TewonYak = Trim(dR.Item("jy_tewonyak") & "")						'태원약제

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

            .orderNumber = Trim(dR.Item("jy_ordernumber") & "")
            .durNumber = Trim(dR.Item("jy_durnumber") & "")

        End With

        Return jyObject

#Enable Warning BC42016
    End Function

End Class
