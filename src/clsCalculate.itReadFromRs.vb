' Two functions turn a DataRow from a query into an itRecord or an ichRecord by reading columns
' with the "it_" or "ch_" prefix. Each call builds a new record and calls Initialize before
' copying the columns. Most columns go through Trim with & "" appended, so a DBNull value becomes
' an empty string. itReadFromRs also decrypts one value using the row's own encryption-type column
' and works out Age from a reference date. ichReadFromRs normalizes Etc8 and copies Etc13 into
' lastRoom. The two functions share no state, and each needs every named column to be in the row.
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon

Partial Public Class clsCalculate

    Public Function itReadFromRs(dR As DataRow, Optional Ymd As String = "") As itRecord
        Dim itRetValue As New itRecord
        itRetValue.Initialize()

        ' Unlike most columns, this value is assigned directly with no & "" or Trim, so a DBNull
        ' here is not turned into an empty string.
        itRetValue.Auto = dR("it_auto")
        ' Appending "" before Trim turns a DBNull column into "" instead of failing, and the same
        ' pattern repeats for every trimmed column below.
        itRetValue.Chart = Trim(dR("it_chart") & "")
        itRetValue.Ibymd = Trim(dR("it_ibymd") & "")
        itRetValue.IbTime = Trim(dR("it_ibtime") & "")
        itRetValue.Saup = Trim(dR("it_saup") & "")
        itRetValue.Fymd = Trim(dR("it_fymd") & "")
        itRetValue.Jinchal = Trim(dR("it_jinchal") & "")
        itRetValue.Chojae = Trim(dR("it_chojae") & "")
        itRetValue.Gubun = Trim(dR("it_gubun") & "")
        itRetValue.Suname = Trim(dR("it_suname") & "")
        ' Decryption uses the it_enctype value from the same row, which is also stored on the
        ' record as encType further down.
        itRetValue.Jumin = DecryptValue(Trim(dR("itjumin") & ""), Trim(dR("it_enctype") & ""))
        itRetValue.Teymd = Trim(dR("it_teymd") & "")
        itRetValue.TeTime = Trim(dR("it_tetime") & "")
        itRetValue.bsCode = Trim(dR("it_bscode") & "")
        itRetValue.Chamoney = Trim(dR("it_chamoney") & "")
        itRetValue.Sikdae = Trim(dR("it_sikdae") & "")
        itRetValue.doLoad = Trim(dR("it_doload") & "")
        itRetValue.ibLoad = Trim(dR("it_ibload") & "")
        itRetValue.Chamgo = Trim(dR("it_chamgo") & "")
        itRetValue.Gongsang = Trim(dR("it_gongsang") & "")
        itRetValue.Gongje = Trim(dR("it_gongje") & "")
        itRetValue.drgCode = Trim(dR("it_drgcode") & "")
        itRetValue.teDaegi = Trim(dR("it_tedaegi") & "")
        itRetValue.Username = Trim(dR("it_username") & "")
        itRetValue.Etc1 = Trim(dR("it_etc1") & "")
        itRetValue.Etc2 = Trim(dR("it_etc2") & "")
        itRetValue.Etc3 = Trim(dR("it_etc3") & "")
        itRetValue.Etc4 = Trim(dR("it_etc4") & "")
        itRetValue.Etc5 = Trim(dR("it_etc5") & "")
        itRetValue.Ing = Trim(dR("it_ing") & "")
        itRetValue.Np = Trim(dR("it_np") & "")
        itRetValue.Group = Trim(dR("it_group") & "")
        itRetValue.sangGubun = Trim(dR("it_sanggubun") & "")
        ' Assigned raw like Auto, so this value's conversion depends only on the record field's
        ' type.
        itRetValue.sangKumak = dR("it_sangkumak")
        itRetValue.Etc6 = Trim(dR("it_etc6") & "")
        itRetValue.Etc7 = Trim(dR("it_etc7") & "")
        itRetValue.Etc8 = Trim(dR("it_etc8") & "")
        itRetValue.Etc9 = Trim(dR("it_etc9") & "")
        itRetValue.Etc10 = Trim(dR("it_etc10") & "")
        itRetValue.Dc = Trim(dR("it_dc") & "")
        itRetValue.inDate = Trim(dR("it_indate") & "")
        itRetValue.upDate = Trim(dR("it_update") & "")
        itRetValue.dcDate = Trim(dR("it_dcdate") & "")
        itRetValue.upUser = Trim(dR("it_upuser") & "")
        itRetValue.dcUser = Trim(dR("it_dcuser") & "")
        ' The signature fields are always cleared rather than read from the row, and only the
        ' matching cert columns are copied.
        itRetValue.inSign = ""
        itRetValue.upSign = ""
        itRetValue.dcSign = ""
        itRetValue.inCert = Trim(dR("it_incert") & "")
        itRetValue.upCert = Trim(dR("it_upcert") & "")
        itRetValue.dcCert = Trim(dR("it_dccert") & "")
        itRetValue.Etc11 = Trim(dR("it_etc11") & "")
        itRetValue.Etc12 = Trim(dR("it_etc12") & "")
        itRetValue.Etc13 = Trim(dR("it_etc13") & "")
        itRetValue.Etc14 = Trim(dR("it_etc14") & "")
        itRetValue.Etc15 = Trim(dR("it_etc15") & "")
        itRetValue.encType = Trim(dR("it_enctype") & "")
        itRetValue.birthDay = Trim(dR("it_birthday") & "")
        itRetValue.Sex = Trim(dR("it_sex") & "")

        ' When the caller passes no date, the age reference is Teymd if it is non-empty, otherwise
        ' Ibymd. For example, an empty Teymd means age is measured at Ibymd.
        If Ymd = "" Then
            Ymd = If(itRetValue.Teymd = "", itRetValue.Ibymd, itRetValue.Teymd)
        End If

        ' Only the first three characters of AgeCalculate's result are kept, and Val reads the
        ' leading number from them. Text with no leading digits gives 0.
        itRetValue.Age = Val(Left(AgeCalculate(Ymd, itRetValue.birthDay), 3))
        itRetValue.highRisk = Trim(dR("it_highrisk") & "")
        itRetValue.Etc16 = Trim(dR("it_etc16") & "")
        itRetValue.Etc17 = Trim(dR("it_etc17") & "")
        itRetValue.Etc18 = Trim(dR("it_etc18") & "")
        itRetValue.Etc19 = Trim(dR("it_etc19") & "")
        itRetValue.Etc20 = Trim(dR("it_etc20") & "")
        itRetValue.GuardianName = Trim(dR("it_guardianname") & "")
        itRetValue.GuardianTel = Trim(dR("it_guardiantel") & "")
        itRetValue.GuardianName2 = Trim(dR("it_guardianname2") & "")
        itRetValue.GuardianTel2 = Trim(dR("it_guardiantel2") & "")
        ' ilsu reads the same it_etc19 column as Etc19, converted with Val, so empty or
        ' non-numeric text yields 0.
        itRetValue.ilsu = Val(Trim(dR("it_etc19") & ""))

        ' Introducer is filled from the it_etc21 column.
        itRetValue.Introducer = Trim(dR("it_etc21") & "")
        Return itRetValue
    End Function

    ''' <summary>
    ''' Builds an ichRecord from a "ch_"-prefixed row using the same DBNull-to-empty trimming as
    ''' itReadFromRs.
    ''' </summary>
    Public Function ichReadFromRs(dR As DataRow) As ichRecord
        Dim ret As New ichRecord
        ret.Initialize()

        ret.Auto = Trim(dR("ch_auto") & "")
        ret.itAuto = Trim(dR("ch_itauto") & "")
        ret.Chart = Trim(dR("ch_chart") & "")
        ret.Ibymd = Trim(dR("ch_ibymd") & "")
        ret.Saup = Trim(dR("ch_saup") & "")
        ret.Yuhyung = Trim(dR("ch_yuhyung") & "")
        ret.Startymd = Trim(dR("ch_startymd") & "")
        ret.Endymd = Trim(dR("ch_endymd") & "")
        ret.Jabo = Trim(dR("ch_jabo") & "")
        ret.Kwamok = Trim(dR("ch_kwamok") & "")
        ret.Gubun = Trim(dR("ch_gubun") & "")
        ret.ToyakIlsu = Trim(dR("ch_toyakilsu") & "")
        ret.TeTime = Trim(dR("ch_tetime") & "")
        ret.simChk = Trim(dR("ch_simchk") & "")
        ' Etc1 is stored as a number, and empty text becomes 0.
        ret.Etc1 = Val(Trim(dR("ch_etc1") & ""))
        ret.Etc2 = Trim(dR("ch_etc2") & "")
        ret.Sang = Trim(dR("ch_sang") & "")
        ret.bonKumak = Trim(dR("ch_bonkumak") & "")
        ' Etc3 keeps at most the first two characters of the trimmed column.
        ret.Etc3 = Left(Trim(dR("ch_etc3") & ""), 2)
        ret.Etc4 = Trim(dR("ch_etc4") & "")
        ret.Etc5 = Trim(dR("ch_etc5") & "")
        ret.Etc6 = Trim(dR("ch_etc6") & "")
        ret.Etc7 = Trim(dR("ch_etc7") & "")
        ret.Etc8 = Trim(dR("ch_etc8") & "")
        ' Any Etc8 value other than "1", empty included, is replaced with 0, so Etc8 ends up as
        ' either 1 or 0.
        If Trim(ret.Etc8) <> "1" Then ret.Etc8 = 0
        ret.Etc9 = Trim(dR("ch_etc9") & "")
        ret.Etc10 = Trim(dR("ch_etc10") & "")
        ret.Dc = Trim(dR("ch_dc") & "")
        ret.inDate = Trim(dR("ch_indate") & "")
        ret.upDate = Trim(dR("ch_update") & "")
        ret.dcDate = Trim(dR("ch_dcdate") & "")
        ret.inUser = Trim(dR("ch_inuser") & "")
        ret.upUser = Trim(dR("ch_upuser") & "")
        ret.dcUser = Trim(dR("ch_dcuser") & "")
        ' As in itReadFromRs, the signature fields are blanked and are not loaded.
        ret.inSign = ""
        ret.upSign = ""
        ret.dcSign = ""
        ret.inCert = Trim(dR("ch_incert") & "")
        ret.upCert = Trim(dR("ch_upcert") & "")
        ret.dcCert = Trim(dR("ch_dccert") & "")
        ret.Etc11 = Trim(dR("ch_etc11") & "")
        ret.Etc12 = Trim(dR("ch_etc12") & "")
        ret.Etc13 = Trim(dR("ch_etc13") & "")
        ret.Etc14 = Trim(dR("ch_etc14") & "")
        ret.Etc15 = Trim(dR("ch_etc15") & "")

        ' lastRoom copies Etc13, so this line must stay after Etc13 is assigned.
        ret.lastRoom = ret.Etc13

        Return ret
    End Function

End Class
