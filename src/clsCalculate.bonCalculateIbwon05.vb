' Computes the patient's share for a claim record in place. Rates are chosen by the type code in
' Jongbl, the switch fields of swR and the visit date string, and each rate percentage is read
' from kbysR.KiYs and divided by 100. Results go into totR (bonKumak, bonPercent, ctPercent,
' ackGubun, the diet fields and jangKumak) and into the code returned through oJy. The satJinchal
' amount is taken out of chongKumak at the start and put back at the end under the same test, so
' every rate in between applies to the total without it. Only type codes 1, 4, 5, 6, 09, 2 and 7
' are handled; any other code leaves totR unchanged apart from that paired adjustment, with oJy
' set to 2.
Option Strict Off
Option Explicit On

Imports System.Math
Imports pelnodexModCommon.modCommon
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModels.modelNames
Imports pelnodexModels

Partial Public Class clsCalculate
	
    ''' <summary>
    ''' Every argument is ByRef, so the caller sees totR updated and gets the result code through
    ''' oJy. oJy defaults to 2 and each branch below may overwrite it.
    ''' </summary>
    Private Sub bonCalculateIbwon05(ByRef totR As totalRecord, ByRef swR As swRecord, ByRef kbysR As kibonRecord, ByRef Ymd As String, ByRef Jongbl As String, ByRef oJy As String)
        oJy = "2"
        ' Dates are yyyymmdd strings, so this string comparison orders them correctly only when
        ' Ymd trims to exactly eight digits. This step must stay paired with the add-back at the
        ' end; changing one condition without the other would leave chongKumak altered for the
        ' caller.
        If UCase(WSREC.Local) <> "M" And Trim(Ymd) >= "20131001" And totR.satJinchal > 0 Then totR.chongKumak = totR.chongKumak - totR.satJinchal
        ' Codes are matched as exact strings after Trim, so "09" matches but "9" does not.
        If Trim(Jongbl) = "1" Or Trim(Jongbl) = "4" Or Trim(Jongbl) = "5" Or Trim(Jongbl) = "6" Or Trim(Jongbl) = "09" Then
            '3세대 이후 의원종별일때
            If Trim(Ymd) >= "20120701" And UCase(swR.Sw30) = "Y" Then
                ' The meal cost Sikdae is excluded from the rated base; e.g. chongKumak 10000,
                ' Sikdae 2000 and a KiYs value of 30 give 8000 * 0.30 = 2400.
                totR.bonKumak = (totR.chongKumak - totR.Sikdae) * (kbysR.KiYs(273) / 100)
                totR.bonPercent = kbysR.KiYs(273) / 100
                totR.ctPercent = totR.bonPercent
                oJy = "2"
                ' ackGubun is "0" followed by the two-digit percentage, so a rate of 0.30 becomes
                ' "030".
                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            ElseIf UCase(swR.Sw30) = "S" Then
                totR.bonKumak = (totR.chongKumak - totR.Sikdae) * (kbysR.KiYs(280) / 100)
                totR.bonPercent = kbysR.KiYs(280) / 100
                totR.ctPercent = totR.bonPercent
                oJy = "2"
                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            Else
                totR.bonKumak = (totR.chongKumak - totR.Sikdae) * (kbysR.KiYs(9) / 100)
                totR.bonPercent = kbysR.KiYs(9) / 100
                totR.ctPercent = totR.bonPercent
                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
                oJy = "2"
            End If
            '다이어트 식품비 추가
            totR.dietPercent = 0
            ' Before this cutoff, this group leaves Sikdae out of bonKumak entirely and leaves
            ' dietBon and dietChung as they came in.
            If Trim(Ymd) >= "20170313" Then
                ' In these cases the whole meal cost goes to dietChung and nothing is added to
                ' bonKumak.
                If Trim(Jongbl) = "4" Or UCase(swR.Sw4) = "Y" Or UCase(swR.Sw9) = "Y" Or (UCase(swR.Sw9) = "S" And UCase(swR.Sw8) = "F019") Then
                    totR.dietBon = 0
                    totR.dietChung = totR.Sikdae
                    totR.dietPercent = 0
                ElseIf UCase(swR.Sw6) = "S" Then '출산율제고 - 분리형
                    totR.bonKumak = totR.bonKumak + (totR.Sikdae * (kbysR.KiYs(110) / 100))
                    ' dietBon is rounded by RoundD to zero places, while bonKumak above takes the
                    ' unrounded product. dietChung is the remainder, so dietBon plus dietChung
                    ' always equals Sikdae.
                    totR.dietBon = RoundD(totR.Sikdae * (kbysR.KiYs(110) / 100), 0, True, "")
                    totR.dietChung = totR.Sikdae - totR.dietBon
                    totR.dietPercent = kbysR.KiYs(110) / 100
                Else
                    totR.bonKumak = totR.bonKumak + (totR.Sikdae * (kbysR.KiYs(178) / 100))
                    totR.dietBon = RoundD(totR.Sikdae * (kbysR.KiYs(178) / 100), 0, True, "")
                    totR.dietChung = totR.Sikdae - totR.dietBon
                    totR.dietPercent = kbysR.KiYs(178) / 100
                End If
            End If
            '코로나 검체채취비 본인부담 20%
            If totR.coronaKumak > 0 Then
                ' A fixed 20% of coronaKumak is added on top of the rate-based share, whichever
                ' branch was taken.
                totR.bonKumak = totR.bonKumak + (totR.coronaKumak * 0.2)
                If totR.chongKumak <= 0 Then oJy = "2"
            End If
        ElseIf Trim(Jongbl) = "2" Or Trim(Jongbl) = "7" Then
            '치과,한방종별일때
            If Trim(Ymd) >= "20170313" Then    '다이어트 식품비 추가
                ' The diet fields are set here from the date first; the exempt branches below
                ' overwrite them, and branches that don't touch them keep these values.
                totR.dietBon = RoundD(totR.Sikdae * (kbysR.KiYs(178) / 100), 0, True, "")
                totR.dietChung = totR.Sikdae - totR.dietBon
                totR.dietPercent = kbysR.KiYs(178) / 100
            Else
                totR.dietBon = 0
                totR.dietChung = totR.Sikdae
                totR.dietPercent = 0
            End If
            ' Full exemption: share, rate and meal share are all zero, and oJy becomes 5.
            If UCase(swR.Sw4) = "Y" Or UCase(swR.Sw9) = "Y" Then
                totR.bonPercent = 0
                totR.bonKumak = 0
                totR.dietBon = 0
                totR.dietChung = totR.Sikdae
                totR.dietPercent = 0
                oJy = "5"
                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            ElseIf UCase(swR.Sw9) = "S" Then
                ' For F019 only the rate and diet fields are zeroed, and bonKumak keeps the value
                ' it came in with. For any Sw8 value other than F019 and F020, neither bonKumak
                ' nor bonPercent is set here.
                Select Case UCase(swR.Sw8)
                    Case "F019"
                        totR.bonPercent = 0
                        totR.dietBon = 0
                        totR.dietChung = totR.Sikdae
                        totR.dietPercent = 0
                    Case "F020"
                        ' This charges a fixed 3% of the non-meal base plus the KiYs(178) share of
                        ' Sikdae; e.g. 10000 and 2000 with a value of 50 give 240 + 1000 = 1240.
                        totR.bonKumak = (totR.chongKumak - totR.Sikdae) * 0.03 + (totR.Sikdae * (kbysR.KiYs(178) / 100))
                        totR.bonPercent = 0.03
                End Select
                oJy = "5"
                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            ElseIf Trim(Ymd) >= "20131001" And UCase(swR.Sw28) = "Y" Then
                ' Only the meal share is charged and the rest of the total carries none, hence
                ' bonPercent 0 and oJy 1.
                totR.bonKumak = totR.Sikdae * (kbysR.KiYs(178) / 100)
                totR.bonPercent = 0
                oJy = "1"
                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            ElseIf Trim(Ymd) >= "20100101" And UCase(swR.Sw6) = "S" Then
                totR.bonKumak = (totR.chongKumak - totR.Sikdae) * (kbysR.KiYs(110) / 100)
                totR.bonPercent = kbysR.KiYs(110) / 100
                '다이어트 식품비 추가
                If Trim(Ymd) >= "20170313" Then
                    totR.bonKumak = totR.bonKumak + (totR.Sikdae * (kbysR.KiYs(110) / 100))
                    totR.dietBon = RoundD(totR.Sikdae * (kbysR.KiYs(110) / 100), 0, True, "")
                    totR.dietChung = totR.Sikdae - totR.dietBon
                    totR.dietPercent = kbysR.KiYs(110) / 100
                Else
                    ' Before the diet cutoff, dietBon and dietChung keep the 0 and Sikdae set
                    ' above, but the meal share added to bonKumak still uses KiYs(178).
                    totR.bonKumak = totR.bonKumak + (totR.Sikdae * (kbysR.KiYs(178) / 100))
                End If
                oJy = "5"
                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            ElseIf UCase(swR.Sw6) = "Y" Then
                totR.bonKumak = ((totR.chongKumak - totR.Sikdae) * (kbysR.KiYs(197) / 100)) + (totR.Sikdae * (kbysR.KiYs(178) / 100))
                totR.bonPercent = kbysR.KiYs(197) / 100
                oJy = "5"
                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            ElseIf UCase(swR.Sw37) = "Y" Then
                '불임산모
                If Trim(Ymd) >= "20250101" Then
                    ' From this cutoff only the meal share is charged.
                    totR.bonKumak = totR.Sikdae * (kbysR.KiYs(178) / 100)
                    totR.bonPercent = 0
                Else
                    totR.bonKumak = ((totR.chongKumak - totR.Sikdae) * (kbysR.KiYs(275) / 100)) + (totR.Sikdae * (kbysR.KiYs(178) / 100))
                    totR.bonPercent = kbysR.KiYs(275) / 100
                End If
                oJy = "5"
                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            ElseIf UCase(swR.highRiskPregnant) = "Y" Then
                '고위험산모
                totR.bonKumak = ((totR.chongKumak - totR.Sikdae) * 0.05) + (totR.Sikdae * (kbysR.KiYs(178) / 100))
                totR.bonPercent = 0.05
                oJy = "5"
                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            ElseIf Trim(Ymd) >= "20120701" And UCase(swR.Sw30) = "Y" Then
                totR.bonKumak = ((totR.chongKumak - totR.Sikdae) * (kbysR.KiYs(274) / 100)) + (totR.Sikdae * (kbysR.KiYs(178) / 100))
                totR.bonPercent = kbysR.KiYs(274) / 100
                oJy = "2"
                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            ElseIf UCase(swR.Sw30) = "S" Then
                totR.bonKumak = ((totR.chongKumak - totR.Sikdae) * (kbysR.KiYs(281) / 100)) + (totR.Sikdae * (kbysR.KiYs(178) / 100))
                totR.bonPercent = kbysR.KiYs(281) / 100
                oJy = "2"
                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            Else
                ' This is the default rate, and oJy is left at the 2 set on entry.
                totR.bonKumak = ((totR.chongKumak - totR.Sikdae) * (kbysR.KiYs(10) / 100)) + (totR.Sikdae * (kbysR.KiYs(178) / 100))
                totR.bonPercent = kbysR.KiYs(10) / 100
                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            End If
            ' ctPercent copies whatever bonPercent ended as, including the unchanged incoming
            ' value for an Sw9 "S" case with an unlisted Sw8.
            totR.ctPercent = totR.bonPercent
            '코로나 검체채취비 본인부담 20%
            If totR.coronaKumak > 0 Then
                totR.bonKumak = totR.bonKumak + (totR.coronaKumak * 0.2)
                If totR.chongKumak <= 0 Then oJy = "2"

            End If
            ' For type 7, jangKumak recomputes the non-meal part of the share, following the same
            ' branch order as above, and that part is then moved out of bonKumak. Branches left
            ' empty keep jangKumak at 0.
            If Trim(Jongbl) = "7" Then
                totR.jangKumak = 0
                If UCase(swR.Sw4) = "Y" Or UCase(swR.Sw9) = "Y" Then
                Else
                    If UCase(swR.Sw9) = "S" Then
                        Select Case UCase(swR.Sw8)
                            Case "F019"
                            Case "F020"
                                totR.jangKumak = (totR.chongKumak - totR.Sikdae) * 0.03
                        End Select
                    ElseIf Trim(Ymd) >= "20131001" And UCase(swR.Sw28) = "Y" Then
                    ElseIf Trim(Ymd) >= "20100101" And UCase(swR.Sw6) = "S" Then
                        totR.jangKumak = (totR.chongKumak - totR.Sikdae) * (kbysR.KiYs(110) / 100)
                    ElseIf UCase(swR.Sw6) = "Y" Then
                        totR.jangKumak = (totR.chongKumak - totR.Sikdae) * (kbysR.KiYs(197) / 100)
                    ElseIf UCase(swR.Sw37) = "Y" Then
                        If Trim(Ymd) >= "20250101" Then
                            totR.jangKumak = 0
                        Else
                            totR.jangKumak = (totR.chongKumak - totR.Sikdae) * (kbysR.KiYs(275) / 100)
                        End If
                    ElseIf UCase(swR.highRiskPregnant) = "Y" Then '고위험산모
                        totR.jangKumak = (totR.chongKumak - totR.Sikdae) * 0.05
                    ElseIf Trim(Ymd) >= "20120701" And UCase(swR.Sw30) = "Y" Then
                    ElseIf UCase(swR.Sw30) = "S" Then
                    Else
                        totR.jangKumak = (totR.chongKumak - totR.Sikdae) * (kbysR.KiYs(10) / 100)
                    End If
                End If
                '코로나 검체채취비 본인부담 20%
                If totR.coronaKumak > 0 Then
                    ' The 20% corona share is added here too, so after the subtraction below it no
                    ' longer counts in bonKumak.
                    totR.jangKumak = totR.jangKumak + (totR.coronaKumak * 0.2)
                    If totR.chongKumak <= 0 Then oJy = "2"
                End If
                ' Example for the default branch: chongKumak 10000, Sikdae 2000, KiYs(10) 30 and
                ' KiYs(178) 50 give bonKumak 2400 + 1000 = 3400 and jangKumak 2400, leaving
                ' bonKumak 1000, the meal share only.
                totR.bonKumak = totR.bonKumak - totR.jangKumak
            End If
        End If
        ' Restores chongKumak under the same test as the opening subtraction.
        If UCase(WSREC.Local) <> "M" And Trim(Ymd) >= "20131001" And totR.satJinchal > 0 Then totR.chongKumak = totR.chongKumak + totR.satJinchal
    End Sub

End Class
