' Computes the final patient share, support and claim amounts for one visit in totR. It first
' takes satJinchal out of chongKumak and the excluded CT amounts out of CTkumak when their
' conditions hold, runs bonCalculateByYuhyung on those reduced totals, and then adds them back. It
' then moves parts of bonKumak (and sometimes jangKumak) into jiwonKumak under the sw switches,
' adds the drug margin and rounds the totals. Last, it derives sBonKumak, the pregnancy amount and
' the balance deduction stored in jangKumak. Each result is written back through the ByRef
' records.
Option Strict On
Option Explicit On
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon

Partial Public Class clsCalculate


    ''' <summary>
    ''' 본인부담금, 지원금, 절사 처리 계산.
    ''' </summary>
    Public Sub bonCalculate(ByRef totR As totalRecord, _
                            ByRef swR As swRecord, _
                            ByRef kbysR As kibonRecord, _
                            ByRef wjR As wjtRecord, _
                            ByRef itR As ittRecord, _
                            ByRef Weibgu As String,
                            ByRef Yuhyung As String,
                            ByRef Ymd As String,
                            ByRef oJy As String,
                            ByRef Gongsang As String,
                            Optional ByRef Chojae As String = "",
                            Optional ByRef saupKiho As String = "",
                            Optional ByVal Saup As String = "",
                            Optional ByVal resClinic As String = "0")

        ' Used only in the balance-deduction branch near the end, to compare this visit's share
        ' with the amounts already administered.
        Dim DrgTotal1 As Double
        Dim DrJipGuk As Double
        Dim DrTotal As Double


        ' Taken before any adjustment below, so bhChongKumak keeps the unreduced sum of the three
        ' totals.
        totR.bhChongKumak = totR.chongKumak + totR.aChongKumak + totR.bChongKumak


        ''************************************************************************
        ''******* 2016년 09월 26일 치과임플란트 본인부담 정책                *******
        ''************************************************************************
        If Trim(Ymd) >= "20160926" And (Trim(Yuhyung) = "04" Or Trim(Yuhyung) = "05") And UCase(swR.Sw39) = "Y" And totR.satJinchal > 0 Then
            ' Dates are 8-digit yyyymmdd strings, so the text comparison orders them correctly.
            ' The same test is repeated after the call, so the subtraction and the later add-back
            ' stay paired.
            totR.chongKumak = totR.chongKumak - totR.satJinchal
        End If

        ' Any change to this condition must be copied to the matching restore after the call;
        ' otherwise CTkumak is left reduced or doubled.
        If totR.exceptionCTKumak1 > 0 Or totR.exceptionCTKumak2 > 0 Then
            totR.CTkumak = totR.CTkumak - totR.exceptionCTKumak1 - totR.exceptionCTKumak2
        End If  ' Modified - 20200512

        ' Gets the reduced chongKumak and CTkumak; the arguments are passed straight through.
        bonCalculateByYuhyung(totR, swR, kbysR, wjR, itR, Weibgu, Yuhyung, Ymd, oJy, Gongsang, Chojae, saupKiho, Saup, resClinic)

        ''*****  제외한 금액 원복                                             *****
        If Trim(Ymd) >= "20160926" And (Trim(Yuhyung) = "04" Or Trim(Yuhyung) = "05") And UCase(swR.Sw39) = "Y" And totR.satJinchal > 0 Then
            ' Puts back exactly what was removed before the call, so later code and callers see
            ' the full totals again.
            totR.chongKumak = totR.chongKumak + totR.satJinchal
        End If
        If totR.exceptionCTKumak1 > 0 Or totR.exceptionCTKumak2 > 0 Then
            totR.CTkumak = totR.CTkumak + totR.exceptionCTKumak1 + totR.exceptionCTKumak2
        End If  ' Modified - 20200512

        ' 산정특례 경감금액 Modified - 20200429
        If UCase(swR.Sw26) = "Y" Then

            ' Full exemption: the whole share plus ghKumak becomes support, and nothing remains
            ' for the patient.
            totR.jiwonKumak = totR.bonKumak + totR.ghKumak
            totR.jiwonKumak = RoundD(totR.jiwonKumak, 1, , "-")
            totR.bonKumak = 0
        ElseIf Trim(Yuhyung) = "04" And Trim(Ymd) >= "20110401" And UCase(swR.Sw20) = "Y" And UCase(swR.Sw13) <> "Y" And Not (UCase(Gongsang) = "4" Or UCase(Gongsang) = "7" Or UCase(Gongsang) = "H" Or UCase(Gongsang) = "G" Or UCase(swR.Sw32) = "Y") Then
            ''20150126 복지부중간점검개선계획에따라 정정
            totR.jiwonKumak = totR.bonKumak * (kbysR.KiYs(257) / 100)
            ' The support part is rounded with the "+" mode and the remainder with the "-" mode.
            ' For example, a KiYs(257) of 30 on a bonKumak of 10000 moves 3000 to jiwonKumak.
            totR.jiwonKumak = RoundD(totR.jiwonKumak, 1, , "+")
            totR.bonKumak = totR.bonKumak - totR.jiwonKumak
            totR.bonKumak = RoundD(totR.bonKumak, 1, , "-")
        End If

        ''' 기능강화형 방문간호기본료 본인부담경감처리 관련규정:경영회계 12-05-A-1 변경지결 (2012.10.19)
        If Trim(Weibgu) = "2" And (Trim(Yuhyung) = "04" Or Trim(Yuhyung) = "05") And (UCase(swR.Sw34) = "Y" Or UCase(swR.Sw34) = "H") Then
            ' With "H" only hyBonKumak is moved to support. With "Y" everything above hyBonKumak
            ' is moved, so bonKumak ends equal to hyBonKumak.
            Select Case UCase(swR.Sw34)
                Case "H"
                    totR.jiwonKumak = totR.jiwonKumak + totR.hyBonKumak
                    totR.bonKumak = totR.bonKumak - totR.hyBonKumak
                Case Else
                    totR.jiwonKumak = totR.jiwonKumak + (totR.bonKumak - totR.hyBonKumak)
                    totR.bonKumak = totR.hyBonKumak
            End Select
        End If

        '코로나19 진료 본인부담금 지원
        If Trim(Ymd) >= "20200324" Then
            If Trim(Weibgu) = "1" And (UCase(itR.vCode) = "Z002" Or UCase(itR.vCode) = "Z005" Or UCase(itR.vCode) = "Z007" Or UCase(itR.vCode) = "Z009") Then
                ' For the listed visit codes the entire remaining share becomes support.
                totR.jiwonKumak = totR.jiwonKumak + totR.bonKumak
                ' jangKumak is moved into support only for these types, but it is zeroed in every
                ' case on the next lines.
                If (Trim(Yuhyung) = "05" And Trim(wjR.Jongbl) = "7") Or (Trim(Yuhyung) = "04" And UCase(Gongsang) = "F") Then
                    totR.jiwonKumak = totR.jiwonKumak + totR.jangKumak
                End If
                totR.bonKumak = 0
                totR.jangKumak = 0
                ' The covered-selective share and the non-covered sums are added to jiwonKumak
                ' when their base-list switches are on. Kumak3, Kumak4 and uChongKumak keep their
                ' values, and their sum is also recorded in the corona fields.
                If BaseListR.코로나19선별급여포함.사용 AndAlso totR.pBonKumak > 0 Then
                    totR.jiwonKumak = totR.jiwonKumak + totR.pBonKumak
                    totR.pBonKumak = 0
                End If
                If BaseListR.코로나19비급여포함.사용 AndAlso (totR.Kumak3 > 0 Or totR.Kumak4 > 0 Or totR.uChongKumak > 0) Then
                    totR.jiwonKumak = totR.jiwonKumak + totR.Kumak3 + totR.Kumak4 + totR.uChongKumak
                    totR.coronaBigupKumak = totR.Kumak3 + totR.Kumak4 + totR.uChongKumak
                    totR.coronaBigupJiwonKumak = totR.coronaBigupKumak
                End If
            ElseIf Trim(Weibgu) = "2" Then
                If UCase(swR.choronaSupport) = "Y" Then
                    If Trim(Ymd) >= "20210430" And UCase(WSREC.Local) = "M" And totR.coronaKumak > 0 Then
                        ' 20 percent of coronaKumak minus coronaExKumak is rounded with the "-"
                        ' mode. The second argument is 2 for type 04 without Gongsang F and 1
                        ' otherwise. For example, 50000 - 10000 gives 8000 before rounding.
                        totR.coronaBonKumak = RoundD((totR.coronaKumak - totR.coronaExKumak) * 0.2, CShort(If(Trim(Yuhyung) = "04" And UCase(Gongsang) <> "F", 2, 1)), , "-")
                        totR.jiwonKumak = totR.jiwonKumak + totR.coronaBonKumak
                        ' The reduction is taken from jangKumak for the same types whose jangKumak
                        ' is supported above, and from bonKumak for all others.
                        If (Trim(Yuhyung) = "05" And Trim(wjR.Jongbl) = "7") Or (Trim(Yuhyung) = "04" And UCase(Gongsang) = "F") Then
                            totR.jangKumak = totR.jangKumak - totR.coronaBonKumak
                        Else
                            totR.bonKumak = totR.bonKumak - totR.coronaBonKumak
                        End If
                    Else
                        totR.jiwonKumak = totR.jiwonKumak + totR.hyBonKumak + totR.covidBonKumak
                        If (Trim(Yuhyung) = "05" And Trim(wjR.Jongbl) = "7") Or (Trim(Yuhyung) = "04" And UCase(Gongsang) = "F") Then
                            totR.jangKumak = totR.jangKumak - totR.hyBonKumak - totR.covidBonKumak
                        Else
                            totR.bonKumak = totR.bonKumak - totR.hyBonKumak - totR.covidBonKumak
                        End If
                    End If
                ElseIf UCase(swR.coronaHomeTherapy) = "Y" Or UCase(swR.coronaTherapyCenter) = "Y" Or UCase(swR.coronaConfrontationTherapy) = "Y" Or UCase(swR.coronaSisulVisit) = "Y" Or UCase(swR.coronaSisulTherapy) = "Y" Or UCase(swR.coronaPsySisulVisit) = "Y" Or UCase(swR.coronaJangSisulVisit) = "Y" Then
                    ' Only covidBonKumak is supported here; hyBonKumak stays with the patient.
                    totR.jiwonKumak = totR.jiwonKumak + totR.covidBonKumak
                    totR.bonKumak = totR.bonKumak - totR.covidBonKumak
                End If
            End If
        End If


        totR.bChungKumak = RoundD(totR.bChungKumak, 1, , "-")

        ' Modified - 20041201
        ' 의료급여:약품마진 제외
        ' 의료보험:약품마진을 제외하더라도 총진료비내역서,심결조서에는 약품마진이 본인부담에 포함되기 때문

        totR.sChong = totR.chongKumak


        ' sChong has already kept the total without the margin; the margin is then added to both
        ' the total and the claim.
        totR.chongKumak = totR.chongKumak + totR.drugMargin
        totR.chungKumak = totR.chungKumak + totR.drugMargin

        totR.chungKumak = RoundD(totR.chungKumak, 1, , "-")

        totR.bonKumak = RoundD(totR.bonKumak, 1, , "-")
        totR.chongKumak = RoundD(totR.chongKumak, 1, , "-")


        ' For this switch the whole claim moves to the patient, and bonPercent and ctPercent are
        ' set to 1.0 to match.
        If Trim(Yuhyung) = "04" And Trim(Ymd) >= "20140701" And UCase(swR.Sw29) = "Y" Then
            totR.bonKumak = totR.bonKumak + totR.chungKumak
            totR.chungKumak = 0

            totR.bonKumak = RoundD(totR.bonKumak, 1, , "-")
            totR.bonPercent = 1.0
            totR.ctPercent = totR.bonPercent
        End If
        ' Reset on every call, so the values are zero unless the pregnancy branch below sets them.
        totR.pregKumak = 0
        totR.pregBigup = 0
        Dim preg_bonKumak As Double

        ' preg_bonKumak stays 0 in this branch. The non-covered sums go straight into sBonKumak,
        ' and ghKumak is not subtracted.
        If UCase(swR.Sw25) = "Y" And (Trim(Gongsang) = "4" Or Trim(Gongsang) = "7") Then           '조산원청구본인부담금계산제외
            totR.sBonKumak = totR.bonKumak + totR.Kumak3 + totR.Kumak4 + totR.uChongKumak
        Else
            ''본부금제외금액
            preg_bonKumak = 0
            ' When the COVID non-covered switch is on, these visits had the non-covered sums moved
            ' to support above, so they are left out here to avoid counting them twice.
            If Trim(Ymd) >= "20200324" And Trim(Weibgu) = "1" And (UCase(itR.vCode) = "Z002" Or UCase(itR.vCode) = "Z005" Or UCase(itR.vCode) = "Z007" Or UCase(itR.vCode) = "Z009") Then
                ''Modified - 20200424 코로나19 비급여 포함 사용인경우 Z002,Z005,Z007,Z009인경우 제외금액에 포함하지 않는다.
                If Not BaseListR.코로나19비급여포함.사용 Then
                    preg_bonKumak = totR.Kumak3 + totR.Kumak4 + totR.uChongKumak
                End If
            Else
                preg_bonKumak = totR.Kumak3 + totR.Kumak4 + totR.uChongKumak
            End If
            totR.sBonKumak = totR.bonKumak + preg_bonKumak - totR.ghKumak
        End If

        '2007년 7월 1일 진료분부터 계산
        If Trim(Weibgu) = "2" And Trim(Yuhyung) = "05" And Trim(Ymd) >= "20070701" Then
            If Trim(totR.pregYn) = "1" Then

                totR.pregBigup = preg_bonKumak

                ' pregKumak is the smaller of pregRest and preg_bonKumak + bonKumak. For example,
                ' with non-covered 30000, bonKumak 20000 and rest 40000, pregKumak is 40000,
                ' bonKumak drops by 10000 and sBonKumak drops by 40000.
                If totR.pregRest > 0 Then
                    If preg_bonKumak >= totR.pregRest Then
                        totR.pregKumak = totR.pregRest
                    ElseIf preg_bonKumak + totR.bonKumak >= totR.pregRest Then
                        totR.pregKumak = totR.pregRest
                    Else
                        totR.pregKumak = preg_bonKumak + totR.bonKumak
                    End If
                    ' The KiYs(248) cap applies only to visit dates before 20130422.
                    If totR.pregKumak > kbysR.KiYs(248) And Trim(Ymd) < "20130422" Then
                        totR.pregKumak = kbysR.KiYs(248)
                    End If

                    ' The voucher is used on non-covered amounts first, and only the excess
                    ' reduces the covered share.
                    If totR.pregKumak > preg_bonKumak Then
                        totR.bonKumak = totR.bonKumak - (totR.pregKumak - preg_bonKumak)
                    End If
                    totR.sBonKumak = totR.sBonKumak - totR.pregKumak
                End If
            End If
            If Trim(wjR.Jongbl) = "1" Then
                ' dmdKumak is the smaller of bonKumak and dmdRest.
                If totR.bonKumak > totR.dmdRest Then             '잔여금액 초과
                    totR.dmdKumak = totR.dmdRest
                Else
                    totR.dmdKumak = totR.bonKumak
                End If

                '현금 본인부담금 지급 정책에 따른 당월 본인부담금 산정 (20150127)
                If Trim(totR.bonGubun) = "0" Then  ' 실제 본인부담금을 징수한 경우 적용

                    DrgTotal1 = totR.bonKumak
                    DrJipGuk = totR.admbonKumak + totR.admdmdKumak
                    ' This replaces the smaller-of result whenever administered amounts exist. For
                    ' example, bonKumak 5000, admbonKumak 1000 and admdmdKumak 6000 give DrTotal
                    ' -2000, and the shortfall beyond admbonKumak (1000) is cut, so dmdKumak is
                    ' 5000.
                    If DrJipGuk > 0 Then
                        DrTotal = DrgTotal1 - DrJipGuk
                        If DrTotal < 0 Then
                            ' If admbonKumak covers the whole shortfall, the administered
                            ' deduction is kept unchanged.
                            If totR.admbonKumak >= -DrTotal Then
                                totR.dmdKumak = totR.admdmdKumak
                            Else
                                totR.dmdKumak = totR.admdmdKumak - (-DrTotal - totR.admbonKumak)
                            End If
                        Else
                            totR.dmdKumak = totR.admdmdKumak
                        End If
                    End If

                End If

                ' The deducted part moves from the patient share into jangKumak, replacing any
                ' earlier jangKumak value.
                totR.bonKumak = totR.bonKumak - totR.dmdKumak
                totR.jangKumak = totR.dmdKumak

                ' sBonKumak is recomputed from the reduced share and the non-covered sums,
                ' replacing the value set above, including its pregKumak and ghKumak adjustments.
                totR.sBonKumak = totR.bonKumak + preg_bonKumak

            End If
        End If

        ' Adds the support back onto the remaining share. jangKumak and pregKumak are not part of
        ' this sum.
        totR.boBonKumak = totR.bonKumak + totR.jiwonKumak
    End Sub
End Class
