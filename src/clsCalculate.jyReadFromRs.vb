' Copies one database row into a jyRecord by reading each jy_-prefixed column by name into the
' matching field. A new record is created and initialized, all columns are assigned inside one
' With block, and the filled record is returned. Text columns tolerate null because they are
' joined with an empty string and then trimmed. Numeric columns go straight through CDbl or CInt.
' Several text fields also pass through GetStr with a second argument of 0, and JunyongMyung gets
' the same value as Etc23.
Imports System.Data.SqlClient
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon


Partial Public Class clsCalculate

#Region " ** jyModule Function ** "

    ''' <summary>
    ''' 중단(DB->Rs)
    ''' </summary>
    Public Function jyReadFromRs(ByVal dR As DataRow) As jyRecord
        Dim jyModule As New jyRecord
        ' Initialize runs before any assignment, so any record field this method does not set
        ' keeps the value Initialize gives it.
        jyModule.Initialize()

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '''  [ 중단...Rs처리 ]
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        With jyModule
            ' The row's table must contain every column named below, since the DataRow indexer
            ' throws for an unknown column name. Numeric columns read with CDbl or CInt have no
            ' null fallback, so they must hold values.
            .Auto = CDbl(dR.Item("jy_auto"))
            .jrAuto = CDbl(dR.Item("jy_jrauto"))
            ' Joining with an empty string turns DBNull into an empty string before Trim runs. For
            ' example, "A01  " becomes "A01" and a null column becomes "".
            .Saup = Trim(dR.Item("jy_saup") & "")
            .Weibgu = Trim(dR.Item("jy_weibgu") & "")
            .Chart = Trim(dR.Item("jy_chart") & "")
            .Yuhyung = Trim(dR.Item("jy_yuhyung") & "")
            .Jinchal = Trim(dR.Item("jy_jinchal") & "")
            .Dd = Trim(dR.Item("jy_dd") & "")
            .Ymd = Trim(dR.Item("jy_ymd") & "")
            ' CInt rounds any fractional value to the nearest even integer, so a stored 2.5
            ' becomes 2 and 3.5 becomes 4.
            .Dup = CInt(dR.Item("jy_dup"))
            .mcAuto = CDbl(dR.Item("jy_mcauto"))
            .ysCode = Trim(dR.Item("jy_yscode") & "")
            ' The trimmed text is passed to GetStr with 0 as its second argument. The same pattern
            ' repeats for Yongbup, Extendcode, Chamgo and their o-prefixed counterparts.
            .Myung = GetStr(Trim(dR.Item("jy_myung") & ""), 0)
            .Gu = Trim(dR.Item("jy_gu") & "")
            .Wecode = Trim(dR.Item("jy_wecode") & "")
            .hCode = Trim(dR.Item("jy_hcode") & "")
            .mCode = Trim(dR.Item("jy_mcode") & "")
            ' Danga, Jumsu and Ilto keep fractions because they use CDbl. Haesu and Chongto are
            ' rounded to whole numbers through CInt.
            .Danga = CDbl(dR.Item("jy_danga"))
            .Jumsu = CDbl(dR.Item("jy_jumsu"))
            .Ilto = CDbl(dR.Item("jy_ilto"))
            .Haesu = CInt(dR.Item("jy_haesu"))
            .Chongto = CInt(dR.Item("jy_chongto"))
            .Htoyak = CDbl(dR.Item("jy_htoyak"))
            .Yongbup = GetStr(Trim(dR.Item("jy_yongbup") & ""), 0)
            .Simya = Trim(dR.Item("jy_simya") & "")
            .Extendcode = GetStr(Trim(dR.Item("jy_extendcode") & ""), 0)
            .Gyobu = CInt(dR.Item("jy_gyobu"))
            .Kumak = CDbl(dR.Item("jy_kumak"))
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
            ' The four r/m/d/b Ilto amounts are read as doubles, like Ilto itself.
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
            ' OrderChongto uses the same CInt rounding as Chongto.
            .OrderChongto = CInt(dR.Item("jy_orderchongto"))
            .TewonYak = Trim(dR.Item("jy_tewonyak") & "")
            .oGu = Trim(dR.Item("jy_ogu") & "")
            .oWecode = Trim(dR.Item("jy_owecode") & "")
            ' The o-prefixed block mirrors the earlier Gu, Wecode, Ilto, Haesu, Chongto and
            ' Yongbup fields with the same conversion for each.
            .oIlto = CDbl(dR.Item("jy_oilto"))
            .oHaesu = CInt(dR.Item("jy_ohaesu"))
            .oChongto = CInt(dR.Item("jy_ochongto"))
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
            ' The date columns are kept as trimmed text, not parsed into dates, so their format is
            ' whatever the column stores.
            .docDate = Trim(dR.Item("jy_docdate") & "")
            .dcDate = Trim(dR.Item("jy_dcdate") & "")
            .puDate = Trim(dR.Item("jy_pudate") & "")
            .actDate = Trim(dR.Item("jy_actdate") & "")
            .docUser = Trim(dR.Item("jy_docuser") & "")
            .upUser = Trim(dR.Item("jy_upuser") & "")
            .dcUser = Trim(dR.Item("jy_dcuser") & "")
            .puUser = Trim(dR.Item("jy_puuser") & "")
            .actUser = Trim(dR.Item("jy_actuser") & "")
            ' Each Cert field is read as trimmed text, with an empty string when the column is
            ' null.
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
            ' Unlike the other integer fields, this value goes through string conversion and Trim
            ' before CInt. A stored " 7 " becomes 7, but a null column becomes "", which CInt
            ' cannot convert.
            .dayCnt = CInt(Trim(dR.Item("jy_daycnt") & ""))
            .ChangeOrder = Trim(dR.Item("jy_changeorder") & "")
            .NotPulv = Trim(dR.Item("jy_notpulv") & "")
            .oNotPulv = Trim(dR.Item("jy_onotpulv") & "")
            .Etc21 = Trim(dR.Item("jy_etc21") & "")
            .Etc22 = Trim(dR.Item("jy_etc22") & "")
            .Etc23 = Trim(dR.Item("jy_etc23") & "")
            ' This must follow the Etc23 assignment. Placed earlier, it would copy the value left
            ' by Initialize instead of the row's value.
            .JunyongMyung = .Etc23
            .Etc24 = Trim(dR.Item("jy_etc24") & "")
            ' Etc25 is the last column read, after which the record is complete and returned.
            .Etc25 = Trim(dR.Item("jy_etc25") & "")
        End With

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        jyReadFromRs = jyModule

    End Function

#End Region

End Class
