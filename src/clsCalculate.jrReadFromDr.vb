' Turns one database row into a jrRecord and looks up an adjusted daily value for such a record in
' a monthly table. jrReadFromDr copies the row's columns into the record. It trims text columns,
' decrypts one column, copies several values into a second field, and splits jr_etc14 into a count
' and a code string. JiwonIltoSeek takes the record's key fields and queries a table named from a
' prefix and the start of Ymd, through the shared myCon connection and WSREC.DBDir. It returns
' ch_ilto minus ch_haesu from the first matching row, or the caller's jyIlto when no row matches
' or the query fails.
Option Strict Off
Option Explicit On

Imports MySql.Data.MySqlClient
Imports pelnodexModCommon
Imports ixdeRelStructure.clsCalculateStructure

Partial Public Class clsCalculate


    ''' <summary>
    ''' Text columns get &amp; "" before Trim, so a DBNull column becomes an empty string instead of
    ''' failing. Numeric columns such as jr_auto, jr_toyak, jr_chong and jr_age are assigned as they
    ''' come, so they rely on the column holding a value the field type accepts.
    ''' </summary>
    Public Function jrReadFromDr(ByVal dR As DataRow) As jrRecord

        Dim rVal As New jrRecord

        ' Initialize runs before any assignment, so any record field this method does not set
        ' keeps the value Initialize gave it.
        rVal.Initialize()

        rVal.Auto = dR("jr_auto")


        rVal.Saup = Trim(dR("jr_saup") & "")
        rVal.Weibgu = Trim(dR("jr_weibgu") & "")
        rVal.Chart = Trim(dR("jr_chart") & "")
        rVal.Yuhyung = Trim(dR("jr_yuhyung") & "")
        rVal.Jinchal = Trim(dR("jr_jinchal") & "")
        rVal.Dd = Trim(dR("jr_dd") & "")
        rVal.Ymd = Trim(dR("jr_ymd") & "")
        rVal.Chojae = Trim(dR("jr_chojae") & "")
        rVal.Yewe = Trim(dR("jr_yewe") & "")
        rVal.Time = Trim(dR("jr_time") & "")
        rVal.Jy = Trim(dR("jr_jy") & "")
        rVal.Gongje = Trim(dR("jr_gongje") & "")
        rVal.Gongsang = Trim(dR("jr_gongsang") & "")
        rVal.Toyak = dR("jr_toyak")

        rVal.Chong = dR("jr_chong")
        rVal.Bon = dR("jr_bon")
        rVal.Chung = dR("jr_chung")
        rVal.Bigub = dR("jr_bigupyeo")

        rVal.Gyobu = dR("jr_gyobu")
        rVal.Chongto = dR("jr_chongto")
        rVal.Gigan = dR("jr_gigan")
        rVal.ChkTime = Trim(dR("jr_chktime") & "")
        rVal.Username = Trim(dR("jr_username") & "")
        rVal.Suname = Trim(dR("jr_suname") & "")
        ' The stored value goes through DecryptValue together with jr_enctype, the same column
        ' that is kept as encType further down.
        rVal.Jumin = DecryptValue(Trim(dR("jrjumin") & ""), Trim(dR("jr_enctype") & ""))
        rVal.Sex = Trim(dR("jr_sex") & "")
        rVal.Age = dR("jr_age")
        rVal.SaupKiho = Trim(dR("jr_saupkiho") & "")
        rVal.Jungno = Trim(dR("jr_jungno") & "")
        rVal.Piboname = Trim(dR("jr_piboname") & "")
        rVal.Jongbl = Trim(dR("jr_jongbl") & "")
        rVal.Kwamok = Trim(dR("jr_kwamok") & "")
        rVal.SisulKiho = Trim(dR("jr_sisulkiho") & "")
        rVal.sjHuhyu = Trim(dR("jr_sjhuhyu") & "")
        rVal.sjGubun = Trim(dR("jr_sjgubun") & "")
        rVal.Stat = Trim(dR("jr_stat") & "")
        rVal.Simsa = Trim(dR("jr_simsa") & "")
        rVal.Gongdong = Trim(dR("jr_gongdong") & "")
        rVal.Caltext = Trim(dR("jr_caltext") & "")

        rVal.Etc1 = Trim(dR("jr_etc1") & "")
        ' Jr1 holds a copy of the already trimmed Etc1. The same mirroring is used for Jr2, Duty,
        ' examIndex, Restrict, Jr11, Jr18, Jr19 and Jr20.
        rVal.Jr1 = rVal.Etc1 '2020-07-27 챠트로딩 취약사항 개선사항 :  JR_  작업 추가.
        rVal.Etc2 = Trim(dR("jr_etc2") & "")
        rVal.Jr2 = rVal.Etc2 '2020-07-27 챠트로딩 취약사항 개선사항 :  JR_  작업 추가.
        rVal.Etc3 = Trim(dR("jr_etc3") & "")

        rVal.Etc4 = Trim(dR("jr_etc4") & "")
        rVal.Etc5 = Trim(dR("jr_etc5") & "")

        rVal.DC = Trim(dR("jr_dc") & "")
        rVal.Vcode = Trim(dR("jr_vcode") & "")
        rVal.Np = Trim(dR("jr_np") & "")
        rVal.disNumber = Trim(dR("jr_disnumber") & "")
        rVal.teChongto = dR("jr_techongto")
        rVal.inDate = Trim(dR("jr_indate") & "")
        rVal.docDate = Trim(dR("jr_docdate") & "")   ' 2019-08-06(화) 청구 정보 표준화 작업, 기관 공유 필드
        rVal.upDate = Trim(dR("jr_update") & "")
        rVal.dcDate = Trim(dR("jr_dcdate") & "")
        rVal.docUser = Trim(dR("jr_docuser") & "")   ' 2019-08-06(화) 청구 정보 표준화 작업, 기관 공유 필드
        rVal.upUser = Trim(dR("jr_upuser") & "")
        rVal.dcUser = Trim(dR("jr_dcuser") & "")
        rVal.inCert = Trim(dR("jr_incert") & "")
        rVal.docCert = Trim(dR("jr_doccert") & "")   ' 2019-08-06(화) 청구 정보 표준화 작업, 기관 공유 필드
        rVal.upCert = Trim(dR("jr_upcert") & "")
        rVal.dcCert = Trim(dR("jr_dccert") & "")
        rVal.Etc6 = Trim(dR("jr_etc6") & "")
        rVal.Duty = rVal.Etc6 '2020-07-27 챠트로딩 취약사항 개선사항 :  JR_  작업 추가.
        rVal.Etc7 = Trim(dR("jr_etc7") & "")
        rVal.examIndex = rVal.Etc7 '2020-07-27 챠트로딩 취약사항 개선사항 :  JR_  작업 추가.

        ' 비고장 기호 및 번호 작업, 2019-06-04(화)
        rVal.Etc8 = Trim(dR("jr_etc8") & "")        ' 2019-06-04(화), 한의원에서 기관기호(비고장기호)를 설정할 경우 사용되는 Code 값(비고장기호)
        rVal.Etc9 = Trim(dR("jr_etc9") & "")        ' 2019-06-04(화), 한의원에서 기관기호(비고장기호)를 설정할 경우 사용되는 번호(비고장번호)
        rVal.Etc10 = Trim(dR("jr_etc10") & "")    ' 2019-06-04(화), 한의원에서 기관기호(비고장기호)를 설정할 경우 사용되는 번호(비고장번호)
        rVal.Etc11 = Trim(dR("jr_etc11") & "")      ' 2019-07-16(화), 한의원에서 기관기호(비고장기호)를 설정할 경우 사용되는 종별기호(비고장종별)
        rVal.Etc12 = Trim(dR("jr_etc12") & "")      ' 2019-07-16(화), 한의원에서 기관기호(비고장기호)를 설정할 경우 사용되는 종별번호(비고장종별번호)

        rVal.Etc13 = Trim(dR("jr_etc13") & "")
        rVal.Restrict = rVal.Etc13 '2020-07-27 챠트로딩 취약사항 개선사항 :  JR_  작업 추가.

        ' 진단방법 및 코드 작업, 2019-04-30(화)
        ' 2019-11-26(화), 검증개수, 다빈치 연계
        rVal.Etc14 = Microsoft.VisualBasic.Left(Trim(dR("jr_etc14") & ""), 1)   ' 진단방법, 검증개수, 다빈치 연계, 2019-11-26(화)
        ' This is a string comparison. An empty value, or a first character that sorts below "1"
        ' (such as "0" or "-"), is replaced by 0, while "5" or "A" is kept as it is.
        If Trim(rVal.Etc14) < "1" Then
            rVal.Etc14 = 0
        End If
        ' otherCount receives the value after the zero replacement above.
        rVal.otherCount = rVal.Etc14   ' 2020-02-26, 검증개수

        ' Mid from position 2 takes everything after the count character. If jr_etc14 has one
        ' character or none, the result is an empty string.
        rVal.otherIndexes = Trim(Microsoft.VisualBasic.Mid(Trim(dR("jr_etc14") & ""), 2))    ' 진단코드, 검증코드, 다빈치 연계코드, 2019-11-26(화)
        rVal.Etc15 = Trim(dR("jr_etc15") & "") ' 2019-07-16(화), 단골환자로직 : NEW/OLD 구분필드

        rVal.encType = Trim(dR("jr_enctype") & "")

        rVal.Etc16 = Trim(dR("jr_etc16") & "")
        rVal.Etc17 = Trim(dR("jr_etc17") & "")
        rVal.jrEtc7 = Trim(rVal.Etc17)
        ' A blank Etc17 becomes "000000", so jrEtc7 is never empty after this line.
        If Trim(rVal.jrEtc7) = "" Then rVal.jrEtc7 = "000000"

        rVal.Etc18 = Trim(dR("jr_etc18") & "")
        rVal.jrEtc8 = Trim(rVal.Etc18)
        rVal.Etc19 = Trim(dR("jr_etc19") & "")
        rVal.Etc20 = Trim(dR("jr_etc20") & "")
        rVal.birthDay = Trim(dR("jr_birthday") & "")
        rVal.Jr11 = rVal.birthDay '2020-07-27 챠트로딩 취약사항 개선사항 : JR_  작업 추가.
        rVal.skCode = Trim(dR("jr_skcode") & "")
        rVal.Jr18 = rVal.skCode '2020-07-27 챠트로딩 취약사항 개선사항 : JR_  작업 추가.
        rVal.skKwamok = Trim(dR("jr_skkwamok") & "")
        rVal.Jr19 = rVal.skKwamok '2020-07-27 챠트로딩 취약사항 개선사항 : JR_  작업 추가.
        rVal.bohunGubun = Trim(dR("jr_bohungubun") & "")
        rVal.Jr20 = rVal.bohunGubun '2020-07-27 챠트로딩 취약사항 개선사항 : JR_  작업 추가.
        rVal.Pulv = Trim(dR("jr_pulv") & "")
        ' trustJinryo, jojeNotCalculate, notInfectSupervision and NonConfront are read from the
        ' generic columns jr_etc23 to jr_etc26.
        rVal.trustJinryo = Trim(dR("jr_etc23") & "") 'When trustJinryo = "1" Then 원무삭감 대상
        rVal.jojeNotCalculate = Trim(dR("jr_etc24") & "")
        rVal.notInfectSupervision = Trim(dR("jr_etc25") & "")
        rVal.herbs = Trim(dR("jr_herbs") & "")

        rVal.ReIn = Trim(dR("jr_rein") & "")
        rVal.NonConfront = Trim(dR("jr_etc26") & "")

        jrReadFromDr = rVal

    End Function
    ''' <summary>
    ''' The parameters passed ByRef are only read, never changed here. Jinchal comes from the
    ''' argument, not from jrR.Jinchal.
    ''' </summary>
    Public Function JiwonIltoSeek(ByRef jrR As jrRecord, ByRef Ymd As String, ByRef ysCode As String, ByRef jyIlto As Double, ByVal Jinchal As String, Optional ByVal tHanbang As Boolean = False) As Double
        Dim tDay As DataTable
        Dim sTr As String
        Dim chStr As String
        Dim ilto As Double, iHaesu As Integer
        ' The table name is "hch" when tHanbang is set and "ch" otherwise, followed by the first
        ' six characters of Ymd. All Ymd values that share those six characters therefore read the
        ' same table.
        chStr = IIf(tHanbang = True, "hch", "ch") & Left(Ymd, 6)
        Try
            ' Backticks inside the name are doubled so it stays one quoted identifier, and each
            ' value is escaped with MySqlHelper.EscapeString.
            sTr = " SELECT ch_ilto, ch_haesu FROM `" & chStr.Replace("`", "``") & "` "
            sTr = sTr & " WHERE ch_saup = '" & MySqlHelper.EscapeString(jrR.Saup & "") & "' "
            sTr = sTr & " AND ch_weibgu = '" & MySqlHelper.EscapeString(jrR.Weibgu & "") & "' "
            sTr = sTr & " AND ch_chart = '" & MySqlHelper.EscapeString(jrR.Chart & "") & "' "
            sTr = sTr & " AND ch_yuhyung = '" & MySqlHelper.EscapeString(jrR.Yuhyung & "") & "' "
            sTr = sTr & " AND ch_jinchal = '" & MySqlHelper.EscapeString(Jinchal & "") & "' "
            sTr = sTr & " AND ch_ymd = '" & MySqlHelper.EscapeString(Ymd & "") & "' "
            sTr = sTr & " AND ch_yscode = '" & MySqlHelper.EscapeString(ysCode & "") & "' "
            ' jyIlto is turned into text by default conversion and compared as a quoted string. A
            ' row matches only when its stored ch_ilto has that text form.
            sTr = sTr & " AND ch_ilto = '" & jyIlto & "' "
            ' Rows whose ch_dc is '1' are left out of the lookup.
            sTr &= " AND ch_dc <> '1' "
            tDay = My_SELECT(myCon, sTr, WSREC.DBDir)
            ' If no row matches, the input daily value is returned unchanged.
            If tDay.Rows.Count = 0 Then
                JiwonIltoSeek = jyIlto
            Else
                ' These defaults apply when a column is not numeric. For example, ch_ilto 10 with
                ' ch_haesu 3 returns 7, and ch_ilto 10 with a blank ch_haesu returns 10.
                ilto = jyIlto : iHaesu = 0
                ' Only the first returned row is used, even if several rows match.
                If IsNumeric(Trim(tDay.Rows(0)("ch_ilto") & "")) = True Then ilto = Trim(tDay.Rows(0)("ch_ilto") & "")
                If IsNumeric(Trim(tDay.Rows(0)("ch_haesu") & "")) = True Then iHaesu = Trim(tDay.Rows(0)("ch_haesu") & "")
                JiwonIltoSeek = ilto - iHaesu
            End If
            tDay.Dispose() : tDay = Nothing
        Catch ex As Exception
            ' Any exception in the block is logged, and the method then returns jyIlto, the same
            ' result as when no row matches.
            ErrLog2(ex.Message, True)
            JiwonIltoSeek = jyIlto
        End Try
    End Function

End Class
