' Decides whether the current day of a stay earns a claim line under code ZZZ99064, and if so
' prices it and appends it to adR.jyR. Each qualifying call adds one to itR.Ibwonilsu, so calls
' must come once per day and in date order, because that running count selects the price tier. A
' same-day arrival at or after 1800, on dates after 19991114, takes a separate path that scales
' the price by KiYs(71) percent. Every other day is priced by Yuhyung and day-count tiers. Both
' paths pass the amount and a sGbn code to AddHanbangClaimItem.
Option Strict Off
Option Explicit On

Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexVarSetup.clsVarSetup
Imports pelnodexModCommon.modCommon
Imports pelnodexModels.clsModels

Partial Public Class clsCalculate

    Private Sub ibwonCode19950101H(ByRef adR As calculateDateRecord, ByRef itR As ittRecord, Optional ByRef ibwonAdd As Boolean = False)

        Dim ysCode As String = ""
        Dim ysVale As Double = 0.0#
        Dim jyR As New jyRecord

        Dim n As Integer
        Dim sGbn As String = ""

        ' The day is processed only if Jaboyn is below "1" and Chojae is not "8", or if Jaboyn or
        ' Jr2 is at least "1" and Chojae is "9". Dates and times are compared as fixed-width
        ' strings, so lexical order matches chronological order.
        If (Trim(itR.Jaboyn) < "1" And Trim(adR.jrR.Chojae) <> "8") Or ((Trim(itR.Jaboyn) >= "1" Or Trim(adR.jrR.Jr2) >= "1") And Trim(adR.jrR.Chojae) = "9") Then
            ' Skips an arrival day with a recorded time before 1800. Before 19991115, any recorded
            ' time on the arrival day is skipped.
            If Trim(itR.Teymd) = Trim(adR.jrR.Ymd) And ((Trim(itR.Tetime) <> "" And Trim(itR.Tetime) < "1800") Or (Trim(itR.Tetime) <> "" And Trim(adR.jrR.Ymd) < "19991115")) Then
                Exit Sub
            End If
        Else
            Exit Sub
        End If

        If Trim(adR.jrR.Ymd) > "19991114" And Trim(itR.Teymd) = Trim(adR.jrR.Ymd) And Trim(itR.Tetime) >= "1800" Then
            itR.Ibwonilsu = itR.Ibwonilsu + 1
            ysCode = "ZZZ99064"
            ysVale = adR.kbysR.KiYs(64)

            sGbn = "200"

            ' Age 1 to 4, or department 80 or 84 in either Kwamok or tKwamok, raises the price by
            ' half. The same rule is repeated in the other branch.
            If (adR.swR.Nai > 0 And adR.swR.Nai < 5) Or (Trim(adR.Kwamok) = "80" Or Trim(adR.Kwamok) = "84") Or (Trim(adR.tKwamok) = "80" Or Trim(adR.tKwamok) = "84") Then
                ysVale = RoundD(ysVale * 1.5, 2, False, "")
                sGbn = "204"
            End If

            ysVale = ysVale + adR.kbysR.KiYs(63)
            ' Example: KiYs(64)=1000 at age 3 gives 1500, plus KiYs(63)=200 gives 1700, and
            ' KiYs(71)=50 gives 850.
            ysVale = RoundD(ysVale * (adR.kbysR.KiYs(71) / 100), 2, False, "")

            If AddHanbangClaimItem(ysCode, adR.jrR, jyR, True, ysVale, sGbn, 0, 0, "", "", False, "0", "", "", False, 0, False, False, Nothing, "", "", "", "", "") Then

                ' Grows the array by one slot, so adR.jyR must already be allocated.
                n = UBound(adR.jyR) + 1
                ReDim Preserve adR.jyR(n)
                adR.jyR(n) = jyR
            End If

        Else
            itR.Ibwonilsu = itR.Ibwonilsu + 1
            ysCode = "ZZZ99064"
            ' Mid(sGbn, 2, 2) is "00", so a reduced tier yields "800" or "900". An unreduced day
            ' keeps "0000".
            sGbn = "0000"

            ' If no Yuhyung branch below matches, ysVale stays 0 and the line carries only
            ' KiYs(63).
            If Trim(adR.jrR.Yuhyung) = "01" Or Trim(adR.jrR.Yuhyung) = "05" Or Trim(adR.jrR.Yuhyung) = "09" Or Trim(adR.jrR.Yuhyung) = "04" And Trim(adR.jrR.Gongsang) <> "1" And Trim(adR.jrR.Gongsang) <> "8" And Trim(adR.jrR.Gongsang) <> "9" Then
                ' Days 1 to 15 pay in full, 16 to 30 pay 80%, and 31 onward pay 70%. For example,
                ' day 20 gives KiYs(64)*0.8 with sGbn "800".
                If itR.Ibwonilsu < 16 Then
                    ysVale = adR.kbysR.KiYs(64)
                ElseIf itR.Ibwonilsu < 31 Then
                    ysVale = RoundD(adR.kbysR.KiYs(64) * 0.8, 2, False, "")
                    sGbn = "8" & Mid(sGbn, 2, 2)
                ElseIf itR.Ibwonilsu > 30 Then
                    ysVale = RoundD(adR.kbysR.KiYs(64) * 0.7, 2, False, "")
                    sGbn = "9" & Mid(sGbn, 2, 2)
                End If
            ElseIf Trim(adR.jrR.Yuhyung) = "07" And Trim(itR.Ibymd) < "19991008" Then
                ' For admissions before 19991008, days up to 180 pay in full and later days pay
                ' 90%.
                If itR.Ibwonilsu < 181 Then
                    ysVale = adR.kbysR.KiYs(64)
                ElseIf itR.Ibwonilsu > 30 Then
                    ysVale = RoundD(adR.kbysR.KiYs(64) * 0.9, 2, False, "")
                    sGbn = "8" & Mid(sGbn, 2, 2)
                End If
            ElseIf Trim(adR.jrR.Yuhyung) = "07" And Trim(itR.Ibymd) > "19991007" Then
                If itR.Ibwonilsu < 51 Then
                    ysVale = adR.kbysR.KiYs(64)
                ElseIf itR.Ibwonilsu < 151 Then
                    ysVale = RoundD(adR.kbysR.KiYs(64) * 0.8, 2, False, "")
                    sGbn = "8" & Mid(sGbn, 2, 2)
                ElseIf itR.Ibwonilsu > 150 Then
                    ysVale = RoundD(adR.kbysR.KiYs(64) * 0.7, 2, False, "")
                    sGbn = "9" & Mid(sGbn, 2, 2)
                End If
            ElseIf Trim(adR.jrR.Yuhyung) = "08" Or (Trim(adR.jrR.Yuhyung) = "04" And (Trim(adR.jrR.Gongsang) = "1" Or Trim(adR.jrR.Gongsang) = "8" Or Trim(adR.jrR.Gongsang) = "9")) Then
                If itR.Ibwonilsu < 51 Then
                    ysVale = adR.kbysR.KiYs(64)
                ElseIf itR.Ibwonilsu < 151 Then
                    ysVale = RoundD(adR.kbysR.KiYs(64) * 0.8, 2, False, "")
                    sGbn = "8" & Mid(sGbn, 2, 2)
                ElseIf itR.Ibwonilsu > 150 Then
                    ysVale = RoundD(adR.kbysR.KiYs(64) * 0.7, 2, False, "")
                    sGbn = "9" & Mid(sGbn, 2, 2)
                End If
            End If

            If (adR.swR.Nai > 0 And adR.swR.Nai < 5) Or (Trim(adR.Kwamok) = "80" Or Trim(adR.Kwamok) = "84") Or (Trim(adR.tKwamok) = "80" Or Trim(adR.tKwamok) = "84") Then
                ysVale = RoundD(ysVale * 1.5, 2, False, "")
                ' Keeps the tier digit and sets the last two characters to "04", giving "004",
                ' "804" or "904".
                sGbn = Left(sGbn, 1) & "04"
            End If

            ' Unlike the late-arrival path, this amount is not scaled by KiYs(71).
            ysVale = ysVale + adR.kbysR.KiYs(63)

            If AddHanbangClaimItem(ysCode, adR.jrR, jyR, True, ysVale, sGbn, 0, 0, "", "", False, "0", "", "", False, 0, False, False, Nothing, "", "", "", "", "") Then

                n = UBound(adR.jyR) + 1
                ReDim Preserve adR.jyR(n)
                adR.jyR(n) = jyR
            End If

        End If

    End Sub

End Class
