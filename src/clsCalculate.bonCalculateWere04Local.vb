' Computes the share amount bonKumak for one record, together with its rates, split amounts and
' codes, writing every result back into totR and the code oJy. swR supplies the flags, and
' kbysR.KiYs supplies the rate and limit values. The date string Ymd picks the rule set. From
' 20070801 a percentage calculation splits the total into parts, each with its own rate, and later
' blocks then override it in turn: Chojae "D", flag-driven special cases, and Nai 6 or 7
' fixed-amount tiers. Earlier dates use a single threshold against KiYs(2). satJinchal,
' resClinicKumak and cdChongKumak are taken out of chongKumak before rating and put back
' afterwards, so the blocks must keep their order and every subtraction its matching addition.
Imports MySql.Data.MySqlClient
Imports System.Math
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexRefInterface.IRefInterface
Imports pelnodexModCommon

Partial Public Class clsCalculate

    ''' <summary>
    ''' All arguments are ByRef. totR and oJy are the outputs, swR and kbysR are only read, and Ymd
    ''' and Chojae are only compared. oJy is overwritten on every path, so its incoming value never
    ''' matters.
    ''' </summary>
    Private Sub bonCalculateWere04Local(ByRef totR As totalRecord,
                                        ByRef swR As swRecord,
                                        ByRef kbysR As kibonRecord,
                                        ByRef Ymd As String,
                                        ByRef oJy As String,
                                        ByRef Chojae As String)

        ' psyPercent is fixed at 0.1, the same factor applied to psyChongKumak wherever it is
        ' rated separately below. oJy starts at "2" and keeps it unless a later branch sets a
        ' different code.
        totR.psyPercent = 0.1
        oJy = "2"

        ' Dates are compared as trimmed strings, which orders them correctly only when Ymd is an
        ' eight-digit yyyymmdd value. A shorter or differently formatted value would be sorted
        ' character by character and could land on the wrong side of a cutoff.
        If Trim(Ymd) >= "20070801" Then

            ' satJinchal is removed from both chongKumak and jinKumak so that no rate below
            ' touches it. The block at the end of this branch adds it back under the same
            ' condition.
            If Trim(Ymd) >= "20131001" And totR.satJinchal > 0 And UCase(swR.Sw39) <> "Y" Then
                totR.chongKumak = totR.chongKumak - totR.satJinchal
                totR.jinKumak = totR.jinKumak - totR.satJinchal
            End If

            ' resClinicKumak is kept out of the rated total here and added back at a flat 10%
            ' after the Chojae check.
            If totR.resClinicKumak > 0 Then totR.chongKumak = totR.chongKumak - totR.resClinicKumak
            ' cdChongKumak is excluded from rating too. If removing it leaves nothing, the jump
            ' skips all rate work: bonKumak keeps whatever it held on entry, jaeryoBon is not set,
            ' and bonPercent is 0.2.
            If totR.cdChongKumak > 0 Then
                totR.chongKumak = totR.chongKumak - totR.cdChongKumak
                If totR.chongKumak <= 0 Then
                    totR.bonPercent = 0.2
                    GoTo Exit_add_bon
                End If
            End If

            ' For Nai 1 to 3, every rate is scaled by KiYs(217)/100. For example, KiYs(3)=30 and
            ' KiYs(217)=50 give a general rate of 30*0.5/100=0.15.
            If (swR.Nai >= 1 And swR.Nai <= 3) Then
                ' The general remainder (total minus jaeryo, minus jin when Sw24 is "Y", minus psy
                ' and request) is charged at the KiYs(3) rate, and each carved-out part is added
                ' at its own rate. jinKumak is charged separately just below.
                totR.bonKumak = (totR.chongKumak _
                                        - totR.jaeryoKumak _
                                        - If(UCase(swR.Sw24) = "Y", totR.jinKumak, 0) _
                                        - totR.psyChongKumak _
                                        - totR.requestKumak) * (kbysR.KiYs(3) * (kbysR.KiYs(217) / 100) / 100) _
                                        + totR.jaeryoKumak * (kbysR.KiYs(262) * (kbysR.KiYs(217) / 100) / 100) _
                                        + totR.psyChongKumak * (0.1 * (kbysR.KiYs(217) / 100)) _
                                        + totR.requestKumak * (0.3 * (kbysR.KiYs(217) / 100))
                ' With Sw24 "Y", jinKumak is charged at the KiYs(263) rate. The unrounded product
                ' goes into bonKumak, while jinBon holds a rounded copy and jinChung the
                ' remainder.
                If UCase(swR.Sw24) = "Y" Then
                    totR.bonKumak += totR.jinKumak * (kbysR.KiYs(263) * (kbysR.KiYs(217) / 100) / 100)
                    totR.jinBon = RoundD(totR.jinKumak * (kbysR.KiYs(263) * (kbysR.KiYs(217) / 100) / 100))
                    totR.jinChung = totR.jinKumak - totR.jinBon
                End If
                ' jaeryoBon is rounded on its own, and jaeryoChung is derived from it after the
                ' label.
                totR.jaeryoBon = RoundD(totR.jaeryoKumak * (kbysR.KiYs(262) * (kbysR.KiYs(217) / 100) / 100))
                ' bonPercent records only the general rate, not a blend of the part rates.
                ' ackGubun is formatted from it further down.
                totR.bonPercent = (kbysR.KiYs(3) * (kbysR.KiYs(217) / 100) / 100)
                totR.ctPercent = totR.bonPercent
                totR.hyBonKumak = totR.hyChongKumak * (kbysR.KiYs(3) * (kbysR.KiYs(217) / 100) / 100)
                totR.psyBonKumak = totR.psyChongKumak * (0.1 * (kbysR.KiYs(217) / 100))
                totR.requestBonKumak = totR.requestKumak * (0.3 * (kbysR.KiYs(217) / 100))

            Else
                ' Same split as the Nai 1 to 3 branch, without the KiYs(217) scaling. Example:
                ' chongKumak 10000, jaeryo 2000, psy 1000, no request, Sw24 not "Y", KiYs(3)=30,
                ' KiYs(262)=20 gives 7000*0.3 + 2000*0.2 + 1000*0.1 = 2600.
                totR.bonKumak = (totR.chongKumak _
                                            - totR.jaeryoKumak _
                                            - If(UCase(swR.Sw24) = "Y", totR.jinKumak, 0) _
                                            - totR.psyChongKumak _
                                            - totR.requestKumak) * (kbysR.KiYs(3) / 100) _
                                            + totR.jaeryoKumak * (kbysR.KiYs(262) / 100) _
                                            + totR.psyChongKumak * 0.1 _
                                            + totR.requestKumak * 0.3
                If UCase(swR.Sw24) = "Y" Then
                    totR.bonKumak += totR.jinKumak * (kbysR.KiYs(263) / 100)
                    totR.jinBon = RoundD(totR.jinKumak * (kbysR.KiYs(263) / 100))
                    totR.jinChung = totR.jinKumak - totR.jinBon
                End If
                totR.jaeryoBon = RoundD(totR.jaeryoKumak * (kbysR.KiYs(262) / 100))
                totR.bonPercent = (kbysR.KiYs(3) / 100)
                totR.ctPercent = totR.bonPercent
                totR.hyBonKumak = totR.hyChongKumak * (kbysR.KiYs(3) / 100)
                totR.psyBonKumak = totR.psyChongKumak * 0.1
                totR.requestBonKumak = totR.requestKumak * 0.3
            End If
Exit_add_bon:
            ' Restores cdChongKumak so that every later block sees the full total. Its share is
            ' added separately, and only in the final fallback of the special cases.
            If totR.cdChongKumak > 0 Then totR.chongKumak = totR.chongKumak + totR.cdChongKumak
            ' cbonPercent is captured here, before any override, and is used at the end to charge
            ' outChongKumak. Later changes to bonPercent therefore do not affect that part.
            If totR.outChongKumak > 0 Then
                totR.cbonPercent = totR.bonPercent
                totR.cctPercent = totR.cbonPercent
            End If
            totR.jaeryoChung = totR.jaeryoKumak - totR.jaeryoBon
            ' The code is "0" plus the percent in two digits. For example, bonPercent 0.3 gives
            ' "030" and 0.05 gives "005".
            totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")

            ' From 20080701, Chojae "D" replaces the split result with one KiYs(3) rate on
            ' everything except psy, which stays at 10%. This ignores Nai scaling and the jaeryo,
            ' jin and request rates. resClinicKumak is still excluded at this point.
            If Trim(Ymd) >= "20080701" And Trim(Chojae) = "D" Then
                totR.bonKumak = (totR.chongKumak - totR.psyChongKumak) * (kbysR.KiYs(3) / 100) + totR.psyChongKumak * 0.1
                totR.hyBonKumak = totR.hyChongKumak * (kbysR.KiYs(3) / 100)
                totR.psyBonKumak = totR.psyChongKumak * 0.1
                oJy = "3"
                totR.bonPercent = (kbysR.KiYs(3) / 100)
                totR.ctPercent = totR.bonPercent
                totR.jinBon = 0
                totR.jinChung = 0
                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            End If

            ' Puts resClinicKumak back into the total and charges it at a flat 10%, whichever rate
            ' applied above.
            If totR.resClinicKumak > 0 Then
                totR.chongKumak = totR.chongKumak + totR.resClinicKumak
                totR.bonKumak = totR.bonKumak + totR.resClinicKumak * 0.1
            End If

            ' oJy is reset to "2" here, except for Chojae "D" from 2008-07, which keeps "3". Only
            ' the branches below change it.
            If Not (Trim(Ymd) >= "20080701" And Trim(Chojae) = "D") Then oJy = "2"
            ' When Sahoiyn is not "Y", the first matching ElseIf overrides the result, so the
            ' order sets priority. For example, Sw6 "S" from 20091201 wins over Nai 1 from
            ' 20190101.
            If Trim(swR.Sahoiyn) <> "Y" Then
                If Trim(Ymd) >= "20091201" And UCase(swR.Sw6) = "S" Then
                    ' The flat-rate overrides apply one rate to the whole chongKumak, which by now
                    ' includes resClinicKumak and cdChongKumak but not satJinchal. They also zero
                    ' the jin and request shares.
                    totR.bonKumak = totR.chongKumak * (kbysR.KiYs(110) / 100)
                    totR.hyBonKumak = totR.hyChongKumak * (kbysR.KiYs(110) / 100)
                    oJy = "5"
                    totR.bonPercent = (kbysR.KiYs(110) / 100)
                    totR.ctPercent = totR.bonPercent
                    totR.jinBon = 0
                    totR.jinChung = 0
                    totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                    totR.requestBonKumak = 0
                ElseIf Trim(Ymd) >= "20190101" And swR.Nai = 1 Then
                    totR.bonKumak = totR.chongKumak * 0.05
                    totR.hyBonKumak = totR.hyChongKumak * 0.05
                    oJy = "5"
                    totR.bonPercent = 0.05
                    totR.ctPercent = totR.bonPercent
                    totR.jinBon = 0
                    totR.jinChung = 0
                    totR.ackGubun = "005"
                    totR.requestBonKumak = 0
                ElseIf UCase(swR.Sw6) = "Y" Then
                    totR.bonKumak = totR.chongKumak * (kbysR.KiYs(197) / 100)
                    totR.hyBonKumak = totR.hyChongKumak * (kbysR.KiYs(197) / 100)
                    oJy = "5"
                    totR.bonPercent = (kbysR.KiYs(197) / 100)
                    totR.ctPercent = totR.bonPercent
                    totR.jinBon = 0
                    totR.jinChung = 0
                    totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                    totR.requestBonKumak = 0
                ElseIf Trim(Ymd) >= "20090701" And UCase(swR.Sw3) = "S" Then
                    totR.bonKumak = totR.chongKumak * (kbysR.KiYs(68) / 100)
                    totR.hyBonKumak = totR.hyChongKumak * (kbysR.KiYs(68) / 100)
                    oJy = "5"
                    totR.bonPercent = (kbysR.KiYs(68) / 100)
                    totR.ctPercent = totR.bonPercent
                    totR.jinBon = 0
                    totR.jinChung = 0
                    totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                    totR.requestBonKumak = 0
                ElseIf UCase(swR.Sw44) = "Y" Then                  '다문화가정
                    totR.bonKumak = totR.chongKumak * 0.1
                    totR.hyBonKumak = totR.hyChongKumak * 0.1
                    oJy = "5"
                    totR.bonPercent = 0.1
                    totR.ctPercent = totR.bonPercent
                    totR.jinBon = 0
                    totR.jinChung = 0
                    totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                    totR.requestBonKumak = 0
                ElseIf UCase(swR.Sw45) = "Y" Then
                    ' Sw45 uses 5% from 20200101 and 10% before that date.
                    If Trim(Ymd) >= "20200101" Then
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
                    totR.jinBon = 0
                    totR.jinChung = 0
                    totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                    totR.requestBonKumak = 0
                ElseIf UCase(Trim(swR.Tusukyn)) = "Y" _
                               Or UCase(Trim(swR.Noonyn)) = "Y" _
                               Or UCase(Trim(swR.Gajungyn)) = "Y" _
                               Or UCase(Trim(swR.Hyupjinyn)) = "Y" _
                               Or UCase(Trim(swR.Sw3)) = "Y" Then
                    ' resClinicKumak was added back above, so it is removed again here to keep it
                    ' out of this calculation, then re-added at 10% at the end of the branch.
                    If totR.resClinicKumak > 0 Then totR.chongKumak = totR.chongKumak - totR.resClinicKumak
                    totR.bonKumak = 0
                    ' When there is a CT amount, it is rebuilt from CT1+CT2 and charged at the
                    ' KiYs(3) rate, while the rest is charged at the KiYs(8) rate. Example:
                    ' chongKumak 10000, CTkumak 4000, psy 0, KiYs(3)=30, KiYs(8)=10 gives
                    ' 1200+600=1800.
                    If totR.CTkumak > 0 Then
                        totR.CTkumak = totR.CT1 + totR.CT2
                        totR.CTkumak = RoundD(totR.CTkumak, , , "-")
                        If swR.Nai >= 1 And swR.Nai <= 3 Then
                            totR.bonKumak = totR.bonKumak + totR.CTkumak * (kbysR.KiYs(3) * (kbysR.KiYs(217) / 100) / 100)
                            totR.ctPercent = (kbysR.KiYs(3) * (kbysR.KiYs(217) / 100) / 100)
                        Else
                            totR.bonKumak = totR.bonKumak + totR.CTkumak * (kbysR.KiYs(3) / 100)
                            totR.ctPercent = (kbysR.KiYs(3) / 100)
                        End If
                    End If
                    ' Nai 1 to 3 again scale the KiYs(8) rate and the psy 10% by KiYs(217)/100.
                    ' bonPercent takes the KiYs(8) rate, while ctPercent keeps the CT rate set
                    ' just above.
                    If (swR.Nai >= 1 And swR.Nai <= 3) Then
                        totR.bonKumak = totR.bonKumak + (totR.chongKumak - totR.CTkumak - totR.psyChongKumak) * (kbysR.KiYs(8) * (kbysR.KiYs(217) / 100) / 100) + totR.psyChongKumak * (0.1 * (kbysR.KiYs(217) / 100))
                        totR.hyBonKumak = totR.hyChongKumak * (kbysR.KiYs(8) * (kbysR.KiYs(217) / 100) / 100)
                        totR.psyBonKumak = totR.psyChongKumak * (0.1 * (kbysR.KiYs(217) / 100))
                        totR.bonPercent = kbysR.KiYs(8) * (kbysR.KiYs(217) / 100) / 100
                    Else
                        totR.bonKumak = totR.bonKumak + (totR.chongKumak - totR.CTkumak - totR.psyChongKumak) * (kbysR.KiYs(8) / 100) + totR.psyChongKumak * 0.1
                        totR.hyBonKumak = totR.hyChongKumak * (kbysR.KiYs(8) / 100)
                        totR.psyBonKumak = totR.psyChongKumak * 0.1
                        totR.bonPercent = kbysR.KiYs(8) / 100
                    End If
                    oJy = "1"
                    totR.jinBon = 0
                    totR.jinChung = 0
                    totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                    totR.requestBonKumak = 0
                    If totR.resClinicKumak > 0 Then
                        totR.chongKumak = totR.chongKumak + totR.resClinicKumak
                        totR.bonKumak = totR.bonKumak + totR.resClinicKumak * 0.1
                    End If
                ElseIf UCase(swR.Sw16) = "Y" Then                       '다자녀
                    ' resClinicKumak is taken out and later re-added at 10%, as in the branch
                    ' above. The non-psy part is charged at 30% and psy at 10%.
                    If totR.resClinicKumak > 0 Then totR.chongKumak = totR.chongKumak - totR.resClinicKumak
                    totR.bonKumak = (totR.chongKumak - totR.psyChongKumak) * 0.3 + totR.psyChongKumak * 0.1
                    totR.psyBonKumak = totR.psyChongKumak * 0.1
                    totR.bonPercent = 0.3
                    totR.ctPercent = totR.bonPercent
                    totR.jinBon = 0
                    totR.jinChung = 0
                    oJy = "5"
                    totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                    totR.requestBonKumak = 0
                    If totR.resClinicKumak > 0 Then
                        totR.chongKumak = totR.chongKumak + totR.resClinicKumak
                        totR.bonKumak = totR.bonKumak + totR.resClinicKumak * 0.1
                    End If
                ElseIf UCase(swR.자립준비대상자) = "Y" Then
                    ' The hy part is charged at 10% while the rest is charged at 14%. oJy stays
                    ' "2", and jinBon and jinChung are left unchanged.
                    totR.bonKumak = totR.chongKumak * 0.14
                    totR.hyBonKumak = totR.hyChongKumak * 0.1
                    oJy = "2"
                    totR.bonPercent = 0.14
                    totR.ctPercent = totR.bonPercent
                    totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                    totR.requestBonKumak = 0
                ElseIf totR.cdChongKumak > 0 Then
                    totR.bonKumak = totR.bonKumak + totR.cdBonKumak
                End If
            End If
            ' The covid part takes the rate in force at this point. The Nai 6 or 7 tiers below may
            ' recompute it.
            If totR.covidChongKumak > 0 Then totR.covidBonKumak = totR.covidChongKumak * totR.bonPercent

            ' The Nai 6 or 7 fixed-amount tiers are skipped for Sw6 "Y" or "S", Sw3 "S" and Chojae
            ' "D", so those results stand.
            If UCase(swR.Sw6) <> "Y" And UCase(swR.Sw6) <> "S" And UCase(swR.Sw3) <> "S" And Trim(Chojae) <> "D" Then

                If swR.Nai = 6 Or swR.Nai = 7 Then
                    ' This zeroing can be overwritten by the non-Hanbang tiers below, which set
                    ' hyBonKumak again.
                    If UCase(swR.Sw34) = "Y" Or UCase(swR.Sw34) = "H" Then
                        totR.hyBonKumak = 0
                    End If

                    ' From 20180101 the tier is chosen by chongKumak with resClinicKumak removed;
                    ' for Hanbang, chunaChongKumak is added to the comparison value.
                    ' resClinicKumak is re-added at 10% after the tiers.
                    If Trim(Ymd) >= "20180101" Then
                        If totR.resClinicKumak > 0 Then totR.chongKumak = totR.chongKumak - totR.resClinicKumak
                        If swR.Hanbang = True Then
                            ' Up to 15000 the amount is a fixed 1500, capped at chongKumak.
                            ' Example: chongKumak 12000 plus chuna 2000 gives 14000, so bonKumak
                            ' is 1500. With chongKumak 1200 it would be 1200. bonPercent 0 and
                            ' bonIndex "1" mark the fixed case.
                            If totR.chongKumak + totR.chunaChongKumak <= 15000 Then
                                totR.bonKumak = 1500
                                If totR.chongKumak < 1500 Then
                                    totR.bonKumak = totR.chongKumak
                                End If
                                totR.bonIndex = "1"
                                totR.bonPercent = 0
                                totR.jinBon = 0
                                totR.jinChung = 0
                                oJy = "4"
                                totR.ackGubun = "091"
                                If totR.covidChongKumak > 0 Then totR.covidBonKumak = totR.bonKumak
                            ElseIf totR.chongKumak + totR.chunaChongKumak <= 20000 Then
                                totR.bonKumak = totR.chongKumak * 0.1
                                totR.bonPercent = 0.1
                                oJy = "4"
                                totR.ackGubun = "010"
                                If totR.covidChongKumak > 0 Then totR.covidBonKumak = totR.covidChongKumak * totR.bonPercent
                            ElseIf totR.chongKumak + totR.chunaChongKumak <= 25000 Then
                                If UCase(swR.Outyn) = "Y" Then
                                    totR.bonKumak = totR.chongKumak * 0.1
                                    totR.bonPercent = 0.1
                                    oJy = "4"
                                    totR.ackGubun = "010"
                                Else
                                    totR.bonKumak = totR.chongKumak * 0.2
                                    totR.bonPercent = 0.2
                                    oJy = "4"
                                    totR.ackGubun = "020"
                                End If
                                If totR.covidChongKumak > 0 Then totR.covidBonKumak = totR.covidChongKumak * totR.bonPercent
                            ElseIf totR.chongKumak + totR.chunaChongKumak <= 30000 Then
                                ' Without Outyn "Y", bonKumak, bonPercent and oJy keep their
                                ' earlier values, and the covid part is recomputed with that
                                ' earlier bonPercent.
                                If UCase(swR.Outyn) = "Y" Then
                                    totR.bonKumak = totR.chongKumak * 0.2
                                    totR.bonPercent = 0.2
                                    oJy = "4"
                                    totR.ackGubun = "020"
                                End If
                                If totR.covidChongKumak > 0 Then totR.covidBonKumak = totR.covidChongKumak * totR.bonPercent
                            End If
                        Else
                            ' Outside Hanbang the tiers use chongKumak alone. When WSREC.Yewe is
                            ' "01", Sw19 moves the 20% step up one tier, and the 20% tiers keep
                            ' psy at 10%.
                            If Trim(WSREC.Yewe) = "01" Then
                                If totR.chongKumak <= 15000 Then
                                    totR.bonKumak = 1500
                                    If totR.chongKumak < 1500 Then
                                        totR.bonKumak = totR.chongKumak
                                    End If
                                    totR.bonIndex = "1"
                                    totR.bonPercent = 0
                                    totR.jinBon = 0
                                    totR.jinChung = 0
                                    oJy = "4"
                                    totR.ackGubun = "091"
                                    If totR.covidChongKumak > 0 Then totR.covidBonKumak = totR.bonKumak
                                    ' hyBonKumak follows each tier: zero in the fixed tier and the
                                    ' tier percent otherwise.
                                    If totR.hyChongKumak > 0 Then
                                        totR.hyBonKumak = 0
                                    End If
                                ElseIf totR.chongKumak <= 20000 Then
                                    totR.bonKumak = totR.chongKumak * 0.1
                                    totR.bonPercent = 0.1
                                    oJy = "4"
                                    totR.ackGubun = "010"
                                    If totR.covidChongKumak > 0 Then totR.covidBonKumak = totR.covidChongKumak * totR.bonPercent
                                    If totR.hyChongKumak > 0 Then
                                        totR.hyBonKumak = totR.hyChongKumak * totR.bonPercent
                                    End If
                                ElseIf totR.chongKumak <= 25000 Then
                                    If UCase(swR.Sw19) = "Y" Then
                                        totR.bonKumak = totR.chongKumak * 0.1
                                        totR.bonPercent = 0.1
                                        oJy = "4"
                                        totR.ackGubun = "010"
                                    Else
                                        totR.bonKumak = (totR.chongKumak - totR.psyChongKumak) * 0.2 + totR.psyChongKumak * 0.1
                                        totR.psyBonKumak = totR.psyChongKumak * 0.1
                                        totR.bonPercent = 0.2
                                        oJy = "4"
                                        totR.ackGubun = "020"
                                    End If
                                    If totR.covidChongKumak > 0 Then totR.covidBonKumak = totR.covidChongKumak * totR.bonPercent
                                    If totR.hyChongKumak > 0 Then
                                        totR.hyBonKumak = totR.hyChongKumak * totR.bonPercent
                                    End If
                                ElseIf totR.chongKumak <= 30000 Then
                                    If UCase(swR.Sw19) = "Y" Then
                                        totR.bonKumak = (totR.chongKumak - totR.psyChongKumak) * 0.2 + totR.psyChongKumak * 0.1
                                        totR.psyBonKumak = totR.psyChongKumak * 0.1
                                        totR.bonPercent = 0.2
                                        oJy = "4"
                                        totR.ackGubun = "020"
                                    End If
                                    If totR.covidChongKumak > 0 Then totR.covidBonKumak = totR.covidChongKumak * totR.bonPercent
                                    If totR.hyChongKumak > 0 Then
                                        totR.hyBonKumak = totR.hyChongKumak * totR.bonPercent
                                    End If
                                End If
                            Else
                                ' This variant has no tier above 25000, so larger totals keep the
                                ' earlier result.
                                If totR.chongKumak <= 15000 Then
                                    totR.bonKumak = 1500
                                    If totR.chongKumak < 1500 Then
                                        totR.bonKumak = totR.chongKumak
                                    End If
                                    totR.bonIndex = "1"
                                    totR.bonPercent = 0
                                    totR.jinBon = 0
                                    totR.jinChung = 0
                                    oJy = "4"
                                    totR.ackGubun = "091"
                                    If totR.covidChongKumak > 0 Then totR.covidBonKumak = totR.bonKumak
                                    If totR.hyChongKumak > 0 Then
                                        totR.hyBonKumak = 0
                                    End If
                                ElseIf totR.chongKumak <= 20000 Then
                                    totR.bonKumak = totR.chongKumak * 0.1
                                    totR.bonPercent = 0.1
                                    oJy = "4"
                                    totR.ackGubun = "010"
                                    If totR.covidChongKumak > 0 Then totR.covidBonKumak = totR.covidChongKumak * totR.bonPercent
                                    If totR.hyChongKumak > 0 Then
                                        totR.hyBonKumak = totR.hyChongKumak * totR.bonPercent
                                    End If
                                ElseIf totR.chongKumak <= 25000 Then
                                    totR.bonKumak = (totR.chongKumak - totR.psyChongKumak) * 0.2 + totR.psyChongKumak * 0.1
                                    totR.psyBonKumak = totR.psyChongKumak * 0.1
                                    totR.bonPercent = 0.2
                                    oJy = "4"
                                    totR.ackGubun = "020"
                                    If totR.covidChongKumak > 0 Then totR.covidBonKumak = totR.covidChongKumak * totR.bonPercent
                                    If totR.hyChongKumak > 0 Then
                                        totR.hyBonKumak = totR.hyChongKumak * totR.bonPercent
                                    End If
                                End If
                            End If
                        End If

                        ' ctPercent is synced to whatever bonPercent the tiers left, including
                        ' when no tier matched.
                        totR.ctPercent = totR.bonPercent
                        If totR.resClinicKumak > 0 Then
                            totR.chongKumak = totR.chongKumak + totR.resClinicKumak
                            totR.bonKumak = totR.bonKumak + totR.resClinicKumak * 0.1
                        End If

                    ElseIf totR.chongKumak <= kbysR.KiYs(2) Then
                        totR.bonKumak = kbysR.KiYs(13)
                        If totR.chongKumak < kbysR.KiYs(13) Then totR.bonKumak = totR.chongKumak
                        totR.bonIndex = "1"
                        totR.jinBon = 0
                        totR.jinChung = 0
                        oJy = "4"
                        totR.ackGubun = "091"
                    ElseIf Trim(Ymd) >= "20110101" And Trim(WSREC.Yewe) = "01" And UCase(swR.Sw19) = "Y" And totR.chongKumak > kbysR.KiYs(2) And totR.chongKumak <= kbysR.KiYs(255) Then
                        totR.bonKumak = kbysR.KiYs(256)
                        If totR.chongKumak < kbysR.KiYs(13) Then totR.bonKumak = totR.chongKumak
                        totR.bonIndex = "1"
                        totR.jinBon = 0
                        totR.jinChung = 0
                        oJy = "4"
                        totR.ackGubun = "091"
                    End If
                End If
            End If

            ' Uses the last psyBonKumak set on whichever path ran.
            totR.psyChungKumak = totR.psyChongKumak - totR.psyBonKumak

            ' corona and out parts are added after all overrides, so even fixed-amount tiers gain
            ' them. The out part uses cbonPercent captured before the overrides.
            If totR.coronaKumak > 0 Then totR.bonKumak = totR.bonKumak + totR.coronaKumak * 0.2
            If totR.outChongKumak > 0 Then totR.bonKumak = totR.bonKumak + totR.outChongKumak * totR.cbonPercent

            ' satJinchal is restored to the totals and added in full to jinChung, so no part of it
            ' enters bonKumak.
            If Trim(Ymd) >= "20131001" And totR.satJinchal > 0 And UCase(swR.Sw39) <> "Y" Then
                totR.chongKumak = totR.chongKumak + totR.satJinchal
                totR.jinKumak = totR.jinKumak + totR.satJinchal
                totR.jinChung = totR.jinChung + totR.satJinchal
            End If
        Else
            ' Before 20070801, a total above KiYs(2) is charged at the KiYs(3) rate, with
            ' Sahoiyn-based overrides. Otherwise a fixed amount applies.
            If totR.chongKumak > kbysR.KiYs(2) Then
                totR.bonKumak = totR.chongKumak * (kbysR.KiYs(3) / 100)
                totR.bonPercent = (kbysR.KiYs(3) / 100)
                totR.ctPercent = totR.bonPercent
                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                oJy = "2"
                If Trim(swR.Sahoiyn) <> "Y" Then
                    If UCase(swR.Sw6) = "Y" Then
                        totR.bonKumak = totR.chongKumak * (kbysR.KiYs(197) / 100)
                        oJy = "1"
                        totR.bonPercent = (kbysR.KiYs(197) / 100)
                        totR.ctPercent = totR.bonPercent
                        totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                    ElseIf UCase(Trim(swR.Tusukyn)) = "Y" Or UCase(Trim(swR.Noonyn)) = "Y" Or UCase(Trim(swR.Gajungyn)) = "Y" Or UCase(Trim(swR.Hyupjinyn)) = "Y" Or UCase(Trim(swR.Sw3)) = "Y" Then
                        totR.bonKumak = 0
                        If totR.CTkumak > 0 Then
                            totR.CTkumak = totR.CT1 + totR.CT2
                            totR.CTkumak = RoundD(totR.CTkumak, , , "-")
                            totR.bonKumak = totR.bonKumak + totR.CTkumak * (kbysR.KiYs(3) / 100)
                            totR.ctPercent = (kbysR.KiYs(3) / 100)
                        End If
                        totR.bonKumak = totR.bonKumak + (totR.chongKumak - totR.CTkumak) * (kbysR.KiYs(8) / 100)
                        oJy = "1"
                        totR.bonPercent = kbysR.KiYs(8) / 100
                        totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                    End If
                End If

            Else
                ' The fixed KiYs(4) amount is capped at chongKumak. Nai 7 after 19951209, or Nai 6
                ' or 7 after 20000630, replace it with KiYs(13). Note that these comparisons are
                ' strict.
                totR.bonKumak = kbysR.KiYs(4)
                If totR.chongKumak < kbysR.KiYs(4) Then totR.bonKumak = totR.chongKumak
                oJy = "3"
                totR.ackGubun = "090"
                If swR.Nai = 7 And Trim(Ymd) > "19951209" Then                                                       '정액 + 정율처리
                    totR.bonKumak = kbysR.KiYs(13)
                    If totR.chongKumak < kbysR.KiYs(13) Then totR.bonKumak = totR.chongKumak
                    oJy = "4"
                    totR.ackGubun = "091"
                End If
                If (swR.Nai = 6 Or swR.Nai = 7) And Trim(Ymd) > "20000630" Then                                                       '정액 + 정율처리
                    totR.bonKumak = kbysR.KiYs(13)
                    If totR.chongKumak < kbysR.KiYs(13) Then totR.bonKumak = totR.chongKumak
                    oJy = "4"
                    totR.ackGubun = "091"
                End If
                ' yakKumak is subtracted from the fixed amount. With Sw6 "Y" the next block
                ' replaces bonKumak entirely, so that subtraction has no effect there. The block
                ' also resets bonIndex to "0".
                totR.bonKumak = totR.bonKumak - totR.yakKumak
                totR.bonIndex = "1"
                If UCase(swR.Sw6) = "Y" Then
                    totR.bonKumak = totR.chongKumak * (kbysR.KiYs(197) / 100)
                    oJy = "1"
                    totR.bonIndex = "0"
                    totR.bonPercent = (kbysR.KiYs(197) / 100)
                    totR.ctPercent = totR.bonPercent
                    totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                End If
            End If
        End If
    End Sub
End Class
