Imports System.Data.OleDb
Imports System.Math
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexVarSetup.clsVarSetup
Imports pelnodexModCommon.modCommon
Imports pelnodexModels

Partial Public Class clsCalculate

    ''' <summary>
    ''' The management fee is the sum of three converted parts: KiYs(7) with no surcharge, KiYs(8)
    ''' after surcharge plus KiYs(10) for Nai 1 to 3, and KiYs(9) after surcharge. Every conversion
    ''' uses KiYs(31).
    ''' </summary>
    Private Sub phamManageFeeCalculate(ByRef pswR As phamSwRecord, pkbysR As kibonRecord, ByVal Chojae As String, ByVal Ymd As String, ByVal Weibgu As String, ByVal jrTime As String)

        Dim vnTmp As Double = 0
        Dim vnManageFee As Double = 0
        ' The KiYs(7) part is converted at once, before any Chojae, Ghyn, time or Saturday test.
        ' It therefore never gets a surcharge, and only the KiYs(8) and KiYs(9) parts below can be
        ' raised.
        vnManageFee = jumsuDangGaesan(Ymd, pkbysR.KiYs(7), pkbysR.KiYs(31), "0")

        vnTmp = pkbysR.KiYs(8)
        ' Chojae 3, 4, 5, 6 and G always get some surcharge, either doubling or the KiYs(5) raise.
        ' Every other Chojae is raised only when Ghyn is "Y".
        Select Case UCase(Chojae)
            Case "3", "5", "4", "6", "G"
                ' Dates and times are compared as strings, which orders correctly only for 8-digit
                ' yyyyMMdd and 4-digit HHmm values. From 20130301, a Nai of 1 to 3 between 20:00
                ' and 06:59 doubles the amount instead of applying KiYs(5).
                If Trim(Ymd) >= "20130301" And (pswR.Nai >= 1 And pswR.Nai <= 3) And (Trim(jrTime) >= "2000" Or Trim(jrTime) < "0700") Then
                    ' jrTime must be 4-digit HHmm for the night test to hold. For example, "2330"
                    ' and "0615" qualify, but "0700" and "1959" do not. With Nai 2 at "0615", a
                    ' KiYs(8) of 1000 becomes 2000.
                    vnTmp = RoundD(vnTmp * 2, 2, False, "")
                Else
                    ' Raises by KiYs(5) percent: 1000 with KiYs(5) = 30 gives 1300, rounded to 2
                    ' places.
                    vnTmp = RoundD(vnTmp * (1 + pkbysR.KiYs(5) / 100), 2, False, "")
                End If
            ' For other Chojae values, Ghyn is tested first. On a day where Ghyn is "Y", the
            ' Saturday branch is never reached, even if the date is a Saturday, and the night
            ' doubling never applies here.
            Case Else
                If UCase(Trim(pswR.Ghyn)) = "Y" Then
                    vnTmp = RoundD(vnTmp * (1 + pkbysR.KiYs(5) / 100), 2, False, "")
                ElseIf UCase(WSREC.Local) <> "M" And Trim(Ymd) >= "20131001" And Weekday(Format(myVal(Ymd), "0000-00-00")) = vbSaturday And Trim(Weibgu) = "2" And (Trim(Chojae) = "1" Or Trim(Chojae) = "2" Or UCase(Chojae) = "F") Then
                    ' Only the Saturday share, KiYs(5) percent of the base (300 for 1000 at 30), goes
                    ' to satKumak. The fee below keeps the base.
                    ' satKumak is only ever added to here, so it sums over each block of each call
                    ' until something else resets it.
                    pswR.satKumak += jumsuDangGaesan(Ymd, RoundD(vnTmp * (pkbysR.KiYs(5) / 100), 2, False, ""), pkbysR.KiYs(31), "0")
                End If
        End Select

        ' Example: KiYs(8) = 1000 doubled at night gives 2000, and with KiYs(10) = 500 and Nai 1
        ' this gives 2500 before conversion. With Nai 0 or above 3, the 2000 is converted as it
        ' stands.
        Select Case pswR.Nai
            ' The child amount KiYs(10) is added after the surcharge step, so it is never doubled
            ' or raised by KiYs(5). The KiYs(9) part below gets no such addition.
            Case 1, 2, 3 '2019.02.07
                vnTmp = vnTmp + pkbysR.KiYs(10)
        End Select

        ' Each part goes through jumsuDangGaesan on its own. The fee is therefore a sum of
        ' separate conversions, not one conversion of the summed amounts.
        vnManageFee = vnManageFee + jumsuDangGaesan(Ymd, vnTmp, pkbysR.KiYs(31), "0")

        ' The second part repeats the same surcharge rules, so a change to one block must be made
        ' in both, and in phamJojeCalculate.
        vnTmp = pkbysR.KiYs(9)
        Select Case UCase(Chojae)
            Case "3", "5", "4", "6", "G"
                ' Same night test as the first block. For example, Nai 3 at "0100" doubles
                ' KiYs(9), while Nai 4 at the same time takes the KiYs(5) raise instead.
                If Trim(Ymd) >= "20130301" And (pswR.Nai >= 1 And pswR.Nai <= 3) And (Trim(jrTime) >= "2000" Or Trim(jrTime) < "0700") Then
                    vnTmp = RoundD(vnTmp * 2, 2, False, "")
                Else
                    vnTmp = RoundD(vnTmp * (1 + pkbysR.KiYs(5) / 100), 2, False, "")
                End If
            Case Else
                If UCase(Trim(pswR.Ghyn)) = "Y" Then
                    vnTmp = RoundD(vnTmp * (1 + pkbysR.KiYs(5) / 100), 2, False, "")
                ElseIf UCase(WSREC.Local) <> "M" And Trim(Ymd) >= "20131001" And Weekday(Format(myVal(Ymd), "0000-00-00")) = vbSaturday And Trim(Weibgu) = "2" And (Trim(Chojae) = "1" Or Trim(Chojae) = "2" Or UCase(Chojae) = "F") Then
                    ' Format inserts dashes into the numeric Ymd so Weekday can read it as a date,
                    ' for example 20131005 becomes "2013-10-05". vnTmp itself is left at the base
                    ' amount in this branch.
                    pswR.satKumak += jumsuDangGaesan(Ymd, RoundD(vnTmp * (pkbysR.KiYs(5) / 100), 2, False, ""), pkbysR.KiYs(31), "0")
                End If
        End Select

        ' The Saturday shares stay only in pswR.satKumak and are not added into vnManageFee.
        vnManageFee = vnManageFee + jumsuDangGaesan(Ymd, vnTmp, pkbysR.KiYs(31), "0")
        ' The whole fee goes to Chong and JusaMinusKumak, and Kumak is forced to 0.
        pswR.Chong = vnManageFee
        pswR.JusaMinusKumak = vnManageFee
        ' pswR is ByRef, so these assignments overwrite whatever the caller's record held for
        ' Chong, JusaMinusKumak and Kumak.
        pswR.Kumak = 0
    End Sub

    ''' <summary>
    ''' vnTmp starts at 0, so when no day rule matches it stays 0, yet it is still converted and
    ''' stored at the end.
    ''' </summary>
    Private Sub phamMediKeepGaesan(ByRef pswR As phamSwRecord, pkbysR As kibonRecord, ByVal Ymd As String)

        Dim vnTmp As Double

        ' Before 20020101 the fee is KiYs(30) times the day count and is stored unconverted. For
        ' example, KiYs(30) = 300 with jojeIlsu 4 gives 1200. If neither condition holds,
        ' mediKeepFee keeps its prior value.
        If Trim(Ymd) < "20020101" Then
            If pswR.jojeIlsu > 0 Then
                pswR.mediKeepFee = pkbysR.KiYs(30) * pswR.jojeIlsu
            ElseIf pswR.jojeIlsu = 0 And (pswR.jusaIlsu > 0 Or pswR.oiyogilsu > 0) Then
                ' With no joje days but some injection or outside days, a single KiYs(30) is
                ' charged, however many such days there are. packIlsu is not considered in this
                ' date range.
                pswR.mediKeepFee = pkbysR.KiYs(30)
            End If
        Else
            If pswR.jojeIlsu > 0 Then
                ' Before 20080101, days 1 to 13 map one-to-one to KiYs(33) through KiYs(45).
                ' Longer counts share bands: 14–19 use 46, 20–27 use 47, 28–39 use 48, 40–59 use
                ' 49, 60–89 use 50, and 90 or more use 51. For example, jojeIlsu 25 takes
                ' KiYs(47).
                If Trim(Ymd) < "20080101" Then
                    If pswR.jojeIlsu = 1 Then
                        vnTmp = pkbysR.KiYs(33)
                    ElseIf pswR.jojeIlsu = 2 Then
                        vnTmp = pkbysR.KiYs(34)
                    ElseIf pswR.jojeIlsu = 3 Then
                        vnTmp = pkbysR.KiYs(35)
                    ElseIf pswR.jojeIlsu = 4 Then
                        vnTmp = pkbysR.KiYs(36)
                    ElseIf pswR.jojeIlsu = 5 Then
                        vnTmp = pkbysR.KiYs(37)
                    ElseIf pswR.jojeIlsu = 6 Then
                        vnTmp = pkbysR.KiYs(38)
                    ElseIf pswR.jojeIlsu = 7 Then
                        vnTmp = pkbysR.KiYs(39)
                    ElseIf pswR.jojeIlsu = 8 Then
                        vnTmp = pkbysR.KiYs(40)
                    ElseIf pswR.jojeIlsu = 9 Then
                        vnTmp = pkbysR.KiYs(41)
                    ElseIf pswR.jojeIlsu = 10 Then
                        vnTmp = pkbysR.KiYs(42)
                    ElseIf pswR.jojeIlsu = 11 Then
                        vnTmp = pkbysR.KiYs(43)
                    ElseIf pswR.jojeIlsu = 12 Then
                        vnTmp = pkbysR.KiYs(44)
                    ElseIf pswR.jojeIlsu = 13 Then
                        vnTmp = pkbysR.KiYs(45)
                    ElseIf pswR.jojeIlsu > 13 And pswR.jojeIlsu < 20 Then
                        vnTmp = pkbysR.KiYs(46)
                    ElseIf pswR.jojeIlsu > 19 And pswR.jojeIlsu < 28 Then
                        vnTmp = pkbysR.KiYs(47)
                    ElseIf pswR.jojeIlsu > 27 And pswR.jojeIlsu < 40 Then
                        vnTmp = pkbysR.KiYs(48)
                    ElseIf pswR.jojeIlsu > 39 And pswR.jojeIlsu < 60 Then
                        vnTmp = pkbysR.KiYs(49)
                    ElseIf pswR.jojeIlsu > 59 And pswR.jojeIlsu < 90 Then
                        vnTmp = pkbysR.KiYs(50)
                    ElseIf pswR.jojeIlsu > 89 Then
                        vnTmp = pkbysR.KiYs(51)
                    End If
                ElseIf Trim(Ymd) >= "20080101" And Trim(Ymd) < "20110701" Then
                    ' In this period days 1 to 13 keep the same entries, and 14 and 15 get
                    ' KiYs(63) and KiYs(64). Bands of five up to 30 and of ten up to 90 use
                    ' KiYs(65) to KiYs(73), and 91 or more use KiYs(74). For example, 25 days now
                    ' takes KiYs(66) rather than KiYs(47).
                    If pswR.jojeIlsu = 1 Then
                        vnTmp = pkbysR.KiYs(33)
                    ElseIf pswR.jojeIlsu = 2 Then
                        vnTmp = pkbysR.KiYs(34)
                    ElseIf pswR.jojeIlsu = 3 Then
                        vnTmp = pkbysR.KiYs(35)
                    ElseIf pswR.jojeIlsu = 4 Then
                        vnTmp = pkbysR.KiYs(36)
                    ElseIf pswR.jojeIlsu = 5 Then
                        vnTmp = pkbysR.KiYs(37)
                    ElseIf pswR.jojeIlsu = 6 Then
                        vnTmp = pkbysR.KiYs(38)
                    ElseIf pswR.jojeIlsu = 7 Then
                        vnTmp = pkbysR.KiYs(39)
                    ElseIf pswR.jojeIlsu = 8 Then
                        vnTmp = pkbysR.KiYs(40)
                    ElseIf pswR.jojeIlsu = 9 Then
                        vnTmp = pkbysR.KiYs(41)
                    ElseIf pswR.jojeIlsu = 10 Then
                        vnTmp = pkbysR.KiYs(42)
                    ElseIf pswR.jojeIlsu = 11 Then
                        vnTmp = pkbysR.KiYs(43)
                    ElseIf pswR.jojeIlsu = 12 Then
                        vnTmp = pkbysR.KiYs(44)
                    ElseIf pswR.jojeIlsu = 13 Then
                        vnTmp = pkbysR.KiYs(45)
                    ElseIf pswR.jojeIlsu = 14 Then
                        vnTmp = pkbysR.KiYs(63)
                    ElseIf pswR.jojeIlsu = 15 Then
                        vnTmp = pkbysR.KiYs(64)
                    ElseIf pswR.jojeIlsu >= 16 And pswR.jojeIlsu <= 20 Then
                        vnTmp = pkbysR.KiYs(65)
                    ElseIf pswR.jojeIlsu >= 21 And pswR.jojeIlsu <= 25 Then
                        vnTmp = pkbysR.KiYs(66)
                    ElseIf pswR.jojeIlsu >= 26 And pswR.jojeIlsu <= 30 Then
                        vnTmp = pkbysR.KiYs(67)
                    ElseIf pswR.jojeIlsu >= 31 And pswR.jojeIlsu <= 40 Then
                        vnTmp = pkbysR.KiYs(68)
                    ElseIf pswR.jojeIlsu >= 41 And pswR.jojeIlsu <= 50 Then
                        vnTmp = pkbysR.KiYs(69)
                    ElseIf pswR.jojeIlsu >= 51 And pswR.jojeIlsu <= 60 Then
                        vnTmp = pkbysR.KiYs(70)
                    ElseIf pswR.jojeIlsu >= 61 And pswR.jojeIlsu <= 70 Then
                        vnTmp = pkbysR.KiYs(71)
                    ElseIf pswR.jojeIlsu >= 71 And pswR.jojeIlsu <= 80 Then
                        vnTmp = pkbysR.KiYs(72)
                    ElseIf pswR.jojeIlsu >= 81 And pswR.jojeIlsu <= 90 Then
                        vnTmp = pkbysR.KiYs(73)
                    ElseIf pswR.jojeIlsu >= 91 Then
                        vnTmp = pkbysR.KiYs(74)
                    End If
                ElseIf Trim(Ymd) >= "20110701" Then
                    ' The enclosing branch already requires jojeIlsu > 0, so this test always
                    ' holds. From this date any positive count takes one flat KiYs(30), and the
                    ' day count no longer changes the fee.
                    If pswR.jojeIlsu > 0 Then
                        vnTmp = pkbysR.KiYs(30)
                    End If
                End If
            ElseIf pswR.jojeIlsu = 0 And (pswR.jusaIlsu > 0 Or pswR.oiyogilsu > 0 Or pswR.packIlsu > 0) Then
                ' Unlike the pre-2002 branch, packIlsu also triggers the single KiYs(30) here.
                vnTmp = pkbysR.KiYs(30)
            End If

            ' Every path after the first cutoff reaches this line, including one where nothing set
            ' vnTmp. In that case mediKeepFee is overwritten with the conversion of 0 instead of
            ' keeping its prior value.
            pswR.mediKeepFee = jumsuDangGaesan(Ymd, vnTmp, pkbysR.KiYs(31), "0")
        End If

    End Sub

    ''' <summary>
    ''' Runs only when jojeIlsu or packIlsu is positive, and otherwise jojeFee keeps its prior
    ''' value. Surcharges follow the management fee, without the child addition.
    ''' </summary>
    Private Sub phamJojeCalculate(ByRef pswR As phamSwRecord, pkbysR As kibonRecord, ByVal Chojae As String, ByVal Ymd As String, ByVal Weibgu As String, ByVal jrTime As String)

        Dim vnTmp As Double
        ' A claim with packIlsu but jojeIlsu 0 enters here. Before 20110701 no band sets vnTmp for
        ' it, so jojeFee becomes the conversion of 0.
        If pswR.jojeIlsu > 0 Or pswR.packIlsu > 0 Then
            ' Before 20080101, days 1 to 15 each have their own entry, KiYs(11) to KiYs(25). Days
            ' 16–30 share KiYs(26), and 31 or more use KiYs(27). For example, 20 days takes
            ' KiYs(26).
            If Trim(Ymd) < "20080101" Then
                If pswR.jojeIlsu = 1 Then
                    vnTmp = pkbysR.KiYs(11)

                ElseIf pswR.jojeIlsu = 2 Then
                    vnTmp = pkbysR.KiYs(12)
                ElseIf pswR.jojeIlsu = 3 Then
                    vnTmp = pkbysR.KiYs(13)
                ElseIf pswR.jojeIlsu = 4 Then
                    vnTmp = pkbysR.KiYs(14)
                ElseIf pswR.jojeIlsu = 5 Then
                    vnTmp = pkbysR.KiYs(15)
                ElseIf pswR.jojeIlsu = 6 Then
                    vnTmp = pkbysR.KiYs(16)
                ElseIf pswR.jojeIlsu = 7 Then
                    vnTmp = pkbysR.KiYs(17)
                ElseIf pswR.jojeIlsu = 8 Then
                    vnTmp = pkbysR.KiYs(18)
                ElseIf pswR.jojeIlsu = 9 Then
                    vnTmp = pkbysR.KiYs(19)
                ElseIf pswR.jojeIlsu = 10 Then
                    vnTmp = pkbysR.KiYs(20)
                ElseIf pswR.jojeIlsu = 11 Then
                    vnTmp = pkbysR.KiYs(21)
                ElseIf pswR.jojeIlsu = 12 Then
                    vnTmp = pkbysR.KiYs(22)
                ElseIf pswR.jojeIlsu = 13 Then
                    vnTmp = pkbysR.KiYs(23)
                ElseIf pswR.jojeIlsu = 14 Then
                    vnTmp = pkbysR.KiYs(24)
                ElseIf pswR.jojeIlsu = 15 Then
                    vnTmp = pkbysR.KiYs(25)
                ElseIf pswR.jojeIlsu > 15 And pswR.jojeIlsu < 31 Then
                    vnTmp = pkbysR.KiYs(26)
                ElseIf pswR.jojeIlsu > 30 Then
                    vnTmp = pkbysR.KiYs(27)
                End If
            ElseIf Trim(Ymd) >= "20080101" Then
                ' Days 1 to 15 keep KiYs(11) to KiYs(25), while the longer bands move to KiYs(53)
                ' to KiYs(62). They run in steps of five up to 30 and of ten up to 90, so 20 days
                ' now takes KiYs(53).
                If pswR.jojeIlsu = 1 Then
                    vnTmp = pkbysR.KiYs(11)

                ElseIf pswR.jojeIlsu = 2 Then
                    vnTmp = pkbysR.KiYs(12)
                ElseIf pswR.jojeIlsu = 3 Then
                    vnTmp = pkbysR.KiYs(13)
                ElseIf pswR.jojeIlsu = 4 Then
                    vnTmp = pkbysR.KiYs(14)
                ElseIf pswR.jojeIlsu = 5 Then
                    vnTmp = pkbysR.KiYs(15)
                ElseIf pswR.jojeIlsu = 6 Then
                    vnTmp = pkbysR.KiYs(16)
                ElseIf pswR.jojeIlsu = 7 Then
                    vnTmp = pkbysR.KiYs(17)
                ElseIf pswR.jojeIlsu = 8 Then
                    vnTmp = pkbysR.KiYs(18)
                ElseIf pswR.jojeIlsu = 9 Then
                    vnTmp = pkbysR.KiYs(19)
                ElseIf pswR.jojeIlsu = 10 Then
                    vnTmp = pkbysR.KiYs(20)
                ElseIf pswR.jojeIlsu = 11 Then
                    vnTmp = pkbysR.KiYs(21)
                ElseIf pswR.jojeIlsu = 12 Then
                    vnTmp = pkbysR.KiYs(22)
                ElseIf pswR.jojeIlsu = 13 Then
                    vnTmp = pkbysR.KiYs(23)
                ElseIf pswR.jojeIlsu = 14 Then
                    vnTmp = pkbysR.KiYs(24)
                ElseIf pswR.jojeIlsu = 15 Then
                    vnTmp = pkbysR.KiYs(25)
                ElseIf pswR.jojeIlsu >= 16 And pswR.jojeIlsu <= 20 Then
                    vnTmp = pkbysR.KiYs(53)
                ElseIf pswR.jojeIlsu >= 21 And pswR.jojeIlsu <= 25 Then
                    vnTmp = pkbysR.KiYs(54)
                ElseIf pswR.jojeIlsu >= 26 And pswR.jojeIlsu <= 30 Then
                    vnTmp = pkbysR.KiYs(55)
                ElseIf pswR.jojeIlsu >= 31 And pswR.jojeIlsu <= 40 Then
                    vnTmp = pkbysR.KiYs(56)
                ElseIf pswR.jojeIlsu >= 41 And pswR.jojeIlsu <= 50 Then
                    vnTmp = pkbysR.KiYs(57)
                ElseIf pswR.jojeIlsu >= 51 And pswR.jojeIlsu <= 60 Then
                    vnTmp = pkbysR.KiYs(58)
                ElseIf pswR.jojeIlsu >= 61 And pswR.jojeIlsu <= 70 Then
                    vnTmp = pkbysR.KiYs(59)
                ElseIf pswR.jojeIlsu >= 71 And pswR.jojeIlsu <= 80 Then
                    vnTmp = pkbysR.KiYs(60)
                ElseIf pswR.jojeIlsu >= 81 And pswR.jojeIlsu <= 90 Then
                    vnTmp = pkbysR.KiYs(61)
                ElseIf pswR.jojeIlsu >= 91 Then
                    vnTmp = pkbysR.KiYs(62)
                End If

                ' From 20110701 a claim with packIlsu but jojeIlsu 0 takes KiYs(76). Before that
                ' date, no band matches 0 days, so such a claim leaves vnTmp at 0.
                If Trim(Ymd) >= "20110701" And pswR.jojeIlsu = 0 And pswR.packIlsu > 0 Then '2011/07/05
                    vnTmp = pkbysR.KiYs(76)
                End If
            End If

            ' The surcharge applies equally to a band amount and to KiYs(76), and no KiYs(10)
            ' child amount is added in this method.
            Select Case UCase(Chojae)
                Case "3", "5", "4", "6", "G"
                    If Trim(Ymd) >= "20130301" And (pswR.Nai >= 1 And pswR.Nai <= 3) And (Trim(jrTime) >= "2000" Or Trim(jrTime) < "0700") Then
                        vnTmp = RoundD(vnTmp * 2, 2, False, "")
                    Else
                        vnTmp = RoundD(vnTmp * (1 + pkbysR.KiYs(5) / 100), 2, False, "")
                    End If
                Case Else
                    If UCase(Trim(pswR.Ghyn)) = "Y" Then
                        vnTmp = RoundD(vnTmp * (1 + pkbysR.KiYs(5) / 100), 2, False, "")
                    ElseIf UCase(WSREC.Local) <> "M" And Trim(Ymd) >= "20131001" And Weekday(Format(myVal(Ymd), "0000-00-00")) = vbSaturday And Trim(Weibgu) = "2" And (Trim(Chojae) = "1" Or Trim(Chojae) = "2" Or UCase(Chojae) = "F") Then
                        ' As in the management fee, only the Saturday share goes into satKumak,
                        ' and jojeFee below keeps the unraised base.
                        pswR.satKumak += jumsuDangGaesan(Ymd, RoundD(vnTmp * (pkbysR.KiYs(5) / 100), 2, False, ""), pkbysR.KiYs(31), "0")
                    End If
            End Select

            ' jojeFee is set only inside the positive-days branch. Its conversion uses the same
            ' KiYs(31) as the management fee and the medicine-keeping fee.
            pswR.jojeFee = jumsuDangGaesan(Ymd, vnTmp, pkbysR.KiYs(31), "0")
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when a detaillist row matches dlAuto, and then fills the ByRef dlR through
    ''' detailListReadFromDr.
    ''' </summary>
    Public Overloads Function detailListReadFromAuto(ByVal dlAuto As Double, ByRef dlR As detailListRecord) As Boolean

        Dim strSelect As String
        Dim myTable As DataTable

        ' Initializing first means a False return leaves dlR blank rather than holding an earlier
        ' record.
        dlR.Initialize()

        strSelect = " SELECT * FROM detaillist "
        ' dlAuto is a Double turned into text, so the filter uses its default string form; for
        ' example, 12345 gives "dl_auto = 12345".
        strSelect += " WHERE dl_auto = " & dlAuto & " "

        ' The table is disposed on both the empty path and the found path, so nothing from it
        ' outlives this call except the record copied into dlR.
        myTable = My_SELECT(myCon, strSelect, WSREC.DBDir)

        If myTable.Rows.Count < 1 Then
            myTable.Dispose()
            myTable = Nothing
            Return False
        End If

        ' If several rows share the same dl_auto, only the first one returned is read.
        dlR = detailListReadFromDr(myTable.Rows(0))

        myTable.Dispose()
        myTable = Nothing

        Return True

    End Function

End Class
