' Two routines adjust the unit price (Danga) of one line-item record (ojyR) in place, reading
' settings from a calculation-date record (adR). gumsaCalculateCheck sums percentage surcharges
' from the rate table KiYs and the item's AddPct/MinusPct. It may also re-look up the price under
' a derived code through jkDangaSeek, then adds the summed amount. gumsaCalculateCheck20160101
' computes no surcharge amounts. It only writes flag characters into Sanjung, joins them into a
' lookup code, and either re-looks up the price with that code or falls back to AddPct/MinusPct.
Imports ixdeRelStructure.clsCalculateStructure
Imports System.Windows.Forms
Imports ixdeRelStructure.newInfoClass

Imports pelnodexModCommon.modCommon
Imports pelnodexRefInterface.modRefYaksokInterface
Imports pelnodexRefInterface.frmRefYaksokInterface
Imports pelnodexVarSetup.varCommon

Partial Public Class clsCalculate

    Private Sub gumsaCalculateCheck(ByRef adR As calculateDateRecord, ByRef ojyR As jyRecord)

        Dim minusAmt As Single
        Dim msCode As String = ""
        Dim addM As Double = 0

        ' Kwamok is filled from adR first because the later code-suffix branch tests it.
        If Trim(ojyR.Kwamok) = "" Then
            ojyR.Kwamok = Trim(adR.jrR.Kwamok)
        End If

        addM = 0
        ' Each surcharge is a percentage of the price as it stood on entry. For example, Danga
        ' 10000 with KiYs(58)=50 adds 5000 to addM.
        If Trim(ojyR.mCode) = "12" And Trim(ojyR.Gasan) = "2" Then '<내시경,위>
            If adR.swR.Nai > 0 And adR.swR.Nai < 5 And Trim(ojyR.naiChk) = "Y" Then
                addM = addM + ojyR.Danga * (adR.kbysR.KiYs(58) / 100)
                ojyR.Sanjung(6) = "3"
            End If
        ElseIf (Trim(ojyR.mCode) = "24" Or Trim(ojyR.mCode) = "31" And Trim(adR.jrR.Ymd) >= "20131001") And Trim(ojyR.Gasan) = "2" _
                And adR.swR.Nai > 0 And adR.swR.Nai < 4 And Trim(ojyR.naiChk) = "Y" Then
            addM = addM + ojyR.Danga * (adR.kbysR.KiYs(264) / 100)
            ojyR.Sanjung(6) = "6"
        End If

        ' Ymd is compared as a string, so the cutoff test relies on fixed-width digit dates. The
        ' first branch is taken only for Gasan "1" items with dpGubun and SutakKiho set and
        ' KiYs(196) positive; otherwise KiYs(195) is used if positive.
        If UCase(Trim(ojyR.xrayChk)) = "Y" And Trim(adR.jrR.Ymd) >= "20040915" Then
            If Trim(ojyR.dpGubun) <> "" And Trim(ojyR.SutakKiho) <> "" And Trim(ojyR.Gasan) = "1" And adR.kbysR.KiYs(196) > 0 Then
                minusAmt = ojyR.Danga * (adR.kbysR.KiYs(196) / 100)
                ojyR.Sanjung(8) = "6"
                addM = addM + minusAmt
            ElseIf adR.kbysR.KiYs(195) > 0 Then
                minusAmt = ojyR.Danga * (adR.kbysR.KiYs(195) / 100)
                ojyR.Sanjung(8) = "6"
                addM = addM + minusAmt
            End If
        End If

        ' AddPct takes precedence, and MinusPct is ignored whenever AddPct is positive. Continuing
        ' the earlier example, AddPct 10 makes addM 6000.
        If ojyR.AddPct > 0 Then
            addM = addM + ojyR.Danga * (ojyR.AddPct / 100)
        ElseIf ojyR.MinusPct > 0 Then
            addM = addM - ojyR.Danga * (ojyR.MinusPct / 100)
        End If

        If Trim(adR.jrR.Ymd) >= "20090701" And Len(ojyR.ysCode) = 5 Then
            If (Trim(ojyR.Jy14) = "1" And Trim(ojyR.Kwamok) = "04") Or (Trim(ojyR.Jy15) = "1" And Trim(ojyR.Kwamok) = "07") Then
                If Trim(ojyR.Jy14) = "1" And Trim(ojyR.Kwamok) = "04" Then
                    ' Because Len(ysCode) is 5 here, the lookup code is the full ysCode plus a
                    ' three-character suffix.
                    msCode = Left(ojyR.ysCode, 5) & "100"
                    ojyR.Sanjung(6) = "1"
                ElseIf Trim(ojyR.Jy15) = "1" And Trim(ojyR.Kwamok) = "07" Then
                    msCode = Left(ojyR.ysCode, 5) & "200"
                    ojyR.Sanjung(6) = "2"
                End If
                ' The price is replaced by the lookup result before addM is added. addM was
                ' computed from the pre-lookup price, so the surcharges are not recomputed on the
                ' new price.
                ojyR.Danga = jkDangaSeek(msCode, adR.jrR.Ymd, adR.jrR.Yuhyung, ojyR.Gu, ojyR.Danga, _
                                          ojyR.NotJumsu, ojyR.Myung, False, "", False, "", "1")
            End If
        End If
        ' The accumulated addM, passed through modCommon.RoundD, is added once. Continuing the
        ' example, Danga becomes 16000 when no lookup replaced it.
        ojyR.Danga = ojyR.Danga + modCommon.RoundD(addM, 2, False, "")

    End Sub

    '/ 보건복지부고시 제2013-130호 행위 및 약제 상대가치점수 변경에 따른 요양급여비용 및 본인부담금산정기준의 개정 고시안 내 행위별 상대가치 점수표
    Private Sub gumsaCalculateCheck20160101(ByRef adR As calculateDateRecord, ByRef ojyR As jyRecord)

        Dim addM As Double = 0 '2016고시

        ' This is a string comparison, so an empty Yakgu also passes. Records that fail it are
        ' left entirely unchanged.
        If Trim(ojyR.Yakgu) <= "2" Then
            addM = 0 '2016고시

            If Trim(ojyR.Kwamok) = "" Then
                ojyR.Kwamok = Trim(adR.jrR.Kwamok)
            End If

            If Trim(ojyR.mCode) = "12" And Trim(ojyR.Gasan) = "2" Then '<내시경,위>
                ' Jy6 and Jy37 both "1" mark the item with "7". The same pair upgrades the flag to
                ' "8" when the Nai condition also holds.
                If Trim(ojyR.Jy6) = "1" And Trim(ojyR.Jy37) = "1" Then
                    ojyR.Sanjung(6) = "7"
                End If

                If adR.swR.Nai > 0 And adR.swR.Nai < 5 And Trim(ojyR.naiChk) = "Y" Then
                    If Trim(ojyR.Jy6) = "1" And Trim(ojyR.Jy37) = "1" Then
                        ojyR.Sanjung(6) = "8"
                    Else
                        ojyR.Sanjung(6) = "3"
                    End If
                End If
            ElseIf Trim(ojyR.mCode) = "13" And Trim(ojyR.Gasan) = "2" Then '경식도
                If UCase(Trim(adR.swR.Ghyn)) = "Y" And Trim(ojyR.Jy7) = "1" Then
                    ojyR.Sanjung(7) = "5"
                ElseIf (UCase(Trim(ojyR.Simya)) = "Y" Or UCase(Trim(ojyR.Simya)) = "S") Then
                    ojyR.Sanjung(7) = "1"
                End If
                If Trim(ojyR.naiChk) = "Y" Then
                    ' Nai 1 to 4 gives "3", except Nai 1 with Sw22 "1", which gives "1". Nai 7
                    ' gives "4", and other values leave Sanjung(6) as it was.
                    Select Case adR.swR.Nai
                        Case 1, 2, 3, 4
                            If adR.swR.Nai = 1 And Trim(adR.swR.Sw22) = "1" Then
                                ojyR.Sanjung(6) = "1"
                            Else
                                ojyR.Sanjung(6) = "3"
                            End If
                        Case 7
                            ojyR.Sanjung(6) = "4"
                    End Select
                End If
            ElseIf (Trim(ojyR.mCode) = "24" Or Trim(ojyR.mCode) = "31") And Trim(ojyR.Gasan) = "2" Then
                If Trim(ojyR.Jy6) = "1" And Trim(ojyR.Jy37) = "1" Then
                    ojyR.Sanjung(6) = "7"
                End If

                If adR.swR.Nai > 0 And adR.swR.Nai < 4 And Trim(ojyR.naiChk) = "Y" Then
                    If Trim(ojyR.Jy6) = "1" And Trim(ojyR.Jy37) = "1" Then
                        ojyR.Sanjung(6) = "8"
                    Else
                        ojyR.Sanjung(6) = "6"
                    End If
                End If
            ElseIf Trim(ojyR.Jy6) = "1" And Trim(ojyR.Jy37) = "1" Then
                ojyR.Sanjung(6) = "7"
            End If

            ' In this variant the x-ray case only sets the flag. Its rate enters the price through
            ' the lookup code, not through addM.
            If UCase(Trim(ojyR.xrayChk)) = "Y" And Trim(adR.jrR.Ymd) >= "20040915" Then
                If Trim(ojyR.dpGubun) <> "" And Trim(ojyR.SutakKiho) <> "" And Trim(ojyR.Gasan) = "1" And adR.kbysR.KiYs(196) > 0 Then
                    ojyR.Sanjung(8) = "6"
                ElseIf adR.kbysR.KiYs(195) > 0 Then
                    ojyR.Sanjung(8) = "6"
                End If
            End If

            ' This runs after the endoscopy branches, so a match here overwrites any Sanjung(6)
            ' flag set above.
            If Trim(adR.jrR.Ymd) >= "20090701" And Len(ojyR.ysCode) = 5 Then
                If (Trim(ojyR.Jy14) = "1" And Trim(ojyR.Kwamok) = "04") Or (Trim(ojyR.Jy15) = "1" And Trim(ojyR.Kwamok) = "07") Then
                    If Trim(ojyR.Jy14) = "1" And Trim(ojyR.Kwamok) = "04" Then
                        ojyR.Sanjung(6) = "1"
                    ElseIf Trim(ojyR.Jy15) = "1" And Trim(ojyR.Kwamok) = "07" Then
                        ojyR.Sanjung(6) = "2"
                    End If
                End If
            End If
            ' When the characters from position six onward trim to "000", the code is cut to five
            ' characters. That makes its length not greater than 5, so the percentage path runs
            ' instead of a lookup.
            Dim tmpSanjung As String = Join(ojyR.Sanjung, "")
            If Trim(Mid(tmpSanjung, 6, 4)) = "000" Then
                tmpSanjung = Left(tmpSanjung, 5)
            End If
            If Len(tmpSanjung) > 5 Then
                ' Any set flag makes the joined code longer than five characters. The price then
                ' comes from jkDangaSeek with the current Danga passed in, and AddPct/MinusPct are
                ' not applied.
                ojyR.Danga = jkDangaSeek(tmpSanjung, adR.jrR.Ymd, adR.jrR.Yuhyung, ojyR.Gu, ojyR.Danga, _
                                              ojyR.NotJumsu, ojyR.Myung, False, "", False, "", "1")
            Else
                If ojyR.AddPct > 0 Then
                    addM = addM + ojyR.Danga * (ojyR.AddPct / 100)
                ElseIf ojyR.MinusPct > 0 Then
                    addM = addM - ojyR.Danga * (ojyR.MinusPct / 100)
                End If
                ojyR.Danga = ojyR.Danga + modCommon.RoundD(addM, 2, False, "")
            End If

        End If
    End Sub

End Class
