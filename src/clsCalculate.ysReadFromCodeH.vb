' Looks up one fee code as of a given date by joining its master row in hys with its dated price
' rows in hjk, then copies the newest applicable row into a wysRecord. The caller's Yuhyung picks
' which insurance-specific class and price columns are used, and the optional Gu and reRead
' arguments let a later call override the unit price. Every exit goes through Preend, so the
' caller always gets a record back. ReadResult is cleared on success, set to "J" for a stopped
' code and to "E" on failure, and otherwise keeps whatever Initialize leaves. Because ysCode is
' ByRef, the normalized code is written back to the caller.
Option Strict Off
Option Explicit On
Imports pelnodexModCommon.modCommon 'WSREC 쓰려고
Imports pelnodexModels 'Bar 소분류

Partial Public Class clsCalculate
    Inherits ixdeRelStructure.clsCalculateStructure

    '/// <summary>   수가코드 한건을 읽어오기                                       </summary>
    '/// <remarks>   </remarks>
    '/// <history>
    '/// 이력-001    2006.12.31     코드일지 입력자료를 읽어오려면 코드명칭 등이 필요함
    '/// 이력-002    2010.11.16     mysql 변환
    '/// </history> 
    '/// <param name="ysCode">수가코드</param>  
    '/// <param name="Ymd">입력일자</param>
    '/// <param name="Yuhyung">사용하려는 우형-1/2/3/4/5/6/7/8/9/A</param>
    '/// <value></value>
    '/// <returns></returns>
    Function ysReadFromCodeH(ByRef ysCode As String,
                         ByVal Ymd As String,
                         ByVal Yuhyung As String,
              Optional ByRef Gu As String = "",
              Optional ByRef reRead As Boolean = False) As wysRecord
