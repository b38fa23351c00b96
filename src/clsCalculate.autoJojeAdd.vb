' Picks a code and an amount for one calculation record and appends up to two result entries to
' adR.jyR. It branches on Weibgu, the yyyymmdd date in adR.jrR.Ymd and flags in adR.swR, adR.chkR
' and adR.hinfoR. From these it chooses a code string and reads its amount from adR.kbysR.KiYs by
' day count. It then adds an age or pulvDay surcharge and marks it in the three-character Ys
' string. Each code, amount and Ys goes to ysAdd, which fills jyR, and jyR is appended only when
' ysAdd returns True.
Option Strict Off
Option Explicit On

Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon
Imports pelnodexModels
Imports pelnodexRefInterface

Imports MySql.Data

Partial Public Class clsCalculate

    ''' <summary>
    ''' imMedDay is ByVal, so resetting it below affects only this call. npTewonYak only sets
    ''' iSeungin in the third branch and for the second entry. checkTrue only matters together with
    ''' Sw18 = "Y".
    ''' </summary>
    Public Sub autoJojeAdd(ByRef adR As ixdeRelStructure.clsCalculateStructure.calculateDateRecord, ByRef Jaboyn As String, ByVal imMedDay As Integer, Optional ByRef npTewonYak As Boolean = False, Optional ByVal checkTrue As Boolean = False)

        Dim ysgi As String = ""
        Dim Ys As String = ""
        Dim ysJjIlsu As Double
        Dim JungJandairyang As Double = 0
        Dim im_jeong_ja As Double = 0
        Dim iSeungin As Boolean
        Dim jyR As ixdeRelStructure.clsCalculateStructure.jyRecord
        Dim jyCnt As Integer
        Dim tempJyI As Integer

        '05_1.01 리스트 수진내역 초기화
        jyR = Nothing

        ' With Weibgu "1", a positive day count drops to 0 when teMedExist is False. Zero matches
        ' no Case below, so ysgi stays empty and ysJjIlsu stays 0 unless the tePackMedDay override
        ' applies.
        If Trim(adR.jrR.Weibgu) = "1" And imMedDay > 0 And Not adR.chkR.teMedExist Then
            imMedDay = 0
        End If
        iSeungin = False
        ysgi = ""
        ' Ys holds three flag characters. The first becomes "6" or "1" for age surcharges and the
        ' third becomes "4" for the pulvDay surcharge; the rest stay "0".
        Ys = "000"
        ' Dates are compared as yyyymmdd strings, which orders them correctly only because both
        ' sides have eight digits. A blank Ymd sorts below every date and lands in this branch.
        If Trim(adR.jrR.Ymd) < "19991115" Then
            '99.11.15  신약설치 형태
            Select Case imMedDay
                Case Is = 1 : ysgi = "ZZZ99017" : ysJjIlsu = adR.kbysR.KiYs(17)
                Case Is = 2 : ysgi = "ZZZ99018" : ysJjIlsu = adR.kbysR.KiYs(18)
                Case Is = 3 : ysgi = "ZZZ99019" : ysJjIlsu = adR.kbysR.KiYs(19)
                ' From 4 to 15 days the amount is built rather than looked up: KiYs(20) for each
                ' day beyond the second, plus the 3-day amount KiYs(19). For 5 days that is 3 ×
                ' KiYs(20) + KiYs(19), passed through RoundD.
                Case 4 To 15 : ysgi = "ZZZ99020" : ysJjIlsu = RoundD((adR.kbysR.KiYs(20) * (imMedDay - 2)) + adR.kbysR.KiYs(19), 2, False, "")
                Case 16 To 30 : ysgi = "ZZZ99021" : ysJjIlsu = adR.kbysR.KiYs(21)
                Case 31 To 60 : ysgi = "ZZZ99056" : ysJjIlsu = adR.kbysR.KiYs(56)
                Case Is >= 61 : ysgi = "ZZZ99057" : ysJjIlsu = adR.kbysR.KiYs(57)
            End Select
            ' Nai 1 to 3 adds KiYs(37) percent of the amount. With an amount of 1000 and KiYs(37)
            ' = 30, JungJandairyang is 300, the total is 1300 and Ys becomes "600".
            If adR.swR.Nai > 0 And adR.swR.Nai < 4 Then
                JungJandairyang = RoundD(ysJjIlsu * (adR.kbysR.KiYs(37) / 100), 2, False, "")
                Ys = "6" & Mid(Ys, 2, 2)
                ysJjIlsu = ysJjIlsu + JungJandairyang
            End If
        ElseIf (Trim(adR.jrR.Weibgu) = "2" And Trim(adR.jrR.Ymd) > "19991114" And Trim(adR.jrR.Ymd) < "20011201") Or
                  (Trim(adR.jrR.Weibgu) = "2" And UCase(adR.swR.Gajungyn) = "Y" And Trim(adR.jrR.Ymd) < "20080101") Or
                  (Trim(adR.jrR.Weibgu) = "1" And Trim(adR.jrR.Ymd) > "19991114" And Trim(adR.jrR.Ymd) < "20080101" And
                    Trim(Jaboyn) <> "1" And Trim(Jaboyn) <> "3" And (UCase(adR.swR.Sw5) <> "Y" Or (UCase(adR.swR.Sw18) = "Y" And checkTrue))) Then

            ' Reached in three cases: Weibgu "2" dated 19991115 to 20011130; Weibgu "2" with
            ' Gajungyn "Y" before 2008; or Weibgu "1" from 19991115 to 20071231 when Jaboyn is
            ' neither "1" nor "3" and Sw5 is not "Y" (unless Sw18 is "Y" with checkTrue). Unlike
            ' the first table, days 4 to 15 each have their own code and KiYs entry.
            Select Case imMedDay
                Case Is = 1 : ysgi = "ZZZ99017" : ysJjIlsu = adR.kbysR.KiYs(17)
                Case Is = 2 : ysgi = "ZZZ99018" : ysJjIlsu = adR.kbysR.KiYs(18)
                Case Is = 3 : ysgi = "ZZZ99019" : ysJjIlsu = adR.kbysR.KiYs(19)
                Case Is = 4 : ysgi = "ZZZ99072" : ysJjIlsu = adR.kbysR.KiYs(72)
                Case Is = 5 : ysgi = "ZZZ99073" : ysJjIlsu = adR.kbysR.KiYs(73)
                Case Is = 6 : ysgi = "ZZZ99074" : ysJjIlsu = adR.kbysR.KiYs(74)
                Case Is = 7 : ysgi = "ZZZ99075" : ysJjIlsu = adR.kbysR.KiYs(75)
                Case Is = 8 : ysgi = "ZZZ99076" : ysJjIlsu = adR.kbysR.KiYs(76)
                Case Is = 9 : ysgi = "ZZZ99077" : ysJjIlsu = adR.kbysR.KiYs(77)
                Case Is = 10 : ysgi = "ZZZ99078" : ysJjIlsu = adR.kbysR.KiYs(78)
                Case Is = 11 : ysgi = "ZZZ99079" : ysJjIlsu = adR.kbysR.KiYs(79)
                Case Is = 12 : ysgi = "ZZZ99080" : ysJjIlsu = adR.kbysR.KiYs(80)
                Case Is = 13 : ysgi = "ZZZ99081" : ysJjIlsu = adR.kbysR.KiYs(81)
                Case Is = 14 : ysgi = "ZZZ99082" : ysJjIlsu = adR.kbysR.KiYs(82)
                Case Is = 15 : ysgi = "ZZZ99083" : ysJjIlsu = adR.kbysR.KiYs(83)
                Case 16 To 30 : ysgi = "ZZZ99021" : ysJjIlsu = adR.kbysR.KiYs(21)
                Case 31 To 60 : ysgi = "ZZZ99056" : ysJjIlsu = adR.kbysR.KiYs(56)
                Case Is >= 61 : ysgi = "ZZZ99057" : ysJjIlsu = adR.kbysR.KiYs(57)
            End Select
            If adR.swR.Nai > 0 And adR.swR.Nai < 4 Then
                JungJandairyang = RoundD(ysJjIlsu * (adR.kbysR.KiYs(37) / 100), 2, False, "")
                Ys = "6" & Mid(Ys, 2, 2)
                ysJjIlsu = ysJjIlsu + JungJandairyang
            End If
        ElseIf (Trim(adR.jrR.Weibgu) = "2" And UCase(adR.swR.Gajungyn) = "Y" And Trim(adR.jrR.Ymd) >= "20080101") Or
                (Trim(adR.jrR.Weibgu) = "1" And Trim(Jaboyn) <> "1" And
                (Not (UCase(adR.swR.Sw5) = "Y" And Trim(adR.jrR.Ymd) >= "20080101" And
                  (Trim(adR.jrR.Yuhyung) = "08" And Trim(adR.jrR.Ymd) < "20220401" Or Trim(adR.jrR.Yuhyung) <> "08" And Trim(adR.jrR.Ymd) < "20191101")) Or UCase(adR.swR.Sw18) = "Y" And checkTrue)) Then

            ' Reached for Weibgu "2" with Gajungyn "Y" from 2008, or Weibgu "1" with Jaboyn not
            ' "1". The Weibgu "1" case is excluded when Sw5 is "Y" from 2008 up to the cutoff for
            ' its Yuhyung (before 20220401 for "08", before 20191101 otherwise), unless Sw18 is
            ' "Y" with checkTrue. VB And binds tighter than Or, so each Yuhyung test pairs with
            ' its own cutoff.
            Select Case imMedDay
                Case Is = 1 : ysgi = "ZZZ99017" : ysJjIlsu = adR.kbysR.KiYs(17)
                Case Is = 2 : ysgi = "ZZZ99018" : ysJjIlsu = adR.kbysR.KiYs(18)
                Case Is = 3 : ysgi = "ZZZ99019" : ysJjIlsu = adR.kbysR.KiYs(19)
                Case Is = 4 : ysgi = "ZZZ99072" : ysJjIlsu = adR.kbysR.KiYs(72)
                Case Is = 5 : ysgi = "ZZZ99073" : ysJjIlsu = adR.kbysR.KiYs(73)
                Case Is = 6 : ysgi = "ZZZ99074" : ysJjIlsu = adR.kbysR.KiYs(74)
                Case Is = 7 : ysgi = "ZZZ99075" : ysJjIlsu = adR.kbysR.KiYs(75)
                Case Is = 8 : ysgi = "ZZZ99076" : ysJjIlsu = adR.kbysR.KiYs(76)
                Case Is = 9 : ysgi = "ZZZ99077" : ysJjIlsu = adR.kbysR.KiYs(77)
                Case Is = 10 : ysgi = "ZZZ99078" : ysJjIlsu = adR.kbysR.KiYs(78)
                Case Is = 11 : ysgi = "ZZZ99079" : ysJjIlsu = adR.kbysR.KiYs(79)
                Case Is = 12 : ysgi = "ZZZ99080" : ysJjIlsu = adR.kbysR.KiYs(80)
                Case Is = 13 : ysgi = "ZZZ99081" : ysJjIlsu = adR.kbysR.KiYs(81)
                Case Is = 14 : ysgi = "ZZZ99082" : ysJjIlsu = adR.kbysR.KiYs(82)
                Case Is = 15 : ysgi = "ZZZ99083" : ysJjIlsu = adR.kbysR.KiYs(83)
                Case 16 To 20 : ysgi = "ZZZ99210" : ysJjIlsu = adR.kbysR.KiYs(210)
                Case 21 To 25 : ysgi = "ZZZ99211" : ysJjIlsu = adR.kbysR.KiYs(211)
                Case 26 To 30 : ysgi = "ZZZ99212" : ysJjIlsu = adR.kbysR.KiYs(212)
                Case 31 To 40 : ysgi = "ZZZ99213" : ysJjIlsu = adR.kbysR.KiYs(213)
                Case 41 To 50 : ysgi = "ZZZ99221" : ysJjIlsu = adR.kbysR.KiYs(221)
                Case 51 To 60 : ysgi = "ZZZ99222" : ysJjIlsu = adR.kbysR.KiYs(222)
                Case 61 To 70 : ysgi = "ZZZ99223" : ysJjIlsu = adR.kbysR.KiYs(223)
                Case 71 To 80 : ysgi = "ZZZ99224" : ysJjIlsu = adR.kbysR.KiYs(224)
                Case 81 To 90 : ysgi = "ZZZ99225" : ysJjIlsu = adR.kbysR.KiYs(225)
                Case Is >= 91 : ysgi = "ZZZ99226" : ysJjIlsu = adR.kbysR.KiYs(226)
            End Select

            ' From 20110701, when chkR.teImMedDay is 0 and tePackMedDay is positive, the table
            ' result is replaced by ZZZ99259. This test reads the record's count, not the local
            ' imMedDay.
            If Trim(adR.jrR.Ymd) >= "20110701" And adR.chkR.teImMedDay = 0 And adR.chkR.tePackMedDay > 0 Then
                ysgi = "ZZZ99259" : ysJjIlsu = adR.kbysR.KiYs(259)
            End If

            ' Before 20170701 the age surcharge is the table percentage KiYs(37); from that date
            ' fixed rates apply.
            If Trim(adR.jrR.Ymd) < "20170701" Then
                Select Case adR.swR.Nai
                    Case 1, 2, 3
                        JungJandairyang = RoundD(ysJjIlsu * (adR.kbysR.KiYs(37) / 100), 2, False, "")
                        Ys = "6" & Mid(Ys, 2, 2)
                        ysJjIlsu = ysJjIlsu + JungJandairyang
                End Select
            ElseIf Trim(adR.jrR.Ymd) >= "20170701" Then
                im_jeong_ja = 0
                ' Nai 1 adds 50% and sets the first Ys character to "1"; Nai 2 or 3 adds 30% and
                ' sets it to "6". Other ages get 30% only for pulvDay from 20190101, marked in the
                ' third character. For an amount of 2000 and Nai 1, 1000 is added for a total of
                ' 3000 and Ys is "100".
                Select Case adR.swR.Nai
                    Case 1
                        im_jeong_ja = 0.5
                        Ys = "1" & Mid(Ys, 2, 2)
                    Case 2, 3
                        im_jeong_ja = 0.3
                        Ys = "6" & Mid(Ys, 2, 2)
                    Case Else
                        If Trim(adR.jrR.Ymd) >= "20190101" And adR.chkR.pulvDay Then
                            im_jeong_ja = im_jeong_ja + 0.3
                            Ys = Left(Ys, 2) & "4"
                        End If
                End Select
                If im_jeong_ja > 0 Then
                    JungJandairyang = RoundD(ysJjIlsu * im_jeong_ja, 2, False, "")
                    ysJjIlsu = ysJjIlsu + JungJandairyang
                End If
            End If
            iSeungin = False
            ' Only this branch and the second entry pass npTewonYak through as iSeungin; every
            ' other path sends False.
            If npTewonYak = True Then
                iSeungin = True
            End If
        ElseIf Trim(adR.jrR.Weibgu) = "2" And UCase(adR.hinfoR.pharmacistCheck1) = "1" And
                  UCase(Trim(adR.swR.Cherbang)) <> "Y" And UCase(adR.swR.Gajungyn) <> "Y" And
                  Trim(adR.jrR.jojeNotCalculate) <> "1" Then
            ' Reached for Weibgu "2" when pharmacistCheck1 is "1" and Cherbang, Gajungyn and
            ' jojeNotCalculate are not set. It uses its own table starting at KiYs(132), and dates
            ' before 20011201 produce no code here.
            If Trim(adR.jrR.Ymd) > "20011130" And Trim(adR.jrR.Ymd) < "20080101" Then
                Select Case imMedDay
                    Case Is = 1 : ysgi = "ZZZ99132" : ysJjIlsu = adR.kbysR.KiYs(132)
                    Case Is = 2 : ysgi = "ZZZ99133" : ysJjIlsu = adR.kbysR.KiYs(133)
                    Case Is = 3 : ysgi = "ZZZ99134" : ysJjIlsu = adR.kbysR.KiYs(134)
                    Case 4 To 15
                        ' For 4 to 15 days the amount is KiYs(135) for each day beyond the third
                        ' plus the 3-day amount KiYs(134), with no RoundD. For 6 days that is 3 ×
                        ' KiYs(135) + KiYs(134).
                        ysgi = "ZZZ99135" : ysJjIlsu = ((imMedDay - 3) * adR.kbysR.KiYs(135)) + adR.kbysR.KiYs(134)

                        ' For 5 to 15 days the code is swapped for a J5 code built from the day
                        ' count (6 gives "J5060") while the amount is kept; 4 days keeps ZZZ99135.
                        tempJyI = imMedDay
                        Select Case tempJyI
                            Case 5
                                ysgi = "J5050"
                            Case 6
                                ysgi = "J5060"
                            Case 7
                                ysgi = "J5070"
                            Case 8
                                ysgi = "J5080"
                            Case 9
                                ysgi = "J5090"
                            Case 10
                                ysgi = "J5100"
                            Case 11
                                ysgi = "J5110"
                            Case 12
                                ysgi = "J5120"
                            Case 13
                                ysgi = "J5130"
                            Case 14
                                ysgi = "J5140"
                            Case 15
                                ysgi = "J5150"
                            Case Else
                        End Select
                    Case 16 To 30 : ysgi = "ZZZ99136" : ysJjIlsu = adR.kbysR.KiYs(136)
                    Case Is >= 31 : ysgi = "ZZZ99137" : ysJjIlsu = adR.kbysR.KiYs(137)
                End Select
            ElseIf Trim(adR.jrR.Ymd) >= "20080101" Then
                Select Case imMedDay
                    Case Is = 1 : ysgi = "ZZZ99132" : ysJjIlsu = adR.kbysR.KiYs(132)
                    Case Is = 2 : ysgi = "ZZZ99133" : ysJjIlsu = adR.kbysR.KiYs(133)
                    Case Is = 3 : ysgi = "ZZZ99134" : ysJjIlsu = adR.kbysR.KiYs(134)
                    Case Is = 4 : ysgi = "ZZZ99135" : ysJjIlsu = adR.kbysR.KiYs(135)
                    Case Is = 5 : ysgi = "ZZZ99227" : ysJjIlsu = adR.kbysR.KiYs(227)
                    Case Is = 6 : ysgi = "ZZZ99228" : ysJjIlsu = adR.kbysR.KiYs(228)
                    Case Is = 7 : ysgi = "ZZZ99229" : ysJjIlsu = adR.kbysR.KiYs(229)
                    Case Is = 8 : ysgi = "ZZZ99230" : ysJjIlsu = adR.kbysR.KiYs(230)
                    Case Is = 9 : ysgi = "ZZZ99231" : ysJjIlsu = adR.kbysR.KiYs(231)
                    Case Is = 10 : ysgi = "ZZZ99232" : ysJjIlsu = adR.kbysR.KiYs(232)
                    Case Is = 11 : ysgi = "ZZZ99233" : ysJjIlsu = adR.kbysR.KiYs(233)
                    Case Is = 12 : ysgi = "ZZZ99234" : ysJjIlsu = adR.kbysR.KiYs(234)
                    Case Is = 13 : ysgi = "ZZZ99235" : ysJjIlsu = adR.kbysR.KiYs(235)
                    Case Is = 14 : ysgi = "ZZZ99236" : ysJjIlsu = adR.kbysR.KiYs(236)
                    Case Is = 15 : ysgi = "ZZZ99237" : ysJjIlsu = adR.kbysR.KiYs(237)
                    Case 16 To 20 : ysgi = "ZZZ99238" : ysJjIlsu = adR.kbysR.KiYs(238)
                    Case 21 To 25 : ysgi = "ZZZ99239" : ysJjIlsu = adR.kbysR.KiYs(239)
                    Case 26 To 30 : ysgi = "ZZZ99240" : ysJjIlsu = adR.kbysR.KiYs(240)
                    Case 31 To 40 : ysgi = "ZZZ99241" : ysJjIlsu = adR.kbysR.KiYs(241)
                    Case 41 To 50 : ysgi = "ZZZ99242" : ysJjIlsu = adR.kbysR.KiYs(242)
                    Case 51 To 60 : ysgi = "ZZZ99243" : ysJjIlsu = adR.kbysR.KiYs(243)
                    Case 61 To 70 : ysgi = "ZZZ99244" : ysJjIlsu = adR.kbysR.KiYs(244)
                    Case 71 To 80 : ysgi = "ZZZ99245" : ysJjIlsu = adR.kbysR.KiYs(245)
                    Case 81 To 90 : ysgi = "ZZZ99246" : ysJjIlsu = adR.kbysR.KiYs(246)
                    Case Is >= 91 : ysgi = "ZZZ99247" : ysJjIlsu = adR.kbysR.KiYs(247)
                End Select
                ' This check uses the local imMedDay, which is never zeroed for Weibgu "2",
                ' together with wePackMedDay. A 0-day count with packing days gets ZZZ99260.
                If Trim(adR.jrR.Ymd) >= "20110701" And imMedDay = 0 And adR.chkR.wePackMedDay > 0 Then
                    ysgi = "ZZZ99260" : ysJjIlsu = adR.kbysR.KiYs(260)
                End If
                ' From 20190101, pulvDay adds 30% regardless of age. An amount of 1500 becomes
                ' 1950 and Ys becomes "004".
                If Trim(adR.jrR.Ymd) >= "20190101" And adR.chkR.pulvDay Then
                    JungJandairyang = RoundD(ysJjIlsu * 0.3, 2, False, "")
                    ysJjIlsu = ysJjIlsu + JungJandairyang
                    Ys = Left(Ys, 2) & "4"
                End If
            End If
        End If

        ' ysAdd is called even when ysgi is still empty; jyR is appended only when it returns
        ' True.
        If ysAdd(ysgi, adR.jrR, jyR, True, ysJjIlsu, Ys, 0, 0, "", "", False, "0", "", "", False, 0, iSeungin, True, adR.kbysR, 0, False, "", "", "", "", "", "", "") Then
            ' UBound needs adR.jyR to be allocated already, since a Nothing array throws. ReDim
            ' Preserve grows the array by one and keeps earlier entries, so the new entry lands at
            ' the end.
            jyCnt = UBound(adR.jyR) + 1
            ReDim Preserve adR.jyR(jyCnt)
            adR.jyR(jyCnt) = jyR
        End If
        ' A second entry is added for Weibgu "1" when teEmMedDay is positive, using the same
        ' Jaboyn, Sw5/Yuhyung and Sw18 test as the third branch. This entry gets no age or pulvDay
        ' surcharge.
        If Trim(adR.jrR.Weibgu) = "1" And adR.chkR.teEmMedDay > 0 And
                Trim(Jaboyn) <> "1" And (
                Not (UCase(adR.swR.Sw5) = "Y" And Trim(adR.jrR.Ymd) >= "20080101" And
                  (Trim(adR.jrR.Yuhyung) = "08" And Trim(adR.jrR.Ymd) < "20220401" Or Trim(adR.jrR.Yuhyung) <> "08" And Trim(adR.jrR.Ymd) < "20191101")) Or
                UCase(adR.swR.Sw18) = "Y" And checkTrue) Then
            ' ysgi and Ys are reset so the first entry's code and surcharge flags do not carry
            ' into this one.
            ysgi = ""
            Ys = "000"
            ' imMedDay here is the value after the Weibgu "1" zeroing, so a record without
            ' teMedExist takes ZZZ99022.
            If imMedDay = 0 Then
                ysgi = "ZZZ99022" : ysJjIlsu = adR.kbysR.KiYs(22)
            ElseIf imMedDay > 0 Then
                ysgi = "ZZZ99023" : ysJjIlsu = adR.kbysR.KiYs(23)
            End If

            iSeungin = False
            If npTewonYak = True Then
                iSeungin = True
            End If

            ' Appended the same way as the first entry and after it, so adR.jyR gains at most two
            ' entries per call.
            If ysAdd(ysgi, adR.jrR, jyR, True, ysJjIlsu, Ys, 0, 0, "", "", False, "0", "", "", False, 0, iSeungin, True, adR.kbysR, 0, False, "", "", "", "", "", "", "") Then
                jyCnt = UBound(adR.jyR) + 1
                ReDim Preserve adR.jyR(jyCnt)
                adR.jyR(jyCnt) = jyR
            End If
        End If
    End Sub
End Class
