' Computes the fee totals and the patient's share for one record into the ByRef phamSwRecord. It
' starts with phamManageFeeCalculate, then scans items 1 to aryCnt of pjyR to sum item amounts and
' take the largest day counts. It then calls phamJojeCalculate, adds fees to Chong by day-count
' case, and calls phamMediKeepGaesan. The Saturday add-on in satKumak is turned into satRest,
' which Bon is computed without. The order matters because each step reads fields of pswR that the
' earlier calls or steps fill.
Imports MySql.Data.MySqlClient
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon

Partial Public Class clsCalculate

    Private Sub phamBonCalculate(ByVal jrR As jrRecord, ByVal wjR As wjtRecord, ByVal pjyR() As jyRecord, ByVal bonGubun As String, ByVal pkbysR As kibonRecord,
                                ByRef pswR As phamSwRecord, ByVal aryCnt As Integer)
        Dim i As Integer
        Dim bon As Double

        Call phamManageFeeCalculate(pswR, pkbysR, jrR.Chojae, jrR.Ymd, jrR.Weibgu, jrR.Time)
        ' Index 0 of pjyR is never read, and items with a blank ysCode are skipped. Because Gu is
        ' compared as a string, a blank Gu counts as "0" or below and goes to jaeryoFee.
        For i = 1 To aryCnt
            With pjyR(i)
                If Trim(.ysCode) = "" Then Continue For

                If Trim(.Gu) <= "0" Then
                    pswR.jaeryoFee += .Kumak1
                Else
                    pswR.bigupFee += .Kumak4
                End If

                If Trim(.Gu) <= "0" Then
                    If Trim(.mCode) = "03" Then
                        ' packIlsu only grows while jojeIlsu is still 0, and any positive jojeIlsu
                        ' clears it. For example, Chongto 5 with Amp "2" and then Chongto 3 with
                        ' another Amp gives packIlsu 5, then jojeIlsu 3 and packIlsu 0.
                        If Trim(.Amp) = "2" And Trim(jrR.Ymd) >= "20110701" Then
                            If pswR.jojeIlsu = 0 Then
                                If .Chongto > pswR.packIlsu Then pswR.packIlsu = .Chongto
                            End If
                        Else
                            If pswR.jojeIlsu < .Chongto Then pswR.jojeIlsu = .Chongto
                        End If
                        If pswR.jojeIlsu > 0 Then pswR.packIlsu = 0
                    End If

                    If Trim(.omCode) = "31" And pswR.oiyogilsu < .Chongto Then pswR.oiyogilsu = .Chongto
                    If Trim(.omCode) = "32" And pswR.jusaIlsu < .Chongto Then pswR.jusaIlsu = .Chongto
                End If
            End With
        Next i
        Call phamJojeCalculate(pswR, pkbysR, jrR.Chojae, jrR.Ymd, jrR.Weibgu, jrR.Time)

        ' If there are jusa days only, Chong is replaced by jaeryoFee, which drops whatever Chong
        ' and jojeFee held after the two earlier calls.
        If pswR.jojeIlsu = 0 And pswR.oiyogilsu = 0 And pswR.jusaIlsu > 0 Then
            pswR.Chong = pswR.jaeryoFee
        Else
            pswR.Chong = pswR.Chong + pswR.jojeFee + pswR.jaeryoFee

            If pswR.jojeIlsu = 0 Then
                If pswR.oiyogilsu > 0 Then
                    bon = pkbysR.KiYs(28) ''공비서 50%

                    ' With bon 1000 and KiYs(5) 30, these Chojae codes give 1300, or 2000 when the
                    ' Nai and night-time rule applies. Time is compared as an HHMM string.
                    Select Case UCase(jrR.Chojae)
                        Case "3", "5", "4", "6", "G"
                            If Trim(jrR.Ymd) >= "20130301" And pswR.Nai >= 1 And pswR.Nai <= 3 And (Trim(jrR.Time) >= "2000" Or Trim(jrR.Time) < "0700") Then
                                bon = RoundD(bon * 2, 2, False, "")
                            Else
                                bon = RoundD(bon * (1 + (pkbysR.KiYs(5) / 100)), 2, False, "")
                            End If
                        Case Else

                            If UCase(Trim(pswR.Ghyn)) = "Y" Then
                                bon = RoundD(bon * (1 + (pkbysR.KiYs(5) / 100)), 2, False, "")
                            Else
                                ' Weekday 7 is Saturday under the default first day. The extra
                                ' amount goes to satKumak rather than into bon, so the base
                                ' oiyongFee stays unchanged.
                                If UCase(WSREC.Local) <> "M" And Trim(jrR.Ymd) >= "20131001" And (Weekday(CDate(Format(myVal(jrR.Ymd), "0000-00-00"))) = 7 And
                                    (Trim(jrR.Weibgu) = "2" And (Trim(jrR.Chojae) = "1" Or Trim(jrR.Chojae) = "2" Or UCase(jrR.Chojae) = "F"))) Then
                                    '-- 공휴일 가산율 적용
                                    pswR.satKumak += jumsuDangGaesan(jrR.Ymd, RoundD(bon * (pkbysR.KiYs(5) / 100), 2, False, ""), pkbysR.KiYs(31), "0")
                                End If
                            End If

                    End Select

                    '2020.03.04 jumsuDangGaesan(jrR.Ymd, bon, pkbysR.KiYs(31)) 함수로 변경
                    pswR.oiyongFee = jumsuDangGaesan(jrR.Ymd, bon, pkbysR.KiYs(31), "0")
                    pswR.Chong += pswR.oiyongFee
                End If
            Else
                ' Ymd is compared as an eight-digit string against each cutoff, so it must use
                ' that zero-padded form. In this older branch, jusa days take precedence over
                ' oiyog days when both exist.
                If Trim(jrR.Ymd) < "20021116" Then
                    If pswR.jojeIlsu > 0 And pswR.jusaIlsu > 0 Then
                        pswR.jusaFee = 0
                        pswR.jusaFee = pkbysR.KiYs(29)
                        ' The string range above "2" and below "7" covers "3" to "6" but not "G",
                        ' unlike the Case list used for oiyog-only days.
                        If UCase(Trim(pswR.Ghyn)) = "Y" Or (Trim(jrR.Chojae) > "2" And Trim(jrR.Chojae) < "7") Then
                            pswR.jusaFee = RoundD(pswR.jusaFee * (1 + (pkbysR.KiYs(5) / 100)), 2, False, "")
                        End If
                        '2020.03.04 jumsuDangGaesan(jrR.Ymd, pswR.jusaFee, pkbysR.KiYs(31)) 함수로 변경
                        pswR.jusaFee = jumsuDangGaesan(jrR.Ymd, pswR.jusaFee, pkbysR.KiYs(31), "0")
                        pswR.Chong += pswR.jusaFee
                    Else
                        If pswR.jojeIlsu > 0 And pswR.oiyogilsu > 0 Then
                            pswR.oiyongFee = 0
                            pswR.oiyongFee = pkbysR.KiYs(29)
                            If UCase(Trim(pswR.Ghyn)) = "Y" Or (Trim(jrR.Chojae) > "2" And Trim(jrR.Chojae) < "7") Then
                                pswR.oiyongFee = RoundD(pswR.oiyongFee * (1 + (pkbysR.KiYs(5) / 100)), 2, False, "")
                            End If
                            pswR.oiyongFee = RoundD(pswR.oiyongFee, 2, False, "")
                            '2020.03.04 jumsuDangGaesan(jrR.Ymd, pswR.oiyongFee, pkbysR.KiYs(31)) 함수로 변경
                            pswR.oiyongFee = jumsuDangGaesan(jrR.Ymd, pswR.oiyongFee, pkbysR.KiYs(31), "0")
                            pswR.Chong += pswR.oiyongFee
                        End If
                    End If
                Else
                    If pswR.jojeIlsu > 0 And pswR.oiyogilsu > 0 Then
                        pswR.oiyongFee = 0
                        pswR.oiyongFee = pkbysR.KiYs(29)
                        If UCase(Trim(pswR.Ghyn)) = "Y" Or (Trim(jrR.Chojae) > "2" And Trim(jrR.Chojae) < "7") Then
                            pswR.oiyongFee = RoundD(pswR.oiyongFee * (1 + (pkbysR.KiYs(5) / 100)), 2, False, "")
                        End If
                        pswR.oiyongFee = RoundD(pswR.oiyongFee, 2, False, "")
                        '2020.03.04 jumsuDangGaesan(jrR.Ymd, pswR.oiyongFee, pkbysR.KiYs(31)) 함수로 변경
                        pswR.oiyongFee = jumsuDangGaesan(jrR.Ymd, pswR.oiyongFee, pkbysR.KiYs(31), "0")
                        pswR.Chong += pswR.oiyongFee
                        ' The Saturday add-on is rebuilt from KiYs(29) times the rate and kept in
                        ' satKumak. bon is reset afterwards so this value is not reused.
                        If UCase(WSREC.Local) <> "M" And Trim(jrR.Ymd) >= "20131001" And UCase(pswR.Ghyn) <> "Y" And
                            (Weekday(CDate(Format(myVal(jrR.Ymd), "0000-00-00"))) = 7 And
                            (Trim(jrR.Weibgu) = "2" And (Trim(jrR.Chojae) = "1" Or Trim(jrR.Chojae) = "2" Or UCase(jrR.Chojae) = "F"))) Then
                            '-- 공휴일 가산율 적용
                            bon = RoundD((pkbysR.KiYs(29)) * (pkbysR.KiYs(5) / 100), 2, False, "")
                            pswR.satKumak += jumsuDangGaesan(jrR.Ymd, bon, pkbysR.KiYs(31), "0")
                            bon = 0
                        End If
                    End If
                End If
            End If
        End If

        ' mediKeepFee, which is added to Chong below, is read only after this call.
        Call phamMediKeepGaesan(pswR, pkbysR, jrR.Ymd)

        ' satKumak becomes satRest in full, in half, or not at all, depending on the date range.
        ' When Local is "M" or satKumak is 0, satRest keeps its incoming value.
        If UCase(WSREC.Local) <> "M" Then
            If pswR.satKumak > 0 Then
                If Trim(jrR.Ymd) >= "20141001" And Trim(jrR.Ymd) < "20151001" Then
                    pswR.satRest = RoundD(pswR.satKumak * 0.5, 1, True, "")
                ElseIf Trim(jrR.Ymd) >= "20151001" Then
                    pswR.satRest = 0
                Else
                    pswR.satRest = pswR.satKumak
                End If
            End If
        End If

        pswR.Chong += pswR.mediKeepFee
        pswR.Chong = RoundD(pswR.Chong, 1, True, "-")
        pswR.bigupFee = RoundD(pswR.bigupFee, 1, True, "-")
        ' Chong is reduced by satRest here so the share below is taken without it; satRest is
        ' added back after the cap.
        pswR.Chong -= pswR.satRest

        If Trim(jrR.Yuhyung) < "05" Then
            If Trim(jrR.Ymd) >= "20070801" Then ''7월 체계... 기금
                Select Case UCase(jrR.Gongsang)
                    Case "H", "G" ''경감비 0, 50, 80 ,100
                        pswR.Bon = 0
                    Case "C"
                        pswR.Bon = 0
                    Case "E", "F"
                        pswR.Bon = pkbysR.KiYs(4)
                    Case Else
                        ' The percentage share is the default. An Nai of 1 to 3 scales the rate by
                        ' KiYs(52) percent, and then a positive bonPercent replaces either result.
                        pswR.Bon = RoundD(pswR.Chong * (pkbysR.KiYs(2) / 100), 0, False, "")
                        If pswR.Nai >= 1 And pswR.Nai <= 3 Then
                            pswR.Bon = RoundD(pswR.Chong * ((pkbysR.KiYs(2) * (pkbysR.KiYs(52) / 100)) / 100), 0, False, "")
                        End If
                        If pswR.bonPercent > 0 Then
                            pswR.Bon = RoundD(pswR.Chong * (pswR.bonPercent / 100), 0, False, "")
                        End If
                        ' From the cutoff on, a Chong of 800 gives 800, 5000 gives 1000, 11000
                        ' gives 2200, and 15000 keeps the percentage result.
                        If pswR.Nai = 6 Or pswR.Nai = 7 Then ''2018.01.02
                            If Trim(jrR.Ymd) >= "20180101" Then
                                If pswR.Chong <= 10000 Then
                                    pswR.Bon = 1000
                                    If pswR.Chong < 1000 Then pswR.Bon = pswR.Chong
                                ElseIf pswR.Chong <= 12000 Then
                                    pswR.Bon = RoundD(pswR.Chong * 0.2, 0, False, "")
                                End If
                            Else
                                If pswR.Chong <= pkbysR.KiYs(1) Then
                                    pswR.Bon = pkbysR.KiYs(32)
                                    If pswR.Chong < pkbysR.KiYs(32) Then pswR.Bon = pswR.Chong
                                End If
                            End If
                        End If
                End Select
            Else
                If pswR.Chong <= pkbysR.KiYs(1) Then  ''기금
                    pswR.Bon = pkbysR.KiYs(3)
                    If (pswR.Nai = 6 Or pswR.Nai = 7) And jrR.Ymd > "20010620" Then
                        pswR.Bon = pkbysR.KiYs(32)
                    End If
                Else
                    pswR.Bon = RoundD(pswR.Chong * (pkbysR.KiYs(2) / 100), 0, False, "") ''2005.03.08
                End If
            End If
        ElseIf Trim(jrR.Yuhyung) = "05" Then
            ' Bon is 0 unless a Jongbl rule sets it to KiYs(4). When Yuhyung is above "05",
            ' neither branch sets Bon, so it keeps its incoming value.
            pswR.Bon = 0
            If Trim(wjR.Jongbl) = "1" And Trim(jrR.Ymd) >= "20070701" Then
                If Trim(bonGubun) <> "1" Then   '' S2021.04.01
                    pswR.Bon = pkbysR.KiYs(4)
                End If
            ElseIf Trim(wjR.Jongbl) = "2" Or Trim(wjR.Jongbl) = "7" Then
                pswR.Bon = pkbysR.KiYs(4)
            End If
        End If

        ' The cap is applied before bigupFee is added, so bigupFee is never limited by Chong.
        If pswR.Chong < pswR.Bon Then pswR.Bon = pswR.Chong
        pswR.Chong += pswR.satRest
        pswR.Bon += pswR.bigupFee

        ' Bon is rounded with 2 as the second argument when Yuhyung is below "05", and with 1
        ' otherwise.
        If Trim(jrR.Yuhyung) < "05" Then
            pswR.Bon = RoundD(pswR.Bon, 2, True, "-") '' 2021.10.06
        Else
            pswR.Bon = RoundD(pswR.Bon, 1, True, "-") '마지막패치 '' 2021.10.06
        End If

    End Sub
End Class
