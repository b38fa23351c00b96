' Loads the trust-treatment rows for one visit and appends each as a jyRecord to adR.jyR for the
' calculation that follows. A single SQL query joins trustlist, trusttreatment, ys and jk, keyed
' on the visit fields of adR.jrR. It picks the jk row whose jk_ymd is the latest one on or before
' the treatment date. Each row is normalized field by field and passed to keySetting. When
' checkTrue is set, the row must also pass a chain of validations that add codes to errorCodes and
' skip the row on failure. The Boolean result is True only when no error codes were collected and
' no exception was raised.
Option Strict Off
Option Explicit On

Imports pelnodexModCommon.modCommon
Imports ixdeRelStructure.clsCalculateStructure
Imports MySql.Data.MySqlClient

Partial Public Class clsCalculate
    ''' <summary>
    ''' Rows are appended after whatever adR.jyR already holds. The result is False for the excluded
    ''' Jaboyn/vCode combinations, for any validation error, or for an exception. errorCodes is an
    ''' output only, because it is reset on entry.
    ''' </summary>
    Public Function trustTreatmentRead(ByRef adR As calculateDateRecord, ByRef itR As ittRecord, Optional ByVal checkTrue As Boolean = False, Optional ByRef errorCodes As String = "", Optional ByVal reGaesan As Boolean = False, Optional dbGubun As String = "") As Boolean
        Dim myTable As DataTable
        Dim tSql As String
        Dim myIdx As Integer
        Dim jyR As jyRecord = New jyRecord

        ' Cleared first so that the final errorCodes check reflects only this call. The early exit
        ' below therefore also returns an empty errorCodes.
        errorCodes = ""

        ' For Jaboyn "3", the codes Z002, Z007, Z008 and Z009 return False before any query is
        ' run. adR is left untouched in that case.
        If Trim(itR.Jaboyn) = "3" AndAlso (UCase(itR.vCode) = "Z002" Or UCase(itR.vCode) = "Z007" Or UCase(itR.vCode) = "Z008" Or UCase(itR.vCode) = "Z009") Then
            trustTreatmentRead = False
            Exit Function
        End If

        Try
            ' Single characters of ys_etc3 are exposed as named columns by position: 1 to 6 and 11
            ' to 15. Positions 7 to 10 get no alias here. Position 10 is read directly further
            ' down.
            tSql = " SELECT *, LEFT(ys_etc3, 1) AS notltcdrg, MID(ys_etc3, 2, 1) AS bigup, MID(ys_etc3, 3, 1) AS bohoon, MID(ys_etc3, 4, 1) AS notwdrg, MID(ys_etc3, 5, 1) AS formula, "
            tSql &= " MID(ys_etc3, 6, 1) AS u100, MID(ys_etc3, 11, 1) AS drg, MID(ys_etc3, 12, 1) AS gongsang, MID(ys_etc3, 13, 1) AS npnot, MID(ys_etc3, 14, 1) AS hemonot, "
            tSql &= " MID(ys_etc3, 15, 1) AS overnot "
            tSql &= " FROM trustlist, trusttreatment, ys, jk "
            tSql &= " WHERE tl_auto = tt_tlauto "
            tSql &= " AND tl_ymd = tt_ymd "
            tSql &= " AND tt_yscode = ys_code "
            tSql &= " AND ys_code = jk_code "
            ' The correlated subquery picks the newest jk_ymd that is not after tt_ymd. Each
            ' treatment therefore joins to the jk version in force on its own date, and a code
            ' with no such version drops out of the result.
            tSql &= " AND jk_ymd = ( SELECT jk_ymd FROM jk WHERE jk_code = tt_yscode AND jk_ymd <= tt_ymd ORDER BY jk_ymd DESC LIMIT 1 ) "
            ' Every key value is concatenated with "" so that a Nothing becomes an empty string,
            ' and it is escaped before being embedded in the literal.
            tSql &= " AND tl_saup = '" & MySqlHelper.EscapeString(adR.jrR.Saup & "") & "' "
            tSql &= " AND tl_chart = '" & MySqlHelper.EscapeString(adR.jrR.Chart & "") & "' "
            tSql &= " AND tl_yuhyung = '" & MySqlHelper.EscapeString(adR.jrR.Yuhyung & "") & "' "
            tSql &= " AND tl_jinchal = '" & MySqlHelper.EscapeString(adR.jrR.Jinchal & "") & "' "
            tSql &= " AND tl_ymd = '" & MySqlHelper.EscapeString(adR.jrR.Ymd & "") & "' "

            ' tl_dpindex decides which set of trust rows belongs to this visit. Jaboyn "3" selects
            ' index 3 for Z000, index 4 for Z001, and otherwise 1, or 1 and 2 for a Kwamok range.
            ' Every other Jaboyn selects indexes below '1'.
            If Trim(itR.Jaboyn) = "3" Then
                Select Case UCase(itR.vCode)
                    Case Is = "Z000"
                        tSql &= " AND tl_dpindex = '3' "
                    Case Is = "Z001"
                        tSql &= " AND tl_dpindex = '4' "
                    Case Else
                        ' Kwamok is compared as a string. For example, "52" lies between "49" and
                        ' "61" and gets IN ('1','2'), while "62" gets '1' only.
                        If Trim(itR.Kwamok) >= "49" And Trim(itR.Kwamok) <= "61" Then
                            tSql &= " AND tl_dpindex IN ( '1', '2' ) "
                        Else
                            tSql &= " AND tl_dpindex = '1' "
                        End If

                End Select
            Else
                tSql &= " AND tl_dpindex < '1' "
            End If


            ' In checking mode, rows whose tt_gu is 1, 2, 5, 6, 8 or 9 are left out. The same flag
            ' turns on the per-row validation below.
            If checkTrue Then
                tSql &= " AND NOT( tt_gu IN ( '1', '2', '5', '6', '8', '9' ) ) "
            End If

            tSql &= " AND tl_dc <> '1' "
            tSql &= " AND tt_dc <> '1' "
            ' Ordering by tt_dup fixes the order in which rows are appended to adR.jyR.
            tSql &= " ORDER BY tt_dup ASC "

            myTable = My_SELECT(myCon, tSql, WSREC.DBDir)
            If myTable.Rows.Count = 0 Then
                myTable.Dispose()
                myTable = Nothing
            Else
                ' Appending starts after the current upper bound of adR.jyR. The array must
                ' already be allocated, because UBound on Nothing throws; the Catch below would
                ' then turn that into a False result.
                myIdx = UBound(adR.jyR)
                For Each ROW As DataRow In myTable.Rows
                    ' One jyR instance is re-initialized for every row, so no field from the
                    ' previous row carries over unless it is set again.
                    jyR.Initialize()
                    jyR.isTrust = True
                    jyR.Auto = ROW("tt_auto")
                    jyR.jrAuto = adR.jrR.Auto
                    jyR.Saup = Trim(adR.jrR.Saup)
                    jyR.Weibgu = Trim(adR.jrR.Weibgu)
                    jyR.Chart = Trim(adR.jrR.Chart)
                    jyR.Yuhyung = Trim(adR.jrR.Yuhyung)
                    jyR.Jinchal = Trim(adR.jrR.Jinchal)
                    jyR.Ymd = Trim(adR.jrR.Ymd)
                    jyR.Dd = adR.jrR.Dd
                    jyR.Kwamok = Trim(adR.jrR.Kwamok)
                    jyR.Dup = ROW("tt_dup")
                    jyR.ysCode = Trim(ROW("tt_yscode") & "")
                    jyR.yCode = Trim(ROW("jk_ycode") & "")
                    jyR.Yakgu = Trim(ROW("ys_yakgu") & "")
                    jyR.Sanjung = Nothing
                    ' Sanjung is sized to indexes 0 to 9. Only indexes 1 to 9 are filled, and only
                    ' when Yakgu is "1".
                    ReDim Preserve jyR.Sanjung(9)

                    ' Each of the first nine characters of yCode goes into its own slot. A
                    ' 5-character code gets "0","0","0","" in slots 6 to 9. For a 7-character
                    ' code, slots 6 and 7 take characters 6 and 7. Mid then returns "" for
                    ' position 8, so slot 8 becomes 0 and slot 9 stays "".
                    If Trim(jyR.Yakgu) = "1" Then
                        jyR.Sanjung(1) = Microsoft.VisualBasic.Left(jyR.yCode, 1)
                        jyR.Sanjung(2) = Mid(jyR.yCode, 2, 1)
                        jyR.Sanjung(3) = Mid(jyR.yCode, 3, 1)
                        jyR.Sanjung(4) = Mid(jyR.yCode, 4, 1)
                        jyR.Sanjung(5) = Mid(jyR.yCode, 5, 1)

                        If Len(jyR.yCode) = 5 Then
                            jyR.Sanjung(6) = "0"
                            jyR.Sanjung(7) = "0"
                            jyR.Sanjung(8) = "0"
                            jyR.Sanjung(9) = ""
                        Else
                            jyR.Sanjung(6) = Mid(jyR.yCode, 6, 1)
                            If Trim(jyR.Sanjung(6)) = "" Then jyR.Sanjung(6) = 0
                            jyR.Sanjung(7) = Mid(jyR.yCode, 7, 1)
                            If Trim(jyR.Sanjung(7)) = "" Then jyR.Sanjung(7) = 0
                            jyR.Sanjung(8) = Mid(jyR.yCode, 8, 1)
                            If Trim(jyR.Sanjung(8)) = "" Then jyR.Sanjung(8) = 0
                            jyR.Sanjung(9) = Mid(jyR.yCode, 9, 1)
                        End If
                    End If

                    jyR.Wecode = "*"
                    jyR.Gu = Trim(ROW("tt_gu") & "")
                    ' Any tt_gu outside the listed codes is blanked. Codes 8 and 9 also force
                    ' Danga to 0 just below.
                    Select Case UCase(jyR.Gu)
                        Case Is = "1", "2", "3", "5", "6", "7", "8", "9", "A", "B", "D", "E"
                        Case Else
                            jyR.Gu = ""
                    End Select
                    jyR.Danga = ROW("tt_danga")
                    Select Case UCase(jyR.Gu)
                        Case Is = "8", "9"
                            jyR.Danga = 0
                    End Select
                    jyR.Ilto = ROW("tt_ilto")
                    jyR.Chongto = ROW("tt_chongto")
                    ' Yuhyung "07" reads the jb columns and "08" reads the sj columns. Any other
                    ' value falls back to the bo columns for both the class (Jy1/ysGu) and Gasan.
                    Select Case Trim(adR.jrR.Yuhyung)
                        Case Is = "07"
                            jyR.Jy1 = Trim(ROW("jk_jbgu") & "")
                            jyR.ysGu = jyR.Jy1
                            jyR.Gasan = Trim(ROW("jk_jbgasan") & "")
                        Case Is = "08"
                            jyR.Jy1 = Trim(ROW("jk_sjgu") & "")
                            jyR.ysGu = jyR.Jy1
                            jyR.Gasan = Trim(ROW("jk_sjgasan") & "")
                        Case Else
                            jyR.Jy1 = Trim(ROW("jk_bogu") & "")
                            jyR.ysGu = jyR.Jy1
                            jyR.Gasan = Trim(ROW("jk_bogasan") & "")
                    End Select

                    ' ysGu keeps the raw class, while Jy1 is reduced to the listed codes or "0".
                    Select Case UCase(jyR.Jy1)
                        Case Is = "1", "3", "4", "5", "6", "A", "B", "D", "E"
                            jyR.Jy1 = Trim(jyR.Jy1)
                        Case Else
                            jyR.Jy1 = "0"
                    End Select
                    ' After normalization the only Gu below "1" is the blank one. With Setup249 =
                    ' "Y", a blank Gu therefore clears any positive Jy1 to "0".
                    If UCase(WSREC.Setup249) = "Y" And Trim(jyR.Gu) < "1" And Trim(jyR.Jy1) > "0" Then
                        jyR.Jy1 = "0"
                    End If
                    jyR.Sutakgu = Trim(ROW("ys_sutakgu") & "")
                    ' ys_hmcode is split into its first two and last two characters. For example,
                    ' "0912" gives hCode "09" and mCode "12". Both are copied into the o-prefixed
                    ' and Jy fields.
                    jyR.hCode = Left(ROW("ys_hmcode") & "", 2)
                    jyR.mCode = Microsoft.VisualBasic.Right(ROW("ys_hmcode") & "", 2)
                    jyR.jyEtc1 = jyR.hCode
                    jyR.ohCode = jyR.hCode
                    jyR.Jy40 = jyR.mCode
                    jyR.omCode = jyR.mCode
                    ' These four flags are inverted: a "Y" in the jk column yields "N" and
                    ' anything else yields "Y". The xray, ma, ycode and we flags below copy "Y"
                    ' straight through instead.
                    jyR.ghChk = "Y"
                    If Trim(ROW("jk_ghcheck") & "") = "Y" Then
                        jyR.ghChk = "N"
                    End If
                    jyR.smChk = "Y"
                    If Trim(ROW("jk_smcheck") & "") = "Y" Then
                        jyR.smChk = "N"
                    End If
                    jyR.naiChk = "Y"
                    If Trim(ROW("jk_naicheck") & "") = "Y" Then
                        jyR.naiChk = "N"
                    End If
                    jyR.noinChk = "Y"
                    If Trim(ROW("jk_noincheck") & "") = "Y" Then
                        jyR.noinChk = "N"
                    End If
                    jyR.xrayChk = "N"
                    If Trim(ROW("jk_xraycheck") & "") = "Y" Then
                        jyR.xrayChk = "Y"
                    End If
                    jyR.maChk = "N"
                    If Trim(ROW("jk_macheck") & "") = "Y" Then
                        jyR.maChk = "Y"
                    End If
                    jyR.ycodeChk = "N"
                    If Trim(ROW("jk_ycodecheck") & "") = "Y" Then
                        jyR.ycodeChk = "Y"
                    End If
                    jyR.weChk = "N"
                    If Trim(ROW("ys_wechk") & "") = "Y" Then
                        jyR.weChk = "Y"
                    End If
                    jyR.AddPct = 0
                    If IsNumeric(Trim(ROW("jk_addpct") & "")) Then
                        ' The value is converted through Decimal to Integer, so CInt rounds half
                        ' to even. "12.5" becomes 12 and "13.5" becomes 14.
                        jyR.AddPct = CInt(CDec(Trim(ROW("jk_addpct") & "")))
                    End If
                    jyR.MinusPct = 0
                    If IsNumeric(Trim(ROW("jk_minuspct") & "")) Then
                        jyR.MinusPct = Trim(ROW("jk_minuspct") & "")
                    End If
                    jyR.Tejang = 0
                    If IsNumeric(Trim(ROW("jk_tejang") & "")) Then
                        jyR.Tejang = CDbl(CDec(Trim(ROW("jk_tejang") & "")))
                    End If
                    jyR.Htoyak = ROW("tt_htoyak")
                    jyR.Haesu = ROW("tt_haesu")
                    ' The single dose is derived as Ilto / Haesu rounded to 4 places. For example,
                    ' 1 / 3 gives 0.3333. With no positive Haesu or Ilto, Ilto itself is rounded.
                    ' A positive result below 0.0001 is raised to 0.0001 so that it does not read
                    ' as zero.
                    If jyR.Haesu > 0 And jyR.Ilto > 0 Then
                        jyR.Htoyak = RoundD(CDbl(jyR.Ilto / jyR.Haesu), 4)
                    Else
                        jyR.Htoyak = RoundD(jyR.Ilto, 4)
                    End If

                    If jyR.Htoyak > 0 And jyR.Htoyak < 0.0001 Then
                        jyR.Htoyak = 0.0001
                    End If
                    ' Only Yakgu 3 and 4 keep the derived dose. Every other kind is set to 1.
                    If Not (Trim(jyR.Yakgu) = "3" Or Trim(jyR.Yakgu) = "4") Then
                        jyR.Htoyak = 1
                    End If
                    jyR.Yoyangno = Trim(ROW("ys_Yoyangno") & "")
                    jyR.Myung = ROW("jk_kormyung") & ""
                    jyR.Yewe = ROW("ys_yewe") & ""
                    jyR.Amp = Trim(ROW("ys_amp") & "")
                    ' Amp keeps only "1" or "2". Any other value, including blank, becomes 0.
                    If Trim(jyR.Amp) <> "1" And Trim(jyR.Amp) <> "2" Then
                        jyR.Amp = 0
                    End If
                    jyR.Dur = Trim(ROW("jk_dur") & "")
                    jyR.Age = Trim(ROW("jk_age") & "")
                    jyR.AgeDanwi = Trim(ROW("jk_agedanwi") & "")
                    jyR.Sungbun = Trim(ROW("ys_sungbun") & "")
                    jyR.NotLDRG = Trim(ROW("notltcdrg") & "")
                    jyR.Bigup = Trim(ROW("bigup") & "")
                    jyR.Bohoon = Trim(ROW("bohoon") & "")
                    jyR.Jy20 = Trim(ROW("notwdrg") & "")  '급여 Total DRG 불포함 구분(C8,D8)
                    jyR.notWDrg = jyR.Jy20
                    jyR.Jy2 = Trim(ROW("drg") & "")  '산정특례 DRG 산출 구분(C10,D10)
                    jyR.drgPCA = jyR.Jy2
                    jyR.bCode = Trim(ROW("ys_bucode") & "")
                    jyR.NotJumsu = "1"
                    jyR.dpGubun = Trim(ROW("tt_dpgubun") & "")
                    jyR.dpCode = Trim(ROW("tt_dpcode") & "")
                    jyR.SutakKiho = Trim(ROW("tt_dpyoyangkiho") & "")
                    ' The outsourcing number falls back to the ys number when the treatment row
                    ' carries none.
                    If Trim(jyR.SutakKiho) = "" Then jyR.SutakKiho = Trim(ROW("ys_Yoyangno") & "")
                    jyR.Giwang = "0"
                    ' Giwang is "1" only for rows matched through the Jaboyn "3" branch. The other
                    ' branch filters tl_dpindex below '1', so those rows always get "0".
                    If Trim(ROW("tl_dpindex") & "") >= "1" Then jyR.Giwang = "1"

                    jyR.Jy14 = Trim(ROW("jk_extend") & "")
                    jyR.Jy15 = Trim(ROW("jk_daeche") & "")
                    jyR.Jy16 = ROW("ys_maxilto")
                    jyR.maxIlto = myVal(jyR.Jy16)
                    jyR.Bs = "1"
                    jyR.rIlto = jyR.Ilto
                    jyR.bIlto = "1"
                    jyR.rIlto = "1"
                    ' Character 6 of ys_etc3 is the same position the query exposes as u100.
                    ' Character 10 is read the same way further down.
                    jyR.Jy27 = Trim(Mid(ROW("ys_etc3") & "", 6, 1))
                    jyR.Jy28 = Trim(ROW("ys_etc2") & "")
                    jyR.Jy29 = Trim(ROW("jk_ymd") & "")
                    jyR.TewonYak = "0"
                    jyR.Jy34 = Trim(ROW("jk_etc2") & "")
                    ' These single-character flags are reduced to "1" or "0". Anything other than
                    ' "1", including blank, becomes "0".
                    If Trim(jyR.Jy34) <> "1" Then jyR.Jy34 = "0"

                    jyR.Jy36 = Trim(Mid(ROW("ys_etc3") & "", 10, 1))
                    jyR.Jy37 = Trim(ROW("jk_etc3") & "")
                    If Trim(jyR.Jy37) <> "1" Then jyR.Jy37 = "0"
                    jyR.npNot = Trim(ROW("npnot") & "")
                    If Trim(jyR.npNot) <> "1" Then jyR.npNot = "0"
                    jyR.hemoNot = Trim(ROW("hemonot") & "")
                    If Trim(jyR.hemoNot) <> "1" Then jyR.hemoNot = "0"
                    jyR.Gongsang = Trim(ROW("gongsang") & "")
                    If Trim(jyR.Gongsang) <> "1" Then jyR.Gongsang = "0"
                    jyR.overNot = Trim(ROW("overnot") & "")
                    If Trim(jyR.overNot) <> "1" Then jyR.overNot = "0"
                    jyR.Gyobu = 0
                    jyR.Chamgo = ""
                    jyR.Jkymd = Trim(ROW("jk_ymd") & "")
                    jyR.Junyong = ""
                    If Trim(jyR.Yakgu) = "2" Then jyR.Junyong = Trim(ROW("ys_jobang") & "")
                    jyR.Etc8 = Trim(ROW("tl_jinchal") & "")
                    jyR.Etc9 = Trim(ROW("tt_dockind") & "")
                    jyR.Etc10 = Trim(ROW("tt_docmeonheo") & "")
                    jyR.inJinchal = jyR.Etc8
                    ' The visit's Jinchal is used when the trust list row has none.
                    If Trim(jyR.inJinchal) = "" Then jyR.inJinchal = jyR.Jinchal
                    jyR.docKind = jyR.Etc9
                    jyR.docMeonheo = jyR.Etc10
                    jyR.Jy25 = Trim(ROW("ys_bunryu") & "")
                    jyR.satChk = Trim(ROW("jk_etc4") & "")
                    jyR.Neuro = Trim(ROW("jk_etc5") & "")
                    jyR.JunyongMyung = ""
                    jyR.Symd = jyR.Ymd
                    jyR.Eymd = jyR.Ymd
                    jyR.Jy17 = 0

                    keySetting(jyR)

                    ' Validations run in order and the first failure wins. It merges one code into
                    ' errorCodes and jumps past the append, so a failing row never reaches
                    ' adR.jyR. Gasan must be "1" or "2", and Yakgu must be a number from "1" to
                    ' "8" other than "7".
                    If checkTrue Then
                        If Trim(jyR.yCode) = "" Then
                            errorCodes = errorCodeMerge(errorCodes, "19", "", jyR.ysCode, jyR.yCode, jyR.Myung)
                            GoTo nexRoW
                        End If
                        If Trim(jyR.Gasan) = "" Or Not IsNumeric(jyR.Gasan) Or Trim(jyR.Gasan) < "1" Or Trim(jyR.Gasan) > "2" Then
                            errorCodes = errorCodeMerge(errorCodes, "37", "", jyR.ysCode, jyR.yCode, jyR.Myung)
                            GoTo nexRoW
                        End If
                        If Trim(jyR.Yakgu) = "" Or Not IsNumeric(jyR.Yakgu) Or Trim(jyR.Yakgu) < "1" Or Trim(jyR.Yakgu) > "8" Then
                            errorCodes = errorCodeMerge(errorCodes, "38", "", jyR.ysCode, jyR.yCode, jyR.Myung)
                            GoTo nexRoW
                        End If
                        If Trim(jyR.Yakgu) = "7" Then
                            errorCodes = errorCodeMerge(errorCodes, "47", "", jyR.ysCode, jyR.yCode, jyR.Myung)
                            GoTo nexRoW
                        End If
                        ' An hmcode split that yields a blank or "00" half is rejected.
                        If Trim(jyR.hCode) = "" Or Trim(jyR.hCode) = "00" Or Trim(jyR.mCode) = "" Or Trim(jyR.mCode) = "00" Then
                            errorCodes = errorCodeMerge(errorCodes, "18", "", jyR.ysCode, jyR.yCode, jyR.Myung)
                            GoTo nexRoW
                        End If
                        If jyR.Ilto = 0 Then
                            errorCodes = errorCodeMerge(errorCodes, "16", "", jyR.ysCode, jyR.yCode, jyR.Myung)
                            GoTo nexRoW
                        End If
                        If jyR.Chongto < 1 Then
                            errorCodes = errorCodeMerge(errorCodes, "17", "", jyR.ysCode, jyR.yCode, jyR.Myung)
                            GoTo nexRoW
                        End If
                        ' This pair is rejected only when all three conditions hold: Sutakgu "01",
                        ' hCode "09" and a blank Yoyangno.
                        If Trim(jyR.Sutakgu) = "01" And Trim(jyR.hCode) = "09" And Trim(jyR.Yoyangno) = "" Then
                            errorCodes = errorCodeMerge(errorCodes, "20", "", jyR.ysCode, jyR.yCode, jyR.Myung)
                            GoTo nexRoW
                        End If
                        If jyR.Danga < 1 And Trim(jyR.Gasan) = "2" Then
                            errorCodes = errorCodeMerge(errorCodes, "21", "", jyR.ysCode, jyR.yCode, jyR.Myung)
                            GoTo nexRoW
                        End If
                        If Trim(jyR.Yakgu) = "2" And Trim(jyR.Junyong) = "" Then
                            errorCodes = errorCodeMerge(errorCodes, "44", "", jyR.ysCode, jyR.yCode, jyR.Myung)
                            GoTo nexRoW
                        End If
                        ' The memo lookup runs only in checking mode and only after every check
                        ' has passed. It is keyed on the trust list row, chart, date, code and
                        ' tt_seq.
                        jyR.cgR = trustMemoReadFromCode(ROW("tl_auto"), jyR.Chart, jyR.Ymd, jyR.ysCode, ROW("tt_seq"))

                    End If

                    ' These fields are forced to fixed values for every appended row. The DRG
                    ' exclusion flags read from ys_etc3 earlier are overridden with "1".
                    jyR.Jy18 = 0
                    jyR.Jy19 = 0
                    jyR.NotLDRG = "1"
                    jyR.Jy20 = "1"
                    jyR.notWDrg = "1"
                    ' The array grows by one slot for each accepted row, and the row is placed at
                    ' the new upper bound.
                    myIdx += 1
                    ReDim Preserve adR.jyR(myIdx)
                    adR.jyR(myIdx) = jyR
nexRoW:
                Next

                myTable.Dispose()
                myTable = Nothing
            End If

            ' Error codes make the result False even though the valid rows were already appended
            ' to adR.jyR.
            If Trim(errorCodes) <> "" Then
                trustTreatmentRead = False
                Exit Function
            End If

            trustTreatmentRead = True
        Catch ex As Exception
            ' The exception message is logged and the result is False. Any error codes merged
            ' before the exception remain in errorCodes.
            ErrLog2(ex.Message, True)
            trustTreatmentRead = False
        End Try

    End Function

End Class
