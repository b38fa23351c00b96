' Computes the bonKumak amounts on a totalRecord for one claim from flags in swRecord and numeric
' settings in kibonRecord.KiYs, and writes a result code into oJy. The outer test picks one of two
' paths. In the fixed-amount path, a CT charge is billed at a rate chosen by branch and a fixed
' amount from KiYs(67) is added. In the percentage path, chongKumak and hyChongKumak are
' multiplied by a rate chosen by branch. Within each path, later blocks overwrite earlier results,
' so their order matters. A shared tail then caps and rounds bonKumak and derives chungKumak from
' it.
Option Explicit On

Imports pelnodexModCommon.modCommon
Imports MySql.Data.MySqlClient
Imports pelnodexModels.models
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexVarSetup.modVars

Partial Public Class clsCalculate

    ''' <summary>
    ''' Ymd is compared as text against eight-digit thresholds, which orders correctly only when it
    ''' is a digit string in the same year-month-day form. Chojae and Gongsang are only read. oJy is
    ''' overwritten as an output code, and the totR fields are updated in place.
    ''' </summary>
    Private Sub bonCalculateWere04DiffMedical(ByRef totR As totalRecord, ByRef swR As swRecord, ByRef kbysR As kibonRecord, ByRef Ymd As String, ByRef oJy As String, ByRef Chojae As String, ByRef Gongsang As String)
        '2004 06 25에서 국민기초생활 적용 2차포함
        oJy = "2" '보훈
        ' The fixed-amount path never sets bonPercent again, so the covid products that use it in
        ' that path come out zero.
        totR.bonPercent = 0
        ' And binds tighter than Or, so this is true when any one of three groups holds: Sw3 "Y"
        ' with Gajungyn not "Y" and a positive KiYs(67); Sw6 "Y" or "S" with one of the three Sw8
        ' codes; or Sw3 "S" on or after the threshold.
        If ((UCase(swR.Sw3) = "Y" And UCase(swR.Gajungyn) <> "Y" And kbysR.KiYs(67) > 0 _
                                Or ((UCase(swR.Sw6) = "Y") Or UCase(swR.Sw6) = "S") And (UCase(swR.Sw8) = "V193" Or UCase(swR.Sw8) = "V194" _
                                Or UCase(swR.Sw8) = "V247")) Or Trim(Ymd) >= "20090701" And UCase(swR.Sw3) = "S") Then
            '07월에 경찰 공무원 추가
            oJy = "3" '보훈
            ' The test reads the incoming CTkumak, but the value is then rebuilt from CT1 plus
            ' CT2.
            If totR.CTkumak > 0 Then

                totR.CTkumak = totR.CT2 + totR.CT1
                totR.CTkumak = RoundD(totR.CTkumak, 0, True, "-")
                ' The out portion is taken out here so that it is billed separately at the
                ' KiYs(199) rate below.
                If totR.outCTKumak > 0 Then
                    totR.CTkumak = totR.CTkumak - totR.outCTKumak
                End If
                ' Only the first matching branch applies. For example, CT1 12000, CT2 30000 and
                ' outCTKumak 5000 give 37000, which Sw45 "Y" bills at 1850.
                If Trim(Ymd) >= "20190101" And swR.Nai = 1 Then
                    totR.bonKumak = totR.bonKumak + totR.CTkumak * 0.05
                    totR.ctPercent = 0.05
                    oJy = "4"
                ElseIf Trim(Ymd) >= "20091201" And UCase(swR.Sw6) = "S" Then
                    totR.bonKumak = totR.bonKumak + totR.CTkumak * (kbysR.KiYs(110) / 100)
                    totR.ctPercent = (kbysR.KiYs(110) / 100)
                    oJy = "4"
                ElseIf UCase(swR.Sw6) = "Y" Then
                    totR.bonKumak = totR.bonKumak + totR.CTkumak * (kbysR.KiYs(197) / 100)
                    totR.ctPercent = (kbysR.KiYs(197) / 100)
                    oJy = "4"
                ElseIf Trim(Ymd) >= "20090701" And UCase(swR.Sw3) = "S" Then
                    ' These four Sw8 codes are billed at 5%, yet ctPercent still records the
                    ' KiYs(68) rate.
                    Select Case UCase(swR.Sw8)
                        Case "V800", "V801", "V810", "V811"
                            totR.bonKumak = totR.bonKumak + totR.CTkumak * 0.05
                        Case Else
                            totR.bonKumak = totR.bonKumak + totR.CTkumak * (kbysR.KiYs(68) / 100)
                    End Select
                    totR.ctPercent = (kbysR.KiYs(68) / 100)
                    oJy = "4"
                ElseIf UCase(swR.Sw45) = "Y" Then
                    totR.bonKumak = totR.bonKumak + totR.CTkumak * 0.05
                    totR.ctPercent = 0.05
                    oJy = "4"
                Else
                    totR.bonKumak = totR.bonKumak + totR.CTkumak * (kbysR.KiYs(199) / 100)
                    totR.ctPercent = (kbysR.KiYs(199) / 100)
                End If
                ' Continuing the example, the 5000 is added back to CTkumak and billed at
                ' KiYs(199)/100 on top of the 1850.
                If totR.outCTKumak > 0 Then
                    totR.CTkumak = totR.CTkumak + totR.outCTKumak
                    totR.cctPercent = (kbysR.KiYs(199) / 100)
                    totR.bonKumak = totR.bonKumak + totR.outCTKumak * totR.cctPercent
                End If
            End If
            ' In this case the KiYs(67) amount is not added; any CT share already in bonKumak
            ' stays.
            If Trim(Ymd) >= "20190101" And swR.Nai = 1 Then
                '2021. 05. 06  완전 지원, 본인부담 제로
                totR.bonPercent = 0
                totR.bonIndex = "0"
                totR.ackGubun = "000"
                If totR.covidChongKumak > 0 Then
                    totR.covidBonKumak = totR.covidChongKumak * totR.bonPercent
                End If
            Else
                ' The fixed amount is added to whatever CT share was accumulated above.
                totR.bonKumak = totR.bonKumak + kbysR.KiYs(67)
                totR.ackGubun = "090"
                ' This replaces the running total, discarding the CT share just added.
                If Trim(Ymd) >= "20080701" And Trim(Chojae) = "D" Then '2009 02 03에서 서비와 상관없이 적용
                    totR.bonKumak = kbysR.KiYs(67)
                    totR.ackGubun = "090"
                End If

                ' Because of precedence, this applies when Cherbang is "Y", or when the date
                ' threshold is met with Outyn not "Y"; KiYs(111) is then deducted.
                If UCase(Trim(swR.Cherbang)) = "Y" Or Trim(Ymd) >= "20080401" And UCase(swR.Outyn) <> "Y" Then '2009 02 03에서 서비와 상관없이 적용
                    totR.yakKumak = kbysR.KiYs(111)
                    totR.bonKumak = totR.bonKumak - totR.yakKumak
                End If
                ' resClinicKumak is charged at a flat 10% on top.
                If totR.resClinicKumak > 0 Then
                    totR.bonKumak = totR.bonKumak + (totR.resClinicKumak * 0.1)
                End If
                totR.bonIndex = "1"
                If totR.covidChongKumak > 0 Then
                    totR.covidBonKumak = totR.bonKumak
                End If
            End If
            ' This runs after the fixed-amount logic, so it zeroes everything computed above.
            ' bonPercent is still zero here, so covidBonKumak becomes zero.
            If Trim(Ymd) >= "20131001" And UCase(swR.Sw27) = "Y" Then
                totR.bonKumak = 0
                totR.ctPercent = 0
                totR.bonIndex = 0
                oJy = "5"
                totR.ackGubun = "000"
                If totR.covidChongKumak > 0 Then
                    totR.covidBonKumak = totR.covidChongKumak * totR.bonPercent
                End If
            End If
        Else
            If Trim(Ymd) >= "20190101" And swR.Nai = 1 Then
                totR.bonKumak = totR.bonKumak + (totR.chongKumak * 0.05)
                totR.hyBonKumak = totR.hyChongKumak * 0.05
                totR.bonPercent = 0.05
                totR.ctPercent = totR.bonPercent
                oJy = "5"
                ' The code is "0" followed by two digits of the percent, so 0.05 yields "005".
                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            Else
                ' resClinicKumak is left out of the percentage and restored afterwards at 10%. For
                ' example, chongKumak 100000 and resClinicKumak 20000 at rate r give 80000×r +
                ' 2000.
                If UCase(swR.Gajungyn) = "Y" Then
                    If totR.resClinicKumak > 0 Then
                        totR.chongKumak = totR.chongKumak - totR.resClinicKumak
                    End If
                    totR.bonKumak = totR.bonKumak + (totR.chongKumak * (kbysR.KiYs(199) / 100))
                    totR.hyBonKumak = totR.hyChongKumak * (kbysR.KiYs(199) / 100)
                    totR.bonPercent = (kbysR.KiYs(199) / 100)
                    totR.ctPercent = totR.bonPercent
                    oJy = "1"
                    totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                    If totR.resClinicKumak > 0 Then
                        totR.chongKumak = totR.chongKumak + totR.resClinicKumak
                        totR.bonKumak = totR.bonKumak + (totR.resClinicKumak * 0.1)
                    End If
                ElseIf Trim(Ymd) >= "20091201" And UCase(swR.Sw6) = "S" Then
                    totR.bonKumak = totR.bonKumak + (totR.chongKumak * (kbysR.KiYs(110) / 100))
                    totR.hyBonKumak = totR.hyChongKumak * (kbysR.KiYs(110) / 100)
                    totR.bonPercent = (kbysR.KiYs(110) / 100)
                    totR.ctPercent = totR.bonPercent
                    oJy = "5"
                    totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                ElseIf UCase(swR.Sw6) = "Y" Then
                    totR.bonKumak = totR.bonKumak + (totR.chongKumak * (kbysR.KiYs(197) / 100))
                    totR.hyBonKumak = totR.hyChongKumak * (kbysR.KiYs(197) / 100)
                    totR.bonPercent = (kbysR.KiYs(197) / 100)
                    totR.ctPercent = totR.bonPercent
                    oJy = "5"
                    totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                ElseIf UCase(swR.Sw45) = "Y" Then
                    totR.bonKumak = totR.bonKumak + (totR.chongKumak * 0.05)
                    totR.hyBonKumak = totR.hyChongKumak * 0.05
                    totR.bonPercent = 0.05
                    totR.ctPercent = totR.bonPercent
                    oJy = "5"
                    totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                Else
                    ' This is the same resClinicKumak split as the Gajungyn branch, but oJy is
                    ' left unchanged.
                    If totR.resClinicKumak > 0 Then
                        totR.chongKumak = totR.chongKumak - totR.resClinicKumak
                    End If
                    totR.bonKumak = totR.bonKumak + (totR.chongKumak * (kbysR.KiYs(199) / 100))
                    totR.hyBonKumak = totR.hyChongKumak * (kbysR.KiYs(199) / 100)
                    totR.bonPercent = (kbysR.KiYs(199) / 100)
                    totR.ctPercent = totR.bonPercent
                    totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                    If totR.resClinicKumak > 0 Then
                        totR.chongKumak = totR.chongKumak + totR.resClinicKumak
                        totR.bonKumak = totR.bonKumak + (totR.resClinicKumak * 0.1)
                    End If
                End If
            End If
            If totR.covidChongKumak > 0 Then
                totR.covidBonKumak = totR.covidChongKumak * totR.bonPercent
            End If
            ' This discards the percentage result: bonKumak becomes KiYs(67) minus KiYs(111), and
            ' hyBonKumak becomes zero.
            If Trim(Ymd) >= "20080701" And Trim(Chojae) = "D" Then '2009 02 03에서 서비여부 상관없이 동일적용
                totR.bonKumak = kbysR.KiYs(67) - kbysR.KiYs(111)
                totR.hyBonKumak = 0
                totR.bonIndex = "1"
                oJy = "3"
                totR.ackGubun = "090"
                If totR.resClinicKumak > 0 Then
                    totR.bonKumak = totR.bonKumak + (totR.resClinicKumak * 0.1)
                End If
                If totR.covidChongKumak > 0 Then
                    totR.covidBonKumak = totR.bonKumak
                End If
            End If
            ' This runs after the Chojae override, so the out amount is still added at the
            ' KiYs(199) rate.
            If totR.outChongKumak > 0 Then
                totR.cbonPercent = (kbysR.KiYs(199) / 100)
                totR.cctPercent = totR.cbonPercent
                totR.bonKumak = totR.bonKumak + (totR.outChongKumak * totR.cbonPercent)
            End If
            ' This zeroes the out amount added just above as well, but leaves bonPercent, so
            ' covidBonKumak keeps the rate-based value.
            If Trim(Ymd) >= "20131001" And UCase(swR.Sw27) = "Y" Then
                totR.bonKumak = 0
                totR.hyBonKumak = 0
                totR.ctPercent = 0
                oJy = "5"
                totR.ackGubun = "000"
                If totR.covidChongKumak > 0 Then
                    totR.covidBonKumak = totR.covidChongKumak * totR.bonPercent
                End If
            End If
        End If
        ' The cap to chongKumak applies only when coronaChongKumak is zero.
        If totR.coronaChongKumak = 0 Then
            If totR.chongKumak < totR.bonKumak Then
                totR.bonKumak = totR.chongKumak
            End If
        End If
        ' This is added after the cap, so the 20% corona share can push bonKumak above chongKumak.
        If totR.coronaKumak > 0 Then
            totR.bonKumak = totR.bonKumak + totR.coronaKumak * 0.2
        End If
        ' RoundD gets precision 2 only after the threshold and when Gongsang is not "F"; otherwise
        ' it gets 1.
        If Trim(Ymd) >= "20070801" And UCase(Gongsang) <> "F" Then
            totR.bonKumak = RoundD(totR.bonKumak, 2, True, "-")
            totR.covidBonKumak = RoundD(totR.covidBonKumak, 2, True, "-")
        Else
            totR.bonKumak = RoundD(totR.bonKumak, 1, True, "-")
            totR.covidBonKumak = RoundD(totR.covidBonKumak, 1, True, "-")
        End If
        ' jangKumak is computed only for "F"; otherwise its incoming value is kept and just
        ' rounded below.
        If UCase(Gongsang) = "F" Then
            totR.jangKumak = totR.bonKumak * (kbysR.KiYs(69) / 100)
        End If
        totR.bonKumak = RoundD(totR.bonKumak, 1, True, "-")
        totR.jangKumak = RoundD(totR.jangKumak, 1, True, "-")
        ' chungKumak is the remainder of chongKumak after the final bonKumak, and the two other
        ' claim amounts are reset to zero.
        totR.chungKumak = totR.chongKumak - totR.bonKumak
        totR.bChungKumak = 0
        totR.dmdKumak = 0
    End Sub
End Class
