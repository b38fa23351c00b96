' Two routines of the partial class adjust amounts in place through ByRef arguments.
' hangGasanCalculate walks a fixed grid of hKumakRecord cells and raises Kumak2, and in some rows
' Kumak6, by a percentage from kbysR.KiYs. The entry is chosen by Yuhyung and Gongsang.
' bonCalculateIbwon04 tests the flags in swR in a fixed priority order and runs the first rule
' that matches. That rule fills totR.bonKumak, the rate fields, the Sikdae split and ackGubun, and
' returns a code through oJy. It takes satJinchal out of chongKumak before the rules run and adds
' it back at the end under the same test.
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon
Imports VB = Microsoft.VisualBasic

Partial Public Class clsCalculate

    ''' <summary>
    ''' Each cell is changed in place, and only indices 1 to 20 and 1 to 10 are visited, so any
    ''' index 0 row or column is left alone. Example: Kumak2 = 1000 and KiYs(1) = 7 give Y =
    ''' RoundD(70, 0) = 70, so Kumak2 becomes 1070. Any Yuhyung outside the tested codes, such as
    ''' "02" or "03", leaves every cell as it was.
    ''' </summary>
    Public Sub hangGasanCalculate(ByRef hkR(,) As hKumakRecord, ByRef kbysR As kibonRecord, ByRef Yuhyung As String, ByRef Gongsang As String)
        Dim I As Integer, J As Integer
        Dim Y As Single
        '---- 처치 보정(건강보험) sw가 Y인 경우(1차, 2차 처치료), 요양종별 03은 2차(2%), 06,07 1차(7%) 보정 ----'
        For I = 1 To 20
            For J = 1 To 10
                With hkR(I, J)
                    ' Yuhyung "04" is split by Gongsang: values other than "1", "8" and "9" fall
                    ' here, and those three fall into the third branch, so a cell never gets both
                    ' increases.
                    If VB.Trim$(Yuhyung) = "01" Or VB.Trim$(Yuhyung) = "06" Or VB.Trim$(Yuhyung) = "07" Or VB.Trim$(Yuhyung) = "09" Or (VB.Trim$(Yuhyung) = "04" And VB.Trim$(Gongsang) <> "1" And VB.Trim$(Gongsang) <> "8" And VB.Trim$(Gongsang) <> "9") Then
                        Y = RoundD(.Kumak2 * (kbysR.KiYs(1) / 100), 0)
                        .Kumak2 = .Kumak2 + Y
                        ' With Yuhyung "07", Kumak6 is raised in every row. With the other codes
                        ' of this branch, it is raised only in row 17.
                        If VB.Trim$(Yuhyung) = "07" Then
                            Y = RoundD(.Kumak6 * (kbysR.KiYs(1) / 100), 0)
                            .Kumak6 = .Kumak6 + Y
                        ElseIf I = 17 Then
                            Y = RoundD(.Kumak6 * (kbysR.KiYs(1) / 100), 0)
                            .Kumak6 = .Kumak6 + Y
                        End If
                    ElseIf VB.Trim$(Yuhyung) = "05" Then
                        '---- 처치 26% 경감(건강보험만) sw가 Y인 경우(1차, 2차 처치료), 요양종별 03은 2차(2%), 06,07 1차(7%) 보정 ----'
                        Y = RoundD(.Kumak2 * (kbysR.KiYs(7) / 100), 0)
                        .Kumak2 = .Kumak2 + Y
                        ' Only row 17 also has its Kumak6 raised by the KiYs(7) percentage.
                        If I = 17 Then
                            Y = RoundD(.Kumak6 * (kbysR.KiYs(7) / 100), 0)
                            .Kumak6 = .Kumak6 + Y
                        End If
                    ElseIf VB.Trim$(Yuhyung) = "08" Or (VB.Trim$(Yuhyung) = "04" And (VB.Trim$(Gongsang) = "1" Or VB.Trim$(Gongsang) = "8" Or VB.Trim$(Gongsang) = "9")) Then
                        '---- 처치 3% 경감(건강보험)  sw가 Y인 경우(1차, 2차 처치료), 요양종별 03은 2차(2%), 06,07 1차(7%) 보정 ----'
                        Y = RoundD(.Kumak2 * (kbysR.KiYs(14) / 100), 0)
                        .Kumak2 = .Kumak2 + Y
                        ' This matches the other branches, where Kumak6 changes only in row 17 and
                        ' at the KiYs(14) rate.
                        If I = 17 Then
                            Y = RoundD(.Kumak6 * (kbysR.KiYs(14) / 100), 0)
                            .Kumak6 = .Kumak6 + Y
                        End If
                    End If
                End With
            Next J
        Next I
    End Sub

    ''' <summary>
    ''' Ymd and FIbymd are compared to literals as strings, so date tests are only correct for
    ''' trimmed eight-digit year-month-day text. Inside each rule, the amount outside Sikdae is
    ''' charged at that rule's rate and Sikdae at its own rate. bonKumak itself is never rounded
    ''' here, and only dietBon goes through RoundD.
    ''' </summary>
    Private Sub bonCalculateIbwon04(ByRef totR As totalRecord, ByRef swR As swRecord, ByRef kbysR As kibonRecord, ByRef Ymd As String, ByRef oJy As String, Optional ByRef FIbymd As String = "")
        ' -------------- [totR.bonKumak 구하기] ------------------------------
        '---- 포괄수가 요양급여비용 본인부담 면제 ----'
        If VB.UCase(WSREC.Local) <> "M" And VB.Trim$(Ymd) >= "20131001" And totR.satJinchal > 0 Then
            ' When these conditions hold, every rule below works on chongKumak without satJinchal.
            ' Example: 100000 with satJinchal 20000 gives 80000 here, and it is back to 100000 on
            ' exit.
            totR.chongKumak = totR.chongKumak - totR.satJinchal
        End If

        ' "2" is the default code. Most rules overwrite it, but the final Else and the Sw30 and
        ' 자립준비대상자 rules leave it as "2".
        oJy = "2"
        ' The order of these tests sets priority. Sw9 = "S" is checked before the Sw6 rules, while
        ' Sw9 = "Y" is only reached when Sw6, Sw3 and Sw4 do not match.
        If VB.UCase(swR.Sw9) = "S" Then            '---------- 급성신부전 5%
            ' Example: chongKumak 200000, Sikdae 30000 and KiYs(219) = 50 give 170000 × 0.05 +
            ' 30000 × 0.5 = 8500 + 15000 = 23500.
            totR.bonKumak = (totR.chongKumak - totR.Sikdae) * (0.05) _
                   + totR.Sikdae * (kbysR.KiYs(219) / 100)
            totR.bonPercent = 0.05
            totR.ctPercent = totR.bonPercent
            totR.dietBon = RoundD(totR.Sikdae * (kbysR.KiYs(219) / 100))
            ' dietChung is taken as the remainder, so dietBon + dietChung always equals Sikdae
            ' exactly.
            totR.dietChung = totR.Sikdae - totR.dietBon
            totR.dietPercent = kbysR.KiYs(219) / 100
            totR.dietGPercent = totR.dietPercent
            oJy = "5"
            ' ackGubun is "0" followed by the percent in at least two digits: 0.05 gives "005" and
            ' 0.3 gives "030".
            totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
        ElseIf VB.Trim$(Ymd) >= "20091201" And VB.UCase(swR.Sw6) = "S" Then       '-------- 뇌혈관
            oJy = "5" '진찰료7% 적용
            totR.bonKumak = (totR.chongKumak - totR.Sikdae) * (kbysR.KiYs(110) / 100) _
                   + totR.Sikdae * (kbysR.KiYs(219) / 100)
            totR.bonPercent = kbysR.KiYs(110) / 100
            totR.dietBon = RoundD(totR.Sikdae * (kbysR.KiYs(219) / 100))
            totR.dietChung = totR.Sikdae - totR.dietBon
            totR.ctPercent = totR.bonPercent
            totR.dietPercent = kbysR.KiYs(219) / 100
            totR.dietGPercent = totR.dietPercent
            totR.ackGubun = "0" + Format(totR.bonPercent * 100, "00")
        ElseIf VB.UCase(swR.Sw6) = "Y" Then       '-------- 뇌혈관
            oJy = "5" '진찰료7% 적용
            ' Before this date the rule uses gasanSikdae and KiYs(214) instead of Sikdae and
            ' KiYs(219), both for the charge and for the split.
            If VB.Trim$(Ymd) >= "20080101" Then
                totR.bonKumak = (totR.chongKumak - totR.Sikdae) * (kbysR.KiYs(197) / 100) _
                                + totR.Sikdae * (kbysR.KiYs(219) / 100)
                totR.dietBon = RoundD(totR.Sikdae * (kbysR.KiYs(219) / 100))
                totR.dietChung = totR.Sikdae - totR.dietBon
                totR.dietPercent = kbysR.KiYs(219) / 100
                totR.dietGPercent = totR.dietPercent
            Else
                totR.bonKumak = (totR.chongKumak - totR.gasanSikdae) * (kbysR.KiYs(197) / 100) _
                       + totR.gasanSikdae * (kbysR.KiYs(214) / 100)
                totR.dietBon = RoundD(totR.gasanSikdae * (kbysR.KiYs(214) / 100))
                totR.dietChung = totR.gasanSikdae - totR.dietBon
                totR.dietPercent = kbysR.KiYs(197) / 100
                totR.dietGPercent = kbysR.KiYs(214) / 100
            End If
            ' Whichever date branch ran above, bonPercent and ctPercent both come from KiYs(197).
            totR.bonPercent = kbysR.KiYs(197) / 100
            totR.ctPercent = totR.bonPercent
            totR.ackGubun = "0" + Format(totR.bonPercent * 100, "00")
        ElseIf VB.Trim$(Ymd) >= "20090701" And VB.UCase(swR.Sw3) = "S" Then
            oJy = "5" '진찰료7% 적용
            totR.bonKumak = (totR.chongKumak - totR.Sikdae) * (kbysR.KiYs(68) / 100) _
                   + totR.Sikdae * (kbysR.KiYs(219) / 100)
            totR.bonPercent = kbysR.KiYs(68) / 100
            totR.ctPercent = totR.bonPercent
            totR.dietBon = RoundD(totR.Sikdae * (kbysR.KiYs(219) / 100))
            totR.dietChung = totR.Sikdae - totR.dietBon
            totR.dietPercent = kbysR.KiYs(219) / 100
            totR.dietGPercent = totR.dietPercent
            totR.ackGubun = "0" + Format(totR.bonPercent * 100, "00")
        ElseIf VB.UCase(swR.Sw4) = "Y" Then       '-------- 심근경색
            '----- 2008년부터 산정특례 가입환자의 진찰료는 본인부담0% -----'
            If VB.Trim$(Ymd) >= "20080101" Then
                ' From this date only Sikdae is charged, and the rest of chongKumak adds nothing,
                ' which is consistent with bonPercent = 0 below.
                totR.bonKumak = totR.Sikdae * (kbysR.KiYs(219) / 100)
                totR.dietBon = RoundD(totR.Sikdae * (kbysR.KiYs(219) / 100))
                totR.dietChung = totR.Sikdae - totR.dietBon
                totR.dietPercent = kbysR.KiYs(219) / 100
                totR.dietGPercent = totR.dietPercent
            Else
                ' Before 2008 the charge is gasanSikdae at KiYs(214) alone. dietPercent is 0, and
                ' the KiYs(214) rate is kept in dietGPercent.
                totR.bonKumak = totR.gasanSikdae * (kbysR.KiYs(214) / 100)
                totR.dietBon = RoundD(totR.gasanSikdae * (kbysR.KiYs(214) / 100))
                totR.dietChung = totR.gasanSikdae - totR.dietBon
                totR.dietPercent = 0
                totR.dietGPercent = kbysR.KiYs(214) / 100
            End If
            totR.bonPercent = 0
            totR.ctPercent = totR.bonPercent
            oJy = "1"
            totR.ackGubun = "0" + Format(totR.bonPercent * 100, "00")
        ElseIf VB.UCase(swR.Sw9) = "Y" Then
            '----- 2008년부터 산정특례 가입환자의 진찰료는 본인부담0% -----'
            oJy = "1"
            If VB.Trim$(Ymd) >= "20080101" Then
                ' Sw8 codes "F005" and "F027" drop the charge outside Sikdae to zero. Any other
                ' code pays the KiYs(220) rate on it.
                If VB.Trim$(swR.Sw8) = "F005" Or VB.Trim$(swR.Sw8) = "F027" Then
                    totR.bonKumak = totR.Sikdae * (kbysR.KiYs(219) / 100)
                    totR.bonPercent = 0
                    totR.ctPercent = totR.bonPercent
                Else
                    totR.bonKumak = (totR.chongKumak - totR.Sikdae) * (kbysR.KiYs(220) / 100) _
                        + totR.Sikdae * (kbysR.KiYs(219) / 100)
                    totR.bonPercent = kbysR.KiYs(220) / 100
                    totR.ctPercent = totR.bonPercent
                End If
                totR.dietBon = RoundD(totR.Sikdae * (kbysR.KiYs(219) / 100))
                totR.dietChung = totR.Sikdae - totR.dietBon
                totR.dietPercent = kbysR.KiYs(219) / 100
                totR.dietGPercent = totR.dietPercent
            Else
                ' Before 2008 every Sw9 = "Y" case, whatever Sw8 holds, is charged gasanSikdae at
                ' KiYs(214) only.
                totR.bonKumak = totR.gasanSikdae * (kbysR.KiYs(214) / 100)
                totR.bonPercent = 0
                totR.ctPercent = totR.bonPercent
                totR.dietBon = RoundD(totR.gasanSikdae * (kbysR.KiYs(214) / 100))
                totR.dietChung = totR.gasanSikdae - totR.dietBon
                totR.dietPercent = 0
                totR.dietGPercent = kbysR.KiYs(214) / 100
            End If
            totR.ackGubun = "0" + Format(totR.bonPercent * 100, "00")
        ElseIf VB.UCase(swR.Sw37) = "Y" Then
            '----- 2025년 1월1일부터 진찰료 외 본인부담 0% -----'
            If VB.Trim(Ymd) >= "20250101" Then
                ' From this date the amount outside Sikdae adds nothing. Earlier dates charge it
                ' at KiYs(275).
                totR.bonKumak = totR.Sikdae * (kbysR.KiYs(219) / 100)
                totR.bonPercent = 0
            Else
                totR.bonKumak = (totR.chongKumak - totR.Sikdae) * (kbysR.KiYs(275) / 100) + totR.Sikdae * (kbysR.KiYs(219) / 100)
                totR.bonPercent = kbysR.KiYs(275) / 100
            End If
            totR.ctPercent = totR.bonPercent
            totR.dietBon = RoundD(totR.Sikdae * (kbysR.KiYs(219) / 100))
            totR.dietChung = totR.Sikdae - totR.dietBon
            totR.dietPercent = kbysR.KiYs(219) / 100
            totR.dietGPercent = totR.dietPercent
            oJy = "5"
            totR.ackGubun = "0" + Format(totR.bonPercent * 100, "00")
        ElseIf VB.UCase(swR.highRiskPregnant) = "Y" Then
            '----- 2017년 1월1일부터 본인부담율 5% -----'
            If VB.Trim(Ymd) >= "20170101" Then
                ' The rate outside Sikdae switches at this date from 0.1 to 0.05. Sikdae keeps the
                ' KiYs(219) rate either way.
                totR.bonKumak = (totR.chongKumak - totR.Sikdae) * (0.05) + totR.Sikdae * (kbysR.KiYs(219) / 100)
                totR.bonPercent = 0.05
            Else
                totR.bonKumak = (totR.chongKumak - totR.Sikdae) * (0.1) + totR.Sikdae * (kbysR.KiYs(219) / 100)
                totR.bonPercent = 0.1
            End If
            totR.ctPercent = totR.bonPercent
            totR.dietBon = RoundD(totR.Sikdae * (kbysR.KiYs(219) / 100))
            totR.dietChung = totR.Sikdae - totR.dietBon
            totR.dietPercent = kbysR.KiYs(219) / 100
            totR.dietGPercent = totR.dietPercent
            oJy = "5"
            totR.ackGubun = "0" + Format(totR.bonPercent * 100, "00")
        ElseIf VB.UCase(swR.Sw16) = "Y" Then       '-------- 중증치매 30%
            ' The 0.3 rate is fixed in code, not read from KiYs. Sikdae still follows KiYs(219).
            totR.bonKumak = (totR.chongKumak - totR.Sikdae) * (0.3) _
               + totR.Sikdae * (kbysR.KiYs(219) / 100)
            totR.bonPercent = 0.3
            totR.ctPercent = totR.bonPercent
            totR.dietBon = RoundD(totR.Sikdae * (kbysR.KiYs(219) / 100))
            totR.dietChung = totR.Sikdae - totR.dietBon
            totR.dietPercent = kbysR.KiYs(219) / 100
            totR.dietGPercent = totR.dietPercent
            oJy = "5"
            totR.ackGubun = "0" + Format(totR.bonPercent * 100, "00")
        ElseIf VB.Trim$(Ymd) >= "20120701" And VB.UCase(swR.Sw30) = "Y" Then        '-------- 발달장애인(2012년 7월 1일부터)
            ' From this date, Sw30 = "Y" uses KiYs(272). Sw30 = "S" is handled by the next test
            ' with KiYs(279) and has no date limit.
            totR.bonKumak = (totR.chongKumak - totR.Sikdae) * (kbysR.KiYs(272) / 100) _
               + totR.Sikdae * (kbysR.KiYs(219) / 100)
            totR.bonPercent = kbysR.KiYs(272) / 100
            totR.ctPercent = totR.bonPercent
            totR.dietBon = RoundD(totR.Sikdae * (kbysR.KiYs(219) / 100))
            totR.dietChung = totR.Sikdae - totR.dietBon
            totR.dietPercent = kbysR.KiYs(219) / 100
            totR.dietGPercent = totR.dietPercent
            oJy = "2"
            totR.ackGubun = "0" + Format(totR.bonPercent * 100, "00")
        ElseIf VB.UCase(swR.Sw30) = "S" Then
            totR.bonKumak = (totR.chongKumak - totR.Sikdae) * (kbysR.KiYs(279) / 100) _
               + totR.Sikdae * (kbysR.KiYs(219) / 100)
            totR.bonPercent = kbysR.KiYs(279) / 100
            totR.ctPercent = totR.bonPercent
            totR.dietBon = RoundD(totR.Sikdae * (kbysR.KiYs(219) / 100))
            totR.dietChung = totR.Sikdae - totR.dietBon
            totR.dietPercent = kbysR.KiYs(219) / 100
            totR.dietGPercent = totR.dietPercent
            oJy = "2"
            totR.ackGubun = "0" + Format(totR.bonPercent * 100, "00")
        ElseIf VB.UCase(swR.자립준비대상자) = "Y" Then
            ' The 0.14 rate is fixed in code. ackGubun comes out as "014".
            totR.bonKumak = (totR.chongKumak - totR.Sikdae) * (0.14) _
               + totR.Sikdae * (kbysR.KiYs(219) / 100)
            totR.bonPercent = 0.14
            totR.ctPercent = totR.bonPercent
            totR.dietBon = RoundD(totR.Sikdae * (kbysR.KiYs(219) / 100))
            totR.dietChung = totR.Sikdae - totR.dietBon
            totR.dietPercent = kbysR.KiYs(219) / 100
            totR.dietGPercent = totR.dietPercent
            oJy = "2"
            totR.ackGubun = "0" + Format(totR.bonPercent * 100, "00")
        ElseIf VB.UCase(swR.Sw12) = "F006" Then
            totR.bonKumak = 0
            ' CTkumak is rebuilt from CT1 + CT2 and charged at KiYs(3) only when it was already
            ' positive. Otherwise its current value is still subtracted below, and ctPercent is
            ' left as it was.
            If totR.CTkumak > 0 Then
                totR.CTkumak = totR.CT1 + totR.CT2
                totR.CTkumak = RoundD(totR.CTkumak, 1, True, "-")
                totR.bonKumak = totR.bonKumak + totR.CTkumak * (kbysR.KiYs(3) / 100)
                totR.ctPercent = kbysR.KiYs(3) / 100
            End If
            ' The remainder is chongKumak less Sikdae and CTkumak, charged at KiYs(249), so the CT
            ' part is not charged twice.
            totR.bonKumak = totR.bonKumak + ((totR.chongKumak) - totR.Sikdae - totR.CTkumak) * (kbysR.KiYs(249) / 100) _
                   + totR.Sikdae * (kbysR.KiYs(219) / 100)
            totR.bonPercent = kbysR.KiYs(249) / 100
            totR.dietBon = RoundD(totR.Sikdae * (kbysR.KiYs(219) / 100))
            totR.dietChung = totR.Sikdae - totR.dietBon
            totR.dietPercent = kbysR.KiYs(219) / 100
            totR.dietGPercent = totR.dietPercent
            oJy = "2"
            totR.ackGubun = "0" + Format(totR.bonPercent * 100, "00")
        Else
            totR.bonKumak = 0
            ' The same CT step as the F006 rule. The remainder below is charged at KiYs(8) instead
            ' of KiYs(249).
            If totR.CTkumak > 0 Then
                totR.CTkumak = totR.CT1 + totR.CT2
                totR.CTkumak = RoundD(totR.CTkumak, 1, True, "-")
                totR.bonKumak = totR.bonKumak + totR.CTkumak * (kbysR.KiYs(3) / 100)
                totR.ctPercent = kbysR.KiYs(3) / 100
            End If
            If VB.Trim$(Ymd) >= "20080101" Then
                ' Both FIbymd and Ymd must be on or after this date for ibwonKumak1, ibwonKumak2
                ' and isolationRoomKumak to get their own rates.
                If VB.Trim$(FIbymd) >= "20160701" And VB.Trim$(Ymd) >= "20160701" Then
                    totR.ibChongKumak = totR.ibwonKumak1 + totR.ibwonKumak2 + totR.isolationRoomKumak
                    ' Example: ibwonKumak1 50000 at KiYs(276) = 20, ibwonKumak2 30000 at KiYs(277)
                    ' = 30 and isolationRoomKumak 10000 give 10000 + 9000 + 1000 = 20000, so
                    ' ibChungKumak = 90000 − 20000 = 70000.
                    totR.ibBonKumak = totR.ibwonKumak1 * (kbysR.KiYs(276) / 100) + totR.ibwonKumak2 * (kbysR.KiYs(277) / 100) + totR.isolationRoomKumak * (0.1)
                    totR.ibChungKumak = totR.ibChongKumak - totR.ibBonKumak
                    totR.bonKumak = totR.bonKumak + totR.ibBonKumak
                    totR.bonKumak = totR.bonKumak + totR.Sikdae * (kbysR.KiYs(219) / 100)
                    ' ibChongKumak is taken out of the KiYs(8) base, so those amounts are charged
                    ' only at the rates above.
                    totR.bonKumak = totR.bonKumak + (totR.chongKumak - totR.CTkumak - totR.Sikdae - totR.ibChongKumak) * (kbysR.KiYs(8) / 100)
                Else
                    totR.bonKumak = totR.bonKumak + totR.Sikdae * (kbysR.KiYs(219) / 100)
                    totR.bonKumak = totR.bonKumak + (totR.chongKumak - totR.CTkumak - totR.Sikdae) * (kbysR.KiYs(8) / 100)
                End If
                totR.dietBon = RoundD(totR.Sikdae * (kbysR.KiYs(219) / 100))
                totR.dietChung = totR.Sikdae - totR.dietBon
                totR.dietPercent = kbysR.KiYs(219) / 100
                totR.dietGPercent = totR.dietPercent

            Else
                ' The charge on gasanSikdae is added only when it is positive, but the next line
                ' subtracts gasanSikdae from the KiYs(8) base either way.
                If totR.gasanSikdae > 0 Then
                    totR.bonKumak = totR.bonKumak + totR.gasanSikdae * (kbysR.KiYs(214) / 100)
                End If
                totR.bonKumak = totR.bonKumak + (totR.chongKumak - totR.CTkumak - totR.gasanSikdae) * (kbysR.KiYs(8) / 100)
                totR.dietBon = RoundD(totR.gasanSikdae * (kbysR.KiYs(214) / 100))
                totR.dietChung = totR.gasanSikdae - totR.dietBon
                totR.dietPercent = kbysR.KiYs(8) / 100
                totR.dietGPercent = kbysR.KiYs(214) / 100
            End If

            ' In this default rule, bonPercent always reports KiYs(8), even when parts were
            ' charged at the CT, Sikdae or ibwon rates.
            totR.bonPercent = kbysR.KiYs(8) / 100
            totR.ackGubun = "0" + Format(totR.bonPercent * 100, "00")
        End If

        ' This runs after whichever rule was chosen, adding 20% of coronaKumak to bonKumak in
        ' every case.
        If totR.coronaKumak > 0 Then
            '2020년 2월 ~ 2020년 12월 까지 건강보험 20% 본인부담금 코로나 환자 면제 
            totR.bonKumak = totR.bonKumak + totR.coronaKumak * (0.2)
        End If
        ' Repeats the test from the start, so satJinchal is added back only when it was removed,
        ' and chongKumak ends as it began.
        If VB.UCase(WSREC.Local) <> "M" And VB.Trim$(Ymd) >= "20131001" And totR.satJinchal > 0 Then
            totR.chongKumak = totR.chongKumak + totR.satJinchal
        End If

    End Sub

End Class
