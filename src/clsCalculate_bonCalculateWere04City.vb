Imports pelnodexModCommon

Partial Public Class clsCalculate
    ''' <summary>
    ''' Computes the patient share for services dated 20070801 or later, with a simpler scheme for
    ''' earlier dates. All results go back through totR and oJy. psyPercent and oJy start as
    ''' defaults, and a matching status below overwrites them.
    ''' </summary>
    Private Sub bonCalculateWere04City(ByRef totR As ixdeRelStructure.clsCalculateStructure.totalRecord, ByRef swR As ixdeRelStructure.clsCalculateStructure.swRecord, ByRef kbysR As ixdeRelStructure.clsCalculateStructure.kibonRecord, ByRef Ymd As String, ByRef oJy As String, ByRef Chojae As String)

        ' Branches that clear the psy share reset psyPercent to 0. These are the date-bound Sw6
        ' "S", Sw6 "Y", the date-bound Sw3 "S", Sw44, Sw45, the 2019 Nai 1 case and the Tusukyn
        ' group. The Chojae "D" step, the Sw7, Sw16 and 자립준비대상자 branches, and the whole older
        ' scheme leave it at 0.2.
        totR.psyPercent = 0.2

        ' Later code can change oJy. Chojae "D" sets "3", Sw7 sets "4", the Tusukyn group sets
        ' "1", most other statuses set "5", and 자립준비대상자 sets "2" again. In the older scheme every
        ' matching status sets "1". With no match, the value stays "2".
        oJy = "2"

        ' Dates are compared as strings, so Ymd must be fixed-width yyyyMMdd digits for this
        ' ordering to hold.
        If Trim(Ymd) >= "20070801" Then
            ' resClinicKumak is taken out first, so none of the rates below apply to it. It is
            ' added back after the Chojae step and charged at a flat 10%. For example, chongKumak
            ' 100000 with resClinicKumak 20000 gives an 80000 base plus 2000.
            If totR.resClinicKumak > 0 Then totR.chongKumak = totR.chongKumak - totR.resClinicKumak  '20060807 추가


            ' For Nai 1 to 3 every rate is scaled by KiYs(217). For example, KiYs(3)=30 and
            ' KiYs(217)=70 give 30*(70/100)/100 = 0.21.
            If swR.Nai >= 1 And swR.Nai <= 3 Then
                ' Each part has its own rate: the remainder uses KiYs(3), jaeryo uses KiYs(262),
                ' psy a fixed 20% and request a fixed 30%. Only jaeryoBon is rounded here.
                totR.bonKumak = (totR.chongKumak - totR.jaeryoKumak - totR.psyChongKumak - totR.requestKumak) * (kbysR.KiYs(3) * (kbysR.KiYs(217) / 100) / 100) + totR.jaeryoKumak * (kbysR.KiYs(262) * (kbysR.KiYs(217) / 100) / 100) + totR.psyChongKumak * (0.2 * (kbysR.KiYs(217) / 100)) + totR.requestKumak * (0.3 * (kbysR.KiYs(217) / 100))
                ' hyChongKumak is a separate total with its own patient share. It gets only the
                ' remainder rate and is not part of bonKumak.
                totR.hyBonKumak = totR.hyChongKumak * (kbysR.KiYs(3) * (kbysR.KiYs(217) / 100) / 100)
                ' This equals the psy term inside bonKumak above, left unrounded.
                totR.psyBonKumak = totR.psyChongKumak * (0.2 * (kbysR.KiYs(217) / 100))
                totR.jaeryoBon = modCommon.RoundD(totR.jaeryoKumak * (kbysR.KiYs(262) * (kbysR.KiYs(217) / 100) / 100), 0, True, "")
                totR.requestBonKumak = totR.requestKumak * (0.3 * (kbysR.KiYs(217) / 100))
                ' bonPercent holds only the remainder rate, not the blended rate of bonKumak. With
                ' KiYs(3)=30 and KiYs(217)=70 it is 0.21, so ackGubun becomes "021".
                totR.bonPercent = kbysR.KiYs(3) * (kbysR.KiYs(217) / 100) / 100
                totR.ctPercent = totR.bonPercent
            Else
                ' Example with KiYs(3)=30, KiYs(262)=20, chongKumak 100000, jaeryoKumak 10000,
                ' psyChongKumak 5000 and requestKumak 0. This gives 85000*0.3 + 10000*0.2 +
                ' 5000*0.2 = 25500 + 2000 + 1000 = 28500.
                totR.bonKumak = (totR.chongKumak - totR.jaeryoKumak - totR.psyChongKumak - totR.requestKumak) * (kbysR.KiYs(3) / 100) + totR.jaeryoKumak * (kbysR.KiYs(262) / 100) + totR.psyChongKumak * 0.2 + totR.requestKumak * 0.3
                totR.hyBonKumak = totR.hyChongKumak * (kbysR.KiYs(3) / 100)
                totR.psyBonKumak = totR.psyChongKumak * 0.2
                totR.jaeryoBon = modCommon.RoundD(totR.jaeryoKumak * (kbysR.KiYs(262) / 100), 0, True, "")
                totR.requestBonKumak = totR.requestKumak * 0.3
                totR.bonPercent = kbysR.KiYs(3) / 100
                totR.ctPercent = totR.bonPercent
            End If

            ' cbonPercent is copied here, before the Chojae and status overrides. The out amount
            ' added near the end is therefore charged at this base rate, even when a status later
            ' changes bonPercent.
            If totR.outChongKumak > 0 Then
                totR.cbonPercent = totR.bonPercent
                totR.cctPercent = totR.cbonPercent
            End If


            ' The claim part is the remainder after the rounded patient part, so the two always
            ' add up to jaeryoKumak exactly.
            totR.jaeryoChung = totR.jaeryoKumak - totR.jaeryoBon
            ' Gives "0" plus the percent as two digits, so 0.3 gives "030" and 0.05 gives "005".
            ' It is three characters only while the percent is below 100.
            totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")

            ' Chojae "D" uses one rate without the KiYs(217) scaling, even for Nai 1 to 3.
            ' jaeryoBon, jaeryoChung and requestBonKumak keep the values set above.
            If Trim(Ymd) >= "20080701" And Trim(Chojae) = "D" Then  '초재산 0(나라 100%)
                ' Only psy is split out here. jaeryoKumak and requestKumak stay inside the
                ' remainder and are charged at KiYs(3).
                totR.bonKumak = (totR.chongKumak - totR.psyChongKumak) * (kbysR.KiYs(3) / 100) + totR.psyChongKumak * 0.2
                totR.hyBonKumak = totR.hyChongKumak * (kbysR.KiYs(3) / 100)
                totR.psyBonKumak = totR.psyChongKumak * 0.2
                ' A matching status in the chain below can still replace this "3".
                oJy = "3"
                totR.bonPercent = kbysR.KiYs(3) / 100
                totR.ctPercent = totR.bonPercent
                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            End If
            ' From here on chongKumak is the full total again. Any branch below that works on the
            ' reduced base must subtract resClinicKumak again and add it back at the end.
            ' Otherwise the 10% charge would be lost or counted twice.
            If totR.resClinicKumak > 0 Then
                totR.chongKumak = totR.chongKumak + totR.resClinicKumak
                totR.bonKumak = totR.bonKumak + totR.resClinicKumak * 0.1
            End If
            ' The statuses form one ElseIf chain, so the first match wins and the order sets the
            ' priority. Sahoiyn "Y" skips the whole chain.
            If Trim(swR.Sahoiyn) <> "Y" Then   '사회보장수혜자 본인부담금 미징수 2006.09.27
                ' Sw6 "S" is tested before Sw6 "Y". Before 20091201, an "S" value matches neither
                ' Sw6 test and falls through to the later ones.
                If Trim(Ymd) >= "20091201" And UCase(swR.Sw6) = "S" Then '2009-09-01
                    ' The whole chongKumak, including any restored resClinicKumak, is charged at
                    ' one rate, and the psy and request shares are cleared.
                    totR.bonKumak = totR.chongKumak * (kbysR.KiYs(110) / 100)
                    ' hyBonKumak uses the same single rate as bonKumak.
                    totR.hyBonKumak = totR.hyChongKumak * (kbysR.KiYs(110) / 100)
                    oJy = "5"
                    totR.bonPercent = kbysR.KiYs(110) / 100
                    totR.ctPercent = totR.bonPercent
                    totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                    ' With psyBonKumak at 0, psyChungKumak at the end becomes the whole
                    ' psyChongKumak.
                    totR.psyBonKumak = 0
                    totR.psyPercent = 0
                    ' jaeryoBon and jaeryoChung keep their values from above, even though this
                    ' bonKumak no longer uses KiYs(262).
                    totR.requestBonKumak = 0
                ElseIf UCase(swR.Sw6) = "Y" Then '20060925
                    ' This is the same single-rate pattern as the Sw6 "S" case, with KiYs(197) as
                    ' the rate.
                    totR.bonKumak = totR.chongKumak * (kbysR.KiYs(197) / 100)
                    totR.hyBonKumak = totR.hyChongKumak * (kbysR.KiYs(197) / 100)
                    oJy = "5"
                    totR.bonPercent = kbysR.KiYs(197) / 100
                    totR.ctPercent = totR.bonPercent
                    totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                    totR.psyBonKumak = 0
                    totR.psyPercent = 0
                    totR.requestBonKumak = 0

                ElseIf Trim(Ymd) >= "20090701" And UCase(swR.Sw3) = "S" Then '지진피해자
                    ' Only Sw3 "S" from 20090701 lands here. Sw3 "Y" is handled in the Tusukyn
                    ' group further down.
                    totR.bonKumak = totR.chongKumak * (kbysR.KiYs(68) / 100) '20200401
                    totR.hyBonKumak = totR.hyChongKumak * (kbysR.KiYs(68) / 100)
                    oJy = "5"
                    totR.bonPercent = kbysR.KiYs(68) / 100
                    totR.ctPercent = totR.bonPercent
                    totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                    totR.psyBonKumak = 0
                    totR.psyPercent = 0
                    totR.requestBonKumak = 0
                ElseIf UCase(swR.Sw44) = "Y" Then
                    ' A fixed 20% gives ackGubun "020".
                    totR.bonKumak = totR.chongKumak * 0.2
                    totR.hyBonKumak = totR.hyChongKumak * 0.2
                    oJy = "5"
                    totR.bonPercent = 0.2
                    totR.ctPercent = totR.bonPercent
                    totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                    totR.psyBonKumak = 0
                    totR.psyPercent = 0
                    totR.requestBonKumak = 0
                ElseIf UCase(swR.Sw45) = "Y" Then '신규 희귀난치 20190101
                    ' Sw45 uses 5% for dates from 20200101 and 10% before that.
                    If Trim(Ymd) >= "20200101" Then
                        ' 0.05 formats to "05", so ackGubun is "005".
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
                ElseIf Trim(Ymd) >= "20190101" And swR.Nai = 1 Then             '2019-01-01 0세 심리지료 10% 본인부담 추가
                    ' The remainder is charged at a flat 10%. yeweYakKumak, jaeryoKumak and
                    ' psyChongKumak keep their own rates scaled by KiYs(217). requestKumak is not
                    ' split out, so it falls under the 10%. With KiYs(217)=70, for example, the
                    ' psy rate is 0.2*0.7 = 0.14.
                    totR.bonKumak = (totR.chongKumak - totR.yeweYakKumak - totR.jaeryoKumak - totR.psyChongKumak) * 0.1 + totR.yeweYakKumak * (kbysR.KiYs(198) * (kbysR.KiYs(217) / 100) / 100) + totR.jaeryoKumak * (kbysR.KiYs(262) * (kbysR.KiYs(217) / 100) / 100) + totR.psyChongKumak * (0.2 * (kbysR.KiYs(217) / 100))
                    totR.hyBonKumak = totR.hyChongKumak * 0.1                   '홑벌이 금액
                    oJy = "5"
                    totR.bonPercent = 0.1
                    totR.ctPercent = totR.bonPercent
                    totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                    totR.psyBonKumak = 0
                    totR.psyPercent = 0
                    totR.requestBonKumak = 0
                ElseIf UCase(swR.Sw7) = "Y" And Trim(WSREC.Yewe) = "" Then         '장애인 연수요금
                    ' resClinicKumak was restored above, so it is removed again here. This gives
                    ' the same base as the first pass, and it is restored at the end of this
                    ' branch.
                    If totR.resClinicKumak > 0 Then
                        totR.chongKumak = totR.chongKumak - totR.resClinicKumak  '20060807 추가
                    End If
                    If swR.Nai >= 1 And swR.Nai <= 3 Then
                        ' This repeats the first-pass formula and also splits yeweYakKumak at
                        ' KiYs(198), scaled like the other parts.
                        totR.bonKumak = (totR.chongKumak - totR.yeweYakKumak - totR.jaeryoKumak - totR.psyChongKumak - totR.requestKumak) * (kbysR.KiYs(3) * (kbysR.KiYs(217) / 100) / 100) + totR.yeweYakKumak * (kbysR.KiYs(198) * (kbysR.KiYs(217) / 100) / 100) + totR.jaeryoKumak * (kbysR.KiYs(262) * (kbysR.KiYs(217) / 100) / 100) + totR.psyChongKumak * (0.2 * (kbysR.KiYs(217) / 100)) + totR.requestKumak * (0.3 * (kbysR.KiYs(217) / 100))
                        totR.hyBonKumak = totR.hyChongKumak * (kbysR.KiYs(3) * (kbysR.KiYs(217) / 100) / 100)
                        totR.psyBonKumak = totR.psyChongKumak * (0.2 * (kbysR.KiYs(217) / 100))
                        totR.jaeryoBon = modCommon.RoundD(totR.jaeryoKumak * (kbysR.KiYs(262) * (kbysR.KiYs(217) / 100) / 100), 0, True, "")
                        ' toyakBon is rounded on its own. toyakChung takes the remainder below, so
                        ' the two always add up to yeweYakKumak.
                        totR.toyakBon = modCommon.RoundD(totR.yeweYakKumak * (kbysR.KiYs(198) * (kbysR.KiYs(217) / 100) / 100), 0, True, "")
                        totR.requestBonKumak = totR.requestKumak * (0.3 * (kbysR.KiYs(217) / 100))
                        totR.bonPercent = kbysR.KiYs(3) * (kbysR.KiYs(217) / 100) / 100
                        totR.ctPercent = totR.bonPercent
                    Else
                        totR.bonKumak = (totR.chongKumak - totR.yeweYakKumak - totR.jaeryoKumak - totR.psyChongKumak - totR.requestKumak) * (kbysR.KiYs(3) / 100) + totR.yeweYakKumak * (kbysR.KiYs(198) / 100) + totR.jaeryoKumak * (kbysR.KiYs(262) / 100) + totR.psyChongKumak * 0.2 + totR.requestKumak * 0.3
                        totR.hyBonKumak = totR.hyChongKumak * (kbysR.KiYs(3) / 100)
                        totR.psyBonKumak = totR.psyChongKumak * 0.2
                        totR.jaeryoBon = modCommon.RoundD(totR.jaeryoKumak * (kbysR.KiYs(262) / 100), 0, True, "")
                        totR.toyakBon = modCommon.RoundD(totR.yeweYakKumak * (kbysR.KiYs(198) / 100), 0, True, "")
                        totR.requestBonKumak = totR.requestKumak * 0.3
                        totR.bonPercent = kbysR.KiYs(3) / 100
                        totR.ctPercent = totR.bonPercent
                    End If

                    totR.jaeryoChung = totR.jaeryoKumak - totR.jaeryoBon
                    totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                    totR.toyakChung = totR.yeweYakKumak - totR.toyakBon
                    ' Only this branch sets oJy to "4".
                    oJy = "4"
                    If totR.resClinicKumak > 0 Then
                        totR.chongKumak = totR.chongKumak + totR.resClinicKumak
                        totR.bonKumak = totR.bonKumak + totR.resClinicKumak * 0.1

                    End If                                                     '20060807 추가
                ElseIf UCase(Trim(swR.Tusukyn)) = "Y" Or _
                      UCase(Trim(swR.Noonyn)) = "Y" Or _
                      UCase(Trim(swR.Gajungyn)) = "Y" Or _
                      UCase(Trim(swR.Hyupjinyn)) = "Y" Or _
                      UCase(Trim(swR.Sw3)) = "Y" Then
                    ' bonKumak starts from zero. The CT part is charged at KiYs(3) and the rest at
                    ' KiYs(8).
                    If totR.resClinicKumak > 0 Then totR.chongKumak = totR.chongKumak - totR.resClinicKumak  '20060807 추가
                    ' Resetting to 0 drops everything computed above. bonKumak is then built only
                    ' from the CT part and the remainder.
                    totR.bonKumak = 0
                    ' The test uses the incoming CTkumak, and only then is the value rebuilt from
                    ' CT1 + CT2. When CTkumak is 0 or less it is left as is and still subtracted
                    ' below. For example, CT1 30000 and CT2 20000 give 50000, and with KiYs(3)=30
                    ' that adds 15000.
                    If totR.CTkumak > 0 Then                             '20060301
                        totR.CTkumak = totR.CT1 + totR.CT2
                        totR.CTkumak = modCommon.RoundD(totR.CTkumak, 0, True, "-")
                        If swR.Nai >= 1 And swR.Nai <= 3 Then
                            totR.bonKumak = totR.bonKumak + totR.CTkumak * (kbysR.KiYs(3) * (kbysR.KiYs(217) / 100) / 100)
                            ' ctPercent changes only when there is a CT amount. Otherwise it keeps
                            ' the value from the first pass or the Chojae step.
                            totR.ctPercent = kbysR.KiYs(3) * (kbysR.KiYs(217) / 100) / 100
                        Else
                            totR.bonKumak = totR.bonKumak + totR.CTkumak * (kbysR.KiYs(3) / 100)
                            totR.ctPercent = kbysR.KiYs(3) / 100
                        End If
                    End If                                                     '20060301
                    If swR.Nai >= 1 And swR.Nai <= 3 Then
                        ' The remainder excludes both CT and psy. Continuing the example without
                        ' age scaling: chongKumak 150000, CTkumak 50000, psy 0 and KiYs(8)=20 give
                        ' 100000*0.2 = 20000, for a total of 35000.
                        totR.bonKumak = totR.bonKumak + (totR.chongKumak - totR.CTkumak - totR.psyChongKumak) * (kbysR.KiYs(8) * (kbysR.KiYs(217) / 100) / 100) + totR.psyChongKumak * (0.2 * (kbysR.KiYs(217) / 100))
                        totR.hyBonKumak = totR.hyChongKumak * (kbysR.KiYs(8) * (kbysR.KiYs(217) / 100) / 100)
                        totR.psyBonKumak = totR.psyChongKumak * (0.2 * (kbysR.KiYs(217) / 100))
                        ' bonPercent, and so ackGubun, reflect the KiYs(8) rate, not the CT rate.
                        totR.bonPercent = kbysR.KiYs(8) * (kbysR.KiYs(217) / 100) / 100
                    Else
                        totR.bonKumak = totR.bonKumak + (totR.chongKumak - totR.CTkumak - totR.psyChongKumak) * (kbysR.KiYs(8) / 100) + totR.psyChongKumak * 0.2
                        totR.hyBonKumak = totR.hyChongKumak * (kbysR.KiYs(8) / 100)
                        totR.psyBonKumak = totR.psyChongKumak * 0.2
                        totR.bonPercent = kbysR.KiYs(8) / 100
                    End If
                    oJy = "1"
                    totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                    ' The psyBonKumak just computed is cleared again here, so psyChungKumak at the
                    ' end becomes the whole psyChongKumak.
                    totR.psyBonKumak = 0
                    totR.psyPercent = 0
                    totR.requestBonKumak = 0
                    If totR.resClinicKumak > 0 Then
                        totR.chongKumak = totR.chongKumak + totR.resClinicKumak
                        totR.bonKumak = totR.bonKumak + totR.resClinicKumak * 0.1
                    End If                                                     '20060807 추가

                ElseIf UCase(swR.Sw16) = "Y" Then ' 일시적가정위탁아동
                    If totR.resClinicKumak > 0 Then totR.chongKumak = totR.chongKumak - totR.resClinicKumak  '20060807 추가
                    ' hyBonKumak is not set in this branch and keeps its earlier value. Example:
                    ' chongKumak 100000 with psyChongKumak 10000 gives 90000*0.3 + 2000 = 29000.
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
                    End If                                                     '20060807 추가
                ElseIf UCase(swR.자립준비대상자) = "Y" Then
                    ' The rate is 14%, but hyBonKumak uses 10%, and psyBonKumak keeps the value
                    ' from above.
                    totR.bonKumak = totR.chongKumak * 0.14   '20200101 0.4에서 0.14 변경
                    totR.hyBonKumak = totR.hyChongKumak * 0.1                    '2019-01-01 자립준비대상자 홑벌이 10%
                    ' "2" is the same value as the default set at the top.
                    oJy = "2"
                    totR.bonPercent = 0.14
                    totR.ctPercent = totR.bonPercent
                    totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                    totR.requestBonKumak = 0
                End If
            End If
            ' This runs after the status chain so the out amount is added whatever branch was
            ' taken.
            If totR.outChongKumak > 0 Then                               '20060301
                ' This uses cbonPercent, which was copied before the overrides. It is not the
                ' bonPercent chosen by the status chain.
                totR.bonKumak = totR.bonKumak + totR.outChongKumak * totR.cbonPercent  '2011.09.09 2005년부터 사용하지 않았는데 다시 사용해야 해서 살림..
            End If                                                     '20060301
            ' This uses the final bonPercent, so it must stay after every override.
            If totR.covidChongKumak > 0 Then
                ' covidBonKumak is kept separate and is not added to bonKumak. For example, 10000
                ' at a final bonPercent of 0.14 gives 1400.
                totR.covidBonKumak = totR.covidChongKumak * totR.bonPercent
            End If
            ' psyChungKumak is worked out once, after all branches, so it reflects whichever
            ' psyBonKumak the last branch left.
            totR.psyChungKumak = totR.psyChongKumak - totR.psyBonKumak
            ' A flat 20% is added last, with no age or status adjustment.
            If totR.coronaKumak > 0 Then
                ' Unlike the covid share, this amount goes straight into bonKumak.
                totR.bonKumak = totR.bonKumak + totR.coronaKumak * 0.2
            End If
        Else
            ' Before 20010701, a KiYs(3) charge plus the full jinKumak applies only when the
            ' amount above jinKumak exceeds KiYs(2). A zero or negative difference charges all of
            ' chongKumak. Between those two cases bonKumak keeps its incoming value.
            If Trim(Ymd) < "20010701" Then
                ' Example with KiYs(2)=10000, KiYs(3)=30, chongKumak 20000 and jinKumak 5000. The
                ' difference is 15000, which is above 10000, so bonKumak = 4500 + 5000 = 9500. A
                ' difference of 8000 would leave bonKumak unchanged.
                If totR.chongKumak - totR.jinKumak > kbysR.KiYs(2) Then
                    totR.bonKumak = (totR.chongKumak - totR.jinKumak) * (kbysR.KiYs(3) / 100)
                    totR.bonKumak = totR.bonKumak + totR.jinKumak
                End If
                If totR.chongKumak - totR.jinKumak <= 0 Then
                    totR.bonKumak = totR.chongKumak
                End If
                ' bonPercent is set to KiYs(3) in every case, including when bonKumak was left
                ' unchanged or set to the full chongKumak.
                totR.bonPercent = kbysR.KiYs(3) / 100
                totR.ctPercent = totR.bonPercent
                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            Else
                ' From 20010701 up to 20070801, chongKumak is charged at one flat KiYs(3) rate,
                ' with no threshold.
                totR.bonKumak = totR.chongKumak * (kbysR.KiYs(3) / 100)
                totR.bonPercent = kbysR.KiYs(3) / 100
                totR.ctPercent = totR.bonPercent
                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            End If
            ' In this older scheme every matching status sets oJy to "1", and the psy, jaeryo and
            ' request parts are not split out.
            If Trim(swR.Sahoiyn) <> "Y" Then   '사회보장수혜자 본인부담금 미징수 2006.09.27
                ' This chain checks fewer statuses than the newer one: there are no Sw6 "S", Sw3
                ' "S", Sw44, Sw45, Sw16 or 자립준비대상자 cases.
                If UCase(swR.Sw6) = "Y" Then
                    totR.bonKumak = totR.chongKumak * (kbysR.KiYs(197) / 100)
                    oJy = "1"
                    totR.bonPercent = kbysR.KiYs(197) / 100
                    totR.ctPercent = totR.bonPercent
                    totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                ElseIf UCase(swR.Sw7) = "Y" And Trim(WSREC.Yewe) = "" Then         '장애인 연수요금
                    ' Only yeweYakKumak is split out. Everything else is charged at KiYs(3) with
                    ' no age scaling.
                    totR.bonKumak = (totR.chongKumak - totR.yeweYakKumak) * (kbysR.KiYs(3) / 100)
                    totR.bonKumak = totR.bonKumak + totR.yeweYakKumak * (kbysR.KiYs(198) / 100)
                    oJy = "1"
                    ' toyakBon is rounded here, while the yeweYak term added to bonKumak above
                    ' stays unrounded.
                    totR.toyakBon = modCommon.RoundD(totR.yeweYakKumak * (kbysR.KiYs(198) / 100), 0, True, "")
                    totR.toyakChung = totR.yeweYakKumak - totR.toyakBon
                    totR.bonPercent = kbysR.KiYs(3) / 100
                    totR.ctPercent = totR.bonPercent
                    totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                ElseIf UCase(Trim(swR.Tusukyn)) = "Y" Or _
                      UCase(Trim(swR.Noonyn)) = "Y" Or _
                      UCase(Trim(swR.Gajungyn)) = "Y" Or _
                      UCase(Trim(swR.Hyupjinyn)) = "Y" Or _
                      UCase(Trim(swR.Sw3)) = "Y" Then
                    ' This follows the same CT rebuild as the newer scheme, without KiYs(217)
                    ' scaling or a psy split.
                    totR.bonKumak = 0
                    If totR.CTkumak > 0 Then                             '20060301
                        totR.CTkumak = totR.CT1 + totR.CT2
                        totR.CTkumak = modCommon.RoundD(totR.CTkumak, 0, True, "-")
                        totR.bonKumak = totR.bonKumak + totR.CTkumak * (kbysR.KiYs(3) / 100)
                        totR.ctPercent = kbysR.KiYs(3) / 100
                    End If                                                     '20060301

                    ' When CTkumak is 0 or less, the whole chongKumak minus that value is charged
                    ' at KiYs(8), and ctPercent keeps its earlier value.
                    totR.bonKumak = totR.bonKumak + (totR.chongKumak - totR.CTkumak) * (kbysR.KiYs(8) / 100)
                    oJy = "1"
                    ' ackGubun follows KiYs(8), not the CT rate.
                    totR.bonPercent = kbysR.KiYs(8) / 100
                    totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                End If
            End If
        End If
    End Sub
End Class
