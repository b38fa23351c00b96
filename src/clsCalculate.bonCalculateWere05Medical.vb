' Splits a visit total into a share held in totR.bonKumak and claimable parts, using rates and
' fixed amounts from kbysR.KiYs and flags from swR. bonCalculateWere05Medical picks a rule set by
' Jongbl and writes the share, bonPercent, ctPercent, ackGubun, bonIndex and side amounts into
' totR, returning a code through the ByRef oJy. bonCalculateBohoon4 reads the share already in
' bonKumak, rounds it and, by swR.Sw25, derives chungKumak, bChungKumak and the pBonKumak split
' from it. Ymd is an 8-digit yyyymmdd string compared as text, which orders dates correctly only
' while every value has that exact form.
Option Strict Off
Option Explicit On

Imports MySql.Data.MySqlClient
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon
Imports pelnodexModels
Imports System.Data.SqlClient
Imports System.Math
Imports pelnodexVarSetup

Partial Public Class clsCalculate

    ''' <summary>
    ''' Jongbl values other than 1, 2, 4, 5, 6, 7 and 9, after Trim, change nothing except oJy.
    ''' </summary>
    Private Sub bonCalculateWere05Medical(ByRef totR As totalRecord, ByRef swR As swRecord, ByRef kbysR As kibonRecord, ByRef Ymd As String, ByRef oJy As String, ByRef Chojae As String, ByRef Jongbl As String, ByRef bonGubun As String)
        ' oJy defaults to "2". Later branches overwrite it: "3" for fixed-amount results, "4" for
        ' Chojae D under Jongbl 1, and "5" or "1" for some rate categories.
        oJy = "2"
        If Trim(Jongbl) = "1" Then
            ' Before the cutoff the whole total is charged at KiYs(5) percent and the method
            ' returns at once, skipping the fixed-amount logic and the later coronaKumak
            ' surcharge.
            If Trim(Ymd) < "20070701" Then
                totR.bonKumak = totR.chongKumak * (kbysR.KiYs(5) / 100)
                totR.bonPercent = kbysR.KiYs(5) / 100
                totR.ctPercent = totR.bonPercent
                ' ackGubun is "0" followed by the rate as a two-digit percent: with KiYs(5) = 20,
                ' bonPercent is 0.2 and ackGubun becomes "020".
                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                Exit Sub
            End If

            ' Either flag gives a zero share. covidBonKumak is then also zero, because it
            ' multiplies by the zero bonPercent.
            If Trim(bonGubun) = "1" Or UCase(swR.Gajungyn) = "Y" Then     '주야간 80%
                totR.bonKumak = 0
                totR.bonPercent = 0
                totR.ctPercent = totR.bonPercent
                totR.ackGubun = "000"
                If totR.covidChongKumak > 0 Then
                    totR.covidBonKumak = totR.covidChongKumak * totR.bonPercent
                End If
            Else
                ' On the fixed-amount path the share is rebuilt from zero as a CT portion plus
                ' fixed KiYs amounts, not as a percentage of chongKumak.
                totR.bonKumak = 0
                If totR.CTkumak > 0 Then
                    ' CTkumak is recomputed from CT2 + CT1 and passed through RoundD before the
                    ' KiYs(216) rate is applied. ctPercent is left unchanged when CTkumak is zero.
                    totR.CTkumak = totR.CT2 + totR.CT1
                    totR.CTkumak = RoundD(totR.CTkumak, 0, True, "-")
                    totR.bonKumak = totR.bonKumak + totR.CTkumak * (kbysR.KiYs(216) / 100) ' 100% 부담
                    totR.ctPercent = kbysR.KiYs(216) / 100
                End If
                totR.ackGubun = "090"
                oJy = "3"
                ' When the COVID-19 test flag is Y, several steps are skipped: the KiYs(215)
                ' amount, the Chojae D replacement, the prescription deduction and the Hyupjinyn
                ' override below.
                If UCase(swR.코로나19진단검사여부) <> "Y" Then
                    totR.bonKumak = totR.bonKumak + kbysR.KiYs(215)
                    If Trim(Ymd) >= "20080701" And Trim(Chojae) = "D" Then
                        ' Chojae "D" from the cutoff replaces the running total with KiYs(67),
                        ' discarding the CT share and KiYs(215) added above.
                        totR.bonKumak = kbysR.KiYs(67)
                        oJy = "4"
                    End If
                    ' The deduction applies when Cherbang is Y or, from the cutoff on, whenever
                    ' Outyn is not Y. The deducted KiYs(111) is also stored in yakKumak.
                    If UCase(Trim(swR.Cherbang)) = "Y" Or (Trim(Ymd) >= "20080401" And UCase(swR.Outyn) <> "Y") Then        '처방전 본인부담 추가
                        totR.yakKumak = kbysR.KiYs(111)
                        totR.bonKumak = totR.bonKumak - totR.yakKumak
                    End If
                End If
                ' npInjKumak is charged at its own rate, 5% from the cutoff and 10% before.
                ' npInjBon keeps that part and npInjChung the rest: 20000 gives 1000 and 19000
                ' after the cutoff.
                If totR.npInjKumak > 0 Then '''2011.07.15 추가한것, 주사료 건보부담 90%
                    If Trim(Ymd) >= "20210420" Then   ''2021. 4.20 주사료 공단 부담 10%->5%로 변경
                        totR.bonKumak = totR.bonKumak + totR.npInjKumak * 0.05
                        totR.npInjBon = totR.npInjKumak * 0.05
                    Else
                        totR.bonKumak = totR.bonKumak + totR.npInjKumak * 0.1
                        totR.npInjBon = totR.npInjKumak * 0.1
                    End If
                    totR.npInjChung = totR.npInjKumak - totR.npInjBon
                End If

                If UCase(swR.코로나19진단검사여부) <> "Y" Then
                    ' Hyupjinyn H replaces everything summed so far, including the injection part,
                    ' with KiYs(9) percent of chongKumak. It also restores the rate form of
                    ' ackGubun and oJy "2", while npInjBon and npInjChung keep their values.
                    If UCase(swR.Hyupjinyn) = "H" Then          ''혈전전문의료기관 93%로 계산
                        totR.bonKumak = totR.chongKumak * (kbysR.KiYs(9) / 100)
                        totR.bonPercent = kbysR.KiYs(9) / 100
                        totR.ctPercent = totR.bonPercent
                        totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                        oJy = "2"
                    End If
                End If

                ' The cap runs only when coronaChongKumak is zero: a share of 3500 against a
                ' chongKumak of 3000 becomes 3000. yakKumak is cleared when chungKumak is zero.
                If totR.coronaChongKumak = 0 Then
                    If totR.chongKumak < totR.bonKumak Then
                        totR.bonKumak = totR.chongKumak
                    End If

                    If totR.chungKumak = 0 Then
                        totR.yakKumak = 0
                    End If
                End If

                totR.bonIndex = "1"

                ' For COVID amounts the whole fixed-path share is copied into covidBonKumak rather
                ' than taken as a percentage.
                If totR.covidChongKumak > 0 Then
                    totR.covidBonKumak = totR.bonKumak
                End If
            End If

            ' The 20% coronaKumak surcharge comes after the cap, so it can lift bonKumak above
            ' chongKumak. It applies to both Jongbl 1 sub-paths but not to the early return.
            If totR.coronaKumak > 0 Then    '코로나 환자 관련 계산
                totR.bonKumak = totR.bonKumak + totR.coronaKumak * 0.2    '코로나 환자 관리비 본인부담 20%
            End If

        ElseIf Trim(Jongbl) = "4" Or Trim(Jongbl) = "5" Or Trim(Jongbl) = "6" Or Trim(Jongbl) = "9" Then
            If UCase(swR.Sw51) = "Y" And totR.trafficKumak > 0 Then
                ' With Sw51 Y and a positive trafficKumak, that amount leaves the base: chongKumak
                ' 10000, trafficKumak 2000 and KiYs(5) 20 give 1600. This branch is never capped
                ' at chongKumak.
                totR.bonKumak = (totR.chongKumak - totR.trafficKumak) * (kbysR.KiYs(5) / 100)
            Else
                totR.bonKumak = totR.chongKumak * (kbysR.KiYs(5) / 100)
            End If

            If totR.coronaKumak > 0 Then    '코로나 환자 관련 계산
                totR.bonKumak = totR.bonKumak + totR.coronaKumak * 0.2    '코로나 환자 관리비 본인부담 20%
            End If

            totR.bonPercent = kbysR.KiYs(5) / 100
            totR.ctPercent = totR.bonPercent
            totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            If totR.covidChongKumak > 0 Then
                totR.covidBonKumak = totR.covidChongKumak * totR.bonPercent
            End If
        ElseIf Trim(Jongbl) = "2" Or Trim(Jongbl) = "7" Then
            ' Any of three conditions selects the fixed-amount path: Sw3 Y without Gajungyn when
            ' KiYs(67) is positive, Sw3 S from the cutoff, or Sw6 Y/S with Sw8 V193 or V194.
            ' Everything else takes the percentage path below.
            If (UCase(swR.Sw3) = "Y" And UCase(swR.Gajungyn) <> "Y" And kbysR.KiYs(67) > 0) Or (Trim(Ymd) >= "20090701" And UCase(swR.Sw3) = "S") Or ((UCase(swR.Sw6) = "Y" Or UCase(swR.Sw6) = "S") And (UCase(swR.Sw8) = "V193" Or UCase(swR.Sw8) = "V194")) Then   '야간휴일가산 입원전일 포함  2009.07.01
                totR.bonKumak = 0
                If totR.CTkumak > 0 Then
                    totR.CTkumak = totR.CT2 + totR.CT1
                    totR.CTkumak = RoundD(totR.CTkumak, 0, True, "-")
                    ' outCTKumak is removed before the category rate and added back afterwards at
                    ' KiYs(12) percent. For example, CTkumak 10000 with outCTKumak 2000 puts 8000
                    ' at the category rate and 2000 at KiYs(12), and CTkumak ends at 10000 again.
                    If totR.outCTKumak > 0 Then
                        totR.CTkumak = totR.CTkumak - totR.outCTKumak
                    End If
                    ' The first matching category sets the CT rate, in this order: Nai = 1 from
                    ' the cutoff, Sw6 S from its cutoff, Sw6 Y, Sw3 S, Sw44 or Sw45, and otherwise
                    ' KiYs(12).
                    If Trim(Ymd) >= "20190101" And swR.Nai = 1 Then     '2019.1.1  만성질환자
                        totR.bonKumak = totR.bonKumak + totR.CTkumak * 0.05
                        totR.ctPercent = 0.05
                    Else
                        If Trim(Ymd) >= "20100101" And (UCase(swR.Sw6) = "S") Then
                            totR.bonKumak = totR.bonKumak + totR.CTkumak * (kbysR.KiYs(110) / 100) '장애인 100% 부담
                            totR.ctPercent = kbysR.KiYs(110) / 100
                        ElseIf UCase(swR.Sw6) = "Y" Then
                            totR.bonKumak = totR.bonKumak + totR.CTkumak * (kbysR.KiYs(197) / 100)  '의료급여 (입원시 3, 외래 1,2 종대상자) 100% 부담  2009.09.01
                            totR.ctPercent = kbysR.KiYs(197) / 100
                        ElseIf UCase(swR.Sw3) = "S" Then
                            totR.bonKumak = totR.bonKumak + totR.CTkumak * (kbysR.KiYs(68) / 100) ' 6 세 미만 아동   90% 부담
                            totR.ctPercent = kbysR.KiYs(68) / 100
                        ElseIf UCase(swR.Sw44) = "Y" Or UCase(swR.Sw45) = "Y" Then    ''  차상위, 차상위장애 종대상자 100% 부담  2009.07.01
                            totR.bonKumak = totR.bonKumak + totR.CTkumak * (0.05)
                            totR.ctPercent = (0.05)
                        Else
                            totR.bonKumak = totR.bonKumak + totR.CTkumak * (kbysR.KiYs(12) / 100)
                            totR.ctPercent = kbysR.KiYs(12) / 100
                        End If
                    End If

                    If totR.outCTKumak > 0 Then
                        totR.CTkumak = totR.CTkumak + totR.outCTKumak
                        totR.cctPercent = kbysR.KiYs(12) / 100
                        totR.bonKumak = totR.bonKumak + totR.outCTKumak * totR.cctPercent
                    End If
                End If
                ' For Nai = 1 from the cutoff no fixed amount is added. The CT share stays in
                ' bonKumak while bonPercent, bonIndex and ackGubun show zero.
                If Trim(Ymd) >= "20190101" And swR.Nai = 1 Then     '2019.1.1  만성질환자
                    totR.bonIndex = "0"
                    totR.bonPercent = 0
                    totR.ackGubun = "000"
                    If totR.covidChongKumak > 0 Then
                        totR.covidBonKumak = totR.covidChongKumak * totR.bonPercent
                    End If
                Else
                    ' Otherwise KiYs(67) is added, and Chojae D replaces the total with KiYs(67)
                    ' alone, dropping the CT share. The prescription deduction here does not
                    ' record yakKumak.
                    totR.bonKumak = totR.bonKumak + kbysR.KiYs(67)
                    totR.ackGubun = "090"
                    If Trim(Ymd) >= "20080701" And Trim(Chojae) = "D" Then
                        totR.bonKumak = kbysR.KiYs(67)
                    End If

                    If UCase(Trim(swR.Cherbang)) = "Y" Or (Trim(Ymd) >= "20080401" And UCase(swR.Outyn) <> "Y") Then        '처방전 본인부담 추가
                        totR.bonKumak = totR.bonKumak - kbysR.KiYs(111)
                    End If

                    totR.bonIndex = "1"
                    If totR.covidChongKumak > 0 Then
                        totR.covidBonKumak = totR.bonKumak
                    End If
                End If
                ' The injection part is added after the fixed amounts, so it also sits on top of
                ' the Chojae D replacement.
                If totR.npInjKumak > 0 Then '''2011.07.15 추가한것, 주사료 건보부담 90%
                    If Trim(Ymd) >= "20210420" Then   ''2021. 4.20 주사료 공단 부담 10%->5%로 변경
                        totR.bonKumak = totR.bonKumak + totR.npInjKumak * 0.05
                        totR.npInjBon = totR.npInjKumak * 0.05
                    Else
                        totR.bonKumak = totR.bonKumak + totR.npInjKumak * 0.1
                        totR.npInjBon = totR.npInjKumak * 0.1
                    End If
                    totR.npInjChung = totR.npInjKumak - totR.npInjBon
                End If
                ' Sw28 Y from the cutoff clears the share and rates computed above, including the
                ' injection part, although npInjBon and npInjChung keep their values.
                If (Trim(Ymd) >= "20131001" And UCase(swR.Sw28) = "Y") Then   '다른 의료기관 통원  2013.09.26
                    totR.bonKumak = 0
                    totR.bonPercent = 0
                    totR.ctPercent = 0
                    totR.bonIndex = 0
                    totR.ackGubun = "000"
                    If totR.covidChongKumak > 0 Then
                        totR.covidBonKumak = totR.covidChongKumak * totR.bonPercent
                    End If
                End If
                oJy = "3"
            Else
                ' On the percentage path the first matching category wins. All except Gajungyn add
                ' to whatever bonKumak held on entry, while Gajungyn assigns it. The base excludes
                ' npInjKumak, which is charged later, and hyBonKumak applies the same rate to
                ' hyChongKumak.
                If Trim(Ymd) >= "20190101" And swR.Nai = 1 Then     '2019.1.1  만성질환자
                    totR.bonKumak = totR.bonKumak + (totR.chongKumak - totR.npInjKumak) * 0.05
                    totR.hyBonKumak = totR.hyChongKumak * 0.05
                    oJy = "5"
                    totR.bonPercent = 0.05
                    totR.ctPercent = totR.bonPercent
                    totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                ElseIf UCase(swR.Gajungyn) = "Y" Then           ''	자동차의료비 적용대상
                    totR.bonKumak = (totR.chongKumak - totR.npInjKumak) * (kbysR.KiYs(10) / 100)
                    totR.hyBonKumak = totR.hyChongKumak * (kbysR.KiYs(10) / 100)
                    oJy = "1"
                    totR.bonPercent = kbysR.KiYs(10) / 100
                    totR.ctPercent = totR.bonPercent
                    totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                ElseIf UCase(swR.Sw47) = "Y" Then
                    totR.bonKumak = totR.bonKumak + (totR.chongKumak - totR.npInjKumak) * 0.05
                    totR.hyBonKumak = totR.hyChongKumak * 0.05
                    oJy = "5"
                    totR.bonPercent = 0.05
                    totR.ctPercent = totR.bonPercent
                    totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                ElseIf UCase(swR.Sw47) = "E" Then
                    totR.bonKumak = totR.bonKumak + (totR.chongKumak - totR.npInjKumak) * 0.1
                    totR.hyBonKumak = totR.hyChongKumak * 0.1
                    oJy = "5"
                    totR.bonPercent = 0.1
                    totR.ctPercent = totR.bonPercent
                    totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                ElseIf Trim(Ymd) >= "20100101" And UCase(swR.Sw6) = "S" Then
                    If UCase(swR.Sw51) = "Y" And totR.trafficKumak > 0 Then
                        totR.bonKumak = totR.bonKumak + (totR.chongKumak - totR.npInjKumak - totR.trafficKumak) * kbysR.KiYs(110) / 100 '장애인 100% 부담
                    Else
                        totR.bonKumak = totR.bonKumak + (totR.chongKumak - totR.npInjKumak) * kbysR.KiYs(110) / 100 '장애인 100% 부담
                    End If
                    totR.hyBonKumak = totR.hyChongKumak * (kbysR.KiYs(110) / 100)
                    totR.bonPercent = kbysR.KiYs(110) / 100
                    totR.ctPercent = totR.bonPercent
                    oJy = "5"
                    totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                ElseIf UCase(swR.Sw6) = "Y" Then
                    If UCase(swR.Sw51) = "Y" And totR.trafficKumak > 0 Then
                        totR.bonKumak = totR.bonKumak + (totR.chongKumak - totR.npInjKumak - totR.trafficKumak) * kbysR.KiYs(197) / 100   '의료급여 (입원시 3, 외래 1,2 종대상자) 100% 부담  2009.09.01
                    Else
                        totR.bonKumak = totR.bonKumak + (totR.chongKumak - totR.npInjKumak) * kbysR.KiYs(197) / 100   '의료급여 (입원시 3, 외래 1,2 종대상자) 100% 부담  2009.09.01
                    End If
                    totR.hyBonKumak = totR.hyChongKumak * (kbysR.KiYs(197) / 100)
                    totR.bonPercent = kbysR.KiYs(197) / 100
                    totR.ctPercent = totR.bonPercent
                    oJy = "5"
                    totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                ElseIf UCase(swR.Hyupjinyn) = "H" Then          ''혈전전문의료기관 93%로 계산
                    totR.bonKumak = totR.bonKumak + (totR.chongKumak - totR.npInjKumak) * (kbysR.KiYs(10) / 100)
                    totR.hyBonKumak = totR.hyChongKumak * (kbysR.KiYs(10) / 100)
                    totR.bonPercent = kbysR.KiYs(10) / 100
                    totR.ctPercent = totR.bonPercent
                    oJy = "1"
                    totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                ElseIf UCase(swR.Sw44) = "Y" Or UCase(swR.Sw45) = "Y" Then    ''  차상위, 차상위장애 종대상자 100% 부담  2009.07.01
                    totR.bonKumak = totR.bonKumak + (totR.chongKumak - totR.npInjKumak) * (0.05)
                    totR.hyBonKumak = totR.hyChongKumak * (0.05)
                    totR.bonPercent = (0.05)
                    totR.ctPercent = totR.bonPercent
                    oJy = "5"
                    totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                Else
                    ' The default category uses KiYs(6) percent. For example, chongKumak 10000,
                    ' npInjKumak 1000, trafficKumak 2000 with Sw51 Y, and KiYs(6) 30 add 2100.
                    If UCase(swR.Sw51) = "Y" And totR.trafficKumak > 0 Then
                        totR.bonKumak = totR.bonKumak + (totR.chongKumak - totR.npInjKumak - totR.trafficKumak) * kbysR.KiYs(6) / 100           ''''50%부담 totalCalculate bon계산때 구함.
                    Else
                        totR.bonKumak = totR.bonKumak + (totR.chongKumak - totR.npInjKumak) * kbysR.KiYs(6) / 100           ''''50%부담 totalCalculate bon계산때 구함.
                    End If
                    totR.hyBonKumak = totR.hyChongKumak * (kbysR.KiYs(6) / 100)
                    totR.bonPercent = kbysR.KiYs(6) / 100
                    totR.ctPercent = totR.bonPercent
                    totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                    oJy = "2"
                End If

                ' covidBonKumak uses the bonPercent chosen above, and covidInjKumak is added on
                ' top at the same rate.
                If totR.covidChongKumak > 0 Then
                    totR.covidBonKumak = totR.covidChongKumak * totR.bonPercent
                End If
                If totR.covidInjKumak > 0 Then
                    totR.covidBonKumak = totR.covidBonKumak + totR.covidInjKumak * totR.bonPercent
                End If

                ' Chojae D from the cutoff replaces the rate result with KiYs(67) minus KiYs(111)
                ' and clears hyBonKumak. The out and injection amounts below are still added to
                ' it.
                If Trim(Ymd) >= "20080701" And Trim(Chojae) = "D" Then
                    totR.bonKumak = kbysR.KiYs(67) - kbysR.KiYs(111)
                    totR.hyBonKumak = 0
                    totR.bonIndex = "1"
                    totR.ackGubun = "090"
                    oJy = "3"
                    If totR.covidChongKumak > 0 Then
                        totR.covidBonKumak = totR.bonKumak
                    End If
                End If

                ' outChongKumak is charged at KiYs(6) percent whichever category applied, with
                ' that rate stored in cbonPercent and cctPercent.
                If totR.outChongKumak > 0 Then
                    totR.cbonPercent = kbysR.KiYs(6) / 100
                    totR.cctPercent = totR.cbonPercent
                    totR.bonKumak = totR.bonKumak + totR.outChongKumak * totR.cbonPercent
                End If

                If totR.npInjKumak > 0 Then '''2011.07.15 추가한것, 주사료 건보부담 90%
                    If Trim(Ymd) >= "20210420" Then   ''2021. 4.20 주사료 공단 부담 10%->5%로 변경
                        totR.bonKumak = totR.bonKumak + totR.npInjKumak * 0.05
                        totR.npInjBon = totR.npInjKumak * 0.05
                    Else
                        totR.bonKumak = totR.bonKumak + totR.npInjKumak * 0.1
                        totR.npInjBon = totR.npInjKumak * 0.1
                    End If
                    totR.npInjChung = totR.npInjKumak - totR.npInjBon
                End If

                ' Sw28 Y from the cutoff zeroes the share and rates, giving ackGubun "000" and oJy
                ' "5". Otherwise Gajungyn Y forces oJy to "1", overriding Chojae D's "3".
                If (Trim(Ymd) >= "20131001" And UCase(swR.Sw28) = "Y") Then    '다른 의료기관 통원  2013.09.26
                    totR.bonKumak = 0
                    totR.hyBonKumak = 0
                    totR.bonPercent = 0
                    totR.ctPercent = 0
                    totR.bonIndex = 0
                    totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                    If totR.covidChongKumak > 0 Then
                        totR.covidBonKumak = totR.covidChongKumak * totR.bonPercent
                    End If
                    oJy = "5"
                Else
                    If UCase(swR.Gajungyn) = "Y" Then
                        oJy = "1"
                    End If
                End If
            End If

            ' The same cap applies to both Jongbl 2/7 paths, again only when coronaChongKumak is
            ' zero.
            If totR.coronaChongKumak = 0 Then
                If totR.chongKumak < totR.bonKumak Then
                    totR.bonKumak = totR.chongKumak
                End If
            End If

            If totR.coronaKumak > 0 Then    '코로나 환자 관련 계산
                totR.bonKumak = totR.bonKumak + totR.coronaKumak * 0.2    '코로나 환자 관리비 본인부담 20%
            End If

            ' jangKumak is KiYs(69) percent of the final share, taken after the coronaKumak
            ' surcharge.
            If Trim(Jongbl) = "7" Then
                totR.jangKumak = totR.bonKumak * (kbysR.KiYs(69) / 100)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Adds chunaBonKumak to the share already in bonKumak, rounds it, then splits the totals into
    ''' claimable parts according to Sw25.
    ''' </summary>
    Private Sub bonCalculateBohoon4(ByRef totR As totalRecord, ByRef swR As swRecord, ByRef kbysR As kibonRecord, ByRef Weibgu As String, ByRef Yuhyung As String, ByRef Ymd As String, ByRef oJy As String, ByRef Gongsang As String)
        totR.bonKumak = totR.bonKumak + totR.chunaBonKumak

        ' Yuhyung "04" with Weibgu "2" uses RoundD precision 2 from a cutoff that is later when
        ' WSREC.Local is M. Everything else uses precision 1.
        If Trim(Yuhyung) = "04" And Trim(Weibgu) = "2" And ((UCase(WSREC.Local) <> "M" And Trim(Ymd) >= "20070801") Or (UCase(WSREC.Local) = "M" And Trim(Ymd) >= "20090701")) Then     '입원비 실제금액으로 수정 +++  2007.08.01
            totR.bonKumak = RoundD(totR.bonKumak, 2, True, "-")
        Else
            totR.bonKumak = RoundD(totR.bonKumak, 1, True, "-")
        End If

        ' In every branch chungKumak is taken from the rounded share before bonKumak is replaced,
        ' so the claim reflects the computed share and not the replacement.
        If UCase(swR.Sw25) = "E" Then   '** 추가 2011.03.25
            totR.chungKumak = totR.chongKumak - totR.bonKumak + totR.drugMargin
            ' Sw25 E replaces the share with bohunExBonKumak. bChungKumak is what remains of
            ' bhChongKumak after that share and chungKumak, and pBonKumak moves wholly into
            ' pBChungKumak.
            totR.bonKumak = totR.bohunExBonKumak

            totR.bChungKumak = totR.bhChongKumak - totR.bonKumak - totR.chungKumak
            totR.pBChungKumak = totR.pBonKumak
            totR.pBonKumak = 0
        ElseIf UCase(swR.Sw25) = "Y" Then '** 추가 2011.02.14
            totR.chungKumak = totR.chongKumak - totR.bonKumak + totR.drugMargin
            ' Sw25 Y charges KiYs(265) percent of the rounded share, plus that rate on aChongKumak
            ' − uChongKumak + bChongKumak, plus uChongKumak in full. With rate 5, share 10000, a
            ' 3000, b 2000 and u 1000, bBonKumak is 200 and bonKumak 500 + 200 + 1000 = 1700,
            ' subject to RoundD.
            totR.bBonKumak = RoundD((totR.aChongKumak - totR.uChongKumak + totR.bChongKumak) * (kbysR.KiYs(265) / 100), 1, True, "-")  ''2014. 1. 1. 항암제 본인부담 10%->5%로 변경
            totR.bonKumak = RoundD(totR.bonKumak * (kbysR.KiYs(265) / 100), 1, True, "-") + totR.bBonKumak + totR.uChongKumak        ''2014. 1. 1. 항암제 본인부담 10%->5%로 변경

            ' Only this branch also subtracts jangKumak from bChungKumak.
            totR.bChungKumak = totR.bhChongKumak - totR.bonKumak - totR.chungKumak - totR.jangKumak      ''saveOutBilGelsan 할때 더해준다
            totR.pBChungKumak = totR.pBonKumak
            ' pBonKumak is split at the same rate: 1000 with KiYs(265) = 5 becomes pBonKumak 50
            ' and pBChungKumak 950, subject to RoundD.
            totR.pBonKumak = RoundD(totR.pBChungKumak * (kbysR.KiYs(265) / 100), 1, True, "-")          ''2014. 1. 1. 항암제 본인부담 10%->5%로 변경
            totR.pBChungKumak = RoundD(totR.pBChungKumak - totR.pBonKumak, 1, True, "-")
        Else
            ' Other Sw25 values leave no share: bonKumak becomes 0, and pBonKumak moves entirely
            ' into pBChungKumak.
            totR.chungKumak = totR.chongKumak - totR.bonKumak + totR.drugMargin
            totR.bonKumak = 0
            totR.bChungKumak = totR.bhChongKumak - totR.bonKumak - totR.chungKumak

            totR.pBChungKumak = totR.pBonKumak
            totR.pBonKumak = 0
        End If
    End Sub
End Class
