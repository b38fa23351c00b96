' Works out the own-share amount (bonKumak) and its rate fields on totR for one claim, choosing a
' branch by the Jongbl code: "1", the group "4/5/6/9", or "2/7". Rates and flat amounts come from
' kbysR.KiYs by fixed index, switches come from swR, and Ymd is compared as a yyyymmdd string.
' Within each branch, later steps often overwrite bonKumak outright rather than adding to it, so
' the order of the blocks decides the result. Results are written into totR in place, and oJy is
' returned ByRef.
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon


Partial Public Class clsCalculate

    Private Sub bonCalculateWere05Local(ByRef totR As totalRecord, ByRef swR As swRecord, ByRef kbysR As kibonRecord, ByRef Ymd As String, ByRef oJy As String, ByRef Chojae As String, ByRef Jongbl As String, ByRef bonGubun As String)

        ' oJy defaults to "1" and is only changed to "3" in the outpatient non-exempt path and in
        ' the "2/7" path. A Jongbl outside the listed codes leaves totR untouched.
        oJy = "1" 'out the hospital/kangjino/gita out hospital yoyang

        If Trim(Jongbl) = "1" Then
            ' The plain string comparison works only because Ymd is fixed-width yyyymmdd, so
            ' "20070630" sorts below "20070701".
            If Trim(Ymd) < "20070701" Then
                '200503016621
                totR.bonKumak = totR.chongKumak * (kbysR.KiYs(5) / 100)
                ' Rates are kept as fractions. For example, KiYs(5)=30 gives 0.3, and the code
                ' string becomes "0" & "30" = "030".
                totR.bonPercent = kbysR.KiYs(5) / 100
                totR.ctPercent = totR.bonPercent
                '총액적용 코드
                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            Else
                ' Either switch zeroes every share. covidBonKumak then comes out as 0 because
                ' bonPercent was just set to 0.
                If Trim(bonGubun) = "1" Or UCase(swR.Gajungyn) = "Y" Then
                    totR.bonKumak = 0
                    totR.bonPercent = 0
                    totR.ctPercent = 0
                    totR.ackGubun = "000"

                    If totR.covidChongKumak > 0 Then
                        totR.covidBonKumak = totR.covidChongKumak * totR.bonPercent
                    End If

                Else
                    totR.bonKumak = 0
                    'CT & MRI 본인부담액 추가
                    '2005 07 00
                    If totR.CTkumak > 0 Then
                        ' The earlier CTkumak only acts as a gate here. The value is rebuilt from
                        ' CT2 + CT1 and rounded before the KiYs(216) rate is applied.
                        totR.CTkumak = totR.CT2 + totR.CT1
                        totR.CTkumak = RoundD(totR.CTkumak, 0, True, "-")
                        totR.bonKumak = totR.bonKumak + (totR.CTkumak * (kbysR.KiYs(216) / 100))
                        totR.ctPercent = kbysR.KiYs(216) / 100
                    End If
                    '총액적용 코드
                    totR.ackGubun = "090"


                    ' When the COVID test flag is "Y", the flat amount and the drug deduction are
                    ' both skipped.
                    If UCase(swR.코로나19진단검사여부) <> "Y" Then

                        totR.bonKumak = totR.bonKumak + kbysR.KiYs(215)

                        If Trim(Ymd) >= "20080701" And Trim(Chojae) = "D" Then
                            ' This assignment replaces the total built so far, including the CT
                            ' share and KiYs(215), with KiYs(6) alone.
                            totR.bonKumak = kbysR.KiYs(6)
                        End If

                        ' And binds tighter than Or, so this reads as Cherbang = "Y" Or (date >=
                        ' 20080401 And Outyn <> "Y").
                        If UCase(Trim(swR.Cherbang)) = "Y" Or Trim(Ymd) >= "20080401" And UCase(swR.Outyn) <> "Y" Then   '2008
                            totR.yakKumak = kbysR.KiYs(111)
                            totR.bonKumak = totR.bonKumak - totR.yakKumak
                        End If
                    End If

                    ' The rate drops from 10% to 5% from 20210420. For example, 10000 gives
                    ' npInjBon 500 and npInjChung 9500 under the new rate.
                    If totR.npInjKumak > 0 Then
                        If Trim(Ymd) >= "20210420" Then
                            totR.bonKumak = totR.bonKumak + totR.npInjKumak * 0.05
                            totR.npInjBon = totR.npInjKumak * 0.05
                        Else
                            totR.bonKumak = totR.bonKumak + totR.npInjKumak * 0.1
                            totR.npInjBon = totR.npInjKumak * 0.1
                        End If
                        totR.npInjChung = totR.npInjKumak - totR.npInjBon
                    End If
                    oJy = "3"
                    If UCase(swR.코로나19진단검사여부) <> "Y" Then
                        If UCase(swR.Hyupjinyn) = "H" Then
                            ' Hyupjinyn "H" discards every earlier addition, including the
                            ' injection share. It recomputes the amount as a percentage of
                            ' chongKumak and resets oJy to "1".
                            totR.bonKumak = totR.chongKumak * (kbysR.KiYs(9) / 100)
                            totR.bonPercent = kbysR.KiYs(9) / 100
                            totR.ctPercent = totR.bonPercent
                            oJy = "1"
                            '총액적용 코드
                            totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                        End If
                    End If
                    '-----------------
                    If totR.chongKumak < totR.bonKumak Then
                        ' The cap keeps the own share from exceeding the total.
                        totR.bonKumak = totR.chongKumak
                    End If
                    If totR.chungKumak = 0 Then
                        totR.yakKumak = 0
                    End If

                    totR.bonIndex = "1"

                    If totR.covidChongKumak > 0 Then
                        ' This copies the amount after the cap, unlike the exempt path, which
                        ' multiplies by the zero rate.
                        totR.covidBonKumak = totR.bonKumak
                    End If
                End If
                If totR.coronaKumak > 0 Then
                    ' The 20% corona share is added after the cap, so the result can exceed
                    ' chongKumak. For example, 5000 adds 1000.
                    totR.bonKumak = totR.bonKumak + (totR.coronaKumak * 0.2)
                End If
                '-----------------
            End If
        ElseIf (Trim(Jongbl) = "4" Or Trim(Jongbl) = "5" Or Trim(Jongbl) = "6" Or Trim(Jongbl) = "9") Then
            If UCase(swR.Sw51) = "Y" And totR.trafficKumak > 0 Then
                ' The traffic amount is left out of the base. For example, chongKumak 100000,
                ' trafficKumak 20000 and a rate of 30 give (100000 − 20000) × 0.3 = 24000.
                totR.bonKumak = (totR.chongKumak - totR.trafficKumak) * (kbysR.KiYs(5) / 100)
            Else
                totR.bonKumak = totR.chongKumak * (kbysR.KiYs(5) / 100)
            End If

            If totR.coronaKumak > 0 Then
                totR.bonKumak = totR.bonKumak + (totR.coronaKumak * 0.2)
            End If
            totR.bonPercent = kbysR.KiYs(5) / 100
            totR.ctPercent = totR.bonPercent
            '총액적용 코드
            totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")

            If totR.covidChongKumak > 0 Then
                totR.covidBonKumak = totR.covidChongKumak * totR.bonPercent
            End If

        ElseIf (Trim(Jongbl) = "2" Or Trim(Jongbl) = "7") Then '입원

            oJy = "3"
            totR.bonKumak = 0
            If totR.CTkumak > 0 Then
                'CT & MRI 본인부담액 추가
                '2005 07 00
                totR.CTkumak = totR.CT2 + totR.CT1
                totR.CTkumak = RoundD(totR.CTkumak, 0, True, "-")
                If totR.outCTKumak > 0 Then
                    ' outCTKumak is taken out first so the switch-dependent rates below apply only
                    ' to the remainder.
                    totR.CTkumak = totR.CTkumak - totR.outCTKumak
                End If
                If totR.CTkumak > 0 Then
                    ' The checks run in order. "S" needs a date from 20100101, "Y" has no date
                    ' test, Sw44/Sw45 use a fixed 5%, and everything else uses KiYs(12).
                    If Trim(Ymd) >= "20100101" And UCase(swR.Sw6) = "S" Then
                        totR.bonKumak = totR.bonKumak + (totR.CTkumak * (kbysR.KiYs(110) / 100))
                        totR.ctPercent = kbysR.KiYs(110) / 100
                    ElseIf UCase(swR.Sw6) = "Y" Then
                        totR.bonKumak = totR.bonKumak + (totR.CTkumak * (kbysR.KiYs(197) / 100))
                        totR.ctPercent = kbysR.KiYs(197) / 100
                    ElseIf UCase(swR.Sw44) = "Y" Or UCase(swR.Sw45) = "Y" Then
                        totR.bonKumak = totR.bonKumak + (totR.CTkumak * 0.05)
                        totR.ctPercent = 0.05
                    Else
                        totR.bonKumak = totR.bonKumak + (totR.CTkumak * (kbysR.KiYs(12) / 100))
                        totR.ctPercent = kbysR.KiYs(12) / 100
                    End If
                End If
                If totR.outCTKumak > 0 Then
                    ' The excluded part is added back to CTkumak and always charged at the
                    ' KiYs(12) rate, which is kept separately in cctPercent.
                    totR.CTkumak = totR.CTkumak + totR.outCTKumak
                    totR.cctPercent = kbysR.KiYs(12) / 100
                    totR.bonKumak = totR.bonKumak + (totR.outCTKumak * totR.cctPercent)
                End If


            End If
            ' The flat KiYs(6) amount is added on top of any CT share.
            totR.bonKumak = totR.bonKumak + kbysR.KiYs(6)
            '총액적용 코드
            totR.ackGubun = "090"


            If Trim(Ymd) >= "20080701" And Trim(Chojae) = "D" Then
                ' As in the outpatient path, this replaces the accumulated amount with KiYs(6)
                ' alone.
                totR.bonKumak = kbysR.KiYs(6)
            End If

            ' The grouping is (Ymd > 20000630 And Cherbang = "Y") Or (Ymd >= 20080401 And Outyn <>
            ' "Y").
            If Trim(Ymd) > "20000630" And UCase(Trim(swR.Cherbang)) = "Y" Or Trim(Ymd) >= "20080401" And UCase(swR.Outyn) <> "Y" Then '2008
                totR.yakKumak = kbysR.KiYs(111)
                totR.bonKumak = totR.bonKumak - totR.yakKumak
            End If
            If totR.npInjKumak > 0 Then
                If Trim(Ymd) >= "20210420" Then
                    totR.bonKumak = totR.bonKumak + totR.npInjKumak * 0.05
                    totR.npInjBon = totR.npInjKumak * 0.05
                Else
                    totR.bonKumak = totR.bonKumak + totR.npInjKumak * 0.1
                    totR.npInjBon = totR.npInjKumak * 0.1
                End If
                totR.npInjChung = totR.npInjKumak - totR.npInjBon
            End If

            If totR.covidChongKumak > 0 Then
                ' This is taken before the Sw28, Nai and Gajungyn overrides and before the cap.
                ' Each override recomputes it on its own.
                totR.covidBonKumak = totR.bonKumak
            End If


            totR.bonIndex = "1"
            '시설미비
            If Trim(Ymd) >= "20131001" And UCase(swR.Sw28) = "Y" Then
                ' The facility-shortfall case zeroes the share from 20131001. A later Gajungyn "Y"
                ' check can still replace it with a nonzero amount.
                totR.bonKumak = 0
                totR.bonPercent = 0
                totR.ctPercent = 0
                totR.bonIndex = 0
                '총액적용 코드
                totR.ackGubun = "000"

                If totR.covidChongKumak > 0 Then
                    totR.covidBonKumak = totR.covidChongKumak * totR.bonPercent
                End If
            End If
            ' Nai = 1 from 20190101 zeroes everything. Otherwise Gajungyn "Y" replaces the whole
            ' accumulated amount with the KiYs(10) rate on chongKumak.
            If ((Trim(Ymd) >= "20190101") And (swR.Nai = 1)) Then
                totR.bonKumak = 0
                totR.bonPercent = 0
                totR.ctPercent = 0
                totR.bonIndex = 0
                '총액적용 코드
                totR.ackGubun = "000"

                If totR.covidChongKumak > 0 Then
                    totR.covidBonKumak = totR.covidChongKumak * totR.bonPercent
                End If
            Else
                If UCase(swR.Gajungyn) = "Y" Then
                    totR.bonKumak = totR.chongKumak * (kbysR.KiYs(10) / 100)
                    totR.bonPercent = kbysR.KiYs(10) / 100
                    totR.bonIndex = 0
                    '총액적용 코드
                    totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                    If totR.covidChongKumak > 0 Then
                        totR.covidBonKumak = totR.covidChongKumak * totR.bonPercent
                    End If
                End If
            End If


            If totR.chongKumak < totR.bonKumak Then
                ' Every override above runs before this cap, but the corona share added at the end
                ' does not.
                totR.bonKumak = totR.chongKumak
            End If
            ' For code "7", a separate jangKumak is built: KiYs(6) × KiYs(69)% plus the injection
            ' share. For example, 1500 at 20 gives 300. It follows the same Sw28, Nai and Gajungyn
            ' overrides and the same cap.
            If Trim(Jongbl) = "7" Then
                If Trim(Ymd) >= "20131001" And UCase(swR.Sw28) = "Y" Then
                    totR.jangKumak = 0
                    totR.bonPercent = 0
                    totR.ctPercent = 0
                    totR.bonIndex = 0
                Else
                    totR.jangKumak = kbysR.KiYs(6) * (kbysR.KiYs(69) / 100)
                    If totR.npInjKumak > 0 Then
                        If Trim(Ymd) >= "20210420" Then
                            totR.jangKumak = totR.jangKumak + totR.npInjKumak * 0.05
                        Else
                            totR.jangKumak = totR.jangKumak + totR.npInjKumak * 0.1
                        End If
                    End If
                End If

                If ((Trim(Ymd) >= "20190101") And (swR.Nai = 1)) Then
                    totR.jangKumak = 0
                Else
                    If UCase(swR.Gajungyn) = "Y" Then
                        totR.jangKumak = totR.chongKumak * (kbysR.KiYs(10) / 100)
                    End If
                End If
                If totR.chongKumak < totR.jangKumak Then
                    totR.jangKumak = totR.chongKumak
                End If
            End If

            '-----------------

            If totR.chungKumak = 0 Then
                ' This zeroes the drug amount, but the subtraction already made from bonKumak
                ' stays in place.
                totR.yakKumak = 0
            End If

            If totR.coronaKumak > 0 Then
                ' The corona share is added last, after the cap, as in the other branches.
                totR.bonKumak = totR.bonKumak + (totR.coronaKumak * 0.2)
            End If

        End If


    End Sub
End Class
