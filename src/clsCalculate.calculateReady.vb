' Prepares every detail row in adR.jyR for later totalling and works on adR in place. For each row
' it keeps the original hCode and mCode and fills in flags and dpGubun. It sets Jy26, which
' decides whether sugaCalculateCheck runs, and gets Danga from dangaCalculate. When Sw1 is "Y" and
' Yuhyung is "04" it picks a drgGubun group. It then works out Kumak as Danga × Ilto × Chongto ×
' drgPer and places that amount into Kumak1–Kumak4, which can move the row to hCode 17 or 18.
' Every row ends in keySetting. A row can also add rows to the end of adR.jyR, one for Tejang and
' one for days over 14; these added rows get their own hmCodeReset and keySetting.
Option Strict Off
Option Explicit On

Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon
Imports pelnodexModCommon.clsCalcModule

Partial Public Class clsCalculate

    ''' <summary>
    ''' Returns True on every path that reaches the end. itR supplies Chojae and Ibymd, and
    ''' coronaIndex "1" switches on the corona check for rows whose Weibgu is "2". The order of
    ''' steps inside the loop matters: codes are saved before they are rewritten, Gasan and
    ''' SutakKiho are set before dangaCalculate reads them, and Kumak is placed only after Danga is
    ''' final.
    ''' </summary>
    Public Function calculateReady(ByRef adR As calculateDateRecord, ByRef wjR As wjtRecord, ByRef itR As ittRecord, Optional ByRef ibwonInserted As Boolean = False, Optional coronaIndex As String = "0") As Boolean

        Dim i As Integer

        Dim tKey_A As String

        Dim eu As String, ev As String

        Dim ckHcode As String

        Dim dz As String

        ' Holds the new upper bound when a row is added. It is read again from UBound each time,
        ' so each addition goes after whatever is last at that moment.
        Dim sCount As Integer

        sCount = 0
        ' Starts at 1, so element 0 is never processed. The upper bound is evaluated once when the
        ' loop starts, so rows added inside the loop are not visited by it.
        For i = 1 To UBound(adR.jyR)
            With adR.jyR(i)
                ' Rows with a blank ysCode skip all calculation, but they still reach keySetting
                ' and the two add-row checks after the End If.
                If Trim(.ysCode) <> "" Then
                    If UCase(.Gu) = "M" Then
                        ' Gu "M" rows jump past everything up to the label, including the save of
                        ' ohCode/omCode and hmCodeReset. keySetting and the add-row checks still
                        ' run for them.
                        GoTo nextCalculate
                    End If

                    ' Dates compare as yyyymmdd text, so "20221115" passes the "20220801" test.
                    ' This override runs before the save below, so the saved omCode already holds
                    ' "77".
                    If Trim(adR.swR.coronaHomeTherapy) = "Y" And (Trim(adR.jrR.Jr1) = "8" Or Trim(adR.jrR.Jr1) = "9") And Trim(adR.jrR.Ymd) >= "20220801" Then
                        ckHcode = Trim(.hCode)
                        If ckHcode = "01" Then

                            Select Case UCase(.yCode)
                                Case "AH270", "AH271", "AH272", "AH273", "AH274", "AH275", "AH276", "AH277"
                                    .mCode = "77"
                            End Select

                        End If

                    End If

                    ' Saves the codes before later branches rewrite hCode and mCode through
                    ' bigupHMCodeSeek. The npNot check and both added rows read these saved
                    ' values.
                    .ohCode = .hCode
                    .omCode = .mCode

                    ' A second pair of copies is kept in jyEtc1 and Jy40.
                    .jyEtc1 = .hCode
                    .Jy40 = .mCode

                    '단가증분팩-----------------------------------------------------------------------------------------------
                    If Trim(.Yakgu) = "1" Then
                        ' Makes sure indices 1 to 9 exist before they are written. A new array has
                        ' ten elements, 0 through 9.
                        If .Sanjung Is Nothing Then
                            .Sanjung = New String(9) {}
                        ElseIf (UBound(.Sanjung) < 1) Then
                            .Sanjung = New String(9) {}
                        End If

                        ' Splitting runs only when element 1 is blank, so a Sanjung that is
                        ' already filled is kept and later joined back into yCode. Example: yCode
                        ' "A1234" gives A, 1, 2, 3, 4 in elements 1–5 and "0" in 6–8, because Mid
                        ' past the end returns an empty string.
                        If Trim(.Sanjung(1)) = "" Then
                            .Sanjung(1) = Left(.yCode, 1)
                            .Sanjung(2) = Mid(.yCode, 2, 1)
                            .Sanjung(3) = Mid(.yCode, 3, 1)
                            .Sanjung(4) = Mid(.yCode, 4, 1)
                            .Sanjung(5) = Mid(.yCode, 5, 1)
                            If Mid(.yCode, 6, 1) = "" Then
                                .Sanjung(6) = "0"
                            Else
                                .Sanjung(6) = Mid(.yCode, 6, 1)
                            End If

                            If Mid(.yCode, 7, 1) = "" Then
                                .Sanjung(7) = "0"
                            Else
                                .Sanjung(7) = Mid(.yCode, 7, 1)
                            End If
                            If Mid(.yCode, 8, 1) = "" Then
                                .Sanjung(8) = "0"
                            Else
                                .Sanjung(8) = Mid(.yCode, 8, 1)
                            End If
                            ' Element 9 is not padded, so a code of eight characters or fewer
                            ' leaves it empty.
                            .Sanjung(9) = Mid(.yCode, 9, 1)
                        End If
                    End If

                    '제1군감염병관리지역 신설(2025년7월1일부터)------------------------------------------------------------------
                    If Trim(adR.jrR.Ymd) >= "20250701" Then
                        ' npNot is set only from 20250701 on, with Npyn "Y" and the saved pair
                        ' "01"/"81".
                        If UCase(adR.swR.Npyn) = "Y" Then
                            If Trim(.ohCode) = "01" Then
                                If Trim(.omCode) = "81" Then
                                    .npNot = "1"
                                End If
                            End If
                        End If
                    End If
                    '----------------------------------------------------------------------------------------------------

                    .Jy26 = "1"

                    ' Setup128 must form a valid date when formatted with the mask 0000-00-00 (the
                    ' number 20240101 becomes 2024-01-01) and must not be later than Ymd. Only
                    ' hCode "03"/"04" rows with a Wecode qualify, and only when they are not
                    ' TewonYak, have no positive dpGubun, are not autoSuga and are not notActing.
                    If (Trim(adR.jrR.Weibgu) = "1" AndAlso UCase(WSREC.Setup58) = "Y" AndAlso IsDate(Format(myVal(WSREC.Setup128), "0000-00-00")) AndAlso Trim(WSREC.Setup128) <= Trim(adR.jrR.Ymd) AndAlso (Trim(.hCode) = "03" Or Trim(.hCode) = "04") _
                       AndAlso Trim(.TewonYak) <> "1" AndAlso myVal(.dpGubun) < 1 AndAlso Not .autoSuga AndAlso Trim(.notActing) <> "1") And Trim(.Wecode) <> "" Then
                        ' Only Bs "1" with rIlto of at least 1 keeps the row priced. Ilto becomes
                        ' Htoyak × rIlto, so Htoyak 0.5 and rIlto 3 give Ilto 1.5 and Haesu 3.
                        ' Every other case sets Jy26 "0" and Danga 0.
                        dz = Trim(.Bs)
                        Select Case dz
                            Case "1" '특고
                                .Jy26 = "1"
                                If .rIlto >= 1 Then
                                    .Ilto = .Htoyak * .rIlto
                                    .Haesu = .rIlto
                                Else
                                    .Jy26 = "0"
                                    .Danga = 0
                                End If
                            Case Else
                                .Jy26 = "0"
                                .Danga = 0
                        End Select

                    End If

                    '1.기관설정 : 환자유입구분_0페이  1본인부담 2페이  
                    '2.수가코드입력 : 급여비계산대상 및 계산제외 
                    '    4.비급여 및 비급여조정
                    '4401 뇌혈관손상재활
                    If (Trim(adR.jrR.Weibgu) = "1" And UCase(adR.swR.Sw18) = "Y") AndAlso ((Trim(adR.jrR.Ymd) < "20150715" And
                                              Trim(.Jy20) = "1" And Trim(.hCode) > "04") Or (Trim(adR.jrR.Ymd) >= "20150715" And _
                                              Trim(.Jy20) <> "1")) Then

                        ' With Weibgu "1" and Sw18 "Y", Jy20 is worked out again through
                        ' wDRGNotSeek in two cases. The first is a Ymd before 20150715, with Jy20
                        ' "1" and an hCode that sorts after "04". The second is a Ymd from
                        ' 20150715 on, with Jy20 not "1".
                        .Jy20 = wDRGNotSeek(adR.jrR.Ymd, .yCode, .Jy20)
                    End If

                    '49.설정(결대등업소 => 설정변경=>항목등록관리 )============================================================

                    If Trim(.dpGubun) = "" Or Trim(.dpGubun) = "00" Or Not IsNumeric(.dpGubun) Then
                        ' Blank, "00" and non-numeric values all become "0". Later tests compare
                        ' dpGubun as text, so "0" matches none of "01", "04", "05" or "06".
                        .dpGubun = "0"
                    End If

                    '49760비보험(업소) ---------------------------------------------- 01, '04,'05,'06
                    If Trim(.dpGubun) = "01" Or Trim(.dpGubun) = "04" Or Trim(.dpGubun) = "05" Or Trim(.dpGubun) = "06" Then

                        ' For these four values Gasan is forced to "1", which later sends the
                        ' amount to Kumak1. SutakKiho is looked up from dpGubun and dpCode and is
                        ' then read by dangaCalculate and labSiteQualitySeek.
                        .Gasan = "1"
                        .SutakKiho = dpYoyangkihoSeek(.dpGubun, .dpCode)

                    End If

                    '-=-=-=-=-=-=-=-=-변경(1028)---------------------------------------------------------
                    If Trim(adR.jrR.Weibgu) = "1" And _
                       UCase(WSREC.Setup123) = "Y" And IsDate(Format(myVal(WSREC.Setup124), "0000-00-00")) And Trim(WSREC.Setup124) <= Trim(adR.jrR.Ymd) And _
                       ((Trim(.hCode) = "06" Or Trim(.hCode) = "09" Or Trim(.hCode) = "10" Or _
                         Trim(.hCode) = "11" Or Trim(.hCode) = "12")) Then

                        ' dpGubun "04"–"06" leaves Ilto and Danga as they are. For other values,
                        ' bCode "03"/"04"/"05" without gsChk "Y" zeroes both. bCode "04" with
                        ' gsChk "Y" recomputes Ilto through JiwonIltoSeek, but only when Ilto is
                        ' above 1.
                        Select Case Trim(.dpGubun)
                            Case "04", "05", "06"
                                '2021년이후 개호 요양업소이며 실시기관 적용 개호 Y이면 수가만 계산
                            Case Else
                                If (Trim(.bCode) = "03" Or Trim(.bCode) = "04" Or Trim(.bCode) = "05") And UCase(.gsChk) <> "Y" Then
                                    .Ilto = 0
                                    .Danga = 0
                                ElseIf Trim(.bCode) = "04" And UCase(.gsChk) = "Y" Then
                                    '주간보호 될경우
                                    If .Ilto > 1 Then
                                        .Ilto = JiwonIltoSeek(adR.jrR, adR.jrR.Ymd, .ysCode, .Ilto, .Jinchal, False)
                                    End If
                                End If
                        End Select
                    End If

                    If Trim(.hCode) = "09" And Trim(.Sutakgu) = "01" And Trim(adR.jrR.Ymd) < Trim(adR.suJungji) Then
                        ' Raises Ilto by KiYs(70) percent: Ilto 2 with KiYs(70) at 30 gives 2 +
                        ' 0.6 = 2.6. This applies only while Ymd sorts before suJungji.
                        .Ilto = .Ilto + (.Ilto * (adR.kbysR.KiYs(70) / 100))
                    End If

                    If Trim(.hCode) = "09" And Trim(adR.jrR.Ymd) >= "20170701" And Trim(.Dur) = "1" Then
                        '물리치료이고 통합적물리치료가 붙은 경우
                        'dpGubun 01인경우 실시기관 데이터 넣어줄것
                        If Trim(.dpGubun) = "01" Then
                            ' dpGubun "01" rows fill jyEtc3–5 through labSiteQualitySeek, keyed by
                            ' the SutakKiho set above. Other rows copy the three quality checks
                            ' from hinfoR.
                            labSiteQualitySeek(.SutakKiho, adR.jrR.Ymd, .jyEtc3, .jyEtc4, .jyEtc5)
                        Else
                            .jyEtc3 = adR.hinfoR.qualityCheck1
                            .jyEtc4 = adR.hinfoR.qualityCheck2
                            .jyEtc5 = adR.hinfoR.qualityCheck3
                        End If
                    End If

                    ' A blank or "0" Jy1 passes because it sorts below "1" as text. The test also
                    ' excludes Gu "2", "8" and "9", rows with dpGubun of "04" or above that carry
                    ' a dpCode, and rows whose Jy26 was set to "0".
                    If ((Trim(.Jy1) < "1" Or UCase(.Jy1) = "A" Or UCase(.Jy1) = "B" Or UCase(.Jy1) = "D" Or UCase(.Jy1) = "E") And _
                       Trim(.Gu) <> "2" And Trim(.Gu) <> "8" And Trim(.Gu) <> "9" And Not (Trim(.dpGubun) >= "04" And Trim(.dpCode) <> "") And Trim(.Jy26) <> "0") Then

                        '  요양급여비밀소정계산
                        sugaCalculateCheck(adR, adR.jyR(i), itR.Chojae)

                    End If


                    ' zjumDanga lives on adR.kbysR, which all rows share. It is recomputed for
                    ' each row from that row's onlyMedicalJumsu just before dangaCalculate reads
                    ' it, so the value left over from the previous row never carries into this
                    ' one.
                    adR.kbysR.zjumDanga = getJumdangaFromCode(adR.jrR.Ymd, adR.hinfoR.is요양정신병원, .onlyMedicalJumsu, adR.kbysR.KiYs(114), adR.kbysR.jumDanga)
                    ' Danga is replaced by the result. Gasan, dpGubun and SutakKiho are set above
                    ' so that this call sees them.
                    .Danga = dangaCalculate(.Danga, adR.jrR.Ymd, .Yakgu, .NotJumsu, .hCode, .mCode, .Gasan, adR.kbysR.zjumDanga, adR.kbysR.KiYs(251), .dpGubun, .dpCode, .SutakKiho, .jumDanga, adR.swR.Sw1, .tKumak1)

                    '일투제한 처리 부분 20240911---------------------------------------------------------------------------------------
                    If Trim(.Yakgu) = "1" And .maxIlto > If(BaseListR.최대일투.사용 = False, 1, 0) Then
                        If Trim(.dpGubun) <> "01" And Trim(.dpGubun) <> "04" And Trim(.dpGubun) <> "05" And Trim(.dpGubun) <> "06" Then
                            If .Ilto > .maxIlto Then
                                .Ilto = .maxIlto
                            End If
                        End If
                    End If
                    '--------------------------------------------------------------------------------------------------------

                    .drgPer = 1 '초기화 후 적용
                    ' drgAddSuga and drgGubun are assigned only when Sw1 is "Y" and Yuhyung is
                    ' "04". drgAddSuga "1" later spares the row from being zeroed under Sw1.
                    If UCase(adR.swR.Sw1) = "Y" And Trim(adR.jrR.Yuhyung) = "04" Then
                        eu = UCase(.Gu)

                        Select Case eu
                            Case "A"
                                .drgAddSuga = "1"
                                .drgGubun = "SEA"
                            Case "B"
                                .drgAddSuga = "1"
                                .drgGubun = "SEB"
                            Case "D"
                                .drgAddSuga = "1"
                                .drgGubun = "SED"
                            Case "E"
                                .drgAddSuga = "1"
                                .drgGubun = "SEE"
                            Case "2"
                                ' Gu "2" is flagged only when Gongsang is "4" or "7" and Bohoon is
                                ' "1".
                                If (Trim(adR.jrR.Gongsang) = "4" Or Trim(adR.jrR.Gongsang) = "7") And Trim(.Bohoon) = "1" Then
                                    .drgAddSuga = "1"
                                    .drgGubun = "NOP"
                                End If
                            Case "3"
                                ' 국가유공자 8 npp
                                If Not (Trim(adR.jrR.Gongsang) = "4" Or Trim(adR.jrR.Gongsang) = "7") OrElse Trim(.Jy27) = "1" Then
                                    .drgAddSuga = "1"
                                    .drgGubun = "ALL"
                                ElseIf (Trim(adR.jrR.Gongsang) = "4" Or Trim(adR.jrR.Gongsang) = "7") AndAlso Trim(.Jy27) <> "1" Then
                                    .drgAddSuga = "1"
                                    .drgGubun = "100"
                                End If
                            Case Else
                                ' 대표 분류 코드에 따라
                                ev = Trim(.hCode)

                                Select Case ev
                                    Case "01"
                                        ' 주요 관리코드에 따라 처리
                                        ev = Trim(.mCode)

                                        ' Under hCode "01" only the listed mCode values get a
                                        ' group. For "30" and "60", the first five characters of
                                        ' yCode must also be in the listed set.
                                        Select Case ev
                                            Case "30"
                                                Select Case UCase(Left(.yCode, 5))
                                                    Case "AC332", "AC331", "AC430"
                                                        .drgAddSuga = "1"
                                                        .drgGubun = "SAF"
                                                End Select

                                            Case "40"
                                                .drgAddSuga = "1"
                                                .drgGubun = "TRS"
                                            Case "55"
                                                .drgAddSuga = "1"
                                                .drgGubun = "NIG"
                                            Case "56"
                                                .drgAddSuga = "1"
                                                .drgGubun = "NNC"
                                            Case "60"
                                                Select Case UCase(Left(.yCode, 5))
                                                    Case "AH034", "AH010", "AH020", "AH030"
                                                        .drgAddSuga = "1"
                                                        .drgGubun = "INF"
                                                End Select
                                        End Select
                                    Case "02"
                                        ' These checks run in order and later ones overwrite
                                        ' drgGubun. An mCode starting with "9" gives EAT. An mCode
                                        ' starting with "1" with tKumak1 above 0 switches the
                                        ' group to ADM without setting drgAddSuga itself. Jy2 "1"
                                        ' with Ibymd from 20160701 on ends as PCA.
                                        If Left(.mCode, 1) = "9" Then
                                            .drgAddSuga = "1"
                                            .drgGubun = "EAT"
                                        End If
                                        ' A non-blank drgAddCodeName replaces Myung whatever group
                                        ' the row gets.
                                        If Trim(.drgAddCodeName) <> "" Then
                                            .Myung = Trim(.drgAddCodeName)
                                        End If
                                        '21년 3월 1일부터 신분분 중환자 소아 가산 추가.
                                        '13406005 중환자실가산소아(1~7세까지만 사용)
                                        If Left(.mCode, 1) = "1" And .tKumak1 > 0 Then
                                            .drgGubun = "ADM"
                                        End If

                                        If Trim(.Jy2) = "1" And Trim(itR.Ibymd) >= "20160701" Then
                                            .drgAddSuga = "1"
                                            .drgGubun = "PCA"
                                        End If

                                    Case "05"
                                        If Trim(.mCode) = "16" And Trim(itR.Ibymd) >= "20150101" Then
                                            .drgAddSuga = "1"
                                            .drgGubun = "ANE"
                                        End If

                                        If Trim(.Jy2) = "1" And Trim(itR.Ibymd) >= "20160701" Then
                                            .drgAddSuga = "1"
                                            .drgGubun = "PCA"
                                        End If
                                    Case "08", "09"
                                        ' An existing COP on a Yakgu "1", hCode "08" row is kept
                                        ' and flagged when Ibymd is on or after 20150130, and
                                        ' cleared when it is earlier.
                                        If Trim(.Yakgu) = "1" And Trim(.hCode) = "08" And UCase(.drgGubun) = "COP" Then
                                            If Trim(itR.Ibymd) >= "20150130" Then
                                                .drgAddSuga = "1"
                                            Else
                                                .drgGubun = ""
                                            End If
                                        Else
                                            ' The last matching test wins. Example: hCode "09",
                                            ' mCode "16", Ymd 20210501, Jy2 "1" and Ibymd 20210401
                                            ' first become PCA and then ADD.
                                            If Trim(adR.jrR.Ymd) >= "20090701" And Trim(.Jy14) = "1" And Trim(adR.jrR.Kwamok) = "04" Then
                                                .drgAddSuga = "1"
                                                .drgGubun = "SUR"
                                            End If

                                            If Trim(.hCode) = "09" And Trim(adR.jrR.Ymd) >= "20131213" And Trim(.mCode) = "31" Then
                                                .drgAddSuga = "1"
                                                .drgGubun = "SON"
                                            End If

                                            If Trim(.Jy2) = "1" And Trim(itR.Ibymd) >= "20160701" Then
                                                .drgAddSuga = "1"
                                                .drgGubun = "PCA"
                                            End If

                                            '210430 합병 증가산
                                            If Trim(adR.jrR.Ymd) >= "20210430" And Trim(.hCode) = "09" And Trim(.mCode) = "16" Then
                                                .drgAddSuga = "1"
                                                .drgGubun = "ADD"
                                            End If
                                        End If

                                    Case "12" '진단검사-=-=-=-=-=-=-=-=-=-

                                        ' Before 20100701 every hCode "12" row is flagged: MRI
                                        ' when mCode starts with "1", otherwise PET.
                                        If Trim(adR.jrR.Ymd) < "20100701" Then
                                            .drgAddSuga = "1"

                                            If Left(.mCode, 1) = "1" Then
                                                .drgGubun = "MRI"
                                            Else
                                                .drgGubun = "PET"
                                            End If

                                        End If

                                        If Trim(.Jy2) = "1" And Trim(itR.Ibymd) >= "20160701" Then
                                            .drgAddSuga = "1"
                                            .drgGubun = "PCA"
                                        End If

                                    Case Else
                                        If Trim(.Jy2) = "1" And Trim(itR.Ibymd) >= "20160701" Then
                                            .drgAddSuga = "1"
                                            .drgGubun = "PCA"
                                        End If

                                End Select

                                ' Yakgu "1" or "8" rows that no group has flagged look themselves
                                ' up through mediListSeek with list "7". A return of "1" flags the
                                ' row, and drgPer and drgGubun are read again after the call.
                                If Trim(.drgAddSuga) <> "1" And (Trim(.Yakgu) = "1" Or Trim(.Yakgu) = "8") Then
                                    If mediListSeek("7", .yCode, adR.jrR.Ymd, .drgPer, .drgGubun) = "1" Then
                                        .drgAddSuga = "1"
                                    End If
                                    ' For ADD from 20200101 on, drgPer is folded into Ilto and
                                    ' reset to 1 so the factor is applied only once. Ilto 2 with
                                    ' drgPer 1.5 becomes Ilto 3 with drgPer 1, and Kumak is then
                                    ' Danga × 3 × Chongto.
                                    If UCase(.drgGubun) = "ADD" And Trim(adR.jrR.Ymd) >= "20200101" Then
                                        If .drgPer <> 1 Then
                                            .Ilto = .Ilto * .drgPer
                                            .drgPer = 1
                                        End If
                                    End If
                                End If
                        End Select
                    End If

                    ' Htoyak is rounded to four places through RoundD. The Ilto worked out earlier
                    ' in this pass used the unrounded value.
                    .Htoyak = RoundD(.Htoyak, 4, False, "")

                    ' Splits days above 14. Chongto 20 keeps 14 on this row and leaves overChongto
                    ' 6 for a zero-priced row added near the end of the loop.
                    If (UCase(adR.swR.Sw5) = "Y" AndAlso Trim(.dpGubun) = "04" AndAlso Trim(adR.jrR.Ymd) >= "20210201" AndAlso (Trim(.hCode) = "03" Or Trim(.hCode) = "04") AndAlso Trim(.Yakgu) > "2" AndAlso Trim(.overNot) <> "1") And .Chongto > 14 Then
                        .overChongto = .Chongto - 14
                        .Chongto = 14
                    End If

                    ' baseDanga keeps Danga as dangaCalculate and the steps above left it, before
                    ' any zeroing or gasanCalculate.
                    .baseDanga = .Danga
                    ' A trimmed Gu below "1" covers blank and "0". Sw1, Sw5 and Sw18 are checked
                    ' in that order, and the first that applies zeroes every amount and sets Etc15
                    ' "1". Sw1 spares drgAddSuga "1". Sw5 spares NotLDRG "1" and hCode "14". Sw18
                    ' spares notWDrg "1" and hCode "14".
                    If Trim(.Gu) < "1" Then
                        If UCase(adR.swR.Sw1) = "Y" And Trim(.drgAddSuga) <> "1" Then
                            .Danga = 0
                            .Kumak = 0
                            .Kumak1 = 0
                            .Kumak2 = 0
                            .Kumak3 = 0
                            .Kumak4 = 0
                            .Etc15 = "1"

                        ElseIf UCase(adR.swR.Sw5) = "Y" And Trim(.NotLDRG) <> "1" And Trim(.hCode) <> "14" Then
                            .Danga = 0
                            .Kumak = 0
                            .Kumak1 = 0
                            .Kumak2 = 0
                            .Kumak3 = 0
                            .Kumak4 = 0
                            .Etc15 = "1"
                        ElseIf UCase(adR.swR.Sw18) = "Y" And Trim(.notWDrg) <> "1" And Trim(.hCode) <> "14" Then
                            .Danga = 0
                            .Kumak = 0
                            .Kumak1 = 0
                            .Kumak2 = 0
                            .Kumak3 = 0
                            .Kumak4 = 0
                            .Etc15 = "1"
                        Else

                            ' And binds tighter than Or, so Jy1 "5" sets Danga to 0 whatever
                            ' Gongsang is, while "6" does so only with Gongsang "0".
                            If Trim(.Jy1) = "5" Or Trim(.Jy1) = "6" And Trim(adR.jrR.Gongsang) = "0" Then
                                .Danga = 0
                            End If
                            '기관공상무: 1적용 2미적용(가산액포함)
                            If Not STATTRUE Then
                                If Trim(.Gasan) = "2" And (Trim(.Yakgu) = "1" Or Trim(.Yakgu) = "2") Then
                                    .Danga = gasanCalculate(adR.kbysR, .Danga, adR.jrR.Yuhyung, adR.jrR.Gongsang, adR.swR.ug100, 0)
                                End If
                            End If

                            ' Kumak is Danga × Ilto × Chongto × drgPer, passed to RoundD with 0
                            ' digits. Example: 1234.5 × 2 × 3 × 1 = 7407 before RoundD.
                            .Kumak = RoundD(.Danga * .Ilto * .Chongto * .drgPer, 0, True, "")
                            ' For Jy1 "1" or "3" with Yuhyung "05" and Jongbl "9", or with
                            ' Gongsang "4" or "7", the row moves to hCode 18. Its mCode comes from
                            ' bigupHMCodeSeek on the saved codes. mCode "30" then goes to Kumak2
                            ' and tKumak2, any other mCode to Kumak1, and all remaining rows to
                            ' Kumak4.
                            Select Case Trim(.Jy1)
                                Case "1", "3"
                                    If (Trim(adR.jrR.Yuhyung) = "05" And Trim(adR.jrR.Jongbl) = "9") Or _
                                      (Trim(adR.jrR.Gongsang) = "4" Or Trim(adR.jrR.Gongsang) = "7") Then
                                        .mCode = bigupHMCodeSeek(.ohCode, .omCode)
                                        .hCode = CStr(18)
                                        If Trim(.mCode) = "30" Then
                                            .Kumak2 = .Kumak
                                            .tKumak2 = .Kumak
                                        Else
                                            .Kumak1 = .Kumak
                                        End If

                                    Else
                                        .Kumak4 = .Kumak
                                    End If

                                Case "4"
                                    If (Trim(adR.jrR.Yuhyung) = "05" And Trim(adR.jrR.Jongbl) = "9") Or _
                                      (Trim(adR.jrR.Gongsang) = "4" Or Trim(adR.jrR.Gongsang) = "7") Then
                                        ' Unlike the case above, this passes the current hCode and
                                        ' mCode and sets hCode 17. Rows that do not match go to
                                        ' Kumak3.
                                        .mCode = bigupHMCodeSeek(.hCode, .mCode)
                                        .hCode = CStr(17)
                                        If Trim(.mCode) = "30" Then
                                            .Kumak2 = .Kumak
                                            .tKumak2 = .Kumak
                                        Else
                                            .Kumak1 = .Kumak
                                        End If

                                    Else
                                        .Kumak3 = .Kumak
                                    End If

                                Case "5", "6"
                                    .Kumak4 = .Kumak
                                ' Gasan "1" goes to Kumak1, and "2" goes to Kumak2 and tKumak2.
                                ' Any other Gasan leaves the amount only in Kumak.
                                Case Else

                                    If Trim(.Gasan) = "1" Then
                                        .Kumak1 = .Kumak
                                    ElseIf Trim(.Gasan) = "2" Then
                                        .Kumak2 = .Kumak
                                        .tKumak2 = .Kumak
                                    End If
                            End Select
                        End If
                    ElseIf Trim(.Gu) <> "" Or Trim(.Jy1) > "0" Then
                        ' And binds tighter than Or, so the code test is hCode "03", or hCode "04"
                        ' with mCode below "60". Together with Gasan "1", a Yakgu above "1", a
                        ' blank Wecode and a Ymd after 20000630, it sets Danga to 0.
                        If Trim(adR.jrR.Ymd) > "20000630" And ((Trim(.hCode) = "03" Or Trim(.hCode) = "04" And Trim(.mCode) < "60") And Trim(.Gasan) = "1") And Trim(.Yakgu) > "1" And Trim(.Wecode) = "" Then
                            .Danga = 0
                        End If

                        ' Same precedence as in the first branch: Gu "5" always sets Danga to 0,
                        ' "6" only with Gongsang "0".
                        If Trim(.Gu) = "5" Or Trim(.Gu) = "6" And Trim(adR.jrR.Gongsang) = "0" Then
                            .Danga = 0
                        End If
                        ' Under Sw18, Gu A, B, D and E are priced at 0 unless Jy20 is "1".
                        If UCase(adR.swR.Sw18) = "Y" And Trim(.Jy20) <> "1" Then
                            tKey_A = UCase(.Gu)
                            Select Case tKey_A
                                Case "A", "B", "D", "E"
                                    .Danga = 0
                            End Select
                        End If

                        ' Gu "2" never goes through gasanCalculate. Other rows need the same three
                        ' conditions as in the first branch.
                        If UCase(.Gu) <> "2" Then
                            If Not STATTRUE And Trim(.Gasan) = "2" And (Trim(.Yakgu) = "1" Or Trim(.Yakgu) = "2") Then
                                .Danga = gasanCalculate(adR.kbysR, .Danga, adR.jrR.Yuhyung, adR.jrR.Gongsang, adR.swR.ug100, 0)
                            End If
                        End If

                        ' This product is not passed through RoundD, so fractions from Ilto or
                        ' drgPer stay in Kumak.
                        .Kumak = .Danga * .Ilto * .Chongto * .drgPer

                        tKey_A = UCase(.Gu)

                        'logingsang  => 1적용 =>가산안됨  2 미적용 => 가산된다
                        Select Case tKey_A
                            Case "1"
                                '영양식 100% 비급여 금액_공상적용
                                If (Trim(adR.jrR.Yuhyung) = "05" And Trim(adR.jrR.Jongbl) = "9" And Trim(.Bigup) = "1") Or _
                                   ((Trim(adR.jrR.Gongsang) = "4" Or Trim(adR.jrR.Gongsang) = "7") And Trim(.Bohoon) = "1") Then
                                    ' bigupHMCodeSeek gets the current codes here. mCode "30" goes
                                    ' to Kumak2 and tKumak2, and any other mCode to Kumak1.
                                    .mCode = bigupHMCodeSeek(.hCode, .mCode)
                                    .hCode = CStr(18)
                                    If Trim(.mCode) = "30" Then
                                        .Kumak2 = .Kumak
                                        .tKumak2 = .Kumak
                                    Else
                                        .Kumak1 = .Kumak
                                    End If

                                Else
                                    .Kumak4 = .Kumak
                                End If
                            Case "2"
                                '선택식 100% 비급여 금액_공상적용
                                If (Trim(adR.jrR.Yuhyung) = "05" And Trim(adR.jrR.Jongbl) = "9" And Trim(.Bigup) = "1") Or _
                                   ((Trim(adR.jrR.Gongsang) = "4" Or Trim(adR.jrR.Gongsang) = "7") And Trim(.Bohoon) = "1") Then
                                    .mCode = bigupHMCodeSeek(.hCode, .mCode)
                                    .hCode = CStr(18)
                                    If Trim(.mCode) = "30" Then
                                        .Kumak2 = .Kumak
                                        .tKumak2 = .Kumak
                                    Else
                                        .Kumak1 = .Kumak
                                    End If

                                Else
                                    .Kumak4 = .Kumak
                                End If
                            Case "3"
                                '선택진료 급여 금액_공상적용
                                If (Trim(adR.jrR.Yuhyung) = "05" And Trim(adR.jrR.Jongbl) = "9" And Trim(.Bigup) = "1") Or _
                                   (Trim(adR.jrR.Gongsang) = "4" Or Trim(adR.jrR.Gongsang) = "7") Then
                                    .mCode = bigupHMCodeSeek(.hCode, .mCode)
                                    .hCode = CStr(17)
                                    If Trim(.mCode) = "30" Then
                                        .Kumak2 = .Kumak
                                        .tKumak2 = .Kumak
                                    Else
                                        .Kumak1 = .Kumak
                                    End If

                                Else
                                    .Kumak3 = .Kumak
                                End If
                            Case "7"
                                '300세대 이상 기관 무료 금액
                                '기관유형
                                If Trim(.Gasan) = "1" Then
                                    .Kumak1 = .Kumak
                                Else
                                    .Kumak2 = .Kumak
                                    .tKumak2 = .Kumak
                                End If
                            Case "A", "B", "D", "E"
                                If Trim(.Gasan) = "1" Then
                                    .Kumak1 = .Kumak
                                ElseIf Trim(.Gasan) = "2" Then
                                    .Kumak2 = .Kumak
                                    .tKumak2 = .Kumak
                                End If

                        End Select

                    End If

                    '1.기관설정 : 환자유입구분_0페이  1본인부담 2페이  
                    '2.수가코드입력 : 급여비계산대상 및 계산제외 
                    '    4.비급여 및 비급여조정
                    If Trim(.Yakgu) = "1" Then
                        ' Join also includes element 0. With element 0 empty and Sanjung filled
                        ' from yCode, "A1234" comes back as "A1234000". Its characters 6–9 read
                        ' "000", so the check below trims it to "A1234".
                        .yCode = Join(.Sanjung, "")

                        If Trim(Mid(.yCode, 6, 4)) = "000" Then
                            .yCode = Left(.yCode, 5)
                        End If
                    End If

                    ' From 20140901 on, a positive Jy17 is cleared, and Jy18 below needs Jy17
                    ' above 0.
                    If Val(.Jy17) > 0 And Trim(adR.jrR.Ymd) >= "20140901" Then
                        .Jy17 = 0
                    End If

                    ' Jy18 is cleared on every row and set only when every condition below holds.
                    .Jy18 = 0 'setup101
                    '2019년3월1일부터 설정101.'전체'로 적용할것인지 선택
                    If (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05" Or Trim(adR.jrR.Yuhyung) = "07" Or _
                      Trim(adR.jrR.Yuhyung) = "08") And Trim(.Wecode) <> "" And _
                      (Trim(.Gu) < "1" Or UCase(.Gu) = "A" Or UCase(.Gu) = "B") And (Trim(.Jy1) < "1" Or UCase(.Jy1) = "A" Or UCase(.Jy1) = "B") And UCase(adR.swR.Sw1) <> "Y" And _
                      UCase(adR.swR.Sahoiyn) <> "Y" And Not (UCase(adR.swR.Sw5) = "Y" And Trim(.NotLDRG) <> "1") And _
                      UCase(adR.swR.Sw18) <> "Y" And UCase(adR.swR.Tusukyn) <> "Y" And Trim(.Yakgu) = "3" And Val(.Jy17) > 0 Then

                        ' (Jy17 − Danga) × KiYs(254)% is passed to RoundD with 1 digit. Jy17
                        ' 10000, Danga 8000 and KiYs(254) at 20 give 400.
                        .Jy18 = RoundD((.Jy17 - .Danga) * (adR.kbysR.KiYs(254) / 100), 1, False, "")

                    End If

                    '년도별 코로나 추가 수가
                    If Trim(adR.jrR.Weibgu) = "2" Then
                        ' coronaIndex defaults to "0", so coronaSupportCheck runs only when the
                        ' caller passes "1". Its result goes to isCorona.
                        If Trim(coronaIndex) = "1" Then
                            .isCorona = coronaSupportCheck(adR, adR.jyR(i))
                        End If
                    End If


                    ' covMedType is reset on every row. From 20241025 on, it becomes "1" or "2"
                    ' only for the two listed yCode values on rows that also meet the Yuhyung,
                    ' hCode, Yakgu "3", Gasan "1" and Gu tests.
                    .covMedType = "0"
                    If Trim(adR.jrR.Ymd) >= "20241025" Then
                        '입원관리료 160~165 입원료가산 63,64,65
                        If (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And (Trim(.hCode) = "03" Or Trim(.hCode) = "04") And Trim(.Yakgu) = "3" And Trim(.Gasan) = "1" And Trim(.Gu) < "1" Then
                            '엔젤라이저 2024.10.25제외
                            Select Case Trim(.yCode)
                                Case "648903860"
                                    '비대면 별도수가로 비급여 인정
                                    .covMedType = "1"
                                Case "625900141"
                                    .covMedType = "2"
                            End Select
                        End If
                    End If

                    ' hmCodeReset sees the final hCode and mCode after bucket placement. Gu "M"
                    ' rows skip it because the GoTo lands just after it.
                    hmCodeReset(adR.jyR(i), adR.jrR.Ymd)
nextCalculate:
                End If
                ' Runs for every row, including blank-ysCode and Gu "M" rows.
                keySetting(adR.jyR(i))


                '202003 가산문제 처리 입급과 외래 처방으로 실시시
                If Trim(adR.jrR.Ymd) >= "20200301" And Trim(adR.jyR(i).Yakgu) > "2" And Trim(adR.jyR(i).Gasan) = "1" And Trim(adR.jyR(i).Jy26) = "1" And adR.jyR(i).Tejang > 0 And Trim(adR.jyR(i).Gu) < "1" And _
                  UCase(adR.swR.Sw1) <> "Y" And UCase(adR.swR.Sahoiyn) <> "Y" And Not (UCase(adR.swR.Sw5) = "Y" And UCase(adR.jyR(i).NotLDRG) <> "1") And UCase(adR.swR.Sw18) <> "Y" And UCase(adR.swR.Tusukyn) <> "Y" Then


                    ' ReDim Preserve keeps the existing elements. The new last element is assigned
                    ' from row i as it stands after all the steps above.
                    sCount = UBound(adR.jyR)
                    sCount = sCount + 1
                    ReDim Preserve adR.jyR(sCount)
                    adR.jyR(sCount) = adR.jyR(i)
                    With adR.jyR(sCount)
                        ' Wecode "99" marks the added row. Kumak is Tejang × Ilto × Chongto,
                        ' without drgPer or RoundD, and all of it goes to Kumak1. Tejang 500, Ilto
                        ' 1 and Chongto 3 give 1500.
                        .Wecode = "99"
                        .Danga = .Tejang

                        .Kumak = .Danga * .Ilto * .Chongto
                        .Kumak1 = .Kumak

                        ' Restores the codes saved before any move to hCode 17 or 18. hmCodeReset
                        ' and keySetting then run here because the loop will not visit this row.
                        .hCode = .ohCode
                        .mCode = .omCode
                        .tejangExist = True

                        hmCodeReset(adR.jyR(sCount), adR.jrR.Ymd)
                        keySetting(adR.jyR(sCount))

                    End With
                End If

                '2022년 3월 1일 부터 가산시 초과 일수 금액 계산 하지 않음. 처리는 하되 금액은 0을 가지게 처리 추가 요청 반영
                If (UCase(adR.swR.Sw5) = "Y" AndAlso Trim(adR.jyR(i).dpGubun) = "04" AndAlso Trim(adR.jrR.Ymd) >= "20210201" AndAlso (Trim(adR.jyR(i).hCode) = "03" Or Trim(adR.jyR(i).hCode) = "04") AndAlso Trim(adR.jyR(i).Yakgu) > "2" AndAlso Trim(adR.jyR(i).overNot) <> "1") And adR.jyR(i).overChongto > 0 Then

                    sCount = UBound(adR.jyR)
                    sCount = sCount + 1
                    ReDim Preserve adR.jyR(sCount)
                    adR.jyR(sCount) = adR.jyR(i)
                    With adR.jyR(sCount)
                        ' NotLDRG "0" marks the added row as one that the Sw5 switch would zero.
                        .NotLDRG = "0"

                        .Chongto = .overChongto
                        .Danga = 0

                        .Kumak = .Danga * .Ilto * .Chongto
                        .Kumak1 = .Kumak

                        .hCode = .ohCode
                        .mCode = .omCode

                        hmCodeReset(adR.jyR(sCount), adR.jrR.Ymd)
                        keySetting(adR.jyR(sCount))

                    End With
                End If

            End With
        Next

        ' The only Return in the function. The result is True whenever the loop completes.
        Return True
    End Function


End Class
