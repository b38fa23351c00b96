' Computes one day's charge under code ZZZ99064 and appends it as a new jyR entry on the date
' record. Two gates on insurance and date fields decide whether the day is charged at all. An
' evening day from 19991115 on adds KiYs(63) to base KiYs(64) and scales the sum by KiYs(71)
' percent. Other days tier KiYs(64) by the running day count and Yuhyung group, then add KiYs(63).
' Both paths apply a 1.5 multiplier for ages 1–4 or Kwamok "01"/"03" and hand the amount to ysAdd,
' whose result decides whether an entry is appended.
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon

Partial Public Class clsCalculate

    ''' <summary>
    ''' itR is ByRef and its Ibwonilsu grows by one on every call that passes both gates, so calling
    ''' this twice for the same day counts that day twice.
    ''' </summary>
    Private Sub ibwonCode19950101(ByRef adR As calculateDateRecord, ByRef itR As ittRecord, Optional ByRef ibwonAdd As Boolean = False)

        Dim Yeyak As String = ""
        Dim rMoney As Double = 0
        Dim jyR As jyRecord = New jyRecord
        Dim x As Integer
        Dim rSpare20 As String = ""

        ' And binds tighter than Or, so this reads (Jaboyn below "1" and Chojae not "8") or
        ' ((Jaboyn or Jr2 at least "1") and Chojae "9"). All tests compare trimmed strings, and
        ' VB's And/Or evaluate every operand.
        If Trim(itR.Jaboyn) < "1" And Trim(adR.jrR.Chojae) <> "8" Or
         (Trim(itR.Jaboyn) >= "1" Or Trim(adR.jrR.Jr2) >= "1") And Trim(adR.jrR.Chojae) = "9" Then

            ' A day equal to Teymd is skipped when Tetime is present and either before "1800" or
            ' the date is before 19991115; an empty Tetime never skips.
            If Not (Trim(itR.Teymd) = Trim(adR.jrR.Ymd) And (Trim(itR.Tetime) <> "" And
             Trim(itR.Tetime) < "1800" Or Trim(itR.Tetime) <> "" And Trim(adR.jrR.Ymd) < "19991115")) Then

                ' From 19991115 on, a Teymd day with Tetime at or after "1800" takes this scaled
                ' path instead of the day-count tiers.
                If Trim(adR.jrR.Ymd) > "19991114" And Trim(itR.Teymd) = Trim(adR.jrR.Ymd) And Trim(itR.Tetime) >= "1800" Then

                    itR.Ibwonilsu = itR.Ibwonilsu + 1
                    Yeyak = "ZZZ99064"
                    rMoney = adR.kbysR.KiYs(64)
                    rSpare20 = "200" '최종200% 퇴원정산확인
                    If (adR.swR.Nai > 0 And adR.swR.Nai < 5) Or
                        Trim(adR.Kwamok) = "01" Or Trim(adR.Kwamok) = "03" Or
                        Trim(adR.tKwamok) = "01" Or Trim(adR.tKwamok) = "03" Then
                        rMoney = rMoney * 1.5
                        rMoney = RoundD(rMoney, 2)
                        rSpare20 = "204" '식대
                    End If
                    rMoney = rMoney + adR.kbysR.KiYs(63)
                    ' Example: KiYs(64)=10000, KiYs(63)=2000, KiYs(71)=50 gives
                    ' (10000+2000)×0.5=6000; with the 1.5 multiplier it gives
                    ' (15000+2000)×0.5=8500.
                    rMoney = rMoney * (adR.kbysR.KiYs(71) / 100)
                    rMoney = RoundD(rMoney, 2)
                    If ysAdd(Yeyak, adR.jrR, jyR, True, rMoney, rSpare20) Then
                        ' The array grows by one only when ysAdd returns True, and jyR is stored
                        ' at the new last index; adR.jyR must already be dimensioned for UBound to
                        ' work.
                        x = UBound(adR.jyR) + 1
                        ReDim Preserve adR.jyR(x)
                        adR.jyR(x) = jyR
                        Exit Sub
                    End If
                Else
                    ' The count is raised before tiering, so the first charged day is day 1 and
                    ' day 16 is the first at 80%.
                    itR.Ibwonilsu = itR.Ibwonilsu + 1
                    Yeyak = "ZZZ99064"
                    rSpare20 = "0000" '기본상태
                    ''사서    4.고용     8.보훈
                    ''9번    35.산재      5.의료    45(산재6-2-1),(의료6-2-1)
                    If Trim(adR.jrR.Yuhyung) = "01" Or Trim(adR.jrR.Yuhyung) = "05" Or Trim(adR.jrR.Yuhyung) = "09" Or
                        (Trim(adR.jrR.Yuhyung) = "04" And Not (Trim(adR.jrR.Gongsang) = "1" Or Trim(adR.jrR.Gongsang) = "8" Or
                                                               Trim(adR.jrR.Gongsang) = "9")) Then

                        If itR.Ibwonilsu < 16 Then
                            rMoney = adR.kbysR.KiYs(64)
                        ElseIf itR.Ibwonilsu < 31 Then '퇴원시 or 전실
                            rMoney = adR.kbysR.KiYs(64) * 0.8
                            rMoney = RoundD(rMoney, 2)
                            rSpare20 = "8" & Mid(rSpare20, 2, 2) '최종 80%
                        ElseIf itR.Ibwonilsu > 30 Then '일반실
                            rMoney = adR.kbysR.KiYs(64) * 0.7
                            rMoney = RoundD(rMoney, 2)
                            rSpare20 = "9" & Mid(rSpare20, 2, 2) '최종 70%
                        End If
                    End If
                    ' For Yuhyung "07" admitted before 19991008, days 1–180 pay the full base and
                    ' every later day pays 90%, since the "> 30" test always holds there.
                    If Trim(adR.jrR.Yuhyung) = "07" And Trim(itR.Ibymd) < "19991008" Then
                        If itR.Ibwonilsu < 181 Then
                            rMoney = adR.kbysR.KiYs(64)
                        ElseIf itR.Ibwonilsu > 30 Then '일반실
                            rMoney = adR.kbysR.KiYs(64) * 0.9
                            rMoney = RoundD(rMoney, 2)
                            rSpare20 = "8" & Mid(rSpare20, 2, 2) '최종 80%
                        End If
                    End If

                    ' From 19991008 on, Yuhyung "07" uses the 50/150-day thresholds, which it
                    ' shares with "08" and with "04" when Gongsang is 1, 8 or 9.
                    If Trim(adR.jrR.Yuhyung) = "07" And Trim(itR.Ibymd) > "19991007" Then
                        If itR.Ibwonilsu < 51 Then
                            rMoney = adR.kbysR.KiYs(64)
                        ElseIf itR.Ibwonilsu < 151 Then '퇴원시 or 전실
                            rMoney = adR.kbysR.KiYs(64) * 0.8
                            rMoney = RoundD(rMoney, 2)
                            rSpare20 = "8" & Mid(rSpare20, 2, 2) '최종 80%
                        ElseIf itR.Ibwonilsu > 150 Then '일반실
                            rMoney = adR.kbysR.KiYs(64) * 0.7
                            rMoney = RoundD(rMoney, 2)
                            rSpare20 = "9" & Mid(rSpare20, 2, 2) '최종 70%
                        End If
                    End If
                    If Trim(adR.jrR.Yuhyung) = "08" Or (Trim(adR.jrR.Yuhyung) = "04" And
                        (Trim(adR.jrR.Gongsang) = "1" Or Trim(adR.jrR.Gongsang) = "8" Or Trim(adR.jrR.Gongsang) = "9")) Then
                        If itR.Ibwonilsu < 51 Then
                            rMoney = adR.kbysR.KiYs(64)
                        ElseIf itR.Ibwonilsu < 151 Then '퇴원시 or 전실
                            rMoney = adR.kbysR.KiYs(64) * 0.8
                            rMoney = RoundD(rMoney, 2)
                            rSpare20 = "8" & Mid(rSpare20, 2, 2) '최종 80%
                        ElseIf itR.Ibwonilsu > 150 Then '일반실
                            rMoney = adR.kbysR.KiYs(64) * 0.7
                            rMoney = RoundD(rMoney, 2)
                            rSpare20 = "9" & Mid(rSpare20, 2, 2) '최종 70%
                        End If
                    End If
                    ' If no Yuhyung group matched, rMoney is still 0 here, so only KiYs(63) is
                    ' charged and the code becomes "004".
                    If (adR.swR.Nai > 0 And adR.swR.Nai < 5) Or
                        Trim(adR.Kwamok) = "01" Or Trim(adR.Kwamok) = "03" Or
                        Trim(adR.tKwamok) = "01" Or Trim(adR.tKwamok) = "03" Then
                        rMoney = rMoney * 1.5
                        rMoney = RoundD(rMoney, 2)
                        rSpare20 = Left(rSpare20, 1) & "04" '식대
                    End If
                    ' No KiYs(71) percentage applies on this path. Example: group "01", day 20,
                    ' KiYs(64)=10000, KiYs(63)=2000 gives 8000+2000=10000 with code "800".
                    rMoney = rMoney + adR.kbysR.KiYs(63)
                    If ysAdd(Yeyak, adR.jrR, jyR, True, rMoney, rSpare20) Then
                        x = UBound(adR.jyR) + 1
                        ReDim Preserve adR.jyR(x)
                        adR.jyR(x) = jyR
                    End If
                End If
            End If
        End If
    End Sub

End Class
