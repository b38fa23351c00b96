' Adjusts a claim line's unit price (ojyR.Danga) and its Sanjung flag array according to the
' line's mCode group, the visit date and time, Chojae and fields of the record adR. For groups
' "10" and "20" it builds a surcharge from two KiYs rate entries, adds a Nai-dependent fixed
' amount chosen by date period, and adds the total to Danga. Group "50" adds a percentage of Danga
' only before 20140801. Groups "33" and "71" build a code string from Sanjung and replace Danga
' with the result of jkDangaSeek. Because ojyR is ByRef, every flag, mCode and Danga change
' reaches the caller.
Option Strict Off
Option Explicit On

Imports pelnodexModCommon.modCommon
Imports ixdeRelStructure.clsCalculateStructure

Partial Public Class clsCalculate

    ''' <summary>
    ''' Chojae is matched through UCase, so lowercase letter codes hit the same cases; a Chojae
    ''' value a branch does not list leaves iAmt and the flags unchanged for that step.
    ''' </summary>
    Private Sub jinchalCalculateCheck(ByRef adR As calculateDateRecord, ByRef ojyR As jyRecord, ByRef Chojae As String)
        '처치 및 수술
        Dim jinStr As String
        ' Holds the amount added to Danga in this call; it starts at zero, so branches that set
        ' nothing add nothing.
        Dim iAmt As Double = 0
        Select Case Trim(ojyR.mCode)
            ' Lines whose Sanjung(8) is already "2" through "5" are skipped entirely, with no flag
            ' or Danga change.
            Case "10", "20" '검체 및 병리, 방사선
                '잉크, 수가조정여부 체크
                If Trim(ojyR.Sanjung(8)) = "2" Or Trim(ojyR.Sanjung(8)) = "3" Or Trim(ojyR.Sanjung(8)) = "4" Or Trim(ojyR.Sanjung(8)) = "5" Then
                    '전혀상관없음
                Else
                    ' With Ghyn "Y" the percentage is KiYs(35), or KiYs(266) at night. The base is
                    ' KiYs(54) for Chojae 1, 3 and 5, and KiYs(55) for 2, 4, 6, F and G.
                    If Trim(adR.swR.Ghyn) = "Y" Then
                        Select Case UCase(Chojae)
                            Case "1"  '초조진단
                                ojyR.Sanjung(7) = "5"
                                iAmt = RoundD(adR.kbysR.KiYs(54) * (adR.kbysR.KiYs(35) / 100), 2, False, "")
                            Case "3", "5"
                                ' Dates and times are compared as strings, which orders correctly
                                ' only for fixed-width digits (yyyymmdd, hhmm). Night means Time
                                ' "2000" or later or before "0700": "2130" and "0630" qualify,
                                ' "1200" does not. Nai must also be 1 to 3 and the date on or
                                ' after 20130301. Example: KiYs(54) of 10000 and KiYs(266) of 50
                                ' give 5000 before RoundD.
                                If Trim(adR.jrR.Ymd) >= "20130301" And (adR.swR.Nai >= 1 And adR.swR.Nai <= 3) _
                                      And (Trim(adR.jrR.Time) >= "2000" Or Trim(adR.jrR.Time) < "0700") Then
                                    ojyR.Sanjung(7) = "2"
                                    iAmt = RoundD(adR.kbysR.KiYs(54) * (adR.kbysR.KiYs(266) / 100), 2, False, "")
                                Else
                                    ojyR.Sanjung(7) = "5"
                                    iAmt = RoundD(adR.kbysR.KiYs(54) * (adR.kbysR.KiYs(35) / 100), 2, False, "")
                                End If
                            Case "2", "F"
                                ojyR.Sanjung(7) = "5"
                                iAmt = RoundD(adR.kbysR.KiYs(55) * (adR.kbysR.KiYs(35) / 100), 2, False, "")
                            Case "4", "6", "G"
                                If Trim(adR.jrR.Ymd) >= "20130301" And (adR.swR.Nai >= 1 And adR.swR.Nai <= 3) _
                                      And (Trim(adR.jrR.Time) >= "2000" Or Trim(adR.jrR.Time) < "0700") Then
                                    ojyR.Sanjung(7) = "2"
                                    iAmt = RoundD(adR.kbysR.KiYs(55) * (adR.kbysR.KiYs(266) / 100), 2, False, "")
                                Else
                                    ojyR.Sanjung(7) = "5"
                                    iAmt = RoundD(adR.kbysR.KiYs(55) * (adR.kbysR.KiYs(35) / 100), 2, False, "")
                                End If
                        End Select
                    Else
                        ' Without Ghyn "Y" only Chojae 3/5 and 4/6/G get a surcharge, with
                        ' KiYs(36) as the daytime percentage. Chojae 1, 2 and F leave iAmt at zero
                        ' here, though the period add-on below still applies to 1 and 2.
                        Select Case UCase(Chojae)
                            Case "3", "5"  '초조진단
                                ojyR.Sanjung(7) = "1"
                                ''2010.7.1 이후 진료일자가 정형외과, 재활의학과, 신경외과, 4인실, 정액수술 수수료 부분 산정 안 하도록 수정
                                If Trim(adR.jrR.Yuhyung) = "04" And Trim(adR.jrR.Ymd) >= "20100701" And Trim(adR.jrR.Ymd) < "20151201" And Trim(adR.jrR.Weibgu) = "2" _
                                   And Trim(adR.swR.Sw16) <> "1" And UCase(WSREC.Local) <> "M" Then
                                    ' The new Sanjung(8) and mCode ("14" here, "24" for 4/6/G) are
                                    ' returned to the caller. The Select already chose its case,
                                    ' so this call still finishes the "10"/"20" path.
                                    ojyR.Sanjung(8) = "1"
                                    ojyR.mCode = "14"
                                End If
                                ' The surcharge is computed even when the line was flagged above;
                                ' at night Sanjung(7) is overwritten from "1" to "2".
                                If Trim(adR.jrR.Ymd) >= "20130301" And (adR.swR.Nai >= 1 And adR.swR.Nai <= 3) _
                                           And (Trim(adR.jrR.Time) >= "2000" Or Trim(adR.jrR.Time) < "0700") Then      '2013.3.1 야간 공휴일 후 수술
                                    ojyR.Sanjung(7) = "2"
                                    iAmt = RoundD(adR.kbysR.KiYs(54) * (adR.kbysR.KiYs(266) / 100), 2, False, "")
                                Else
                                    iAmt = RoundD(adR.kbysR.KiYs(54) * (adR.kbysR.KiYs(36) / 100), 2, False, "")
                                End If

                            Case "4", "6", "G"  '재조진단
                                ojyR.Sanjung(7) = "1"
                                ''2010.7.1 이후 진료일자가 정형외과, 재활의학과, 신경외과, 4인실, 정액수술 수수료 부분 산정 안 하도록 수정
                                If Trim(adR.jrR.Yuhyung) = "04" And Trim(adR.jrR.Ymd) >= "20100701" And Trim(adR.jrR.Ymd) < "20151201" And Trim(adR.jrR.Weibgu) = "2" _
                                   And Trim(adR.swR.Sw16) <> "1" And UCase(WSREC.Local) <> "M" Then
                                    ojyR.Sanjung(8) = "1"
                                    ojyR.mCode = "24"
                                End If
                                If Trim(adR.jrR.Ymd) >= "20130301" And (adR.swR.Nai >= 1 And adR.swR.Nai <= 3) _
                                           And (Trim(adR.jrR.Time) >= "2000" Or Trim(adR.jrR.Time) < "0700") Then      '2013.3.1 야간 공휴일 후 수술
                                    ojyR.Sanjung(7) = "2"
                                    iAmt = RoundD(adR.kbysR.KiYs(55) * (adR.kbysR.KiYs(266) / 100), 2, False, "")
                                Else
                                    iAmt = RoundD(adR.kbysR.KiYs(55) * (adR.kbysR.KiYs(36) / 100), 2, False, "")
                                End If
                        End Select
                    End If
                    '20030301적용(추가/취소 부분 추가 20171214)
                    If Trim(adR.jrR.Ymd) < "19990101" Then
                        '백분율로 계산된 정액(산부인과)
                        Select Case adR.swR.Nai
                            ' Before 19990101, Nai 1, 2 or 3 sets Sanjung(6) to "1", "7" or "8".
                            ' It adds KiYs(29), (30) or (31) for Chojae 1/3/5, or KiYs(32), (33)
                            ' or (34) for 2/4/6. F and G add nothing here.
                            Case 1   '1인실
                                Select Case UCase(Chojae)
                                    Case "1", "3", "5"
                                        ojyR.Sanjung(6) = "1"
                                        iAmt = iAmt + adR.kbysR.KiYs(29) '불입실
                                    Case "2", "4", "6"
                                        ojyR.Sanjung(6) = "1"
                                        iAmt = iAmt + adR.kbysR.KiYs(32) '불입실
                                End Select
                            Case 2   '2인실
                                Select Case UCase(Chojae)
                                    Case "1", "3", "5"
                                        ojyR.Sanjung(6) = "7"
                                        iAmt = iAmt + adR.kbysR.KiYs(30) '불입실
                                    Case "2", "4", "6"
                                        ojyR.Sanjung(6) = "7"
                                        iAmt = iAmt + adR.kbysR.KiYs(33) '불입실
                                End Select
                            Case 3   '4인실
                                Select Case UCase(Chojae)
                                    Case "1", "3", "5"
                                        ojyR.Sanjung(6) = "8"
                                        iAmt = iAmt + adR.kbysR.KiYs(31) '불입실
                                    Case "2", "4", "6"
                                        ojyR.Sanjung(6) = "8"
                                        iAmt = iAmt + adR.kbysR.KiYs(34) '불입실
                                End Select
                        End Select
                    ElseIf Trim(adR.jrR.Ymd) >= "20030301" And UCase(Trim(WSREC.Local)) <> "M" Then
                        ' From 20030301, when WSREC.Local is not "M", the same KiYs pairs are
                        ' used, but Nai 3 sets Sanjung(6) to "6" instead of "8", and F and G join
                        ' Chojae 2/4/6.
                        Select Case adR.swR.Nai
                            Case 1
                                Select Case UCase(Chojae)
                                    Case "1", "3", "5"
                                        ojyR.Sanjung(6) = "1"
                                        iAmt = iAmt + adR.kbysR.KiYs(29)  '1인실
                                    Case "2", "4", "6", "F", "G"
                                        ojyR.Sanjung(6) = "1"
                                        iAmt = iAmt + adR.kbysR.KiYs(32)  '1인실 비골격계
                                End Select
                            Case 2
                                Select Case UCase(Chojae)
                                    Case "1", "3", "5"
                                        ojyR.Sanjung(6) = "7"
                                        iAmt = iAmt + adR.kbysR.KiYs(30)  '2인실
                                    Case "2", "4", "6", "F", "G"
                                        ojyR.Sanjung(6) = "7"
                                        iAmt = iAmt + adR.kbysR.KiYs(33)
                                End Select
                            Case 3
                                Select Case UCase(Chojae)
                                    Case "1", "3", "5"
                                        ojyR.Sanjung(6) = "6"
                                        iAmt = iAmt + adR.kbysR.KiYs(31)  '4인실
                                    Case "2", "4", "6", "F", "G"
                                        ojyR.Sanjung(6) = "6"
                                        iAmt = iAmt + adR.kbysR.KiYs(34)
                                End Select
                        End Select
                    Else
                        '백분율로 계산된 정액(산부인과)
                        Select Case adR.swR.Nai
                            ' The remaining cases are dates from 19990101 to before 20030301, or
                            ' any later date with Local "M". They use KiYs(31) or KiYs(34) for
                            ' every Nai from 1 to 3, with Sanjung(6) "6". A Nai outside 1 to 3
                            ' adds nothing in any period.
                            Case 1, 2, 3
                                Select Case UCase(Chojae)
                                    Case "1", "3", "5"
                                        ojyR.Sanjung(6) = "6"
                                        iAmt = iAmt + adR.kbysR.KiYs(31) '불입실
                                    Case "2", "4", "6"
                                        ojyR.Sanjung(6) = "6"
                                        iAmt = iAmt + adR.kbysR.KiYs(34) '불입실
                                End Select
                        End Select
                    End If

                    ' Surcharge and add-on are added once after all branches; e.g. Danga 20000
                    ' with a 5000 surcharge and a 3000 add-on becomes 28000.
                    ojyR.Danga = ojyR.Danga + iAmt
                End If
            Case "33"
                '마취
                If Trim(ojyR.naiChk) = "Y" Then
                    ' Only lines with naiChk "Y" are repriced; Nai 1 to 3 force Sanjung(6) to "6"
                    ' before the flags are joined.
                    Select Case adR.swR.Nai
                        Case 1, 2, 3
                            ojyR.Sanjung(6) = "6"
                    End Select
                    ' Join concatenates the Sanjung elements in index order with no separator to
                    ' form the lookup code.
                    jinStr = Join(ojyR.Sanjung, "")
                    ' When the four characters from position 6 trim to "000", the code is cut to
                    ' five characters. The length test then skips the lookup, leaving Danga
                    ' unchanged.
                    If Trim(Mid(jinStr, 6, 4)) = "000" Then jinStr = Left(jinStr, 5)
                    If Len(jinStr) > 5 Then
                        ' Danga is replaced, not added to. The current Danga goes in with the
                        ' date, Yuhyung, Gu, NotJumsu and Myung.
                        ojyR.Danga = jkDangaSeek(jinStr, adR.jrR.Ymd, adR.jrR.Yuhyung, ojyR.Gu, ojyR.Danga, ojyR.NotJumsu, ojyR.Myung, False, "", False, "", "1")
                    End If
                End If
            Case "50" '정액수술
                ' The percentage applies only to dates before 20140801; from then on iAmt stays
                ' zero and the addition below leaves Danga as it was.
                If Trim(adR.jrR.Ymd) < "20140801" Then
                    ' With Ghyn "Y", the line's own ghChk must be "Y" and KiYs(45) is used;
                    ' otherwise only Chojae "C" qualifies, with KiYs(46). Example: Danga 10000 and
                    ' KiYs(45) of 30 give 3000, so Danga becomes 13000, subject to RoundD.
                    If Trim(adR.swR.Ghyn) = "Y" Then
                        If UCase(ojyR.ghChk) = "Y" Then
                            ojyR.Sanjung(7) = "5"
                            iAmt = iAmt + RoundD(ojyR.Danga * (adR.kbysR.KiYs(45) / 100), 2, False, "")
                        End If
                    Else
                        If UCase(Chojae) = "C" Then
                            ojyR.Sanjung(7) = "1"
                            iAmt = iAmt + RoundD(ojyR.Danga * (adR.kbysR.KiYs(46) / 100), 2, False, "")
                        End If
                    End If
                End If
                ojyR.Danga = ojyR.Danga + iAmt
            ' Repriced exactly as group "33": the naiChk gate, the Sanjung(6) override, the "000"
            ' truncation and the jkDangaSeek replacement.
            Case "71"
                If Trim(ojyR.naiChk) = "Y" Then
                    Select Case adR.swR.Nai
                        Case 1, 2, 3
                            ojyR.Sanjung(6) = "6"
                    End Select
                    jinStr = Join(ojyR.Sanjung, "")
                    If Trim(Mid(jinStr, 6, 4)) = "000" Then jinStr = Left(jinStr, 5)
                    If Len(jinStr) > 5 Then
                        ojyR.Danga = jkDangaSeek(jinStr, adR.jrR.Ymd, adR.jrR.Yuhyung, ojyR.Gu, ojyR.Danga, ojyR.NotJumsu, ojyR.Myung, False, "", False, "", "1")
                    End If
                End If
        End Select
    End Sub

End Class
