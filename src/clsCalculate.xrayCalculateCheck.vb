' Three variants of an X-ray unit-price adjustment act on one line item ojyR, using the
' calculation context adR. Each variant does work only when Gasan is "2" and mCode is 11, 12, 13,
' 14, or 21 with an empty dCode. Each caps the count Ilto, records the count in the Sanjung slots
' and resets Ilto to 1. The first variant also applies rates from adR.kbysR.KiYs to danga
' directly, while the later two re-price danga through jkDangaSeek using a key joined from
' Sanjung. All changes reach the caller through ByRef, and the last step applies either AddPct or
' MinusPct.
Option Strict Off
Option Explicit On

Imports pelnodexModCommon

Partial Public Class clsCalculate
    ''' <summary>
    ''' Oldest variant: it multiplies danga by KiYs percentages itself and sums any add-ons in
    ''' sDanga, which is rounded and added to danga at the end.
    ''' </summary>
    Private Sub xrayCalculateCheck(ByRef adR As ixdeRelStructure.clsCalculateStructure.calculateDateRecord, ByRef ojyR As ixdeRelStructure.clsCalculateStructure.jyRecord)
        ' sDanga holds only the extra amount added to danga at the end; iIlto keeps the capped
        ' count after Ilto is reset to 1; sJong is that count as text for Sanjung(5).
        Dim sDanga As Double

        Dim iIlto As Single
        Dim sJong As String
        Dim sJongs As String
        Dim pdblSex As Double

        'X-ray 심사
        sDanga = 0
        ' Option Strict Off lets mCode be compared as a number here. Because Or does not
        ' short-circuit, CDbl(mCode) always runs, so mCode must be numeric text.
        If Trim(ojyR.Gasan) = "2" And (Trim(ojyR.mCode) = 11 Or (CDbl(Trim(ojyR.mCode)) = 21 And Trim(ojyR.dCode) = "") Or Trim(ojyR.mCode) = "12" Or Trim(ojyR.mCode) = "13" Or Trim(ojyR.mCode) = "14") Then
            sDanga = 0
            ' With Setup6 "Y", the count is not capped and no repeat pricing runs; only the
            ' snapshot in iIlto and sJong is taken.
            If Trim(UCase(WSREC.Setup6)) = "Y" Then
                iIlto = ojyR.Ilto
                sJong = CStr(ojyR.Ilto)
            Else

                If Trim(adR.jrR.Yuhyung) <> "06" And Trim(adR.jrR.Yuhyung) <> "07" Then
                    If ojyR.Ilto > 5 Then ojyR.Ilto = 5
                End If

                ' Ymd is compared as text, which orders correctly only because it is held as
                ' yyyymmdd.
                If Trim(adR.jrR.Yuhyung) = "06" And Trim(adR.jrR.Ymd) > "19991007" Then
                    If ojyR.Ilto > 5 Then ojyR.Ilto = 5
                End If

                iIlto = ojyR.Ilto
                sJong = CStr(ojyR.Ilto)

                If Trim(adR.jrR.Yuhyung) = "07" And Left(Trim(ojyR.yCode), 3) <> "G11" And Trim(adR.jrR.Ymd) < "19991008" Then '발치포함임
                    If ojyR.Ilto > 3 Then
                        ' Worked example: Ilto 5 with KiYs(53) = 50 gives 3 + 2*0.5 = 4; danga
                        ' 1000 becomes 4000. Ilto is then set to 1 because the count is already
                        ' folded into the price.
                        ojyR.Ilto = 3 + (ojyR.Ilto - 3) * (adR.kbysR.KiYs(53) / 100) '3번째까지 100%로 가산,4번째부터 50%로 가산(99.10月 변경)
                        sDanga = RoundD((ojyR.danga * ojyR.Ilto), 2, False, "") 'ROUND(단가* 일투, 2)
                        ojyR.danga = sDanga
                        ojyR.Ilto = 1
                    End If
                ElseIf Trim(adR.jrR.Yuhyung) = "07" And Trim(adR.jrR.Ymd) > "19991007" Then
                    If ojyR.Ilto > 1 And ojyR.Ilto < 6 Then  '6번째 이후는 산정 및 가산(181회 소인수 괄호)
                        ojyR.Sanjung(5) = sJong

                        ' Worked example: Ilto 3 with KiYs(53) = 50 gives 1 + 2*0.5 = 2, so the
                        ' second and third exposures are charged at half.
                        ojyR.Ilto = 1 + (ojyR.Ilto - 1) * (adR.kbysR.KiYs(53) / 100) '2이상은의 2번째이상-50% 가산(조정 48%:KBYS->1에서 관리)
                        sDanga = RoundD((ojyR.danga * ojyR.Ilto), 2, False, "") 'ROUND(단가* 일투, 2)
                        ojyR.danga = sDanga
                        ojyR.Ilto = 1
                    End If
                ElseIf Trim(adR.jrR.Yuhyung) <> "06" And Trim(adR.jrR.Yuhyung) <> "07" Then
                    If ojyR.Ilto > 1 And ojyR.Ilto < 6 Then  '6번째 이후는 산정 및 가산(XML 갱신본사용 안함)
                        If Trim(ojyR.mCode) <> "12" And CDbl(sJong) > 1 Then ojyR.Sanjung(5) = sJong

                        ojyR.Ilto = 1 + (ojyR.Ilto - 1) * (adR.kbysR.KiYs(53) / 100) '2이상은의 2번째이상-50% 가산(조정 48%:KBYS->1에서 관리)
                        sDanga = RoundD((ojyR.danga * ojyR.Ilto), 2, False, "") 'ROUND(단가* 일투, 2)
                        ojyR.danga = sDanga
                        ojyR.Ilto = 1

                    End If

                End If
                ' From 2008, the price computed above is replaced by a lookup keyed on Sanjung
                ' slots 1-5. iIlto is tested here because Ilto has already been reset to 1.
                If Trim(adR.jrR.Ymd) >= "20080101" And iIlto > 1 And iIlto < 6 Then
                    sJongs = ojyR.Sanjung(1) & ojyR.Sanjung(2) & ojyR.Sanjung(3) & ojyR.Sanjung(4) & ojyR.Sanjung(5)
                    ojyR.danga = jkDangaSeek(sJongs, adR.jrR.Ymd, adR.jrR.Yuhyung, ojyR.Gu, ojyR.danga, ojyR.NotJumsu, ojyR.Myung, False, "", False, "", "1")
                End If
                ' This clears sDanga so the multiplied price left in it is not added to danga a
                ' second time at the final step.
                sDanga = 0
            End If

            If Trim(ojyR.dCode) = "" And Trim(ojyR.mCode) <> "21" And Trim(ojyR.mCode) <> "12" And Trim(adR.jrR.Ymd) < "19991115" Then '99.11.15일자 이후는 선별건강진단료에 절편함유
                ojyR.Sanjung(4) = ("5")
            End If

            ' A readingCheck of "1" scales the whole danga by KiYs(218) percent and marks slot 8
            ' with "7".
            If Trim(adR.jrR.Ymd) >= "20070801" And Trim(adR.hinfoR.readingCheck) = "1" Then '100%로 감소-변경(2007.08.01)
                ojyR.danga = RoundD(ojyR.danga * (adR.kbysR.KiYs(218) / 100), 2, False, "")
                ojyR.Sanjung(8) = ("7")
            End If

            ' For ages 1 to 4 with naiChk "Y", the add-on is a percentage of danga: KiYs(48) for
            ' code 11 and KiYs(84) for code 13. It goes into sDanga rather than changing danga
            ' directly.
            If Trim(ojyR.mCode) = "11" And adR.swR.Nai > 0 And adR.swR.Nai < 5 And Trim(ojyR.naiChk) = "Y" Then '0010723  영유아 연령확장(내과X-ray)
                sDanga = ojyR.danga * (adR.kbysR.KiYs(48) / 100)
                ojyR.Sanjung(6) = "3"
            ElseIf Trim(ojyR.mCode) = "13" And adR.swR.Nai > 0 And adR.swR.Nai < 5 And Trim(ojyR.naiChk) = "Y" Then '0010723  영유아 연령확장(내과X-ray)
                sDanga = ojyR.danga * (adR.kbysR.KiYs(84) / 100)
                ojyR.Sanjung(6) = "3"
            End If

            ' The speed/precision add-on is skipped only when both conditions hold: the date is on
            ' or after 20070801 and Setup163 is "Y".
            If Not (Trim(adR.jrR.Ymd) >= "20070801" And UCase(WSREC.Setup163) = "Y") Then
                ' The comparison yields a Boolean. It is turned into "TRUE" or "FALSE" text and,
                ' under Option Strict Off, converted back to a Boolean for And.
                If adR.kbysR.KiYs(59) > 0 And UCase(CStr(Trim(ojyR.xrayChk) = "Y")) Then '허용건별 가산율-속도/정밀도제고가산(100/50%) 2000.04.01
                    If (Trim(ojyR.mCode) = "11" Or Trim(ojyR.mCode) = "12") And Trim(adR.jrR.Ymd) > "20000331" Then
                        pdblSex = ojyR.danga * (adR.kbysR.KiYs(59) / 100)
                        ojyR.Sanjung(8) = 6
                    End If
                    If (Trim(ojyR.mCode) = "13" Or Trim(ojyR.mCode) = "14") And Trim(adR.jrR.Ymd) > "19991114" Then
                        pdblSex = ojyR.danga * (adR.kbysR.KiYs(59) / 100)
                        ojyR.Sanjung(8) = 6
                    End If

                    ' pdblSex stays 0 when neither code branch matched, so the add is harmless
                    ' then.
                    sDanga = sDanga + pdblSex
                End If
            End If

            ' AddPct wins when both are set. Example: danga 2000, sDanga 0, AddPct 20 gives sDanga
            ' 400, and danga becomes 2400.
            If ojyR.AddPct > 0 Then
                sDanga = sDanga + (ojyR.danga * (ojyR.AddPct / 100))
            ElseIf ojyR.MinusPct > 0 Then
                sDanga = sDanga - (ojyR.danga * (ojyR.MinusPct / 100))
            End If

            ' Only the accumulated add-on is rounded to 2 places; the base danga is left as it
            ' was.
            ojyR.danga = ojyR.danga + RoundD(sDanga, 2, False, "")
        End If


    End Sub

    ''' <summary>
    ''' This variant does no percentage arithmetic on danga for counts, age or reading. It writes
    ''' codes into Sanjung and leaves pricing to jkDangaSeek, falling back to AddPct/MinusPct only
    ''' when no extra code slots are set.
    ''' </summary>
    Private Sub xrayCalculateCheck20160101(ByRef adR As ixdeRelStructure.clsCalculateStructure.calculateDateRecord, ByRef ojyR As ixdeRelStructure.clsCalculateStructure.jyRecord)
        Dim sDanga As Double

        Dim iIlto As Integer


        Dim sJongs As String


        'X-ray 심사
        sDanga = 0
        If Trim(ojyR.Gasan) = "2" And (Trim(ojyR.mCode) = 11 Or (CDbl(Trim(ojyR.mCode)) = 21 And Trim(ojyR.dCode) = "") Or Trim(ojyR.mCode) = "12" Or Trim(ojyR.mCode) = "13" Or Trim(ojyR.mCode) = "14") Then
            sDanga = 0

            If Trim(UCase(WSREC.Setup6)) = "Y" Then
                iIlto = CInt(ojyR.Ilto)
            Else
                ' The cap of 5 now applies to every Yuhyung except "07".
                If Trim(adR.jrR.Yuhyung) <> "07" Then
                    If ojyR.Ilto > 5 Then ojyR.Ilto = 5
                End If


                iIlto = CInt(ojyR.Ilto)

                If Trim(adR.jrR.Yuhyung) = "07" Then
                    If ojyR.Ilto > 1 And ojyR.Ilto < 6 Then
                        ojyR.Sanjung(5) = CStr(iIlto)

                        ojyR.Ilto = 1
                    End If
                Else
                    If ojyR.Ilto > 1 And ojyR.Ilto < 6 Then  '6번째 이후는 산정 및 가산(XML 갱신본사용 안함)
                        If Trim(ojyR.mCode) <> "12" And iIlto > 1 Then ojyR.Sanjung(5) = CStr(iIlto)
                        ojyR.Ilto = 1
                    End If
                End If
                ' The lookup uses iIlto, the count before Ilto was reset to 1.
                If iIlto > 1 And iIlto < 6 Then
                    sJongs = ojyR.Sanjung(1) & ojyR.Sanjung(2) & ojyR.Sanjung(3) & ojyR.Sanjung(4) & ojyR.Sanjung(5)
                    ojyR.danga = jkDangaSeek(sJongs, adR.jrR.Ymd, adR.jrR.Yuhyung, ojyR.Gu, ojyR.danga, ojyR.NotJumsu, ojyR.Myung, False, "", False, "", "1")
                End If
                sDanga = 0
            End If


            ' The reading check now only marks slot 8; the reduction is expected to come from the
            ' lookup key.
            If Trim(adR.jrR.Ymd) >= "20070801" And Trim(adR.hinfoR.readingCheck) = "1" Then '100%로 감소-변경(2007.08.01)
                ojyR.Sanjung(8) = "7"
            End If

            If Trim(ojyR.mCode) = "11" And adR.swR.Nai > 0 And adR.swR.Nai < 5 And Trim(ojyR.naiChk) = "Y" Then '0010723  영유아 연령확장(내과X-ray)
                ojyR.Sanjung(6) = "3"
            ElseIf Trim(ojyR.mCode) = "13" And adR.swR.Nai > 0 And adR.swR.Nai < 5 And Trim(ojyR.naiChk) = "Y" Then '0010723  영유아 연령확장(내과X-ray)
                ojyR.Sanjung(6) = "3"
            End If

            ' Unlike the first variant, Setup163 "Y" alone suppresses the speed/precision mark,
            ' whatever the date.
            If Not (UCase(WSREC.Setup163) = "Y") Then
                If adR.kbysR.KiYs(59) > 0 And (UCase(ojyR.xrayChk) = "Y") Then '허용건별 가산율-속도/정밀도제고가산(100/50%) 2000.04.01
                    If (Trim(ojyR.mCode) = "11" Or Trim(ojyR.mCode) = "12" Or Trim(ojyR.mCode) = "13" Or Trim(ojyR.mCode) = "14") Then
                        ojyR.Sanjung(8) = 6
                    End If
                End If
            End If


            ' The key covers every Sanjung slot. When the text from position 6 trims to "000",
            ' only the first five characters are kept, so no extra marks count as present.
            sJongs = Join(ojyR.Sanjung, "")
            If Trim(Mid(sJongs, 6, 4)) = "000" Then sJongs = Microsoft.VisualBasic.Left(sJongs, 5)

            ' A key longer than five characters means extra marks are set. The looked-up price is
            ' final, and the exit skips AddPct/MinusPct.
            If Len(sJongs) > 5 Then
                ojyR.danga = jkDangaSeek(sJongs, adR.jrR.Ymd, adR.jrR.Yuhyung, ojyR.Gu, ojyR.danga, ojyR.NotJumsu, ojyR.Myung, False, "", False, "", "1")
                Exit Sub
            End If


            If ojyR.AddPct > 0 Then
                sDanga = sDanga + (ojyR.danga * (ojyR.AddPct / 100))
            ElseIf ojyR.MinusPct > 0 Then
                sDanga = sDanga - (ojyR.danga * (ojyR.MinusPct / 100))
            End If

            ojyR.danga = ojyR.danga + RoundD(sDanga, 2, False, "")
        End If


    End Sub
    ''' <summary>
    ''' This variant matches the 20160101 one except in three places: the reading mark depends on
    ''' Setup163 instead of readingCheck, the age codes differ, and the speed/precision test is
    ''' folded into one condition.
    ''' </summary>
    Private Sub xrayCalculateCheck20170701(ByRef adR As ixdeRelStructure.clsCalculateStructure.calculateDateRecord, ByRef ojyR As ixdeRelStructure.clsCalculateStructure.jyRecord)
        Dim sDanga As Double

        Dim iIlto As Integer


        Dim sJongs As String

        'X-ray 심사
        sDanga = 0
        If Trim(ojyR.Gasan) = "2" And (Trim(ojyR.mCode) = 11 Or (CDbl(Trim(ojyR.mCode)) = 21 And Trim(ojyR.dCode) = "") Or Trim(ojyR.mCode) = "12" Or Trim(ojyR.mCode) = "13" Or Trim(ojyR.mCode) = "14") Then
            sDanga = 0

            If Trim(UCase(WSREC.Setup6)) = "Y" Then
                iIlto = CInt(ojyR.Ilto)
            Else
                If Trim(adR.jrR.Yuhyung) <> "07" Then
                    If ojyR.Ilto > 5 Then ojyR.Ilto = 5
                End If


                iIlto = CInt(ojyR.Ilto)

                If Trim(adR.jrR.Yuhyung) = "07" Then
                    If ojyR.Ilto > 1 And ojyR.Ilto < 6 Then
                        ojyR.Sanjung(5) = CStr(iIlto)

                        ojyR.Ilto = 1
                    End If
                Else
                    If ojyR.Ilto > 1 And ojyR.Ilto < 6 Then  '6번째 이후는 산정 및 가산(XML 갱신본사용 안함)
                        If Trim(ojyR.mCode) <> "12" And iIlto > 1 Then ojyR.Sanjung(5) = CStr(iIlto)
                        ojyR.Ilto = 1
                    End If
                End If
                If iIlto > 1 And iIlto < 6 Then
                    sJongs = ojyR.Sanjung(1) & ojyR.Sanjung(2) & ojyR.Sanjung(3) & ojyR.Sanjung(4) & ojyR.Sanjung(5)
                    ojyR.danga = jkDangaSeek(sJongs, adR.jrR.Ymd, adR.jrR.Yuhyung, ojyR.Gu, ojyR.danga, ojyR.NotJumsu, ojyR.Myung, False, "", False, "", "1")
                End If
                sDanga = 0
            End If

            ' Here slot 8 gets "7" when Setup163 is "Y" on or after 20070801. The speed/precision
            ' block below never overwrites it in that case, because it runs only when Setup163 is
            ' not "Y".
            If Trim(adR.jrR.Ymd) >= "20070801" And UCase(WSREC.Setup163) = "Y" Then '100%로 감소-변경(2007.08.01)
                ojyR.Sanjung(8) = "7"
            End If

            ' Age codes: for codes 11-14 with ages 1-3, slot 6 gets "6"; for codes 21/22, age 1
            ' gives "A" and ages 2-3 give "B". Age 0 or over 3 leaves slot 6 unchanged.
            Select Case Trim(ojyR.naiChk)
                Case "Y"
                    Select Case Trim(ojyR.mCode)
                        Case "11", "12", "13", "14"
                            Select Case adR.swR.Nai
                                Case 1, 2, 3
                                    ojyR.Sanjung(6) = "6"
                            End Select
                        Case "21", "22"
                            Select Case adR.swR.Nai
                                Case 1
                                    ojyR.Sanjung(6) = "A"
                                Case 2, 3
                                    ojyR.Sanjung(6) = "B"
                            End Select

                    End Select
            End Select


            If Not (UCase(WSREC.Setup163) = "Y") Then
                If adR.kbysR.KiYs(59) > 0 And UCase(ojyR.xrayChk) = "Y" And ((Trim(ojyR.mCode) = "11" Or Trim(ojyR.mCode) = "12" Or Trim(ojyR.mCode) = "13" Or Trim(ojyR.mCode) = "14")) Then '허용건별 가산율-속도/정밀도제고가산(100/50%) 2000.04.01
                    ojyR.Sanjung(8) = 6
                End If
            End If


            ' This has the same trimming rule as the previous variant: trailing "000" from
            ' position 6 drops everything after the first five characters.
            sJongs = Join(ojyR.Sanjung, "")
            If Trim(Mid(sJongs, 6, 4)) = "000" Then sJongs = Microsoft.VisualBasic.Left(sJongs, 5)

            If Len(sJongs) > 5 Then
                ojyR.danga = jkDangaSeek(sJongs, adR.jrR.Ymd, adR.jrR.Yuhyung, ojyR.Gu, ojyR.danga, ojyR.NotJumsu, ojyR.Myung, False, "", False, "", "1")
                Exit Sub
            End If


            ' This step is reached only when no extra Sanjung marks were found, so at most one
            ' percentage adjustment applies to the base danga.
            If ojyR.AddPct > 0 Then
                sDanga = sDanga + (ojyR.danga * (ojyR.AddPct / 100))
            ElseIf ojyR.MinusPct > 0 Then
                sDanga = sDanga - (ojyR.danga * (ojyR.MinusPct / 100))
            End If

            ojyR.danga = ojyR.danga + RoundD(sDanga, 2, False, "")
        End If

    End Sub
End Class
