' Splits the total in a totalRecord into a patient share (bonKumak), a second share (jangKumak)
' and the remainder (chungKumak). The rate is picked from the swR switch fields, the Gongsang
' code, the date string Ymd and It9. Rates come from the KiYs table of the KibonRecord, as
' percentages divided by 100, plus a few fixed 3%, 5% and 10% rates. Gongsang "E" adds the
' treatment share to bonKumak, "F" mostly routes it to jangKumak, and any other code leaves both
' at zero unless the first switch test matches. satJinchal is taken out of chongKumak for the
' split and put back before chungKumak is derived.
Option Strict Off
Option Explicit On

Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon

Partial Public Class clsCalculate
    ''' <summary>
    ''' All arguments are ByRef, so oJy is returned to the caller: "1" for the diet-only case, "5"
    ''' for the special-rate branches, and otherwise "2".
    ''' </summary>
    Private Sub bonCalculateIbwon04Diff(ByRef totR As totalRecord, ByRef swR As swRecord, ByRef kbysR As KibonRecord, ByRef Ymd As String, ByRef oJy As String, ByRef Gongsang As String, Optional ByRef It9 As String = "0")
        ' Both shares start at zero so the later additions begin clean. With no switch match and a
        ' Gongsang other than "E" or "F" they stay zero, and chungKumak then equals chongKumak.
        totR.bonKumak = 0
        totR.jangKumak = 0

        ' Ymd is compared as text, which orders correctly only for trimmed 8-digit yyyymmdd
        ' strings; for example "20140101" >= "20131001" holds. Removing satJinchal here keeps it
        ' out of every rate base below.
        If UCase$(WSREC.Local) <> "M" And Trim$(Ymd) >= "20131001" Then
            If totR.satJinchal > 0 Then
                totR.chongKumak = totR.chongKumak - totR.satJinchal
            End If
        End If


        ' Default code, kept by each path that does not overwrite it, including both fall-through
        ' Else branches.
        oJy = "2"
        ' First matching case wins: these switches charge only the diet share, whatever Gongsang
        ' holds.
        If UCase$(swR.Sw4) = "Y" Or UCase$(swR.Sw9) = "Y" Or (Trim$(Ymd) >= "20131001" And UCase$(swR.Sw27) = "Y") Or UCase$(swR.Sw37) = "S" Then
            ' Left unrounded here; bonKumak is rounded once at the end of the method.
            totR.bonKumak = (totR.Sikdae - totR.gasanSikdae) * (kbysR.KiYs(8) / 100) '일반식대금 = 식대금액 * 일반식대본인부담율
            If totR.coronaKumak > 0 Then totR.bonKumak += totR.coronaKumak * 0.2
            ' dietBon is rounded separately with 0 digits. dietChung subtracts it from the full
            ' Sikdae, so gasanSikdae ends up in dietChung; with Sikdae 10000, gasanSikdae 2000 and
            ' KiYs(8) 50, dietBon is 4000 and dietChung is 6000.
            totR.dietBon = RoundD((totR.Sikdae - totR.gasanSikdae) * (kbysR.KiYs(8) / 100), 0, True, "")
            totR.dietChung = totR.Sikdae - totR.dietBon
            totR.bonPercent = 0
            totR.ctPercent = totR.bonPercent
            totR.dietPercent = (kbysR.KiYs(8) / 100)
            totR.dietGPercent = 0
            oJy = "1"
            ' ackGubun is "0" plus two digits of the percent: 0.05 gives "005", and here 0 gives
            ' "000".
            totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
        ElseIf UCase$(Gongsang) = "E" Then
            ' In the "E" branch the diet share comes first, and each sub-branch adds its rate
            ' times (chongKumak - Sikdae) on top.
            totR.bonKumak = (totR.Sikdae - totR.gasanSikdae) * (kbysR.KiYs(8) / 100) '일반식대금 = 식대금액 * 일반식대본인부담율
            '========================================2009.7.2==================================================
            If UCase$(swR.Sw9) = "S" Then
                ' F019 adds nothing and F020 adds 3%. Any other Sw8 value changes neither bonKumak
                ' nor bonPercent, so bonPercent keeps whatever value totR carried in.
                Select Case UCase$(swR.Sw8)
                    Case "F019" '일반 암환자 식이 요법식이 (란타입)
                        totR.bonPercent = 0
                    Case "F020"
                        totR.bonKumak = totR.bonKumak + ((totR.chongKumak - totR.Sikdae) * 0.03) '일반 암환자 식이 요법식이  ( 일본회사 )
                        totR.bonPercent = 0.03
                End Select
                totR.ctPercent = totR.bonPercent
                oJy = "5"
                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            ElseIf Trim$(Ymd) >= "20091201" And UCase$(swR.Sw6) = "S" Then
                ' The tests run in a fixed order. Sw6 "S" counts here only from 20091201; for
                ' earlier dates it falls through to the later tests.
                totR.bonKumak = totR.bonKumak + ((totR.chongKumak - totR.Sikdae) * (kbysR.KiYs(110) / 100))     '치과치료재료  '9.29수정
                totR.bonPercent = (kbysR.KiYs(110) / 100)
                totR.ctPercent = totR.bonPercent
                oJy = "5"
                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            ElseIf UCase$(swR.Sw6) = "Y" Then
                totR.bonKumak = totR.bonKumak + ((totR.chongKumak - totR.Sikdae) * (kbysR.KiYs(197) / 100))     'NT치과
                totR.bonPercent = kbysR.KiYs(197) / 100
                totR.ctPercent = totR.bonPercent
                oJy = "5"
                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            ElseIf Trim$(Ymd) >= "20090701" And UCase$(swR.Sw3) = "S" Then
                Select Case UCase$(swR.Sw8)
                    ' These four codes add a fixed 5%, while bonPercent, and so ackGubun, still
                    ' take KiYs(68).
                    Case "V800", "V801", "V810", "V811"
                        totR.bonKumak = totR.bonKumak + ((totR.chongKumak - totR.Sikdae) * 0.05)
                        totR.bonPercent = kbysR.KiYs(68) / 100
                    Case Else
                        totR.bonKumak = totR.bonKumak + ((totR.chongKumak - totR.Sikdae) * (kbysR.KiYs(68) / 100))   '치과처치및수술
                        totR.bonPercent = kbysR.KiYs(68) / 100
                End Select
                totR.ctPercent = totR.bonPercent
                oJy = "5"
                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            ElseIf Trim$(It9) = "1" Then
                ' It9 defaults to "0", so this branch runs only when the caller passes "1".
                totR.bonKumak = totR.bonKumak + ((totR.chongKumak - totR.Sikdae) * (kbysR.KiYs(250) / 100))     '알츠하이머
                totR.bonPercent = kbysR.KiYs(250) / 100
                totR.ctPercent = totR.bonPercent
                oJy = "5"
                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            ElseIf UCase$(swR.Sw37) = "Y" Then     '2023.1.17 근골격 폐지
                If Trim$(Ymd) >= "20250101" Then
                    ' From 20250101 nothing is added beyond the diet share, and the percent
                    ' becomes 0.
                    totR.bonPercent = 0
                Else
                    totR.bonKumak = totR.bonKumak + ((totR.chongKumak - totR.Sikdae) * (kbysR.KiYs(275) / 100))
                    totR.bonPercent = kbysR.KiYs(275) / 100
                End If
                totR.ctPercent = totR.bonPercent
                oJy = "5"
                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            ElseIf Trim$(swR.highRiskPregnant) = "Y" Then
                '고위험임산부 본인부담금 5% 대체과목 코드 수정  2017.5.4
                If Trim$(Ymd) >= "20170101" Then
                    ' Before 20170101 the rate is 10%, after it 5%, both fixed rather than from
                    ' KiYs.
                    totR.bonKumak = totR.bonKumak + ((totR.chongKumak - totR.Sikdae) * 0.05)
                    totR.bonPercent = 0.05
                Else
                    totR.bonKumak = totR.bonKumak + ((totR.chongKumak - totR.Sikdae) * 0.1) '고위험임산부  (Gi005)  2012.3.13(10% 유지)
                    totR.bonPercent = 0.1
                End If
                totR.ctPercent = totR.bonPercent
                oJy = "5"
                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            ElseIf Trim$(Ymd) >= "20120701" And UCase$(swR.Sw30) = "Y" Then '4차 급여조정(2012.07.01) 1형 당뇨병 5% 급여입원환자요양급여비용 산정시 5% 수가적용
                ' Sw30 "Y" needs a date from 20120701. Earlier dates miss the "S" test below and
                ' reach the final Else.
                totR.bonKumak = totR.bonKumak + ((totR.chongKumak - totR.Sikdae) * (kbysR.KiYs(274) / 100))    '1형 당뇨병 5%
                totR.bonPercent = kbysR.KiYs(274) / 100
                totR.ctPercent = totR.bonPercent
                oJy = "5"
                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            ElseIf UCase$(swR.Sw30) = "S" Then
                totR.bonKumak = totR.bonKumak + ((totR.chongKumak - totR.Sikdae) * (kbysR.KiYs(281) / 100))    '2형당뇨병 5% 급여인상 수가적용
                totR.bonPercent = kbysR.KiYs(281) / 100
                totR.ctPercent = totR.bonPercent
                oJy = "5"
                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            Else
                ' The isolation-room amount is split off at a fixed 5%, stored in the ib fields
                ' and left out of the KiYs(199) base; ibBonKumak is not added to bonKumak.
                ' Example: with chongKumak 100000, Sikdae 10000, isolationRoomKumak 20000, KiYs(8)
                ' 50 and KiYs(199) 20, bonKumak is 5000 + 70000 * 0.2 = 19000.
                totR.ibChongKumak = totR.isolationRoomKumak
                totR.ibBonKumak = totR.isolationRoomKumak * 0.05
                totR.ibBonKumak = RoundD(totR.ibBonKumak, 1, True, "-")
                totR.ibChungKumak = totR.ibChongKumak - totR.ibBonKumak
                totR.bonKumak = totR.bonKumak + ((totR.chongKumak - totR.Sikdae - totR.ibChongKumak) * (kbysR.KiYs(199) / 100))   '상급병실
                totR.bonPercent = kbysR.KiYs(199) / 100
                totR.ctPercent = totR.bonPercent
                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            End If
            '=========================================================================================================
            If totR.coronaKumak > 0 Then totR.bonKumak += totR.coronaKumak * 0.2
            ' By this point coronaKumak has added 20% of itself to bonKumak; the diet split then
            ' repeats the formula used in the first branch.
            totR.dietBon = RoundD((totR.Sikdae - totR.gasanSikdae) * (kbysR.KiYs(8) / 100), 0, True, "")      '식대 본인부담금 = (식대금 - 감액식대금) * 식대본인부담율
            totR.dietChung = totR.Sikdae - totR.dietBon
            totR.dietPercent = (kbysR.KiYs(8) / 100)
            totR.dietGPercent = 0
        ElseIf UCase$(Gongsang) = "F" Then
            ' In the "F" branch only the diet share goes to bonKumak. The treatment share goes to
            ' jangKumak, except in the two Sw30 cases.
            totR.bonKumak = (totR.Sikdae - totR.gasanSikdae) * (kbysR.KiYs(8) / 100)        '일반식대금 = 식대금액 * 일반식대본인부담율
            '========================================2009.7.2=================================================
            If UCase$(swR.Sw9) = "S" Then
                Select Case UCase$(swR.Sw8)
                    Case "F019" '일반 암환자 식이 요법식이 (란타입)
                        totR.bonPercent = 0
                    Case "F020"
                        totR.jangKumak = totR.jangKumak + ((totR.chongKumak - totR.Sikdae) * 0.03) '일반 암환자 식이 요법식이  ( 일본회사 )
                        totR.bonPercent = 0.03
                End Select
                totR.ctPercent = totR.bonPercent
                oJy = "5"
                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            ElseIf Trim$(Ymd) >= "20091201" And UCase$(swR.Sw6) = "S" Then
                ' A plain assignment matches an addition here, because jangKumak was zeroed at the
                ' start.
                totR.jangKumak = (totR.chongKumak - totR.Sikdae) * (kbysR.KiYs(110) / 100)   '치과치료재료  '9.29수정
                totR.bonPercent = kbysR.KiYs(110) / 100
                totR.ctPercent = totR.bonPercent
                oJy = "5"
                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            ElseIf UCase$(swR.Sw6) = "Y" Then
                totR.jangKumak = (totR.chongKumak - totR.Sikdae) * (kbysR.KiYs(197) / 100)   'NT치과
                totR.bonPercent = kbysR.KiYs(197) / 100
                totR.ctPercent = totR.bonPercent
                oJy = "5"
                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            ElseIf Trim$(Ymd) >= "20090701" And UCase$(swR.Sw3) = "S" Then
                Select Case UCase$(swR.Sw8)
                    Case "V800", "V801", "V810", "V811"
                        totR.jangKumak = (totR.chongKumak - totR.Sikdae) * 0.05
                        totR.bonPercent = kbysR.KiYs(68) / 100
                    Case Else
                        totR.jangKumak = (totR.chongKumak - totR.Sikdae) * (kbysR.KiYs(68) / 100)   '치과처치및수술
                        totR.bonPercent = kbysR.KiYs(68) / 100
                End Select
                totR.ctPercent = totR.bonPercent
                oJy = "5"
                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            ElseIf Trim$(It9) = "1" Then
                totR.jangKumak = (totR.chongKumak - totR.Sikdae) * (kbysR.KiYs(250) / 100)   '알츠하이머
                totR.bonPercent = kbysR.KiYs(250) / 100
                totR.ctPercent = totR.bonPercent
                oJy = "5"
                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            ElseIf UCase$(swR.Sw37) = "Y" Then     '2023.1.17 근골격폐지
                If Trim$(Ymd) >= "20250101" Then
                    ' From 20250101 this case carries no treatment share at all.
                    totR.jangKumak = 0
                    totR.bonPercent = 0
                Else
                    totR.jangKumak = (totR.chongKumak - totR.Sikdae) * (kbysR.KiYs(275) / 100)
                    totR.bonPercent = kbysR.KiYs(275) / 100
                End If
                totR.ctPercent = totR.bonPercent
                oJy = "5"
                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            ElseIf UCase$(swR.highRiskPregnant) = "Y" Then
                '2017.5.4 이후 cd:Gi015일 경우  체크 5%, Gi005 cd 코드 10% 유지
                If Trim$(Ymd) >= "20170101" Then
                    totR.jangKumak = (totR.chongKumak - totR.Sikdae) * 0.05
                    totR.bonPercent = 0.05
                Else
                    totR.jangKumak = (totR.chongKumak - totR.Sikdae) * 0.1   '고위험임산부  (Gi005)  2012.3.13(10% 유지)
                    totR.bonPercent = 0.1
                End If
                totR.ctPercent = totR.bonPercent
                oJy = "5"
                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            ElseIf Trim$(Ymd) >= "20120701" And UCase$(swR.Sw30) = "Y" Then '4차 급여조정(2012.07.01) 1형 당뇨병 5% 급여입원환자요양급여비용 산정시 5% 수가적용
                ' The Sw30 cases mirror the "E" branch: the share goes to bonKumak, jangKumak is
                ' cleared and oJy reverts to "2".
                totR.bonKumak = totR.bonKumak + ((totR.chongKumak - totR.Sikdae) * (kbysR.KiYs(274) / 100))    '1형 당뇨병 5%
                totR.jangKumak = 0
                totR.bonPercent = kbysR.KiYs(274) / 100
                totR.ctPercent = totR.bonPercent
                oJy = "2"
                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            ElseIf UCase$(swR.Sw30) = "S" Then
                totR.bonKumak = totR.bonKumak + ((totR.chongKumak - totR.Sikdae) * (kbysR.KiYs(281) / 100))    '2형당뇨병 5% 급여인상 수가적용
                totR.jangKumak = 0
                totR.bonPercent = kbysR.KiYs(281) / 100
                totR.ctPercent = totR.bonPercent
                oJy = "2"
                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            Else
                ' Same isolation-room split as in "E", but the remaining treatment share lands in
                ' jangKumak.
                totR.ibChongKumak = totR.isolationRoomKumak
                totR.ibBonKumak = totR.isolationRoomKumak * 0.05
                totR.ibBonKumak = RoundD(totR.ibBonKumak, 1, True, "-")
                totR.ibChungKumak = totR.ibChongKumak - totR.ibBonKumak
                totR.jangKumak = (totR.chongKumak - totR.Sikdae - totR.ibChongKumak) * (kbysR.KiYs(199) / 100)  '상급병실
                totR.bonPercent = kbysR.KiYs(199) / 100
                totR.ctPercent = totR.bonPercent
                totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
            End If
            '==============================================================================================================
            If totR.coronaKumak > 0 Then totR.jangKumak += totR.coronaKumak * 0.2
            ' In this branch the corona 20% was added to jangKumak instead of bonKumak.
            totR.dietBon = RoundD((totR.Sikdae - totR.gasanSikdae) * (kbysR.KiYs(8) / 100), 0, True, "")  '식대 본인부담금 = (식대금 - 감액식대금) * 식대본인부담율
            totR.dietChung = totR.Sikdae - totR.dietBon
            totR.dietPercent = (kbysR.KiYs(8) / 100)
            totR.dietGPercent = 0
        End If

        ' Puts satJinchal back in. Because the shares above excluded it, the whole satJinchal
        ' amount ends up in chungKumak.
        If UCase$(WSREC.Local) <> "M" And Trim$(Ymd) >= "20131001" Then
            If totR.satJinchal > 0 Then
                totR.chongKumak = totR.chongKumak + totR.satJinchal
            End If
        End If

        ' Both shares are rounded before the subtraction, so chungKumak absorbs any rounding
        ' difference.
        totR.jangKumak = RoundD(totR.jangKumak, 1, True, "-")
        totR.bonKumak = RoundD(totR.bonKumak, 1, True, "-")
        ' The remainder is the total, restored to include satJinchal, minus both rounded shares.
        totR.chungKumak = totR.chongKumak - totR.bonKumak - totR.jangKumak
        ' Always reset here, whichever branch ran.
        totR.bChungKumak = 0
        totR.dmdKumak = 0
    End Sub
End Class
