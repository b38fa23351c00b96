' Works out the patient-borne share of a medical-aid claim held in a totalRecord. Rates depend on
' the claim date, the age band and the eligibility flags in the swRecord, and every rate is read
' from the kbysR.KiYs table. For dates from 20070801, it first splits the total into general,
' material, psychiatric and request parts, each with its own rate. It then walks an ordered chain
' of flag checks, where the first match replaces that base result, and finally adds outpatient,
' corona and covid extras. Older dates use either one percentage or a flat amount capped at the
' total. Results return through the ByRef totR, with a category code in oJy and a three-character
' rate code in ackGubun.
Option Strict Off
Option Explicit On
Imports ixdeRelStructure
Imports pelnodexModCommon.modCommon '2017-10-10

Partial Public Class clsCalculate

	''' <summary>
	''' Each KiYs entry used here is divided by 100 before use, so these indices are treated as
	''' percentages. For age bands 1 to 3, KiYs(217)/100 further scales the rates. Ymd is compared
	''' as trimmed text, which orders correctly only for fixed-width yyyymmdd digits; an empty or
	''' short Ymd sorts below every date and takes the older-date branches. oJy and the totR fields
	''' are outputs.
	''' </summary>
	Private Sub bonCalculateWere04Country(ByRef totR As clsCalculateStructure.totalRecord, ByRef swR As clsCalculateStructure.swRecord, ByRef kbysR As clsCalculateStructure.kibonRecord, ByRef Ymd As String, ByRef oJy As String, ByRef Chojae As String)
		'01550 * 미혼모나 정신질환및 알콜중독자 구분 추가  2007.08.01
		totR.psyPercent = 0.2
		' Default category code; branches below overwrite it, and the last assignment on the path
		' taken is what the caller receives.
		oJy = "2"
        If Trim(Ymd) >= "20070801" Then
            '01600     본 보장에서 보장가구가 입원의료기관에서 치료받은 경우고 
            '01610     외래에서 치료받은 진료비를 통산하여 산정한다.
            '01630     건강장해인 경우 면제보장분은 본인이 부담한다.
            '01640       건강보장분에서 면제보장 본인부담분 50% 적용
            If totR.resClinicKumak > 0 Then
                ' resClinicKumak is taken out of the total so that the percentage rates skip it.
                ' It is put back after the Chojae check, with a flat 10% of it added to bonKumak.
                totR.chongKumak = totR.chongKumak - totR.resClinicKumak
            End If
            ' Age bands 1 to 3 scale every rate by KiYs(217)/100. Example: KiYs(3)=10 and
            ' KiYs(217)=50 give 10*0.5/100 = 0.05 for the general part, and the fixed psychiatric
            ' 0.2 becomes 0.1.
            If (swR.Nai >= 1) And (swR.Nai <= 3) Then
                totR.bonKumak = (totR.chongKumak - totR.jaeryoKumak - totR.psyChongKumak - totR.requestKumak) * (kbysR.KiYs(3) * (kbysR.KiYs(217) / 100) / 100) + totR.jaeryoKumak * (kbysR.KiYs(262) * (kbysR.KiYs(217) / 100) / 100) + totR.psyChongKumak * (0.2 * (kbysR.KiYs(217) / 100)) + totR.requestKumak * (0.3 * (kbysR.KiYs(217) / 100))
                totR.hyBonKumak = totR.hyChongKumak * (kbysR.KiYs(3) * (kbysR.KiYs(217) / 100) / 100)
                totR.psyBonKumak = totR.psyChongKumak * (0.2 * (kbysR.KiYs(217) / 100))
                ' Only the material share goes through RoundD; bonKumak keeps the unrounded
                ' material term, so the two need not match exactly.
                totR.jaeryoBon = RoundD(totR.jaeryoKumak * (kbysR.KiYs(262) * (kbysR.KiYs(217) / 100) / 100), 0, True, "")
                totR.requestBonKumak = totR.requestKumak * (0.3 * (kbysR.KiYs(217) / 100))

                ' bonPercent is the rate of the general part only; ctPercent mirrors it here, but
                ' the CT branches further down set their own.
                totR.bonPercent = kbysR.KiYs(3) * (kbysR.KiYs(217) / 100) / 100
                totR.ctPercent = totR.bonPercent
            Else
                ' The general part is the total less materials, psychiatric and request amounts,
                ' each charged at its own rate. Example: total 100000, materials 10000, psych
                ' 5000, request 0, KiYs(3)=10, KiYs(262)=20 gives 85000*0.1 + 10000*0.2 + 5000*0.2
                ' = 11500.
                totR.bonKumak = (totR.chongKumak - totR.jaeryoKumak - totR.psyChongKumak - totR.requestKumak) * (kbysR.KiYs(3) / 100) + totR.jaeryoKumak * (kbysR.KiYs(262) / 100) + totR.psyChongKumak * 0.2 + totR.requestKumak * 0.3
                totR.hyBonKumak = totR.hyChongKumak * (kbysR.KiYs(3) / 100)
                totR.psyBonKumak = totR.psyChongKumak * 0.2
                totR.jaeryoBon = RoundD(totR.jaeryoKumak * (kbysR.KiYs(262) / 100), 0, True, "")
                totR.requestBonKumak = totR.requestKumak * 0.3
                totR.bonPercent = kbysR.KiYs(3) / 100
                totR.ctPercent = totR.bonPercent
            End If

            ' cbonPercent is captured before the flag chain, so outpatient amounts added at the
            ' end use this base rate even when a later branch changes bonPercent. It is left
            ' untouched when outChongKumak is zero.
            If totR.outChongKumak > 0 Then '2017-06-21
                totR.cbonPercent = totR.bonPercent
                totR.cctPercent = totR.cbonPercent
            End If

            ' Material amount not borne by the patient: 10000 with jaeryoBon 2000 leaves 8000.
            totR.jaeryoChung = totR.jaeryoKumak - totR.jaeryoBon
            ' "0" plus the rate as two digits: bonPercent 0.05 gives "005", and 0.2 gives "020".
            totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            ' From 20080701, Chojae "D" drops the separate material and request rates. It applies
            ' KiYs(3), without age scaling, to everything but the psychiatric part, while
            ' jaeryoBon, jaeryoChung and requestBonKumak stay as set above.
            If Trim(Ymd) >= "20080701" And Trim(Chojae) = "D" Then
                '   근로능력이 높은 차상위 의료급여  2008.07.01
                totR.bonKumak = (totR.chongKumak - totR.psyChongKumak) * (kbysR.KiYs(3) / 100) + totR.psyChongKumak * 0.2
                totR.hyBonKumak = totR.hyChongKumak * (kbysR.KiYs(3) / 100)
                totR.psyBonKumak = totR.psyChongKumak * 0.2
                oJy = "3"
                totR.bonPercent = kbysR.KiYs(3) / 100
                totR.ctPercent = totR.bonPercent

                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            End If
            ' Restores resClinicKumak to the total and charges a flat 10% of it. Later branches
            ' that multiply the whole chongKumak by one rate apply that rate to this amount too,
            ' and the 10% charge is replaced.
            If totR.resClinicKumak > 0 Then
                totR.chongKumak = totR.chongKumak + totR.resClinicKumak
                totR.bonKumak = totR.bonKumak + totR.resClinicKumak * 0.1
            End If

            ' Ordered override chain: only the first matching condition applies, and it replaces
            ' the bonKumak built above. When Sahoiyn is "Y" or nothing matches, the base result
            ' and oJy stay.
            If Trim(swR.Sahoiyn) <> "Y" Then '018-06-19
                ' Sw6 "S" needs a date from 20091201. An earlier "S" fails the Sw6 "Y" test as
                ' well and continues down the chain.
                If Trim(Ymd) >= "20091201" And UCase(swR.Sw6) = "S" Then
                    '   08.12.01부터 의료급여 2종수급권자의 건강보험료 미납자 본인부담금 30%
                    totR.bonKumak = totR.chongKumak * (kbysR.KiYs(110) / 100)
                    totR.hyBonKumak = totR.hyChongKumak * (kbysR.KiYs(110) / 100)
                    oJy = "5"
                    totR.bonPercent = kbysR.KiYs(110) / 100
                    totR.ctPercent = totR.bonPercent

                    totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                    ' Flat-rate branches zero psyBonKumak, so psyChungKumak at the end equals the
                    ' full psyChongKumak.
                    totR.psyBonKumak = 0
                    totR.psyPercent = 0
                    totR.requestBonKumak = 0
                    '   부양의무우선
                ElseIf UCase(swR.Sw6) = "Y" Then
                    totR.bonKumak = totR.chongKumak * (kbysR.KiYs(197) / 100)
                    totR.hyBonKumak = totR.hyChongKumak * (kbysR.KiYs(197) / 100)
                    oJy = "5"
                    totR.bonPercent = kbysR.KiYs(197) / 100
                    totR.ctPercent = totR.bonPercent

                    totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                    totR.psyBonKumak = 0
                    totR.psyPercent = 0
                    totR.requestBonKumak = 0
                Else
                    ' Sw3 is tested here for "S" and further down for "Y"; the two values lead to
                    ' different branches.
                    If Trim(Ymd) >= "20090701" And UCase(swR.Sw3) = "S" Then
                        '   08.07.01부터 건강보험 본인부담상환금 대상자 건강생활유지비 30%
                        totR.bonKumak = totR.chongKumak * (kbysR.KiYs(68) / 100)
                        totR.hyBonKumak = totR.hyChongKumak * (kbysR.KiYs(68) / 100)
                        oJy = "5"
                        totR.bonPercent = kbysR.KiYs(68) / 100
                        totR.ctPercent = totR.bonPercent

                        totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                        totR.psyBonKumak = 0
                        totR.psyPercent = 0
                        totR.requestBonKumak = 0
                    Else
                        If UCase(swR.Sw44) = "Y" Then '북한이탈주민 => 8%이면 0.2 20%이면 0.1
                            totR.bonKumak = totR.chongKumak * 0.2
                            totR.hyBonKumak = totR.hyChongKumak * 0.2
                            oJy = "5"
                            totR.bonPercent = 0.2
                            totR.ctPercent = totR.bonPercent

                            totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                            totR.psyBonKumak = 0
                            totR.psyPercent = 0
                            totR.requestBonKumak = 0
                        Else
                            If UCase(swR.Sw45) = "Y" Then
                                ' The rate is 5% from 20200101 and 10% before that, giving
                                ' ackGubun "005" or "010".
                                If Trim(Ymd) >= "20200101" Then '2019-07-30
                                    totR.bonKumak = totR.chongKumak * 0.05
                                    totR.hyBonKumak = totR.hyChongKumak * 0.05
                                    totR.bonPercent = 0.05
                                Else
                                    totR.bonKumak = totR.chongKumak * 0.1
                                    totR.hyBonKumak = totR.hyChongKumak * 0.1
                                    totR.bonPercent = 0.1
                                End If

                                oJy = "5"
                                totR.ctPercent = totR.bonPercent

                                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                                totR.psyBonKumak = 0
                                totR.psyPercent = 0
                                totR.requestBonKumak = 0
                            Else
                                ' Only age band 1 from 20190101. The general part is charged a
                                ' flat, unscaled 10%, while the prescription, material and
                                ' psychiatric parts keep the KiYs(217) scaling; bonPercent reports
                                ' only the 0.1.
                                If Trim(Ymd) >= "20190101" And (swR.Nai = 1) Then
                                    '19.01.01이후 노인의료비본인부담경감 10% 해당금액은 0
                                    totR.bonKumak = (totR.chongKumak - totR.yeweYakKumak - totR.jaeryoKumak - totR.psyChongKumak) * (0.1) + totR.yeweYakKumak * (kbysR.KiYs(198) * (kbysR.KiYs(217) / 100) / 100) + totR.jaeryoKumak * (kbysR.KiYs(262) * (kbysR.KiYs(217) / 100) / 100) + totR.psyChongKumak * (0.2 * (kbysR.KiYs(217) / 100))
                                    totR.hyBonKumak = totR.hyChongKumak * (0.1)
                                    oJy = "5"
                                    totR.bonPercent = 0.1
                                    totR.ctPercent = totR.bonPercent

                                    totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                                    totR.psyBonKumak = 0
                                    totR.psyPercent = 0
                                    totR.requestBonKumak = 0
                                Else
                                    ' Sw7 applies only when WSREC.Yewe trims to empty. It rebuilds
                                    ' the base calculation with one more split, yeweYakKumak at
                                    ' KiYs(198). Because resClinicKumak was already added back, it
                                    ' is removed again here and re-added at the end, so its 10% is
                                    ' charged once.
                                    If UCase(swR.Sw7) = "Y" And Trim(WSREC.Yewe) = "" Then
                                        '7차수정추가 시설여부 100% 에서 90%으로 변경 읍면 0.15에서 0.1로 인하
                                        If totR.resClinicKumak > 0 Then
                                            totR.chongKumak = totR.chongKumak - totR.resClinicKumak
                                        End If

                                        If (swR.Nai >= 1) And (swR.Nai <= 3) Then
                                            ' Five parts (general, prescription, material,
                                            ' psychiatric and request), each at its own age-scaled
                                            ' rate.
                                            totR.bonKumak = (totR.chongKumak - totR.yeweYakKumak - totR.jaeryoKumak - totR.psyChongKumak - totR.requestKumak) * (kbysR.KiYs(3) * (kbysR.KiYs(217) / 100) / 100) + totR.yeweYakKumak * (kbysR.KiYs(198) * (kbysR.KiYs(217) / 100) / 100) + totR.jaeryoKumak * (kbysR.KiYs(262) * (kbysR.KiYs(217) / 100) / 100) + totR.psyChongKumak * (0.2 * (kbysR.KiYs(217) / 100)) + totR.requestKumak * (0.3 * (kbysR.KiYs(217) / 100))
                                            totR.hyBonKumak = totR.hyChongKumak * (kbysR.KiYs(3) * (kbysR.KiYs(217) / 100) / 100)
                                            totR.psyBonKumak = totR.psyChongKumak * (0.2 * (kbysR.KiYs(217) / 100))
                                            totR.jaeryoBon = RoundD(totR.jaeryoKumak * (kbysR.KiYs(262) * (kbysR.KiYs(217) / 100) / 100), 0, True, "")
                                            totR.toyakBon = RoundD(totR.yeweYakKumak * (kbysR.KiYs(198) * (kbysR.KiYs(217) / 100) / 100), 0, True, "")
                                            totR.requestBonKumak = totR.requestKumak * (0.3 * (kbysR.KiYs(217) / 100))
                                            totR.bonPercent = kbysR.KiYs(3) * (kbysR.KiYs(217) / 100) / 100
                                            totR.ctPercent = totR.bonPercent
                                        Else
                                            totR.bonKumak = (totR.chongKumak - totR.yeweYakKumak - totR.jaeryoKumak - totR.psyChongKumak - totR.requestKumak) * (kbysR.KiYs(3) / 100) + totR.yeweYakKumak * (kbysR.KiYs(198) / 100) + totR.jaeryoKumak * (kbysR.KiYs(262) / 100) + totR.psyChongKumak * 0.2 + totR.requestKumak * 0.3
                                            totR.hyBonKumak = totR.hyChongKumak * (kbysR.KiYs(3) / 100)
                                            totR.psyBonKumak = totR.psyChongKumak * 0.2
                                            totR.jaeryoBon = RoundD(totR.jaeryoKumak * (kbysR.KiYs(262) / 100), 0, True, "")
                                            totR.toyakBon = RoundD(totR.yeweYakKumak * (kbysR.KiYs(198) / 100), 0, True, "")
                                            totR.requestBonKumak = totR.requestKumak * 0.3
                                            totR.bonPercent = kbysR.KiYs(3) / 100
                                            totR.ctPercent = totR.bonPercent
                                        End If
                                        totR.jaeryoChung = totR.jaeryoKumak - totR.jaeryoBon
                                        totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                                        ' Prescription amount not borne by the patient, the
                                        ' counterpart of jaeryoChung.
                                        totR.toyakChung = totR.yeweYakKumak - totR.toyakBon
                                        oJy = "4"
                                        If totR.resClinicKumak > 0 Then
                                            totR.chongKumak = totR.chongKumak + totR.resClinicKumak
                                            totR.bonKumak = totR.bonKumak + totR.resClinicKumak * 0.1
                                        End If
                                    Else
                                        ' Any one of the five flags set to "Y" selects this
                                        ' branch. bonKumak is zeroed first because it is then
                                        ' built by accumulation: the CT share, then the rest.
                                        If UCase(Trim(swR.Tusukyn)) = "Y" _
                                            Or UCase(Trim(swR.Noonyn)) = "Y" _
                                            Or UCase(Trim(swR.Gajungyn)) = "Y" _
                                            Or UCase(Trim(swR.Hyupjinyn)) = "Y" _
                                            Or UCase(Trim(swR.Sw3)) = "Y" Then
                                            '부양의무우선 수급권자
                                            'WERE04국가유공자
                                            '8
                                            If totR.resClinicKumak > 0 Then
                                                totR.chongKumak = totR.chongKumak - totR.resClinicKumak
                                            End If
                                            totR.bonKumak = 0
                                            ' CTkumak is recomputed from CT1 + CT2 and passed
                                            ' through RoundD only when it is already positive; a
                                            ' zero or negative value is used as is in the
                                            ' subtraction below. The CT share is charged at
                                            ' KiYs(3), and the rest at KiYs(8).
                                            If totR.CTkumak > 0 Then
                                                totR.CTkumak = totR.CT1 + totR.CT2
                                                totR.CTkumak = RoundD(totR.CTkumak, 0, True, "-")
                                                If (swR.Nai >= 1) And (swR.Nai <= 3) Then
                                                    totR.bonKumak = totR.bonKumak + totR.CTkumak * (kbysR.KiYs(3) * (kbysR.KiYs(217) / 100) / 100)
                                                    totR.ctPercent = kbysR.KiYs(3) * (kbysR.KiYs(217) / 100) / 100
                                                Else
                                                    totR.bonKumak = totR.bonKumak + totR.CTkumak * (kbysR.KiYs(3) / 100)
                                                    totR.ctPercent = kbysR.KiYs(3) / 100
                                                End If
                                            End If
                                            If (swR.Nai >= 1) And (swR.Nai <= 3) Then
                                                ' The remainder excludes CT and psychiatric amounts.
                                                ' Example outside the age band: total 50000, CT
                                                ' 20000, psych 0, KiYs(3)=10, KiYs(8)=5 gives
                                                ' 20000*0.1 + 30000*0.05 = 3500.
                                                totR.bonKumak = totR.bonKumak + (totR.chongKumak - totR.CTkumak - totR.psyChongKumak) * (kbysR.KiYs(8) * (kbysR.KiYs(217) / 100) / 100) + totR.psyChongKumak * (0.2 * (kbysR.KiYs(217) / 100))
                                                totR.hyBonKumak = totR.hyChongKumak * (kbysR.KiYs(8) * (kbysR.KiYs(217) / 100) / 100)
                                                totR.psyBonKumak = totR.psyChongKumak * (0.2 * (kbysR.KiYs(217) / 100))
                                                '왜4번 예외는 의료급여비중 8%비율로 계산 근로능력자에 의료급여비증 20%로
                                                totR.bonPercent = kbysR.KiYs(8) * (kbysR.KiYs(217) / 100) / 100
                                            Else
                                                totR.bonKumak = totR.bonKumak + (totR.chongKumak - totR.CTkumak - totR.psyChongKumak) * (kbysR.KiYs(8) / 100) + totR.psyChongKumak * 0.2
                                                totR.hyBonKumak = totR.hyChongKumak * (kbysR.KiYs(8) / 100)
                                                totR.psyBonKumak = totR.psyChongKumak * 0.2
                                                totR.bonPercent = kbysR.KiYs(8) / 100
                                            End If
                                            oJy = "1"
                                            totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                                            ' The psyBonKumak computed just above is replaced by
                                            ' zero, so the psychiatric charge stays inside
                                            ' bonKumak but is not reported separately.
                                            totR.psyBonKumak = 0
                                            totR.psyPercent = 0
                                            totR.requestBonKumak = 0
                                            If totR.resClinicKumak > 0 Then
                                                totR.chongKumak = totR.chongKumak + totR.resClinicKumak
                                                totR.bonKumak = totR.bonKumak + totR.resClinicKumak * 0.1
                                            End If
                                        Else
                                            ' 30% on the non-psychiatric part and 20% on the
                                            ' psychiatric part. hyBonKumak is not recomputed and
                                            ' keeps the value from the base calculation.
                                            If UCase(swR.Sw16) = "Y" Then '2016년 국가유공자 본인부담금 30% 경감
                                                If totR.resClinicKumak > 0 Then
                                                    totR.chongKumak = totR.chongKumak - totR.resClinicKumak
                                                End If
                                                totR.bonKumak = (totR.chongKumak - totR.psyChongKumak) * 0.3 + totR.psyChongKumak * 0.2
                                                totR.psyBonKumak = totR.psyChongKumak * 0.2
                                                totR.bonPercent = 0.3
                                                totR.ctPercent = totR.bonPercent
                                                oJy = "5"
                                                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                                                totR.requestBonKumak = 0
                                                If totR.resClinicKumak > 0 Then
                                                    totR.chongKumak = totR.chongKumak + totR.resClinicKumak
                                                    totR.bonKumak = totR.bonKumak + totR.resClinicKumak * 0.1
                                                End If
                                                '14-01-10
                                            ElseIf UCase(swR.자립준비대상자) = "Y" Then
                                                ' This branch uses 14% on the total but 10% on
                                                ' hyChongKumak, and returns oJy "2". psyBonKumak and
                                                ' psyPercent keep their earlier values.
                                                totR.bonKumak = totR.chongKumak * (0.14)
                                                totR.hyBonKumak = totR.hyChongKumak * (0.1)
                                                oJy = "2"
                                                totR.bonPercent = 0.14
                                                totR.ctPercent = totR.bonPercent

                                                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                                                totR.requestBonKumak = 0
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' Runs after every branch, so the outpatient amount is charged on top of whatever the
            ' chain produced, at the cbonPercent fixed before the chain.
            If totR.outChongKumak > 0 Then '2017-06-21
                totR.bonKumak = totR.bonKumak + (totR.outChongKumak * totR.cbonPercent)
            End If

            If totR.covidChongKumak > 0 Then '2017-06-21
                ' Uses the final bonPercent, unlike the outpatient charge, and is reported
                ' separately rather than added to bonKumak.
                totR.covidBonKumak = totR.covidChongKumak * totR.bonPercent
            End If

            ' Psychiatric amount not borne by the patient; it equals psyChongKumak wherever
            ' psyBonKumak was zeroed.
            totR.psyChungKumak = totR.psyChongKumak - totR.psyBonKumak
            ' 코로나 19 치료비 * 2020/02/05
            If totR.coronaKumak > 0 Then
                '~     ariA중 coronaar/gita*.2=>suga
                totR.bonKumak = totR.bonKumak + (totR.coronaKumak * 0.2)
            End If
        ElseIf totR.chongKumak > kbysR.KiYs(2) Then
            oJy = "2"
            totR.bonKumak = totR.chongKumak * (kbysR.KiYs(3) / 100)
            totR.bonPercent = kbysR.KiYs(3) / 100
            totR.ctPercent = totR.bonPercent
            totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            ' When Sahoiyn is not "Y", the first match among Sw6, Sw7 with an empty Yewe, and the
            ' five flags overrides the result; each sets oJy "1".
            If Trim(swR.Sahoiyn) <> "Y" Then
                If UCase(swR.Sw6) = "Y" Then
                    totR.bonKumak = totR.chongKumak * (kbysR.KiYs(197) / 100)
                    oJy = "1"
                    totR.bonPercent = kbysR.KiYs(197) / 100
                    totR.ctPercent = totR.bonPercent
                    totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                ElseIf UCase(swR.Sw7) = "Y" And Trim(WSREC.Yewe) = "" Then
                    totR.bonKumak = (totR.chongKumak - totR.yeweYakKumak) * (kbysR.KiYs(3) / 100)
                    totR.bonKumak = totR.bonKumak + totR.yeweYakKumak * (kbysR.KiYs(198) / 100)
                    oJy = "1"
                    totR.toyakBon = RoundD(totR.yeweYakKumak * (kbysR.KiYs(198) / 100), 0, True, "")
                    totR.toyakChung = totR.yeweYakKumak - totR.toyakBon
                    totR.bonPercent = kbysR.KiYs(3) / 100
                    totR.ctPercent = totR.bonPercent
                    totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                ElseIf UCase(Trim(swR.Tusukyn)) = "Y" _
                    Or UCase(Trim(swR.Noonyn)) = "Y" _
                    Or UCase(Trim(swR.Gajungyn)) = "Y" _
                    Or UCase(Trim(swR.Hyupjinyn)) = "Y" _
                    Or UCase(Trim(swR.Sw3)) = "Y" Then
                    totR.bonKumak = 0
                    ' Same CT split as the newer path but without age scaling. ctPercent stays
                    ' KiYs(3)/100 either way, while bonPercent becomes KiYs(8)/100.
                    If totR.CTkumak > 0 Then
                        totR.CTkumak = totR.CT1 + totR.CT2
                        totR.CTkumak = RoundD(totR.CTkumak, 0, True, "-")
                        totR.bonKumak = totR.bonKumak + totR.CTkumak * (kbysR.KiYs(3) / 100)
                        totR.ctPercent = kbysR.KiYs(3) / 100
                    End If
                    totR.bonKumak = totR.bonKumak + (totR.chongKumak - totR.CTkumak) * (kbysR.KiYs(8) / 100)
                    oJy = "1"
                    totR.bonPercent = kbysR.KiYs(8) / 100
                    totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                End If
            End If
        Else
            ' Totals up to KiYs(2) before 20070801 pay a flat KiYs(4), capped at the total: a
            ' total of 3000 with KiYs(4)=5000 gives 3000. bonIndex "1" marks the flat amount,
            ' ackGubun is fixed at "090", and bonPercent is set here only when Sw6 applies.
            oJy = "3"
            totR.bonKumak = kbysR.KiYs(4)
            If totR.chongKumak < kbysR.KiYs(4) Then
                totR.bonKumak = totR.chongKumak
            End If
            totR.bonIndex = "1"
            totR.ackGubun = "090"
            ' Sw6 "Y" replaces the flat amount with a percentage, without the Sahoiyn check used
            ' elsewhere, and sets bonIndex back to "0".
            If UCase(swR.Sw6) = "Y" Then
                totR.bonKumak = totR.chongKumak * (kbysR.KiYs(197) / 100)
                oJy = "1"
                totR.bonIndex = "0"
                totR.bonPercent = kbysR.KiYs(197) / 100
                totR.ctPercent = totR.bonPercent
                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            End If
        End If

    End Sub

End Class
