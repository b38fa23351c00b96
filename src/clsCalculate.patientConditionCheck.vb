' Derives the per-visit condition flags that a charge calculation reads, taking them from the
' visit record adR.jrR, the patient record wjR, the ittRecord itR and the site settings in
' WorkRecords and WSREC. Results are written into adR.swR, and a subset is mirrored into aswR
' right after each is computed. A few steps also rewrite source fields such as Jongbl, Gongsang
' and Jr2 on the records passed in. The order of the blocks matters because later checks read
' flags set earlier, mainly Sw5, Sw8, Sw21, vCode, vsCode and msg4R. Any exception inside the With
' block stops the remaining steps and is passed to ErrLog2, so flags set up to that point stay as
' they are.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports System.Math

Partial Public Class clsCalculate

    ''' <summary>
    ''' All four records are passed ByRef and are changed in place. checkTrue set to True skips the
    ''' msg4R load for Weibgu "2" / Yuhyung "05" visits. When that load runs, onDoctor chooses
    ''' whether msg4R is copied from adR.careR or read through message4ReadFromChart.
    ''' </summary>
    Public Sub patientConditionCheck(ByRef adR As calculateDateRecord, ByRef aswR As swRecord, ByRef wjR As wjtRecord, ByRef itR As ittRecord, Optional ByVal checkTrue As Boolean = False, Optional ByVal onDoctor As Boolean = False) ''20230915

        'nClac100 껍데기 파라메타 삭제 및 detailProcess 코드로 이동
        '20171226 테스트 팀에서 요청사항 처리
        If Trim(adR.jrR.Yuhyung) = "05" Then
            ' This lookup runs before the Try, so an exception raised by jongblSeek is not caught
            ' by the handler at the end of this method. The result is stored on both wjR and
            ' adR.jrR, so the Jongbl checks further down see the looked-up value.
            wjR.Jongbl = jongblSeek(adR.jrR.Chart, adR.jrR.Yuhyung, adR.jrR.Ymd)
            adR.jrR.Jongbl = wjR.Jongbl
        End If

        ' Each step below writes into adR.swR through the With block, and many steps then copy
        ' their result into aswR so the caller's record matches.
        Try
            ' Filled by specialCheck and then read by SpecialEx and by the Sw8 assignment. It
            ' stays empty when specialCheck supplies no code, and then both of those steps are
            ' skipped.
            Dim sSpecialcode As String = ""

            With adR.swR
                ' Kwamok is compared as text, so "85" and "9" both reach HANBANG, while "10" gives
                ' False. Hanbang is read again at the step that may clear Sw5.
                .Hanbang = If(Trim(adR.jrR.Kwamok) >= "80", HANBANG, False)
                .Gongsang = adR.jrR.Gongsang
                aswR.Gongsang = .Gongsang 'Gongsang 용처 검증 필요 3 17

                ' Sw5, Sw18 and Sw4 come from the caller's aswR, so every later test of
                ' .Sw5/.Sw18/.Sw4 sees the caller's values. The exception is .Sw5, which the
                ' Hanbang step may blank part way through the method.
                .Sw5 = aswR.Sw5
                .Sw18 = aswR.Sw18
                .Sw4 = aswR.Sw4

                ' ug100 is reset first, so any Yuhyung other than "09" leaves it empty instead of
                ' keeping a value from an earlier call.
                .ug100 = ""
                If Trim(adR.jrR.Yuhyung) = "09" Then
                    .ug100 = saupKihoGasanSeek(wjR.SaupKiho)
                End If

                .Sw20 = ""
                .Sw21 = ""

                ' For Weibgu "1" the date passed to specialCheck is itR.Chungymd; otherwise it is
                ' the visit date Ymd. The later steps read sSpecialcode, .Sw21, .vCode and .vsCode
                ' after this call.
                If Trim(adR.jrR.Weibgu) = "1" Then
                    specialCheck(adR.jsR, itR.Chungymd, sSpecialcode, adR.jsKwamok, adR.jrR.Weibgu, adR.Kwamok, .Sw21, adR.jrR.Jinchal, adR.swR.vCode, adR.swR.vsCode)
                Else
                    specialCheck(adR.jsR, adR.jrR.Ymd, sSpecialcode, adR.jsKwamok, adR.jrR.Weibgu, adR.Kwamok, .Sw21, adR.jrR.Jinchal, adR.swR.vCode, adR.swR.vsCode)
                End If

                ' These four are cleared so that they hold only what SpecialEx writes for this
                ' visit. Sw8 is overwritten again by the age-based block further down.
                .Sw3 = ""
                .Sw6 = ""
                .Sw7 = ""
                .Sw8 = ""
                ' Yuhyung is compared as text: "04" and "05" pass, while "06", "09" and an
                ' unpadded "1" fail, because "1" sorts after "05".
                If Trim(adR.jrR.Yuhyung) <= "05" And Trim(sSpecialcode) <> "" Then '20180205
                    Call SpecialEx(sSpecialcode, adR.jrR.Yuhyung, .Sw3, .Sw6, .Sw7, adR.jrR.Ymd)
                    .Sw8 = Trim(sSpecialcode)
                End If
                ' The copy is taken here. Later steps that blank .Sw3 (the Sw32 "S" case and the
                ' Sw47 "Y" case) do not update aswR.Sw3.
                aswR.Sw3 = .Sw3

                ' The second SpecialEx call works from vCode and writes only into .Sw7, which is
                ' then kept or blanked by the Sw7 rule below.
                If Trim(adR.jrR.Yuhyung) <= "05" And Trim(adR.swR.vCode) <> "" Then '20180205
                    Call SpecialEx(adR.swR.vCode, adR.jrR.Yuhyung, "", "", .Sw7, adR.jrR.Ymd)
                End If
                .Ghyn = gonghyuCheck(adR.jrR.Ymd, adR.cdsR.baseDS)

                ' Sw22 is preset to "0" before naiCheck receives it. Nai, derived from Jumin and
                ' Ymd, feeds the Sw9 and Sw45 rules.
                .Sw22 = "0"
                .Nai = naiCheck(wjR.Jumin, adR.jrR.Ymd, .Sw22)

                ' pharmacistCheck3 is forced to "0" unless the site's kSetup4 is "Y" and the visit
                ' date is on or after the cutoff.
                If Not (UCase(WorkRecords(adR.jrR.Saup).kSetup4) = "Y" And Trim(adR.jrR.Ymd) >= "20100401") Then
                    adR.hinfoR.pharmacistCheck3 = "0"
                End If

                '** npYesSeek 위치이동
                If Trim(adR.jrR.Yuhyung) = "05" Then
                    ' Npyn is only looked up for Yuhyung "05". For any other type it keeps the
                    ' value adR.swR already held, unless the next rule blanks it.
                    .Npyn = npYesSeek(adR, itR)
                End If
                ' This blanking runs after the lookup, so an Sw5 or Sw18 of "Y" (or a late Weibgu
                ' "2" visit) always ends with an empty Npyn.
                If UCase(.Sw5) = "Y" Or UCase(.Sw18) = "Y" Or (Trim(adR.jrR.Weibgu) = "2" And Trim(adR.jrR.Ymd) >= "20170313") Then
                    .Npyn = ""
                End If

                ' msg4R is loaded here for the Weibgu "2" / Yuhyung "05" case. Its admSpecialcode
                ' and Specialcode are read later by the Sw47 and notAddIlsu rules. In every other
                ' case, or when checkTrue is True, msg4R keeps whatever it held.
                If Trim(adR.jrR.Weibgu) = "2" And Trim(adR.jrR.Yuhyung) = "05" And Trim(adR.jrR.Ymd) >= "20070701" Then
                    If checkTrue = False Then
                        If onDoctor = True Then
                            adR.msg4R.bonGubun = adR.careR.bonGubun
                            adR.msg4R.admSpecialcode = adR.careR.m2Specialcode
                            adR.msg4R.dmdRest = adR.careR.m2dmdRest
                            adR.msg4R.pregYn = adR.careR.pregYn
                            adR.msg4R.pregRest = adR.careR.m2pregRest
                            adR.msg4R.Specialcode = adR.careR.Specialcode
                        Else
                            ' When read from the chart, dmdRest is taken from the m2dmdRest field
                            ' of the returned record. This mirrors the onDoctor branch, which
                            ' copies careR.m2dmdRest.
                            adR.msg4R = message4ReadFromChart(adR.jrR.Saup, adR.jrR.Weibgu, adR.jrR.Chart, adR.jrR.Yuhyung, adR.jrR.Jinchal, adR.jrR.Ymd, wjR.Jongbl, False)
                            adR.msg4R.dmdRest = adR.msg4R.m2dmdRest
                        End If

                    End If
                End If

                ' Noonyn is only ever set to "Y" here and is not cleared first, so other visits
                ' keep its earlier value. Sahoiyn, Gajungyn and Sw1 follow the same pattern.
                If Trim(adR.jrR.Weibgu) = "1" And UCase(Trim(adR.jrR.Chojae)) = "A" Then .Noonyn = "Y"

                ' The site's Sahoiyn must be "Y" and Weibgu must be "2", and a separate date
                ' threshold applies for Yuhyung "05" and for lower types.
                If Trim(WorkRecords(adR.jrR.Saup).Sahoiyn) = "Y" And ((Trim(adR.jrR.Yuhyung) = "05" And adR.jrR.Ymd > "20011031") Or (Trim(adR.jrR.Yuhyung) < "05" And adR.jrR.Ymd > "20021231")) And Trim(adR.jrR.Weibgu) = "2" Then
                    .Sahoiyn = "Y"
                End If

                ' For type "04" on or after the Ibymd cutoff, Sw1 needs It17 "4" and It6 "1".
                ' Otherwise a non-empty Drgcode sets Sw1 and is also stored trimmed in
                ' adR.drgCode.
                If Trim(adR.jrR.Weibgu) = "1" And (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "06" Or Trim(adR.jrR.Yuhyung) = "09") Then

                    If Trim(itR.Ibymd) >= "20120701" And Trim(adR.jrR.Yuhyung) = "04" Then '20120401 이후는 해당 하지 않음 단 진료의뢰서를 발행하고 입원하였을경우 를 제외
                        If Trim(itR.It17) = "4" And Trim(itR.It6) = "1" Then
                            .Sw1 = "Y"
                        End If

                    Else
                        If Trim(itR.Drgcode) <> "" Then
                            .Sw1 = "Y"
                            adR.drgCode = Trim(itR.Drgcode)
                        End If
                    End If
                End If
                '위에서 가공된 .sw1 이 새로운 내역이고 원 aswR.sw1은 이전 내역임. 20130712
                aswR.Sw1 = .Sw1


                ' Gajungyn is only raised, for Chojae "B" or "C" on Weibgu "2"; otherwise it is
                ' left untouched.
                If (UCase(Trim(adR.jrR.Chojae)) = "B" Or UCase(Trim(adR.jrR.Chojae)) = "C") And Trim(adR.jrR.Weibgu) = "2" Then
                    .Gajungyn = "Y"
                End If

                ' Sw6 from SpecialEx survives only as "Y" or "S" on or after the cutoff; any other
                ' value is cleared.
                If Not (Trim(adR.jrR.Ymd) >= "20050901" And (UCase(.Sw6) = "Y" Or UCase(.Sw6) = "S")) Then
                    .Sw6 = ""
                End If

                ' Sw7 survives only as "Y" on Weibgu "2" after the cutoff.
                If Not (UCase(.Sw7) = "Y" And Trim(adR.jrR.Weibgu) = "2" And Trim(adR.jrR.Ymd) >= "20050901") Then
                    .Sw7 = ""
                End If

                aswR.Sw6 = .Sw6

                .Sw9 = ""
                ' Either Nai of 1–3 (after one cutoff) or Age up to 15 (after a later one) opens
                ' this block. Example: Weibgu "1", Age 10, Yuhyung "04", Gongsang "C", Nai not 1,
                ' late date. The first two branches fail, the third clears both flags, and the
                ' Gongsang case then gives Sw9 "S" and Sw8 "F020". Before the third branch's
                ' cutoff, Sw9 "Y" and Sw8 "F004" stand.
                If Trim(adR.jrR.Weibgu) = "1" And ((.Nai > 0 And .Nai < 4 And Trim(adR.jrR.Ymd) >= "20060101") Or (adR.jrR.Age <= 15 And Trim(adR.jrR.Ymd) >= "20171001")) Then
                    .Sw9 = "Y"
                    .Sw8 = "F004"
                    ' AndAlso keeps ChildIlsu from being called unless Nai is 1, type is "04" and
                    ' the date passes.
                    If .Nai = 1 AndAlso Trim(adR.jrR.Yuhyung) = "04" AndAlso Trim(adR.jrR.Ymd) >= "20080101" AndAlso ChildIlsu(wjR.Jumin, adR.jrR.Ymd) < 28 Then
                        .Sw8 = "F005"
                    ElseIf adR.jrR.Age < 2 AndAlso Trim(adR.jrR.Yuhyung) = "04" And Trim(adR.jrR.Ymd) >= "20240101" Then
                        .Sw8 = "F027"
                    ElseIf Trim(adR.jrR.Ymd) >= "20171001" Then
                        .Sw9 = ""
                        .Sw8 = ""
                        ' For Yuhyung other than "04" or "05", this Select matches nothing, so
                        ' both Sw9 and Sw8 end up empty.
                        Select Case Trim(adR.jrR.Yuhyung)
                            Case "04" '20131101 진찰료 항목
                                Select Case UCase(adR.jrR.Gongsang)
                                    Case "C", "E", "F"
                                        If adR.jrR.Age < 6 Then
                                            .Sw9 = "S"
                                            .Sw8 = "F019"
                                        ElseIf adR.jrR.Age <= 15 Then
                                            .Sw9 = "S"
                                            .Sw8 = "F020"
                                        End If
                                    Case Else
                                        If adR.jrR.Age <= 15 Then
                                            .Sw9 = "S"
                                            .Sw8 = "F018"
                                        End If
                                End Select
                            Case "05"
                                If adR.jrR.Age < 6 Then
                                    .Sw9 = "S"
                                    .Sw8 = "F019"
                                ElseIf adR.jrR.Age <= 15 Then
                                    .Sw9 = "S"
                                    .Sw8 = "F020"
                                End If
                        End Select
                    End If
                End If
                ' Sw8 may have replaced the SpecialEx code here. The later checks on Sw8 (Sw20,
                ' Sw26, Sw27, Sw32, Sw38, Sw47 and the F-code exception) therefore see this final
                ' value.
                aswR.Sw8 = .Sw8
                aswR.Sw9 = .Sw9

                .Sw12 = ""
                ' Sw12 becomes "F006" only through this nested chain. When Sw5 is "Y", the first
                ' two characters of ldrgCode are tested; otherwise Jaboyn must be "3" and
                ' sldrgCode is tested.
                If Trim(adR.jrR.Weibgu) = "1" And Trim(adR.jrR.Yuhyung) = "04" Then
                    If UCase(WorkRecords(adR.jrR.Saup).kSetup4) = "Y" Then
                        If Trim(adR.jrR.Ymd) >= "20090101" Then
                            If UCase(.Sw6) <> "Y" Then
                                If UCase(adR.jrR.Gongsang) <> "C" Then
                                    If UCase(.Sw5) = "Y" Then
                                        If UCase(Left(adR.ldrgCode, 2)) = "A7" Then
                                            .Sw12 = "F006"
                                        End If
                                    Else
                                        If Trim(itR.Jaboyn) = "3" Then
                                            If UCase(Left(adR.sldrgCode, 2)) = "A7" Then
                                                .Sw12 = "F006"
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                aswR.Sw12 = .Sw12

                ' This runs after Sw5 has already been used for Npyn and Sw12. Sw32 is evaluated
                ' later, so it sees the possibly blanked Sw5.
                If .Hanbang Then '20240326한방부터 한방한의원 공공의료(C1)  조건 등급4 비대상 외
                    If Trim(adR.jrR.Ymd) >= "20240801" AndAlso Trim(itR.lastRoom) = "1" AndAlso Trim(itR.Jaboyn) < "1" Then
                        '한방 4등급 포함.
                    Else
                        .Sw5 = ""
                    End If
                End If

                .Sw13 = ""
                .보훈감면환자 = ""
                ' Wj12 is compared as text, so a single character from "1" to "9" passes, and so
                ' would "10", because it sorts between them. Before the later cutoff the patient
                ' must be 75 or older; after it any age qualifies.
                If UCase(WSREC.Setup122) = "Y" And (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And Trim(adR.jrR.Ymd) >= "20090701" And ((adR.jrR.Age >= 75 And Trim(adR.jrR.Ymd) < "20231001") Or Trim(adR.jrR.Ymd) >= "20231001") And Trim(wjR.Wj12) >= "1" And Trim(wjR.Wj12) <= "9" Then
                    .Sw13 = "Y"
                    ' A Wj12 of "9" after the cutoff upgrades Sw13 from "Y" to "S"; the Sw13
                    ' clearing further down treats both values the same.
                    If Trim(adR.jrR.Ymd) >= "20180101" And Trim(wjR.Wj12) = "9" Then
                        adR.swR.Sw13 = "S"
                    End If

                    '20240717 보훈환자 사망자(A6) 적용제외.  50% S9 A4 적용하나 S9 제외.
                    If Trim(adR.jrR.Ymd) >= "20240717" And Trim(adR.jrR.Yuhyung) = "04" Then
                        .보훈감면환자 = "Y"
                    End If

                    ' For Weibgu "2", Etc8 "6" clears both flags. For other Weibgu values,
                    ' bohunGubun "6" or vCode "Z004" on itR does the same.
                    If Trim(adR.jrR.Weibgu) = "2" Then
                        If Trim(adR.jrR.Etc8) = "6" Then '사망자는 자격부호 0 혹은 W
                            .Sw13 = ""  '2018.01.02 from 사망성전환후 A6 사망
                            .보훈감면환자 = ""
                        End If
                    Else
                        If Trim(itR.bohunGubun) = "6" Or Trim(itR.vCode) = "Z004" Then '사망자는 자격부호 0 혹은 W
                            .Sw13 = ""  '2018.01.02 from 사망성전환후 A6 사망
                            .보훈감면환자 = ""
                        End If
                    End If
                End If
                aswR.Sw13 = .Sw13
                aswR.보훈감면환자 = .보훈감면환자

                ' 20150521 혈우병 타약제는 20150101부터 사용, 전기는 20150701 적용시행(기산처리만됨)
                If Trim(adR.jrR.Yuhyung) = "04" And Trim(adR.jrR.Ymd) >= "20110401" And Trim(adR.jrR.Ymd) < "20160701" _
                    And (UCase(.Sw8) = "V206" Or UCase(.Sw8) = "V246" Or UCase(.Sw8) = "V231" And UCase(.Sw21) = "L") Then   'V246  ' 201104010 부터 추가기준 ' 2015. 05.19 V231 추가 입력

                    .Sw20 = "Y"
                End If
                aswR.Sw20 = .Sw20

                ' Outyn and Sw19 are only reset here and are not set anywhere in this method.
                .Outyn = ""
                .Sw19 = ""

                .Sw23 = ""
                ' 20111018 건강생활유지관리료
                If Trim(adR.jrR.Weibgu) = "2" And Trim(adR.jrR.Yuhyung) = "04" And Trim(adR.jrR.Ymd) >= "20111001" And Trim(wjR.Wj14) = "1" Then
                    .Sw23 = "Y"
                End If

                .Sw24 = ""
                ' When WSREC.Local is "M", Sw24 stays empty whatever Chojae is.
                If UCase(WSREC.Local) <> "M" Then '20120214
                    If Trim(adR.jrR.Weibgu) = "2" And Trim(adR.jrR.Yuhyung) = "04" And Trim(adR.jrR.Ymd) >= "20120401" And (UCase(adR.jrR.Chojae) = "F" Or UCase(adR.jrR.Chojae) = "G") Then
                        .Sw24 = "Y"
                    End If
                End If
                ' 2012.06.21
                .Sw25 = ""
                ' Wj12 must be "S" and Gongsang must be "4" (types "04"/"05") or "7" (type "04").
                ' For Weibgu "1", only Etc8 "5" gives "Y". For other Weibgu under age 75, any Etc8
                ' other than "5" gives "E".
                If Trim(adR.jrR.Ymd) >= "20120701" And UCase(wjR.Wj12) = "S" And (Trim(adR.jrR.Gongsang) = "4" And (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") Or Trim(adR.jrR.Gongsang) = "7" And Trim(adR.jrR.Yuhyung) = "04") Then
                    If Trim(adR.jrR.Weibgu) = "1" Then
                        If Trim(adR.jrR.Etc8) = "5" Then
                            .Sw25 = "Y"
                        End If
                    Else
                        If adR.jrR.Age >= 75 Then   ' 2014년 1월 1일
                            If Trim(adR.jrR.Etc8) = "5" Then
                                .Sw25 = "Y"
                            End If
                        Else
                            .Sw25 = If(Trim(adR.jrR.Etc8) = "5", "Y", "E")
                            '**** "E" 계약처 건강검진증 기소지보유자로 검진종료후 구 검진증폐기 새로운 건강검진증 증서를 발급
                            '**** "Y" 건강검진증 증서 혹은 종이를 보유 (대부분 사업주로 부터 제공)
                        End If
                    End If
                End If
                aswR.Sw25 = .Sw25

                .Sw26 = ""
                ' This rule is dated by itR.Chungymd rather than Ymd, and it also requires It21
                ' "F008". Gongsang "4" or "7" excludes the visit.
                If Trim(adR.jrR.Weibgu) = "1" And Trim(adR.jrR.Yuhyung) = "04" And Trim(itR.Chungymd) >= "20130901" And Trim(itR.Chungymd) < "20160701" And Trim(itR.It21) = "F008" And (UCase(.Sw8) = "V206" Or UCase(.Sw8) = "V246") Then
                    '20130711 직업환경의학과유해인자노출력조사중소규모 사업장
                    If Not (UCase(adR.jrR.Gongsang) = "4" Or UCase(adR.jrR.Gongsang) = "7") Then
                        .Sw26 = "Y"
                    End If
                End If
                aswR.Sw26 = .Sw26


                .Sw27 = ""
                If Trim(adR.jrR.Ymd) >= "20131001" And Trim(adR.jrR.Yuhyung) = "04" And (Trim(adR.jrR.Gongsang) = "E" Or Trim(adR.jrR.Gongsang) = "F") And (UCase(.Sw8) = "V191" Or UCase(.Sw8) = "V192") Then
                    .Sw27 = "Y"
                End If
                aswR.Sw27 = .Sw27

                ' 2013.10.04 주구분 2 조건구분 1 사이코팩스 조건추가
                .Sw28 = ""
                ' The first diagnosis code is tested by its first three characters as text. For
                ' example "B21.9" gives "B21", which falls within "B20"–"B24", while "B2" sorts
                ' below "B20" and fails.
                If Trim(adR.jrR.Ymd) >= "20131001" And Trim(adR.jrR.Yuhyung) = "05" And (Trim(wjR.Jongbl) = "2" Or Trim(wjR.Jongbl) = "7") And (Left(UCase(adR.jsR(1).skCode), 3) >= "B20" And Left(UCase(adR.jsR(1).skCode), 3) <= "B24") Then
                    .Sw28 = "Y"
                End If
                aswR.Sw28 = .Sw28


                .Sw29 = ""
                ' Sw29 is trimmed when copied, so a padded value still mirrors as "Y" or "".
                If Trim(adR.jrR.Yuhyung) = "04" And Trim(adR.jrR.Ymd) >= "20140701" And Trim(adR.jrR.Etc13) = "1" Then
                    .Sw29 = "Y"
                End If
                aswR.Sw29 = Trim(.Sw29)

                '외래본인부담경감 대상(건강보험법 시행규칙 제11조의4)
                '.Sw30 값 => ''=대상아님,"Y"=대상,"S"=MRI,MRA,areteriography(Z000) 대상외(일상외)
                .Sw30 = ""
                ' The age threshold drops with the date: 75 after the first cutoff, 70 after the
                ' second, 65 after the third. A 68-year-old qualifies only at the third tier.
                ' sanghaeExist with "M" and Jaboyn "3" are also required, and It21 must not be
                ' Z002, Z007, Z008 or Z009.
                If (Trim(adR.jrR.Weibgu) = "1" And (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05")) _
                            And ((Trim(adR.jrR.Ymd) >= "20120701" And adR.jrR.Age >= 75) _
                                Or (Trim(adR.jrR.Ymd) >= "20150701" And adR.jrR.Age >= 70) _
                                Or (Trim(adR.jrR.Ymd) >= "20160701" And adR.jrR.Age >= 65)) _
                                    And Trim(itR.Jaboyn) = "3" And sanghaeExist(adR.jsR, "M") And UCase(itR.It21) <> "Z002" And UCase(itR.It21) <> "Z007" _
                                    And UCase(itR.It21) <> "Z008" And UCase(itR.It21) <> "Z009" Then
                    ' After this cutoff, It21 "Z000" yields "S" instead of "Y". For type "05", a
                    ' Jongbl of "7" is also rewritten to "2" on wjR, jrR and itR, so later Jongbl
                    ' checks in this method see "2".
                    If Trim(adR.jrR.Ymd) >= "20171101" Then
                        If Trim(itR.It21) <> "Z000" Then
                            .Sw30 = "Y"
                        Else
                            .Sw30 = "S"
                        End If
                        If Trim(adR.jrR.Yuhyung) = "05" And Trim(wjR.Jongbl) = "7" Then
                            '주구분'7' 양방심사 4등급심사(희귀원내자체제작) 건 처리
                            wjR.Jongbl = "2"
                            adR.jrR.Jongbl = "2"
                            itR.Jongbl = "2"
                        End If
                    Else
                        .Sw30 = "Y"
                    End If
                End If
                aswR.Sw30 = Trim(.Sw30)

                .Tusukyn = ""
                ' Tusukyn and Sw31 share the same base test. Sw31 additionally needs Etc14 to be
                ' "1" or higher as text.
                If Trim(adR.jrR.Ymd) >= "20140901" And Trim(adR.jrR.Weibgu) = "2" And Trim(adR.jrR.Yuhyung) = "05" And Trim(adR.jrR.Np) = "2" Then
                    .Tusukyn = "Y"
                End If

                .Sw31 = ""
                If Trim(adR.jrR.Ymd) >= "20140901" And Trim(adR.jrR.Weibgu) = "2" And Trim(adR.jrR.Yuhyung) = "05" And Trim(adR.jrR.Np) = "2" And Trim(adR.jrR.Etc14) >= "1" Then
                    .Sw31 = "Y"
                End If

                .Sw32 = ""
                ' vCode "F009" qualifies from the cutoff onward, while "F010" qualifies only
                ' inside a date window. Either way, Sw5 and Sw18 must not be "Y".
                If ((Trim(adR.jrR.Ymd) >= "20150101" And UCase(.vCode) = "F009") Or (Trim(adR.jrR.Ymd) >= "20150101" And Trim(adR.jrR.Ymd) < "20210701" And UCase(.vCode) = "F010")) _
                        And Trim(adR.jrR.Yuhyung) = "04" And UCase(.Sw5) <> "Y" And UCase(.Sw18) <> "Y" Then

                    .Sw32 = "Y"
                End If

                ' This later rule overrides Sw32 with "S" when Sw8 is "V010" and also blanks
                ' swR.Sw3. Type "05" qualifies only from its own later cutoff.
                If Trim(adR.jrR.Ymd) >= "20210701" And (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05" And Trim(adR.jrR.Ymd) >= "20220322") And UCase(.Sw5) <> "Y" And UCase(.Sw18) <> "Y" And UCase(.Sw8) = "V010" Then
                    .Sw32 = "S"
                    adR.swR.Sw3 = ""
                End If
                aswR.Sw32 = .Sw32

                .Sw33 = ""
                ' Sw34 records which variant applies: "H" when Sw21 is "R", otherwise "Y". Sw34 is
                ' not cleared when the rule does not match.
                If Trim(adR.jrR.Ymd) >= "20160620" And (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And UCase(adR.jrR.Sex) = "F" And UCase(.vCode) = "F012" Then
                    .Sw33 = "Y"
                    If UCase(.Sw21) = "R" Then '.Sw21 = "R" '일반검진
                        .Sw34 = "H"  '산정내역자료에서 약제 일반산정내역 보건란='H'로 세팅(해당보건 입력)
                    Else
                        .Sw34 = "Y"
                    End If
                    ' 2016.12.09
                End If
                aswR.Sw33 = .Sw33

                .Sw37 = ""

                ' Either It21 or vCode may carry "F013", and Kwamok must be "10". The "S" variant
                ' needs type "04", Gongsang "E" or "F", and an admission date Ibymd on or after
                ' its cutoff.
                If Trim(adR.jrR.Weibgu) = "1" And (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And Trim(adR.jrR.Ymd) >= "20160701" And UCase(adR.jrR.Sex) = "F" And (UCase(itR.It21) = "F013" Or UCase(.vCode) = "F013") _
                        And Trim(adR.jrR.Kwamok) = "10" Then

                    If Trim(adR.jrR.Yuhyung) = "04" And (UCase(adR.jrR.Gongsang) = "E" Or UCase(adR.jrR.Gongsang) = "F") And Trim(itR.Ibymd) >= "20160923" Then '20160923
                        .Sw37 = "S"
                    Else
                        .Sw37 = "Y"
                    End If
                End If
                aswR.Sw37 = .Sw37

                .Sw38 = ""
                ' Sw38 depends only on Sw8 being "V000" for types "04"/"05" after the cutoff.
                If Trim(adR.jrR.Ymd) >= "20160701" And (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And UCase(.Sw8) = "V000" Then
                    .Sw38 = "Y"
                End If
                aswR.Sw38 = .Sw38

                ' 2017.02.22 슬라이스 산정테스트로 추가 -> 2017.10.01 종료
                '검사외 부분으로 연결계획있음.
                .Sw39 = ""
                ' Before this date, vsCode "S003" or "S008" under the listed conditions sets Sw39
                ' to "Y". The later Sw39 "S" rule only fills it when it is still empty.
                If Trim(adR.jrR.Ymd) < "20181214" Then
                    If UCase(WSREC.Local) <> "M" And (((Trim(adR.jrR.Yuhyung) = "04" And Trim(adR.jrR.Ymd) >= "20160926") And UCase(.vsCode) = "S003") Or ((Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And Trim(adR.jrR.Ymd) >= "20171101" And UCase(.vsCode) = "S008")) Then .Sw39 = "Y"
                End If

                ' Sw43 is reset to 0 and takes itR.highRisk only for Weibgu "1".
                .Sw43 = 0
                If Trim(adR.jrR.Weibgu) = "1" Then
                    .Sw43 = itR.highRisk
                End If

                ' Hyupjinyn is set to "H" only in this case and is otherwise left as it was.
                If Trim(adR.jrR.Yuhyung) = "05" And Trim(adR.jrR.Weibgu) = "2" And UCase(.Sw21) = "E" Then .Hyupjinyn = "H" '가정간호(해당타공단협진)

                '20170518 포관계소견서는 여성환자(성별F)만 해당됨. 
                '동일월내 반복발급됨.산정주기는 pap,유방촬영검사는 2년, 계관경검사 1년간격임.
                '2017년 1월 1번째 제출문서 1번호  2017년 1월 1번째 제출문서 30번호 
                .Sw44 = ""
                ' Sw44 requires Sex "F" on a Weibgu "2" visit with vCode "F015" after the cutoff.
                If Trim(adR.jrR.Weibgu) = "2" And Trim(adR.jrR.Sex) = "F" And Trim(adR.jrR.Ymd) >= "20170101" And UCase(.vCode) = "F015" Then
                    .Sw44 = "Y"
                End If

                .Sw45 = ""
                ' Up to the end of one period, Nai must be 1 or 2. From the next period on, Age
                ' under 6 is used instead. vCode "F016" is needed in both cases.
                If Trim(adR.jrR.Weibgu) = "2" And Trim(adR.jrR.Ymd) >= "20170101" And (((Trim(adR.jrR.Ymd) <= "20191231" And (adR.swR.Nai = 1 Or adR.swR.Nai = 2)) Or (Trim(adR.jrR.Ymd) >= "20200101" And adR.jrR.Age < 6)) And UCase(.vCode) = "F016") Then  ' 2017.06.22 수정 20200219 조건 . 가정돌봄서비스
                    .Sw45 = "Y" '2세미만 아이.입력전 체크한 주민번호로 나이 확인.
                End If

                .Sw46 = ""
                .Sw47 = ""
                ' Sw46 is set for every Weibgu "2" / "05" visit with IKwamok "03" after the
                ' cutoff. Sw47 is then decided only for Jongbl "2" or "7", which may already have
                ' been rewritten by the Sw30 step.
                If Trim(adR.jrR.Weibgu) = "2" And Trim(adR.jrR.Yuhyung) = "05" And Trim(adR.jrR.Ymd) >= "20170313" And Trim(adR.jrR.IKwamok) = "03" Then
                    .Sw46 = "Y"
                    Select Case Trim(wjR.Jongbl)
                        Case "2", "7"
                            ' "V161" with a first diagnosis in "F20"–"F29" gives Sw47 "Y" and
                            ' blanks Sw3. Otherwise, admSpecialcode "B012" from msg4R with a code
                            ' in the listed ranges gives "E".
                            If UCase(.Sw8) = "V161" And Left(UCase(adR.jsR(1).skCode), 3) >= "F20" And Left(UCase(adR.jsR(1).skCode), 3) <= "F29" Then '정신과 관련 조건 추가(20103612)
                                .Sw47 = "Y"
                                .Sw3 = ""
                            ElseIf UCase(adR.msg4R.admSpecialcode) = "B012" And (Left(UCase(adR.jsR(1).skCode), 3) >= "F00" And Left(UCase(adR.jsR(1).skCode), 3) <= "F19" Or Left(UCase(adR.jsR(1).skCode), 3) >= "F30" And Left(UCase(adR.jsR(1).skCode), 3) <= "F99" Or Left(UCase(adR.jsR(1).skCode), 3) = "G40" Or Left(UCase(adR.jsR(1).skCode), 3) = "G41") Then
                                .Sw47 = "E"
                            End If
                    End Select
                End If

                ' Both site settings must be "Y". When jrEtc7 is empty or shorter than 21
                ' characters, Mid returns "", which differs from "00", so that part of the test is
                ' true.
                .Sw51 = ""
                '비대면 건강관리료 조건수정 20200804
                If UCase(WSREC.Setup238) = "Y" And Trim(WSREC.Setup50) = "Y" And (Trim(adR.jrR.Chojae) = "B" Or Trim(adR.jrR.Chojae) = "C") And Trim(adR.jrR.Weibgu) = "2" And Trim(adR.jrR.Ymd) >= "20170804" And (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And (Left(Trim(adR.jrR.jrEtc7), 6) <> "000000" Or Mid(Trim(adR.jrR.jrEtc7), 21, 2) <> "00") Then
                    .Sw51 = "Y"
                End If


                ',c.sw16 본내원 정액제 실시기관 퇴원건(검사외)
                aswR.Sw16 = ""
                ' Only aswR.Sw16 is reset beforehand, so .Sw16 keeps an earlier "Y" when this rule
                ' fails, while the caller's copy is blank.
                If Trim(adR.jrR.Ymd) >= "20171001" And UCase(.vCode) = "F021" And (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") Then
                    .Sw16 = "Y"
                    aswR.Sw16 = .Sw16
                End If

                .Sw52 = ""
                ' Sw52 needs vCode "F022" on a Weibgu "2" visit of type "04"/"05" after the
                ' cutoff.
                If Trim(adR.jrR.Weibgu) = "2" And (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And Trim(adR.jrR.Ymd) >= "20180101" And UCase(.vCode) = "F022" Then
                    .Sw52 = "Y"
                End If

                ' Sw39 "S" is assigned only when no earlier rule set Sw39. After the cutoff, type
                ' "04" with Gongsang "4", "7", "C", "E" or "F" is excluded, and vsCode "S029"
                ' joins "S002".
                If Trim(.Sw39) = "" Then
                    If Trim(adR.jrR.Ymd) < "20201101" Then
                        If (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And UCase(.vsCode) = "S002" Then .Sw39 = "S"
                    Else
                        If Trim(adR.jrR.Yuhyung) = "04" Then
                            Select Case UCase(adR.jrR.Gongsang)
                                Case "4", "7", "C", "E", "F"
                                Case Else
                                    Select Case UCase(.vsCode)
                                        Case "S002", "S029"
                                            .Sw39 = "S"
                                    End Select
                            End Select
                        End If
                    End If
                End If

                .opTestWork = ""
                ' As with Sw24, a WSREC.Local of "M" suppresses this flag.
                If UCase(WSREC.Local) <> "M" And Trim(adR.jrR.Yuhyung) = "04" And Trim(adR.jrR.Ymd) >= "20181001" And UCase(.vsCode) = "S011" Then
                    '외레정맥혈전증 재건검진, 외레경도인지장애 재건검진
                    .opTestWork = "Y"
                End If


                .chronicTestWork = ""
                .voucherTestWork = ""
                ' This window ends at the same cutoff where the 일차의료만성질환 block starts. For one
                ' visit date, the S012 code therefore feeds either chronicTestWork or that later
                ' block, never both.
                If Trim(adR.jrR.Ymd) >= "20190114" And UCase(WSREC.Local) <> "M" And Trim(adR.jrR.Weibgu) = "2" And (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And Trim(adR.jrR.Ymd) < "20240930" Then
                    '만성질환자 재건검진 20181001 MSDB 변경처리(만성질환자 검진; S012, 만성질환자 건강검진 바우처; S013)
                    If specialExist(adR.jsR, adR.jrR.Weibgu, adR.jrR.Ymd, "S012") Then .chronicTestWork = "Y"
                    If specialExist(adR.jsR, adR.jrR.Weibgu, adR.jrR.Ymd, "S013") Then .voucherTestWork = "Y"
                End If

                '주간,야간,휴일 환산지수 (집)
                If Not adR.chkR.pulvDay And Trim(adR.jrR.Pulv) = "1" Then adR.chkR.pulvDay = True '주간,야간,휴일 환산지수 플레그


                '조산(5)경우 주구분2(조건부호1)인 경우 새생아 입원(F023)건은 입원일수 제외
                .notAddIlsu = False
                ' For Weibgu "1", It21 "F023" sets notAddIlsu. For other Weibgu values,
                ' Specialcode "B014" in msg4R does, so that path depends on msg4R having been
                ' loaded above.
                If Trim(adR.jrR.Yuhyung) = "05" And Trim(adR.jrR.Ymd) >= "20190101" Then
                    If Trim(adR.jrR.Weibgu) = "1" Then
                        If Trim(itR.It21) = "F023" Then .notAddIlsu = True
                    Else
                        If UCase(adR.msg4R.Specialcode) = "B014" Then .notAddIlsu = True '신생아 정신질환자
                    End If
                End If
                aswR.notAddIlsu = .notAddIlsu

                .smartTestWork = ""
                If Trim(adR.jrR.Weibgu) = "2" And Trim(adR.jrR.Yuhyung) = "04" And Trim(adR.jrR.Ymd) >= "20190422" And UCase(.vsCode) = "S015" Then
                    '임신부스마트검진
                    .smartTestWork = "Y"
                End If
                .sisulOutCheck = ""
                ' smartTestWork is computed just before this test, so a Chojae "D" visit that is a
                ' smart test does not get sisulOutCheck.
                If Trim(adR.jrR.Weibgu) = "2" And (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And UCase(adR.jrR.Chojae) = "D" And UCase(.smartTestWork) <> "Y" Then
                    '20200106.부양가족출산부번호 입력및 청구생성시 단태로 표시 및 D.분만구분으로 처리될 경우 사유 입력
                    .sisulOutCheck = "Y"
                End If

                ' mediRePrescribe is decided by Sw21 "3", the value specialCheck left, on Weibgu
                ' "2" visits of type "04"/"05" after the cutoff.
                .mediRePrescribe = ""
                '의약품처방후20190926 사용기간 없어지는 약물(대상자에게 지급한 잔여 금액안에서 사용.)
                If Trim(adR.jrR.Weibgu) = "2" And (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And Trim(adR.jrR.Ymd) >= "20190926" And Trim(.Sw21) = "3" Then
                    .mediRePrescribe = "Y"
                End If

                ' 20150710 V011 단태아 및 쌍태아임신조건 제외
                .highRiskPregnant = ""
                ' Either vCode "F011" or itR.highRisk "1" (compared as trimmed text) sets
                ' highRiskPregnant for Weibgu "1".
                If Trim(adR.jrR.Weibgu) = "1" And (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And Trim(adR.jrR.Ymd) >= "20150701" _
                    And (UCase(.vCode) = "F011" Or Trim(itR.highRisk) = "1") Then
                    .highRiskPregnant = "Y"
                End If
                aswR.highRiskPregnant = .highRiskPregnant

                .choronaSupport = ""
                ' choronaSupport can be cleared again by the fastAntigenTest rule below, which
                ' runs later.
                If Trim(adR.jrR.Weibgu) = "2" And (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And UCase(.Sw21) = "5" Then
                    .choronaSupport = "Y"
                End If

                ' roomException is only raised, never lowered, here. Any listed flag or Gongsang
                ' code is enough. The Gongsang tested is the swR copy taken at the start, not a
                ' value rewritten later by the Z-code step.
                If UCase(.Sw57) = "Y" Or UCase(.Sw9) = "S" Or UCase(.Sw6) = "S" Or UCase(.Sw6) = "Y" Or UCase(.Sw3) = "S" Or UCase(.Sw4) = "Y" Or UCase(.Sw38) = "Y" Or UCase(.Sw9) = "Y" Or UCase(.Sw37) = "Y" Or UCase(.Sw16) = "Y" Or UCase(.Gongsang) = "4" Or UCase(.Gongsang) = "7" Or UCase(.Gongsang) = "C" Or UCase(.Gongsang) = "E" Or UCase(.Gongsang) = "F" Or (Trim(adR.jrR.Weibgu) = "1" AndAlso UCase(itR.It21) = "F014") Then
                    .roomException = True '20230915
                End If
                ' Every Yuhyung "05" visit gets roomException True regardless of the other flags.
                If Trim(adR.jrR.Yuhyung) = "05" Then .roomException = True
                aswR.roomException = .roomException

                .isInspect = False
                ' isInspect needs Jr1 "4" on a Weibgu "2" / "04" visit, excluding Gongsang "4" and
                ' "7".
                If Trim(adR.jrR.Weibgu) = "2" And Trim(adR.jrR.Yuhyung) = "04" And Not (Trim(adR.jrR.Gongsang) = "4" Or Trim(adR.jrR.Gongsang) = "7") And Trim(adR.jrR.Ymd) >= "20210802" And UCase(adR.jrR.Jr1) = "4" Then '' 20210706 자가검사키트
                    .isInspect = True
                End If

                '코로나 25-1업무 사전판단 지원 20220422 
                '1(1)
                .coronaHomeTherapy = ""
                ' The Jr1 value itself is kept in coronaHomeTheapyIndex, but only when the flag is
                ' set; otherwise the index keeps its earlier value.
                If Trim(adR.jrR.Weibgu) = "2" And (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And Trim(adR.jrR.Ymd) >= "20201925" And (Trim(adR.jrR.Jr1) = "5" Or Trim(adR.jrR.Jr1) = "7" Or Trim(adR.jrR.Jr1) = "8" Or Trim(adR.jrR.Jr1) = "9") Then
                    .coronaHomeTherapy = "Y"
                    .coronaHomeTheapyIndex = adR.jrR.Jr1
                End If

                '1(2)
                .coronaTherapyCenter = ""
                ' Unlike the neighbouring rules, this one has no date limit; Jr1 "6" alone decides
                ' it.
                If Trim(adR.jrR.Weibgu) = "2" And (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And Trim(adR.jrR.Jr1) = "6" Then
                    .coronaTherapyCenter = "Y"
                End If

                '1(3)
                .fastAntigenTest = ""
                If Trim(adR.jrR.Weibgu) = "2" And (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And Trim(adR.jrR.Ymd) >= "20220323" And Trim(adR.jrR.Jr1) = "A" Then
                    ' fastAntigenTest takes precedence over choronaSupport, which is blanked even
                    ' if the earlier rule set it.
                    .choronaSupport = ""
                    .fastAntigenTest = "Y"
                End If

                '1(4)
                .coronaConfrontationTherapy = ""
                If Trim(adR.jrR.Weibgu) = "2" And (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And UCase(adR.jrR.Jr1) = "C" Then
                    .coronaConfrontationTherapy = "Y"
                End If

                '1(5)
                .coronaSisulVisit = ""
                If Trim(adR.jrR.Weibgu) = "2" And (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And UCase(adR.jrR.Jr1) = "D" Then
                    .coronaSisulVisit = "Y"
                    ' Writing Jr2 "C" here lets the coronaTherapy step just below accept this
                    ' visit after its cutoff. For example, Jr1 "D" gives coronaTherapy "Y" at any
                    ' date, while Jr1 "5" after the cutoff needs the caller to have supplied Jr2
                    ' "C".
                    adR.jrR.Jr2 = "C"
                End If

                '1(6)
                .coronaTherapy = ""
                If UCase(.coronaHomeTherapy) = "Y" Or UCase(.coronaTherapyCenter) = "Y" Or UCase(.coronaConfrontationTherapy) = "Y" Or UCase(.coronaSisulVisit) = "Y" Then
                    If Trim(adR.jrR.Ymd) < "20220711" Then
                        .coronaTherapy = "Y"
                    Else
                        If UCase(adR.jrR.Jr2) = "C" Then .coronaTherapy = "Y"
                    End If
                End If

                '1(7)
                .coronaSisulTherapy = ""
                ' This rule and the two after it set coronaTherapy directly, because they come
                ' after the combined coronaTherapy step.
                If Trim(adR.jrR.Weibgu) = "2" And (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And Trim(adR.jrR.Ymd) >= "20220711" And UCase(adR.jrR.Jr1) = "E" Then
                    .coronaSisulTherapy = "Y"
                    .coronaTherapy = "Y"
                End If

                '1(8)
                .coronaOneStopTherapy = ""
                If Trim(adR.jrR.Weibgu) = "2" And (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And Trim(adR.jrR.Ymd) >= "20220727" And UCase(adR.jrR.Jr1) = "F" Then
                    .coronaOneStopTherapy = "Y"
                End If

                '1(9)
                .coronaPsySisulVisit = ""
                If Trim(adR.jrR.Weibgu) = "2" And (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And Trim(adR.jrR.Ymd) >= "20220801" And UCase(adR.jrR.Jr1) = "G" Then
                    .coronaPsySisulVisit = "Y"
                    .coronaTherapy = "Y"
                End If

                '1(10)
                .coronaJangSisulVisit = ""
                If Trim(adR.jrR.Weibgu) = "2" And (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And Trim(adR.jrR.Ymd) >= "20220801" And UCase(adR.jrR.Jr1) = "H" Then
                    .coronaJangSisulVisit = "Y"
                    .coronaTherapy = "Y"
                End If

                '# [OT-11] 한약제제(흑삼) 처방(W704) 추가 - 2024.04.29
                .herbsTestWork = ""
                ' herbsTestWork needs the herbs field "1" on a Weibgu "2" / "04" visit after the
                ' cutoff.
                If Trim(adR.jrR.Weibgu) = "2" And Trim(adR.jrR.Yuhyung) = "04" And Trim(adR.jrR.herbs) = "1" And Trim(adR.jrR.Ymd) >= "20240429" Then
                    .herbsTestWork = "Y"
                End If

                .장애인주치의 = ""
                .장애인주치의검진바우처 = ""
                ' The two flags are checked independently, so one visit can carry both S010 and
                ' S036.
                If Trim(adR.jrR.Ymd) >= "20210901" And Trim(adR.jrR.Weibgu) = "2" And (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") Then
                    '# [OT-2] 장애인주치의(S010) 추가 - 2021.09.13
                    If specialExist(adR.jsR, adR.jrR.Weibgu, adR.jrR.Ymd, "S010") Then .장애인주치의 = "Y"
                    '#  [OT-2] 장애인주치의 검진(S036) 추가 - 2021.09.13
                    If specialExist(adR.jsR, adR.jrR.Weibgu, adR.jrR.Ymd, "S036") Then .장애인주치의검진바우처 = "Y"

                End If

                ' For a Weibgu "1" visit with Jaboyn "3" and one of the listed Z codes, Gongsang
                ' "4" or "7" is reset to "0" on jrR and itR only. swR.Gongsang and aswR.Gongsang
                ' keep the value copied at the start, and Sw13 and its companion flag are cleared
                ' on both records.
                If Trim(adR.jrR.Weibgu) = "1" And Trim(itR.Jaboyn) = "3" And (Trim(itR.vCode) = "Z002" Or Trim(itR.vCode) = "Z005" Or Trim(itR.vCode) = "Z007" Or Trim(itR.vCode) = "Z008" Or Trim(itR.vCode) = "Z009") Then
                    Select Case Trim(adR.jrR.Gongsang)
                        Case "4", "7"
                            '사고로 인한 진료
                            adR.jrR.Gongsang = "0"
                            itR.Gongsang = "0"
                    End Select
                    '업무로 인한 비급여항목이 모두 비급여처리되더라도 건정보 조건에 사고번호가 입력되지 않는 경우 모자보건대상으로 잘못 청구되는 문제에 대하여 체크
                    If UCase(.Sw13) = "Y" Or UCase(.Sw13) = "S" Then
                        .Sw13 = ""
                        aswR.Sw13 = ""
                        .보훈감면환자 = ""
                        aswR.보훈감면환자 = ""
                    End If
                End If

                .일차의료방문진료시범사업 = ""
                .일차의료방문진료특정대상자 = ""
                '# [OT-15] 일차의료 방문진료 시범사업 대상자(S017), 특정대상자(S035) 추가(검사외) - 2022.02.10
                '# 장애인주치의(S010) 시범사업 종료예정 
                Dim s10IsYes As Boolean = specialExist(adR.jsR, adR.jrR.Weibgu, adR.jrR.Ymd, "S017")
                Dim s35IsYes As Boolean = specialExist(adR.jsR, adR.jrR.Weibgu, adR.jrR.Ymd, "S035")

                Dim s48 As Boolean = specialExist(adR.jsR, adR.jrR.Weibgu, adR.jrR.Ymd, "S048") '노인외래주치의(건강생활유지) 대상자 S048
                Dim s49 As Boolean = specialExist(adR.jsR, adR.jrR.Weibgu, adR.jrR.Ymd, "S049") '노인외래주치의(건강생활유지) 특정대상자 S049


                ' After the late cutoff, S017, S048 or S049 sets the program flag, and only S048
                ' or S049 also set the special-target flag. Otherwise the ElseIf applies: a visit
                ' on a late date without those codes falls through to it, but S035 no longer
                ' counts there because of its date limit, so only S017 can still set the flag.
                If Trim(adR.jrR.Ymd) >= "20241129" AndAlso Trim(adR.jrR.Weibgu) = "2" AndAlso (Trim(adR.jrR.Yuhyung) = "04" OrElse Trim(adR.jrR.Yuhyung) = "05") AndAlso (s10IsYes OrElse s48 OrElse s49) Then
                    .일차의료방문진료시범사업 = "Y"
                    If s48 OrElse s49 Then
                        .일차의료방문진료특정대상자 = "Y"
                    End If
                ElseIf UCase(WorkRecords(adR.jrR.Saup).kSetup10) <> "M" AndAlso Trim(adR.jrR.Ymd) >= "20200201" AndAlso Trim(adR.jrR.Weibgu) = "2" Then
                    If Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05" Then
                        If s10IsYes Or (s35IsYes And Trim(adR.jrR.Ymd) < "20241129") Then
                            .일차의료방문진료시범사업 = "Y"
                        End If
                    End If
                End If


                ' resClinic is taken unchanged from hinfoR.
                .resClinic = adR.hinfoR.hinfoResClinic
                .reInIndex = "0"
                ' itR.reInIndex is read as two flag characters. The first character "1" with an
                ' admission date equal to Ymd gives "1"; the second character "1" with itTeymd
                ' equal to Ymd gives "2". For "11" with Ibymd equal to Ymd, the first branch wins.
                ' An empty reInIndex fails the >= "00" test and leaves "0".
                If Trim(adR.jrR.Weibgu) = "1" AndAlso Trim(itR.reInIndex) >= "00" AndAlso Trim(itR.Ibymd) = Trim(adR.jrR.Ymd) AndAlso Left(itR.reInIndex, 1) = "1" Then                '**** 재입원사유코드(입원시 생성된 index조회 입원과 재입원 index및 비대상자 처리)
                    .reInIndex = "1"
                ElseIf Trim(adR.jrR.Weibgu) = "1" AndAlso Trim(itR.reInIndex) >= "00" AndAlso Trim(itR.itTeymd) = Trim(adR.jrR.Ymd) AndAlso Mid(itR.reInIndex, 2, 1) = "1" Then
                    .reInIndex = "2"
                End If
                ' 지역사회정신건강서비스 액션플랜 6-1. 신경정신과 전문의 등에 대한 보상방안 개선  20170406

                If Trim(adR.jrR.Weibgu) = "2" And (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And sanghaeExist(adR.jsR, "F") Then
                    ' Any Sw8 other than "V000" or "V010" sets the flag when sanghaeExist finds
                    ' "F". The flag is never cleared here.
                    Select Case UCase(adR.swR.Sw8)
                        Case "V000", "V010" '# 수정: 2021.02.17
                        Case Else
                            .외래산정특례협진여부 = "Y"
                    End Select

                End If
                ' 비대면진료시범사업 is only set, for Jr1 "I", and keeps its earlier value otherwise.
                If Trim(adR.jrR.Ymd) >= "20230601" And Trim(adR.jrR.Weibgu) = "2" And (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And UCase(adR.jrR.Jr1) = "I" Then
                    .비대면진료시범사업 = "Y"
                End If

                .자립준비대상자 = ""
                ' Mirrored to aswR like the other flags; it needs vCode "F028" on type "04" after
                ' the cutoff.
                If Trim(adR.jrR.Ymd) >= "20231201" And Trim(adR.jrR.Yuhyung) = "04" And UCase(.vCode) = "F028" Then
                    .자립준비대상자 = "Y"
                End If
                aswR.자립준비대상자 = .자립준비대상자


                ' F030 sets only 일차의료만성질환. S012 sets it together with the 시범사업 flag. Neither flag
                ' is cleared beforehand, so earlier values persist when the codes are absent.
                If Trim(adR.jrR.Ymd) >= "20240930" And UCase(WSREC.Local) <> "M" And Trim(adR.jrR.Weibgu) = "2" And (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") Then
                    If specialExist(adR.jsR, adR.jrR.Weibgu, adR.jrR.Ymd, "F030") Then
                        '# 일차의료만성질환 건강관리료 추가 2025.02.26 GTAS-29
                        .일차의료만성질환 = "Y"
                    End If


                    If specialExist(adR.jsR, adR.jrR.Weibgu, adR.jrR.Ymd, "S012") Then
                        .일차의료만성질환 = "Y"
                        .일차의료만성질환시범사업 = "Y"
                    End If

                End If
                .본인부담차등대상 = ""
                ' 본인부담차등대상 needs Age 18 or more, Gongje other than "1" and disNumber "1" on a
                ' Weibgu "2" / "04" visit.
                If Trim(adR.jrR.Weibgu) = "2" And Trim(adR.jrR.Yuhyung) = "04" And Trim(adR.jrR.Ymd) >= "20240701" And adR.jrR.Age >= 18 And Trim(adR.jrR.Gongje) <> "1" And Trim(adR.jrR.disNumber) = "1" Then
                    .본인부담차등대상 = "Y"
                End If


                .상종구조전환진료의뢰 = "" '2025.02.25, GTAS-57
                .상종구조전환회송관리 = "" '2025.02.25, GTAS-57
                ' S046 is checked for any Weibgu. For the 회송관리 flag, Weibgu "2" uses specialExist
                ' with "S047", while other Weibgu values read itR.vCode directly.
                If (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And Trim(adR.jrR.Ymd) >= "20250101" Then
                    If specialExist(adR.jsR, adR.jrR.Weibgu, adR.jrR.Ymd, "S046") Then
                        .상종구조전환진료의뢰 = "Y" '2025.02.25
                    End If
                    If Trim(adR.jrR.Weibgu) = "2" Then
                        If specialExist(adR.jsR, adR.jrR.Weibgu, adR.jrR.Ymd, "S047") Then
                            .상종구조전환회송관리 = "Y" '2025.02.25
                        End If
                    Else
                        If UCase(itR.vCode) = "S047" Then '2025.02.25 S046반송은 S046와 마찬가지로 반송자체로 취급하므로 서식확인 의미
                            .상종구조전환회송관리 = "Y"
                        End If
                    End If
                End If
                aswR.상종구조전환진료의뢰 = .상종구조전환진료의뢰 '2025.02.25
                aswR.상종구조전환회송관리 = .상종구조전환회송관리 '2025.02.25

                ' Bscode is split into its first three characters and the next four, so a code
                ' "ABC1234" is passed as "ABC" and "1234".
                itR.It23 = bsGubunSeek(Left(itR.Bscode, 3), Mid(itR.Bscode, 4, 4), adR.jrR.Ymd, itR.bsYewe, itR.deferBed, itR.notDeferBed, adR.cdsR.baseDS, adR.swR.bsType) '18.01.29

                ' The result is stored trimmed on itR.bsGubun and untrimmed on swR.bsGubun.
                itR.bsGubun = Trim(itR.It23)
                adR.swR.bsGubun = itR.It23
                adR.swR.bsYewe = itR.bsYewe
                ' Sw42 is copied from hinfoR.regionCheck2 as the final step of the block.
                adR.swR.Sw42 = adR.hinfoR.regionCheck2
            End With
        Catch ex As Exception
            ' An exception anywhere in the With block skips all later steps and passes the message
            ' to ErrLog2, so the records keep whatever was written before the failure.
            ErrLog2(ex.Message, True)
        End Try
    End Sub

End Class