beginning:
        ' Result is initialized before any check, so the empty-code and no-row exits return a
        ' record with default fields rather than Nothing.
        Dim Result As New wysRecord
        With Result
            .Initialize() '필드값 초기화
            If ysCode = "" Then GoTo Preend
            ' ysCode is ByRef, so the form returned by NumFormat also replaces the caller's
            ' variable.
            ysCode = NumFormat(ysCode) '앞에 0 또는 .을 붙여준다.
            '수가코드 읽기
            Dim dt As DataTable
            Dim sql As String
            Try
                ' Dates are yyyymmdd strings, so the <= and > tests compare them as text in
                ' calendar order. The stop-date filter keeps codes with no stop date ('' or
                ' '00000000') or one after Ymd. Sorting jk_ymd DESC puts the latest price row
                ' already in effect first, and Rows(0) is used throughout. Example: price rows
                ' dated 20230101 and 20240101 with Ymd 20230615 leave only 20230101.
                sql = " SELECT * FROM hys, hjk "
                sql = sql & " WHERE ys_code = jk_code "
                sql = sql & " AND ys_code = '" & MySql.Data.MySqlClient.MySqlHelper.EscapeString(ysCode & "") & "' "
                sql = sql & " AND jk_ymd <= '" & MySql.Data.MySqlClient.MySqlHelper.EscapeString(Ymd & "") & "' "
                sql = sql & " AND ( ys_jungji = '' Or ys_jungji = '00000000' Or ys_jungji > '" & MySql.Data.MySqlClient.MySqlHelper.EscapeString(Ymd & "") & "' ) "
                sql = sql & " ORDER BY jk_ymd DESC "
                dt = My_SELECT(myCon, sql, WSREC.DBDir)
                ' An unknown code, or one with no price row dated on or before Ymd, returns the
                ' initialized record.
                If dt.Rows.Count = 0 Then
                    dt.Dispose() : dt = Nothing
                    GoTo Preend
                End If
                ' A stop date earlier than Ymd is reported as "J", with no fields copied beyond
                ' the initialized defaults.
                If Not Trim(dt.Rows(0)("ys_jungji") & "") = "" And
                    Trim(dt.Rows(0)("ys_jungji") & "") < Ymd And
                    Not Trim(dt.Rows(0)("ys_jungji") & "") = "00000000" Then
                    dt.Dispose() : dt = Nothing
                    .ReadResult = "J"
                    GoTo Preend
                End If
                ' ReadResult is cleared here so that a successful read can be told apart from the
                ' "J" and "E" outcomes.
                .ReadResult = ""
                .Code = Trim(dt.Rows(0)("ys_code") & "")
                ' ys_hmcode packs two codes: characters 1-2 go to hCode and characters 3-4 to
                ' mCode. A shorter value yields a shorter or empty part.
                .hCode = Microsoft.VisualBasic.Left(Trim(dt.Rows(0)("ys_hmcode") & ""), 2)
                .mCode = Microsoft.VisualBasic.Mid(Trim(dt.Rows(0)("ys_hmcode") & ""), 3, 2)
                .Yakgu = Trim(dt.Rows(0)("ys_yakgu") & "")
                .Sutakgu = Trim(dt.Rows(0)("ys_sutakgu") & "")
                .Yoyangno = Trim(dt.Rows(0)("ys_yoyangno") & "")
                .Bunryu = Trim(dt.Rows(0)("ys_bunryu") & "")
                .Danwi = Trim(dt.Rows(0)("ys_danwi") & "")
                .Dcode = Trim(dt.Rows(0)("ys_dcode") & "")
                ' Haesu, Ilto and Chongto default to 1 when the column is blank or non-numeric.
                ' CInt rounds fractional text to the nearest even integer, so "2.5" gives 2. A
                ' numeric value too large for Integer throws and ends in the Catch with "E".
                .Haesu = 1
                If IsNumeric(Trim(dt.Rows(0)("ys_haesu") & "")) Then
                    .Haesu = CInt(Trim(dt.Rows(0)("ys_haesu") & ""))
                End If
                .Ilto = 1
                If IsNumeric(Trim(dt.Rows(0)("ys_ilto") & "")) Then
                    .Ilto = CDec(Trim(dt.Rows(0)("ys_ilto") & ""))
                End If
                .Chongto = 1
                If IsNumeric(Trim(dt.Rows(0)("ys_day") & "")) Then
                    .Chongto = CInt(Trim(dt.Rows(0)("ys_day") & ""))
                End If
                .buCode = Trim(dt.Rows(0)("ys_bucode") & "")
                .bubCode = Trim(dt.Rows(0)("ys_bubcode") & "")
                .skCode = Trim(dt.Rows(0)("ys_skcode") & "")
                .Jungji = Trim(dt.Rows(0)("ys_jungji") & "")
                .Yewe = Trim(dt.Rows(0)("ys_yewe") & "")
                .gmCode = Trim(dt.Rows(0)("ys_gmcode") & "")
                .Amp = Trim(dt.Rows(0)("ys_amp") & "")
                ' Amp keeps only "1" or "2"; anything else, including blank, becomes 0.
                If Not Trim(.Amp) = "1" And Not Trim(.Amp) = "2" Then
                    .Amp = 0
                End If
                .dayChk = 0
                If IsNumeric(Trim(dt.Rows(0)("ys_daycheck") & "")) Then
                    .dayChk = CInt(Trim(dt.Rows(0)("ys_daycheck") & ""))
                End If
                ' dayCheck keeps the raw column text, while dayChk holds its numeric value or 0.
                .dayCheck = Trim(dt.Rows(0)("ys_daycheck") & "")
                .haesuChk = 0
                If IsNumeric(Trim(dt.Rows(0)("ys_haesucheck") & "")) Then
                    .haesuChk = CInt(Trim(dt.Rows(0)("ys_haesucheck") & ""))
                End If
                .Yongbup = Trim(dt.Rows(0)("ys_yongbup") & "")
                .Jobang = Trim(dt.Rows(0)("ys_jobang") & "")
                .Sungbun = Trim(dt.Rows(0)("ys_sungbun") & "")
                .Chamgo = Trim(dt.Rows(0)("ys_chamgo") & "")
                .Ymd = Trim(dt.Rows(0)("jk_ymd") & "")
                .yCode = Trim(dt.Rows(0)("jk_ycode") & "")
                .korMyung = Trim(dt.Rows(0)("jk_kormyung") & "")
                .engMyung = Trim(dt.Rows(0)("jk_engmyung") & "")
                ' Yuhyung "07" reads the jb class columns, "08" the sj columns, and any other
                ' value, including blank, the bo columns.
                Select Case Trim(Yuhyung)
                    Case "07" '국민건강
                        .Gu = Trim(dt.Rows(0)("jk_jbgu") & "")
                        .Gasan = Trim(dt.Rows(0)("jk_jbgasan") & "")
                    Case "08" '산재
                        .Gu = Trim(dt.Rows(0)("jk_sjgu") & "")
                        .Gasan = Trim(dt.Rows(0)("jk_sjgasan") & "")
                    Case Else
                        .Gu = Trim(dt.Rows(0)("jk_bogu") & "")
                        .Gasan = Trim(dt.Rows(0)("jk_bogasan") & "")
                End Select
                ' The class is kept only when it is allowed for this Yuhyung and date; anything
                ' else becomes "0". "A" and "B" need Yuhyung "04" from 20140401 or "05" from
                ' 20140701, so Yuhyung "05" with Ymd 20140601 and class "A" gives "0". UCase makes
                ' the match case-insensitive, but the stored value keeps its original case.
                Select Case UCase(.Gu)
                    Case "1", "3", "4", "5", "6", "9" '사용가능
                        .Gu = Trim(.Gu)
                    Case "A", "B" '2014.4.1 (요양) 적용 현재 치과만
                        If (Trim(Yuhyung) = "04" And Trim(Ymd) >= "20140401") _
                            Or (Trim(Yuhyung) = "05" And Trim(Ymd) >= "20140701") Then
                            .Gu = Trim(.Gu)
                        Else
                            .Gu = "0"
                        End If
                    Case "D", "E" '2018.4.1 한방
                        If (Trim(Yuhyung) = "04" Or Trim(Yuhyung) = "05") _
                                            And Trim(Ymd) >= "20180401" Then
                            .Gu = Trim(.Gu)
                        Else
                            .Gu = "0"
                        End If
                    Case Else
                        .Gu = "0"
                End Select
                .Tejang = 0
                If IsNumeric(Trim(dt.Rows(0)("jk_tejang") & "")) Then
                    .Tejang = CDec(Trim(dt.Rows(0)("jk_tejang") & ""))
                End If
                ' These four flags are inverted: each defaults to "Y" and becomes "N" when its
                ' column holds "Y". Only jk_noincheck is compared case-insensitively.
                .ghChk = "Y"
                If Trim(dt.Rows(0)("jk_ghcheck") & "") = "Y" Then
                    .ghChk = "N"
                End If
                .smChk = "Y"
                If Trim(dt.Rows(0)("jk_smcheck") & "") = "Y" Then
                    .smChk = "N"
                End If
                .noinChk = "Y"
                If UCase(Trim(dt.Rows(0)("jk_noincheck") & "")) = "Y" Then
                    .noinChk = "N"
                End If
                .naiChk = "Y"
                If Trim(dt.Rows(0)("jk_naicheck") & "") = "Y" Then
                    .naiChk = "N"
                End If
                ' These three flags follow the column directly and are "Y" only when the column is
                ' exactly "Y".
                .xrayChk = "N"
                If Trim(dt.Rows(0)("jk_xraycheck") & "") = "Y" Then
                    .xrayChk = "Y"
                End If
                .maChk = "N"
                If Trim(dt.Rows(0)("jk_macheck") & "") = "Y" Then
                    .maChk = "Y"
                End If
                .ycodeChk = "N"
                If Trim(dt.Rows(0)("jk_ycodecheck") & "") = "Y" Then
                    .ycodeChk = "Y"
                End If
                ' The base unit price follows Yuhyung: "06" uses jk_ildanga, "07" uses jk_jbdanga
                ' and any other value uses jk_bodanga. Non-numeric text leaves the price at 0.
                Select Case Trim(Yuhyung)
                    Case "06" '조산사
                        .Danga = 0
                        If IsNumeric(Trim(dt.Rows(0)("jk_ildanga") & "")) Then
                            .Danga = CDec(Trim(dt.Rows(0)("jk_ildanga") & ""))
                        End If
                    Case "07" '국민건강
                        .Danga = 0
                        If IsNumeric(Trim(dt.Rows(0)("jk_jbdanga") & "")) Then
                            .Danga = CDec(Trim(dt.Rows(0)("jk_jbdanga") & ""))
                        End If
                    Case Else
                        .Danga = 0
                        If IsNumeric(Trim(dt.Rows(0)("jk_bodanga") & "")) Then
                            .Danga = CDec(Trim(dt.Rows(0)("jk_bodanga") & ""))
                        End If
                End Select
                .kDanga = 0
                If IsNumeric(Trim(dt.Rows(0)("jk_bokdanga") & "")) Then
                    .kDanga = CDec(Trim(dt.Rows(0)("jk_bokdanga") & ""))
                End If
                ' From 20110228 on, a jk_etc1 of "1" clears kDanga whatever jk_bokdanga holds.
                If Trim(Ymd) >= "20110228" And Trim(dt.Rows(0)("jk_etc1") & "") = "1" Then
                    .kDanga = 0
                End If
                ' Inside the With block, an unqualified Gu is the caller's argument, while .Gu is
                ' the class resolved above. On a reRead, a caller Gu of "2" switches the price to
                ' jk_ildanga, "8" or "9" zero it, and any other value keeps the Yuhyung-based
                ' price.
                If reRead Then
                    Select Case Trim(Gu)
                        Case "2"
                            .Danga = 0
                            If IsNumeric(Trim(dt.Rows(0)("jk_ildanga") & "")) Then
                                .Danga = CDec(Trim(dt.Rows(0)("jk_ildanga") & ""))
                            End If
                        Case "8", "9"
                            .Danga = 0
                    End Select
                Else
                    ' On a first read, a resolved class of "3" or a caller Gu of "2" switches the
                    ' price to jk_ildanga.
                    If Trim(.Gu) = "3" Or Trim(Gu) = "2" Then
                        .Danga = 0
                        If IsNumeric(Trim(dt.Rows(0)("jk_ildanga") & "")) Then
                            .Danga = CDec(Trim(dt.Rows(0)("jk_ildanga") & ""))
                        End If
                    End If
                End If
                .extendCode = Trim(dt.Rows(0)("jk_extend") & "")
                .minWg = 0
                If IsNumeric(Trim(dt.Rows(0)("ys_minwg") & "")) Then
                    .minWg = CDec(Trim(dt.Rows(0)("ys_minwg") & ""))
                End If
                .maxWg = 0
                If IsNumeric(Trim(dt.Rows(0)("ys_maxwg") & "")) Then
                    .maxWg = CDec(Trim(dt.Rows(0)("ys_maxwg") & ""))
                End If
                .addWg = 0
                If IsNumeric(Trim(dt.Rows(0)("ys_addwg") & "")) Then
                    .addWg = CDec(Trim(dt.Rows(0)("ys_addwg") & ""))
                End If
                .minIlto = 0
                If IsNumeric(Trim(dt.Rows(0)("ys_minilto") & "")) Then
                    .minIlto = CDec(Trim(dt.Rows(0)("ys_minilto") & ""))
                End If
                .addIlto = 0
                If IsNumeric(Trim(dt.Rows(0)("ys_addilto") & "")) Then
                    .addIlto = CDec(Trim(dt.Rows(0)("ys_addilto") & ""))
                End If
                ' weChk is "Y" only when ys_wechk is exactly "1".
                .weChk = "N"
                If Trim(dt.Rows(0)("ys_wechk") & "") = "1" Then
                    .weChk = "Y"
                End If
                ' addPct and minusPct go through CInt, so fractional percentages are rounded to
                ' whole numbers.
                .addPct = 0
                If IsNumeric(Trim(dt.Rows(0)("jk_addpct") & "")) Then
                    .addPct = CInt(Trim(dt.Rows(0)("jk_addpct") & ""))
                End If
                .minusPct = 0
                If IsNumeric(Trim(dt.Rows(0)("jk_minuspct") & "")) Then
                    .minusPct = CInt(Trim(dt.Rows(0)("jk_minuspct") & ""))
                End If
                .Dur = Trim(dt.Rows(0)("jk_dur") & "")
                .Age = Trim(dt.Rows(0)("jk_age") & "")
                .ageDanwi = Trim(dt.Rows(0)("jk_agedanwi") & "")
                .spCode = Trim(dt.Rows(0)("ys_spcode") & "")
                .spMyung = Trim(dt.Rows(0)("ys_etc8") & "") '2013.7.10일자로 추가
                .notLDRG = Trim(dt.Rows(0)("ys_notldrg") & "") '2023.1.19 추가
                .Bigup = Trim(dt.Rows(0)("ys_bigup") & "")
                .Bohoon = Trim(dt.Rows(0)("ys_bohoon") & "")
                .Jinchal = Trim(dt.Rows(0)("ys_jinchal") & "")
                .notJumsu = Trim(dt.Rows(0)("ys_notjumsu") & "")
                ' A blank or non-numeric value falls back to 0 for these limits.
                .maxIlto = myVal(dt.Rows(0)("ys_maxilto") & "")
                .childIlto1 = myVal(dt.Rows(0)("ys_childilto1") & "")
                .childIlto2 = myVal(dt.Rows(0)("ys_childilto2") & "")
                .childIlto3 = myVal(dt.Rows(0)("ys_childilto3") & "")
                .childIlto4 = myVal(dt.Rows(0)("ys_childilto4") & "")
                .subChk = Trim(dt.Rows(0)("ys_subchk") & "")
                .Basis = Trim(dt.Rows(0)("ys_basis") & "")
                .Wys7 = Trim(dt.Rows(0)("ys_etc2") & "") '용법코드와 복용코드
                .Wys3 = Trim(dt.Rows(0)("ys_etc3") & "") '사용불가처방
                .Wys4 = Trim(dt.Rows(0)("ys_etc4") & "") '수탁관리여부
                .Wys5 = Trim(dt.Rows(0)("ys_etc5") & "") '희귀질환여부
                .Junyong = ""
                ' Junyong copies Jobang only when Yakgu is "2" and stays empty otherwise.
                If Trim(.Yakgu) = "2" Then
                    .Junyong = .Jobang
                End If
                .Etc9 = Trim(dt.Rows(0)("ys_etc9") & "") '사용자를 위한 메모
                .notPayAdd = Trim(dt.Rows(0)("ys_etc16") & "") '가산 적용안함 코드
                ' notPayAdd is reduced to "1" or "0", so a blank or any other value reads as "0".
                If Not Trim(.notPayAdd) = "1" Then .notPayAdd = "0"
                ' ys_etc3 is read by character position: 4 for Wys10, 6 for Gongsang and 8 for
                ' onlyMedicalJumsu. Mid returns "" when the text is shorter; Gongsang and
                ' onlyMedicalJumsu then turn that into "0", while Wys10 stays blank.
                .Wys10 = Trim(Mid(dt.Rows(0)("ys_etc3") & "", 4, 1)) '공단 강박등 사용불가처방
                .Gongsang = Trim(Mid(dt.Rows(0)("ys_etc3") & "", 6, 1)) '공상여부
                If Not Trim(.Gongsang) = "1" Then
                    .Gongsang = "0"
                End If
                .onlyMedicalJumsu = Trim(Mid(dt.Rows(0)("ys_etc3") & "", 8, 1)) '의료원전산에서 입력가능한 수가(의무기록사, 원무과 입력불가)
                If Not Trim(.onlyMedicalJumsu) = "1" Then
                    .onlyMedicalJumsu = "0"
                End If

                .Wys27 = Trim(dt.Rows(0)("ys_etc27") & "")   '용법 1회량
                .Etc11 = Trim(dt.Rows(0)("ys_etc11") & "")   '산정특례 코드
                ' dt is released here on the success path; the early exits above release it before
                ' jumping to Preend.
                dt.Dispose() : dt = Nothing
            Catch ex As Exception
                ' A failed read is logged and marked "E", so callers do not take the partly filled
                ' record as read.
                ErrLog2(ex.Message, True)
                .ReadResult = "E"
            End Try
        End With
Preend:
        ' Every path, including the Catch, reaches this assignment, so the function returns Result
        ' even after an error.
        ysReadFromCodeH = Result
    End Function

End Class
