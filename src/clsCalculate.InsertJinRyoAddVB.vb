' Adds automatically generated charge lines to the per-date calculation record adR.
' npActionSugaAdd is the public entry point: it picks a branch from the record's date band, its
' Weibgu value and the day counts held in adR.chkR. It then either calls ysAdd with fixed codes
' itself or, for Weibgu "1" in the latest band, hands off to drugFeeAdd, autoJojeAdd and
' autoTewonMediKeepAdd. autoTewonMediKeepAdd maps a day count to a code and a quantity taken from
' adR.kbysR.KiYs. Every line added in this file goes through ysAdd and is appended to adR.jyR only
' when ysAdd returns True. Date bands are chosen by ordinal string comparison of the trimmed Ymd,
' so they follow calendar order only for eight-digit yyyymmdd text.
Option Strict On
Option Explicit On

Imports pelnodexModCommon

Partial Public Class clsCalculate

    ''' <summary>
    ''' Adds at most one line to adR.jyR, with a code that depends on the record date and on
    ''' imMedDay. imMedDay is read but never changed, even though it is ByRef. npTewonYak only sets
    ''' the appJob flag forwarded to ysAdd, and npActionSugaAdd passes True.
    ''' </summary>
    Private Sub autoTewonMediKeepAdd(ByRef adR As ixdeRelStructure.clsCalculateStructure.calculateDateRecord, ByRef itR As ixdeRelStructure.clsCalculateStructure.ittRecord, ByRef imMedDay As Integer, Optional ByRef npTewonYak As Boolean = False)
        Dim Su As String
        Dim jyAppend As ixdeRelStructure.clsCalculateStructure.jyRecord

        Dim npYcode As String = ""
        Dim npQty As Double = 0

        ' A fresh jyRecord is handed to ysAdd and, if ysAdd returns True, becomes the appended
        ' element.
        jyAppend = New ixdeRelStructure.clsCalculateStructure.jyRecord

        Dim appJob As Boolean

        ' Nothing is added unless the day count is positive and either itR marks this same date
        ' with Gubun "2" or swR.Noonyn is "Y" in any case. VB's And and Or evaluate every operand,
        ' so all of these fields are read even when the first test fails.
        If (imMedDay > 0 And ((Trim(adR.jrR.Ymd) = Trim(itR.Teymd) And Trim(itR.Gubun) = "2") Or UCase(adR.swR.Noonyn) = "Y")) Then
            Su = ""
            ' Every code chosen below is sent with item code "000".
            npYcode = "000"
            ' Earliest band. Each code's last three digits equal the KiYs index used for its
            ' quantity: for example, imMedDay 5 gives "ZZZ99144" with KiYs(144). Keep the two in
            ' step when editing.
            If Trim(adR.jrR.Ymd) < "20080101" Then '20080101
                Select Case imMedDay
                    Case 1
                        Su = "ZZZ99140"
                        npQty = adR.kbysR.KiYs(140)
                    Case 2
                        Su = "ZZZ99141"
                        npQty = adR.kbysR.KiYs(141)
                    Case 3
                        Su = "ZZZ99142"
                        npQty = adR.kbysR.KiYs(142)
                    Case 4
                        Su = "ZZZ99143"
                        npQty = adR.kbysR.KiYs(143)
                    Case 5
                        Su = "ZZZ99144"
                        npQty = adR.kbysR.KiYs(144)
                    Case 6
                        Su = "ZZZ99145"
                        npQty = adR.kbysR.KiYs(145)
                    Case 7
                        Su = "ZZZ99146"
                        npQty = adR.kbysR.KiYs(146)
                    Case 8
                        Su = "ZZZ99147"
                        npQty = adR.kbysR.KiYs(147)
                    Case 9
                        Su = "ZZZ99148"
                        npQty = adR.kbysR.KiYs(148)
                    Case 10
                        Su = "ZZZ99149"
                        npQty = adR.kbysR.KiYs(149)
                    Case 11
                        Su = "ZZZ99150"
                        npQty = adR.kbysR.KiYs(150)
                    Case 12
                        Su = "ZZZ99151"
                        npQty = adR.kbysR.KiYs(151)
                    Case 13
                        Su = "ZZZ99152"
                        npQty = adR.kbysR.KiYs(152)
                    ' From 14 days up, counts are grouped into widening ranges. For example, 17
                    ' falls in 14 To 19 and gives "ZZZ99153" with KiYs(153).
                    Case 14 To 19
                        Su = "ZZZ99153"
                        npQty = adR.kbysR.KiYs(153)
                    Case 20 To 27
                        Su = "ZZZ99154"
                        npQty = adR.kbysR.KiYs(154)
                    Case 28 To 39
                        Su = "ZZZ99155"
                        npQty = adR.kbysR.KiYs(155)
                    Case 40 To 59
                        Su = "ZZZ99156"
                        npQty = adR.kbysR.KiYs(156)
                    Case 60 To 89
                        Su = "ZZZ99157"
                        npQty = adR.kbysR.KiYs(157)
                    ' Every count of 90 or more shares the last code, so any positive count gets a
                    ' code in this band.
                    Case Is >= 90
                        Su = "ZZZ99158"
                        npQty = adR.kbysR.KiYs(158)
                End Select
            ElseIf Trim(adR.jrR.Ymd) >= "20080101" And Trim(adR.jrR.Ymd) < "20110701" Then
                '20110701
                Select Case imMedDay
                    ' Middle band: 1 to 13 days map exactly as in the earliest band, but from 14
                    ' the codes and ranges differ.
                    Case 1
                        Su = "ZZZ99140"
                        npQty = adR.kbysR.KiYs(140)
                    Case 2
                        Su = "ZZZ99141"
                        npQty = adR.kbysR.KiYs(141)
                    Case 3
                        Su = "ZZZ99142"
                        npQty = adR.kbysR.KiYs(142)
                    Case 4
                        Su = "ZZZ99143"
                        npQty = adR.kbysR.KiYs(143)
                    Case 5
                        Su = "ZZZ99144"
                        npQty = adR.kbysR.KiYs(144)
                    Case 6
                        Su = "ZZZ99145"
                        npQty = adR.kbysR.KiYs(145)
                    Case 7
                        Su = "ZZZ99146"
                        npQty = adR.kbysR.KiYs(146)
                    Case 8
                        Su = "ZZZ99147"
                        npQty = adR.kbysR.KiYs(147)
                    Case 9
                        Su = "ZZZ99148"
                        npQty = adR.kbysR.KiYs(148)
                    Case 10
                        Su = "ZZZ99149"
                        npQty = adR.kbysR.KiYs(149)
                    Case 11
                        Su = "ZZZ99150"
                        npQty = adR.kbysR.KiYs(150)
                    Case 12
                        Su = "ZZZ99151"
                        npQty = adR.kbysR.KiYs(151)
                    Case 13
                        Su = "ZZZ99152"
                        npQty = adR.kbysR.KiYs(152)

                    ' 14 and 15 each get their own code. Above that, counts are grouped in fives
                    ' up to 25 and in tens after: 17 gives "ZZZ99051" with KiYs(51), and 45 gives
                    ' "ZZZ99092" with KiYs(92).
                    Case 14
                        Su = "ZZZ99049"
                        npQty = adR.kbysR.KiYs(49)
                    Case 15
                        Su = "ZZZ99050"
                        npQty = adR.kbysR.KiYs(50)

                    Case 16 To 20
                        Su = "ZZZ99051"
                        npQty = adR.kbysR.KiYs(51)
                    Case 21 To 25
                        Su = "ZZZ99052"
                        npQty = adR.kbysR.KiYs(52)
                    Case 26 To 30
                        Su = "ZZZ99090"
                        npQty = adR.kbysR.KiYs(90)
                    Case 31 To 40
                        Su = "ZZZ99091"
                        npQty = adR.kbysR.KiYs(91)
                    Case 41 To 50
                        Su = "ZZZ99092"
                        npQty = adR.kbysR.KiYs(92)
                    Case 51 To 60
                        Su = "ZZZ99093"
                        npQty = adR.kbysR.KiYs(93)
                    Case 61 To 70
                        Su = "ZZZ99094"
                        npQty = adR.kbysR.KiYs(94)
                    Case 71 To 80
                        Su = "ZZZ99095"
                        npQty = adR.kbysR.KiYs(95)
                    Case 81 To 90
                        Su = "ZZZ99096"
                        npQty = adR.kbysR.KiYs(96)
                    ' 91 days and above share "ZZZ99097" with KiYs(97).
                    Case Is >= 91
                        Su = "ZZZ99097"
                        npQty = adR.kbysR.KiYs(97)
                End Select
            ElseIf Trim(adR.jrR.Ymd) >= "20110701" And Trim(adR.jrR.Ymd) < "20120401" Then
                ' In this band one flat code and quantity are used, whatever the positive day
                ' count.
                Su = "ZZZ99085"
                npQty = adR.kbysR.KiYs(85)
            ElseIf Trim(adR.jrR.Ymd) >= "20120401" Then
                ' From the latest cutoff the choice depends on WSREC.Local. "M", in either case,
                ' keeps the flat code; any other value goes through the day-count table below.
                If UCase(WSREC.Local) = "M" Then
                    If imMedDay > 0 Then
                        Su = "ZZZ99085"
                        npQty = adR.kbysR.KiYs(85)
                    End If
                Else
                    If imMedDay = 0 And adR.chkR.wePackMedDay > 0 Then
                        Su = "ZZZ99085"
                        npQty = adR.kbysR.KiYs(85)
                    Else
                        ' Latest table: 1 to 15 map as in the middle band, then only two groups
                        ' follow. For example, 17 gives "ZZZ99179" with KiYs(179), and 31 or more
                        ' gives "ZZZ99180" with KiYs(180).
                        Select Case imMedDay
                            Case 1
                                Su = "ZZZ99140"
                                npQty = adR.kbysR.KiYs(140)
                            Case 2
                                Su = "ZZZ99141"
                                npQty = adR.kbysR.KiYs(141)
                            Case 3
                                Su = "ZZZ99142"
                                npQty = adR.kbysR.KiYs(142)
                            Case 4
                                Su = "ZZZ99143"
                                npQty = adR.kbysR.KiYs(143)
                            Case 5
                                Su = "ZZZ99144"
                                npQty = adR.kbysR.KiYs(144)
                            Case 6
                                Su = "ZZZ99145"
                                npQty = adR.kbysR.KiYs(145)
                            Case 7
                                Su = "ZZZ99146"
                                npQty = adR.kbysR.KiYs(146)
                            Case 8
                                Su = "ZZZ99147"
                                npQty = adR.kbysR.KiYs(147)
                            Case 9
                                Su = "ZZZ99148"
                                npQty = adR.kbysR.KiYs(148)
                            Case 10
                                Su = "ZZZ99149"
                                npQty = adR.kbysR.KiYs(149)
                            Case 11
                                Su = "ZZZ99150"
                                npQty = adR.kbysR.KiYs(150)
                            Case 12
                                Su = "ZZZ99151"
                                npQty = adR.kbysR.KiYs(151)
                            Case 13
                                Su = "ZZZ99152"
                                npQty = adR.kbysR.KiYs(152)

                            Case 14
                                Su = "ZZZ99049"
                                npQty = adR.kbysR.KiYs(49)
                            Case 15
                                Su = "ZZZ99050"
                                npQty = adR.kbysR.KiYs(50)

                            Case 16 To 30
                                Su = "ZZZ99179"
                                npQty = adR.kbysR.KiYs(179)
                            Case Is >= 31
                                Su = "ZZZ99180"
                                npQty = adR.kbysR.KiYs(180)
                        End Select
                    End If
                End If
            End If
            ' appJob mirrors npTewonYak and is passed as ysAdd's seventeenth argument.
            appJob = False
            If npTewonYak = True Then
                appJob = True
            End If
            ' This is the only ysAdd call in the file that passes True as the fourth argument
            ' together with a quantity taken from KiYs; the other calls pass False and 0 there.
            If ysAdd(Su, adR.jrR, jyAppend, True, npQty, npYcode, 0, 0, "", "", False, "0", "", "", False, 0, appJob, True, adR.kbysR, 0, False, "", "", "", "", "", "", "") Then
                With adR
                    ' Grows jyR by one and writes the new record into the last slot. UBound throws
                    ' if jyR is Nothing, so the array must already exist; an empty array has upper
                    ' bound -1 and works.
                    ReDim Preserve .jyR(UBound(.jyR) + 1)
                    .jyR(UBound(.jyR)) = jyAppend
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds automatic charge lines for one date record. checkTrue is only forwarded to drugFeeAdd
    ''' and autoJojeAdd. Only the latest band calls helper methods; the older bands call ysAdd
    ''' directly with fixed codes, each followed by the same append to adR.jyR.
    ''' </summary>
    Public Sub npActionSugaAdd(ByRef adR As ixdeRelStructure.clsCalculateStructure.calculateDateRecord, ByRef wjR As ixdeRelStructure.clsCalculateStructure.wjtRecord, ByRef itR As ixdeRelStructure.clsCalculateStructure.ittRecord, Optional ByVal checkTrue As Boolean = False)

        '자동처방
        Dim Su As String = ""

        ' iA holds the new upper bound, so the resize and the write use the same index.
        Dim iA As Integer

        Dim jyAppend As ixdeRelStructure.clsCalculateStructure.jyRecord
        jyAppend = New ixdeRelStructure.clsCalculateStructure.jyRecord

        ' Latest band: only Weibgu "1" is handled, and a record with any other Weibgu gets nothing
        ' from this method.
        If Trim(adR.jrR.Ymd) >= "20170313" Then
            If Trim(adR.jrR.Weibgu) = "1" Then
                ' When itR marks this date with Gubun "2", all three helpers may run. On any other
                ' date only drugFeeAdd may run, and only from a later cutoff than in this branch.
                If Trim(itR.Gubun) = "2" And Trim(itR.Teymd) = Trim(adR.jrR.Ymd) Then
                    ' Within this branch, drugFeeAdd is called only from the second cutoff on, and
                    ' always before the other two helpers.
                    If Trim(adR.jrR.Ymd) >= "20190101" Then
                        drugFeeAdd(adR, True, checkTrue)
                    End If

                    ' Both helpers receive the same day count, adR.chkR.teMedDay. Passing True to
                    ' autoTewonMediKeepAdd sets its appJob flag, and that method still applies its
                    ' own positive-count and date tests.
                    Call autoJojeAdd(adR, itR.Jaboyn, adR.chkR.teMedDay, True, checkTrue)
                    autoTewonMediKeepAdd(adR, itR, adR.chkR.teMedDay, True)

                Else
                    If Trim(adR.jrR.Ymd) >= "20190601" Then
                        drugFeeAdd(adR, True, checkTrue)
                    End If
                End If
            End If
        Else
            ' Middle band: Weibgu "2" can add up to two AR lines and Weibgu "1" at most one, each
            ' sent to ysAdd with quantity 0 and item code "000".
            If Trim(adR.jrR.Ymd) >= "20081001" Then
                If Trim(adR.jrR.Weibgu) = "2" Then
                    Su = ""
                    ' The first line is skipped entirely when swR.Noonyn is "Y".
                    If UCase(Trim(adR.swR.Noonyn)) <> "Y" Then
                        ' Chojae "A" is tested apart from the range below because, in ordinal
                        ' comparison, "A" sorts after "7" and would fail the "1" to "6" test.
                        If UCase(adR.jrR.Chojae) = "A" Then
                            Su = "AR101"
                        ElseIf (Trim(adR.jrR.Chojae) >= "1" And Trim(adR.jrR.Chojae) < "7") Or Trim(adR.jrR.Chojae) = "D" Then
                            Su = "AR100"
                        End If

                        If ysAdd(Su, adR.jrR, jyAppend, False, 0, "000", 0, 0, "", "", False, "0", "", "", False, 0, False, True, adR.kbysR, 0, False, "", "", "", "", "", "", "") Then
                            With adR
                                iA = UBound(.jyR) + 1
                                ReDim Preserve .jyR(iA)
                                .jyR(iA) = jyAppend
                            End With
                        End If
                    End If

                    ' The second line is decided independently of the first, so Weibgu "2" can
                    ' yield zero, one or two lines.
                    Su = ""
                    ' This line depends only on weImMedDay being positive: "A" chooses AR501 and
                    ' any other Chojae chooses AR500.
                    If adR.chkR.weImMedDay > 0 Then
                        If UCase(adR.jrR.Chojae) = "A" Then
                            Su = "AR501"
                        Else
                            Su = "AR500"
                        End If

                        If ysAdd(Su, adR.jrR, jyAppend, False, 0, "000", 0, 0, "", "", False, "0", "", "", False, 0, False, True, adR.kbysR, 0, False, "", "", "", "", "", "", "") Then
                            With adR
                                iA = UBound(.jyR) + 1
                                ReDim Preserve .jyR(iA)
                                .jyR(iA) = jyAppend
                            End With
                        End If
                    End If
                ElseIf Trim(adR.jrR.Weibgu) = "1" Then
                    Su = ""
                    ' For Weibgu "1", the count tested is teMedDay rather than weImMedDay, and the
                    ' code is always AR500.
                    If adR.chkR.teMedDay > 0 Then
                        Su = "AR500"

                        If ysAdd(Su, adR.jrR, jyAppend, False, 0, "000", 0, 0, "", "", False, "0", "", "", False, 0, False, True, adR.kbysR, 0, False, "", "", "", "", "", "", "") Then
                            With adR
                                iA = UBound(.jyR) + 1
                                ReDim Preserve .jyR(iA)
                                .jyR(iA) = jyAppend
                            End With
                        End If
                    End If
                End If
            Else
                ' Earliest band: only codes ZZZ99118 and ZZZ99119 are used. For ZZZ99119 the day
                ' count goes in ysAdd's eighth argument, which the ZZZ99118 calls leave at 0.
                If Trim(adR.jrR.Weibgu) = "2" Then
                    Dim npCheck As Integer = 0

                    ' npCheck becomes 1 only when there are no weImMedDay days and Noonyn is not
                    ' "Y". It is used only before the sub-cutoff below.
                    If adR.chkR.weImMedDay = 0 And UCase(Trim(adR.swR.Noonyn)) <> "Y" Then
                        npCheck = 1
                    End If
                    ' The two Cases split at a sub-cutoff. For eight-digit dates, being greater
                    ' than the day before the cutoff is the same as being on or after it, so
                    ' together they cover every date.
                    Select Case Trim(adR.jrR.Ymd)
                        Case Is < "20000701"
                            ' "A" is handled as in the middle band, since it sorts after "7".
                            ' Here, though, any Chojae below "7" qualifies, including "0".
                            If Trim(adR.jrR.Chojae) < "7" Or UCase(adR.jrR.Chojae) = "A" Then
                                If ysAdd("ZZZ99118", adR.jrR, jyAppend, False, 0, "000", 0, 0, "", "", False, "0", "", "", False, 0, False, True, adR.kbysR, 0, False, "", "", "", "", "", "", "") Then
                                    With adR
                                        iA = UBound(.jyR) + 1
                                        ReDim Preserve .jyR(iA)
                                        .jyR(iA) = jyAppend
                                    End With
                                End If
                            End If
                            ' Before the sub-cutoff, ZZZ99119 is added with count 1 only in the
                            ' npCheck case, that is, when there are no weImMedDay days.
                            If npCheck > 0 Then
                                If ysAdd("ZZZ99119", adR.jrR, jyAppend, False, 0, "000", 0, npCheck, "", "", False, "0", "", "", False, 0, False, True, adR.kbysR, 0, False, "", "", "", "", "", "", "") Then
                                    With adR
                                        iA = UBound(.jyR) + 1
                                        ReDim Preserve .jyR(iA)
                                        .jyR(iA) = jyAppend
                                    End With
                                End If
                            End If
                        Case Is > "20000630"
                            ' From the sub-cutoff on, ZZZ99118 is also gated on Noonyn not being
                            ' "Y".
                            If UCase(Trim(adR.swR.Noonyn)) <> "Y" Then
                                If Trim(adR.jrR.Chojae) < "7" Or UCase(adR.jrR.Chojae) = "A" Then
                                    If ysAdd("ZZZ99118", adR.jrR, jyAppend, False, 0, "000", 0, 0, "", "", False, "0", "", "", False, 0, False, True, adR.kbysR, 0, False, "", "", "", "", "", "", "") Then
                                        With adR
                                            iA = UBound(.jyR) + 1
                                            ReDim Preserve .jyR(iA)
                                            .jyR(iA) = jyAppend
                                        End With
                                    End If
                                End If
                            End If

                            ' Whatever swR.Cherbang holds, ZZZ99119 is added with the weImMedDay
                            ' count only when that count is positive.
                            If UCase(Trim(adR.swR.Cherbang)) = "Y" Then
                                If adR.chkR.weImMedDay > 0 Then
                                    If ysAdd("ZZZ99119", adR.jrR, jyAppend, False, 0, "000", 0, adR.chkR.weImMedDay, "", "", False, "0", "", "", False, 0, False, True, adR.kbysR, 0, False, "", "", "", "", "", "", "") Then
                                        With adR
                                            iA = UBound(.jyR) + 1
                                            ReDim Preserve .jyR(iA)
                                            .jyR(iA) = jyAppend
                                        End With
                                    End If

                                End If
                            Else

                                If adR.chkR.weImMedDay > 0 Then
                                    If ysAdd("ZZZ99119", adR.jrR, jyAppend, False, 0, "000", 0, adR.chkR.weImMedDay, "", "", False, "0", "", "", False, 0, False, True, adR.kbysR, 0, False, "", "", "", "", "", "", "") Then
                                        With adR
                                            iA = UBound(.jyR) + 1
                                            ReDim Preserve .jyR(iA)
                                            .jyR(iA) = jyAppend
                                        End With
                                    End If

                                End If
                            End If
                    End Select
                Else
                    ' For any Weibgu other than "2" in this band, at most one ZZZ99119 line is
                    ' added, carrying teMedDay when it is positive.
                    If adR.chkR.teMedDay > 0 Then

                        If ysAdd("ZZZ99119", adR.jrR, jyAppend, False, 0, "000", 0, adR.chkR.teMedDay, "", "", False, "0", "", "", False, 0, False, True, adR.kbysR, 0, False, "", "", "", "", "", "", "") Then
                            With adR
                                iA = UBound(.jyR) + 1
                                ReDim Preserve .jyR(iA)
                                .jyR(iA) = jyAppend
                            End With
                        End If
                    End If
                End If
            End If
        End If

    End Sub

End Class
