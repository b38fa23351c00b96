' Loads one patient record into a wjtRecord by joining the wj and bh tables on chart, optionally
' limited to bh rows dated on or before ymd and to one bh_yuhyung value. Only the first result
' row, the one with the latest bh_chymd, is read. Its columns are trimmed and copied into the
' record, with several fields mirrored under a second name. After the reader closes, further
' lookups fill Saupmyung, Wj17/jaboKiho and SisulKiho. When no row matches, the function returns
' False and leaves wjR untouched.
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon
Imports MySql.Data.MySqlClient

Partial Public Class clsCalculate

    Public Function TryGetWjtRecord(ByRef wjR As wjtRecord, ByVal chart As String, ByVal yuhyung As String, ByVal ymd As String, Optional ByRef dbYm As String = Nothing) As Boolean
        Dim bUcharge As String = "0"
        ' The decrypted expressions are aliased wjjumin and bhpibojumin, the names read back for
        ' Jumin and Pibojumin, and a Nothing chart is escaped as an empty string.
        Dim sql1 As String = String.Format(" 
SELECT *, {0}, {1}
FROM wj, bh 
WHERE wj_chart = bh_chart 
AND bh_chart = '{2}' ", Decryptsql("wj_jumin", "wjjumin"), Decryptsql("bh_pibojumin", "bhpibojumin"), MySqlHelper.EscapeString(If(chart, "")))

        ' ymd is compared to bh_chymd as a string, so it must share that column's format for the
        ' upper bound to hold.
        If Trim(ymd) <> "" Then
            sql1 = sql1 & vbCrLf & String.Format("AND bh_chymd <= '{0}'", MySqlHelper.EscapeString(ymd))
        End If
        If Trim(yuhyung) <> "" Then
            sql1 = sql1 & String.Format(" 
AND bh_yuhyung = '{0}' ", MySqlHelper.EscapeString(yuhyung))

        End If
        ' Descending order makes the single Read below take the most recent bh row that passed the
        ' filters.
        sql1 = sql1 & vbCrLf & "ORDER BY bh_chymd DESC "
        Dim reader As MySqlDataReader = My_Reader(myCon, sql1, WSREC.DBDir)
        If reader.HasRows = False Then
            reader.Close()
            Return False
        End If
        reader.Read()
        wjR.Chart = Trim(chart)
        wjR.Suname = Trim(reader.Item("wj_suname") & "")
        wjR.cSuname = Trim(reader.Item("wj_csuname") & "")
        ' A non-blank wj_csuname replaces wj_suname.
        If Trim(wjR.cSuname) <> "" Then wjR.Suname = wjR.cSuname
        wjR.Jumin = DecryptValue(Trim(reader.Item("wjjumin") & ""), Trim(reader.Item("wj_enctype") & ""))
        wjR.Gonjeno = Trim(reader.Item("wj_gongje") & "")
        wjR.Chamgo = Trim(reader.Item("wj_chamgo") & "")
        wjR.Yuhyung = Trim(reader.Item("bh_yuhyung") & "")
        wjR.SaupKiho = Trim(reader.Item("bh_saupkiho") & "")
        wjR.Tel = Trim(reader.Item("wj_tel") & "")
        wjR.Post = Trim(reader.Item("wj_post") & "")
        wjR.Bunji = Trim(reader.Item("wj_bunji") & "")
        wjR.juso = Trim(reader.Item("wj_juso") & "")
        wjR.Fymd = Trim(reader.Item("wj_fymd") & "")
        wjR.Lymd = Trim(reader.Item("wj_lymd") & "")
        wjR.Jinchal = Trim(reader.Item("wj_jinchal") & "")
        wjR.Xray = Trim(reader.Item("wj_xray") & "")
        wjR.IbDc = myVal(Trim(reader.Item("wj_ibdc") & ""))
        ' Stored discounts above 100 are capped, so 120 becomes 100.
        If myVal(wjR.IbDc) > 100 Then wjR.IbDc = 100
        wjR.WeDc = myVal(Trim(reader.Item("wj_wedc") & ""))
        If myVal(wjR.WeDc) > 100 Then wjR.WeDc = 100
        If myVal(bUcharge) > 0 Then
            If myVal(wjR.IbDc) = 0 Then wjR.IbDc = bUcharge
            If myVal(wjR.WeDc) = 0 Then wjR.WeDc = bUcharge
        End If
        wjR.Wj1 = Trim(reader.Item("wj_hptel") & "")
        wjR.hpTel = wjR.Wj1
        wjR.Wj2 = Trim(reader.Item("wj_email") & "")
        wjR.Email = wjR.Wj2
        wjR.Wj3 = Trim(reader.Item("wj_etc1") & "")
        wjR.Mansung = Trim(reader.Item("wj_mansung") & "")
        wjR.Kwamok = Trim(reader.Item("wj_kwamok") & "")
        wjR.Chymd = Trim(reader.Item("bh_chymd") & "")
        wjR.Kwange = Trim(reader.Item("bh_kwange") & "")
        wjR.Piboname = Trim(reader.Item("bh_piboname") & "")
        wjR.Pibojumin = DecryptValue(Trim(reader.Item("bhpibojumin") & ""), Trim(reader.Item("bh_enctype") & ""))
        wjR.Jungno = Trim(reader.Item("bh_jungno") & "")
        wjR.Jongbl = myVal(Trim(reader.Item("bh_jongbl") & ""))
        wjR.Upchemyung = Trim(reader.Item("bh_upchemyung") & "") '업체명
        wjR.Sagoymd = Trim(reader.Item("bh_sagoymd") & "")
        wjR.Sungkiho = Trim(reader.Item("bh_sungkiho") & "")
        wjR.Okymd = Trim(reader.Item("bh_okymd") & "")
        wjR.Wj9 = Trim(reader.Item("wj_etc3") & "")

        wjR.Wj10 = Trim(reader.Item("wj_etc6") & "")

        wjR.Wj11 = Trim(reader.Item("wj_etc7") & "")

        wjR.Wj12 = Left(Trim(reader.Item("wj_etc8") & ""), 1)
        ' Only a first character of 1 to 9 or S in either case is kept as the index, and anything
        ' else, including "0", becomes 0; wj_etc8 "3A12" gives index "3" and number "A12", while
        ' "X12" gives index 0 and number "12".
        If (Trim(wjR.Wj12) < "1" Or Trim(wjR.Wj12) > "9") And UCase(wjR.Wj12) <> "S" Then wjR.Wj12 = 0 '보훈번호인덱스
        wjR.Wj13 = Trim(Mid(Trim(reader.Item("wj_etc8") & ""), 2))  '보훈번호
        wjR.bohunNO = wjR.Wj13
        wjR.bohunIndex = wjR.Wj12
        wjR.Wj14 = Trim(reader.Item("wj_hanbang") & "") '장분류
        wjR.jangBunryu = wjR.Wj14
        wjR.Wj25 = Trim(reader.Item("wj_etc10") & "")
        wjR.Etc11 = Trim(reader.Item("wj_etc11") & "")
        wjR.Wj22 = ""
        ' These defaults stand when wj_etc10 is blank, otherwise cashDataSlice may overwrite them,
        ' and a still-blank Wj22 then falls back to Jumin.
        wjR.Wj23 = "0"
        wjR.Wj24 = "1"

        If Trim(wjR.Wj25) <> "" Then cashDataSlice(wjR.Wj25, wjR.Wj22, wjR.Wj23, wjR.Wj24)
        If Trim(wjR.Wj22) = "" Then wjR.Wj22 = wjR.Jumin
        wjR.Sex = Trim(reader.Item("wj_sex") & "")
        wjR.BirthDay = Trim(reader.Item("wj_birthday") & "")
        wjR.Rtf = Trim(reader.Item("wj_rtf") & "")
        wjR.Wj15 = Trim(reader.Item("bh_acceptno") & "")

        wjR.Wj16 = Trim(reader.Item("bh_vouchno") & "")

        wjR.bhEtc1 = Trim(reader.Item("bh_etc1") & "")

        wjR.acceptNO = wjR.Wj15
        wjR.vouchNO = wjR.Wj16

        wjR.patientIndex = Trim(reader.Item("wj_etc21") & "")
        ' The lookups below also pass myCon, and a MySqlConnection allows one open reader at a
        ' time, so the reader is closed first.
        reader.Close()
        wjR.Saupmyung = SaupkihoNameSeek(myCon, wjR.SaupKiho, bUcharge)
        wjR.Wj17 = ""
        ' The year-month check is a string comparison: a Nothing or blank dbYm trims to an empty
        ' string, which sorts below "201307", so no lookup runs and Wj17 stays blank.
        If Trim(wjR.Yuhyung) = "07" And Trim(dbYm) >= "201307" Then
            wjR.Wj17 = saupkihoSeek(wjR.SaupKiho) '소속협약기관기호 0: 해당없음

        End If
        wjR.jaboKiho = wjR.Wj17
        wjR.SisulKiho = ""
        If Trim(wjR.Yuhyung) = "05" Then '장애인재활지원
            wjR.SisulKiho = sisulSeek(wjR.Okymd) '시설기호
            ' For yuhyung 05, Okymd is passed to sisulSeek and then cleared.
            wjR.Okymd = ""
        End If
        Return True
    End Function


End Class
