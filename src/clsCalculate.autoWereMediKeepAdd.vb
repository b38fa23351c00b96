' Two date-driven routines pick reason codes of the form ZZZ99nnn from day counts in adR.chkR and
' pair each code with the amount adR.kbysR.KiYs(nnn); in every branch the index equals the code's
' last three digits. Each chosen code goes to ysAdd with adR.jrR and adR.kbysR, and only when
' ysAdd returns True is jyR appended to the adR.jyR array, which grows by one slot per append.
' autoOutJojeAdd can append up to three records in one call, while autoWereMediKeepAdd runs one
' ElseIf chain of date ranges and appends at most one. Both compare trimmed adR.jrR.Ymd against
' eight-digit yyyymmdd literals, so the ordering holds only while Ymd keeps that zero-padded form.
' Both can overwrite day counts in adR.chkR before reading them, and the caller sees those
' changes.
Option Strict Off
Option Explicit On
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexVarSetup.clsVarSetup
Imports pelnodexModCommon.modCommon
Imports pelnodexModels.Models

Partial Public Class clsCalculate

    ''' <summary>
    ''' Runs three independent date-window checks in a fixed order, each of which may append one
    ''' record; the first block can change outImMedDay, which the second and third blocks then test.
    ''' </summary>
    Public Sub autoOutJojeAdd(ByRef adR As calculateDateRecord)

        '出張
        Dim jA As String = "" '事由コード算出
        Dim itt As String = "" '事由コード会員表記
        ' Stays 0 whenever no Select Case branch below matches, and is passed to ysAdd as it
        ' stands.
        Dim mm As Double = 0

        ' One jyR instance serves all three ysAdd calls in this method.
        Dim jyR As New jyRecord '使用する事由情報

        ' Only for Ymd before 20010701, compared as text, so "20010630" qualifies and "20010701"
        ' does not; outImMedDay must be positive on entry.
        If adR.chkR.outImMedDay > 0 And Trim(adR.jrR.Ymd) < "20010701" Then 'H13.7.1まで

            jA = ""
            itt = "000"
            ' When Weibgu is 1 the count is replaced by teOutMedDay, and this replaced value is
            ' what the blocks below test; a zero or negative replacement matches no case, so jA
            ' and mm keep their initial values.
            If adR.jrR.Weibgu = 1 Then
                adR.chkR.outImMedDay = adR.chkR.teOutMedDay '提出した区分用に提出した日数セットする
            End If

            ' Counts 1 to 15 each get their own code (1 gives ZZZ99091 and KiYs(91), 15 gives
            ' ZZZ99105 and KiYs(105)); larger counts fall into bands.
            Select Case adR.chkR.outImMedDay
                Case 1
                    jA = "ZZZ99091"
                    mm = adR.kbysR.KiYs(91)
                Case 2
                    jA = "ZZZ99092"
                    mm = adR.kbysR.KiYs(92)
                Case 3
                    jA = "ZZZ99093"
                    mm = adR.kbysR.KiYs(93)
                Case 4
                    jA = "ZZZ99094"
                    mm = adR.kbysR.KiYs(94)
                Case 5
                    jA = "ZZZ99095"
                    mm = adR.kbysR.KiYs(95)
                Case 6
                    jA = "ZZZ99096"
                    mm = adR.kbysR.KiYs(96)
                Case 7
                    jA = "ZZZ99097"
                    mm = adR.kbysR.KiYs(97)
                Case 8
                    jA = "ZZZ99098"
                    mm = adR.kbysR.KiYs(98)
                Case 9
                    jA = "ZZZ99099"
                    mm = adR.kbysR.KiYs(99)
                Case 10
                    jA = "ZZZ99100"
                    mm = adR.kbysR.KiYs(100)
                Case 11
                    jA = "ZZZ99101"
                    mm = adR.kbysR.KiYs(101)
                Case 12
                    jA = "ZZZ99102"
                    mm = adR.kbysR.KiYs(102)
                Case 13
                    jA = "ZZZ99103"
                    mm = adR.kbysR.KiYs(103)
                Case 14
                    jA = "ZZZ99104"
                    mm = adR.kbysR.KiYs(104)
                Case 15
                    jA = "ZZZ99105"
                    mm = adR.kbysR.KiYs(105)
                ' Banded counts: 45 days falls in 31 To 60 and gives ZZZ99107 with KiYs(107), and
                ' 61 or more gives ZZZ99108.
                Case 16 To 30
                    jA = "ZZZ99106"
                    mm = adR.kbysR.KiYs(106)
                Case 31 To 60
                    jA = "ZZZ99107"
                    mm = adR.kbysR.KiYs(107)
                Case Is > 60
                    jA = "ZZZ99108"
                    mm = adR.kbysR.KiYs(108)
            End Select

            ' Across this file only the first, fifth and eighth arguments vary between ysAdd
            ' calls; all other arguments are fixed.
            If ysAdd(jA, adR.jrR, jyR, True, mm, itt, 0, 0, "", "", False, "0", "", "", False, 0, False, True, adR.kbysR, 0, False, "", "", "", "", "", "", "") Then
                ' UBound plus one is the next free index; an empty array has UBound -1, so the
                ' first record lands at index 0, and ReDim Preserve keeps the records already
                ' there.
                Dim mx As Integer = UBound(adR.jyR) + 1
                ReDim Preserve adR.jyR(mx)
                adR.jyR(mx) = jyR
            End If '事由データ制作 

        End If

        '出張 H13.9.1以降一般会員の場合、医科出張あり かつテーブルに医科出張あり
        '出張 H13.9.1以降一般会員の場合、医科出張はないが、事業区分に医科出張あり(H13.9提出)
        If (adR.chkR.outEmMedDay > 0 And Trim(adR.jrR.Ymd) < "20000901") Or
           (adR.chkR.outEmMedDay > 0 And adR.chkR.outImMedDay = 0 And Trim(adR.jrR.Ymd) > "20000831" And Trim(adR.jrR.Ymd) < "20010701") Then 'H12.9.1から

            ' Reached when outEmMedDay is positive and either Ymd is before 20000901, or Ymd is
            ' 20000901 to 20010630 with outImMedDay at 0; with no day table, the code is fixed.
            jA = ""
            itt = "000"
            jA = "ZZZ99109"
            mm = adR.kbysR.KiYs(109)

            ' With Ymd before 20000901 and outImMedDay positive, this append follows the one from
            ' the first block, giving two records.
            If ysAdd(jA, adR.jrR, jyR, True, mm, itt, 0, 0, "", "", False, "0", "", "", False, 0, False, True, adR.kbysR, 0, False, "", "", "", "", "", "", "") Then
                Dim mx As Integer = UBound(adR.jyR) + 1
                ReDim Preserve adR.jyR(mx)
                adR.jyR(mx) = jyR
            End If '事由データ制作 

        End If

        '出張 H12.9.1から事業区分で医科出張あり及び医科出張あり H13.6提出分まで
        If Trim(adR.jrR.Ymd) > "20000831" And adR.chkR.outEmMedDay > 0 And
            adR.chkR.outImMedDay > 0 And Trim(adR.jrR.Ymd) < "20010701" Then

            ' Reached for Ymd 20000901 to 20010630 when both outEmMedDay and outImMedDay are
            ' positive, which excludes the previous block's second case, and adds the combined
            ' code ZZZ99113.
            jA = ""
            itt = "000"
            jA = "ZZZ99113"
            mm = adR.kbysR.KiYs(113)

            If ysAdd(jA, adR.jrR, jyR, True, mm, itt, 0, 0, "", "", False, "0", "", "", False, 0, False, True, adR.kbysR, 0, False, "", "", "", "", "", "", "") Then
                Dim mx As Integer = UBound(adR.jyR) + 1
                ReDim Preserve adR.jyR(mx)
                adR.jyR(mx) = jyR
            End If '事由データ制作 

        End If

    End Sub

    ''' <summary>
    ''' Picks one keeping-period code from the first matching Ymd window; a Ymd before 19991115
    ''' matches no window and appends nothing.
    ''' </summary>
    Private Sub autoWereMediKeepAdd(ByRef adR As calculateDateRecord)
        Dim jA As String = "" '事由コード算出
        Dim itt As String = "" '事由コード会員表記
        Dim mm As Double = 0

        Dim jyR As New jyRecord '使用する事由情報

        ' itt is set once here and shared by every branch below.
        itt = "000"
        jA = "" '事由コード算出

        If (Trim(adR.jrR.Ymd) >= "19991115" And
                Trim(adR.jrR.Ymd) < "20000401") Then '在宅

            ' For Ymd 19991115 to 20000331 the choice depends only on the inMedExist flag, not on
            ' any day count.
            If adR.chkR.inMedExist = True Then

                jA = "ZZZ99085"
                mm = adR.kbysR.KiYs(85)
                If ysAdd(jA, adR.jrR, jyR, True, mm, itt, 0, 0, "", "", False, "0", "", "", False, 0, False, True, adR.kbysR, 0, False, "", "", "", "", "", "", "") Then
                    Dim mx As Integer = UBound(adR.jyR) + 1
                    ReDim Preserve adR.jyR(mx)
                    adR.jyR(mx) = jyR
                    ' Since the branches form one ElseIf chain, Exit Sub only skips straight to
                    ' the end; at most one record is appended either way.
                    Exit Sub '在宅はここで終了
                End If '事由データ制作
            End If

        ElseIf (Trim(adR.jrR.Ymd) >= "20000401" And
            Trim(adR.jrR.Ymd) < "20020101") Then 'H12.4.13までチェックH14.1.2一般は廃止

            ' For Ymd 20000401 to 20011231 a positive medKeepDay wins over injKeepDay; both cases
            ' use ZZZ99085.
            If adR.chkR.medKeepDay > 0 Then

                jA = "ZZZ99085"
                mm = adR.kbysR.KiYs(85)

                ' In this branch only, injKeepDay is passed as the eighth argument instead of 0.
                If ysAdd(jA, adR.jrR, jyR, True, mm, itt, 0, adR.chkR.injKeepDay, "", "", False, "0", "", "", False, 0, False, True, adR.kbysR, 0, False, "", "", "", "", "", "", "") Then
                    Dim mx As Integer = UBound(adR.jyR) + 1
                    ReDim Preserve adR.jyR(mx)
                    adR.jyR(mx) = jyR
                    Exit Sub
                End If '事由データ制作

            ElseIf adR.chkR.injKeepDay > 0 Then

                ' Reached only when medKeepDay is 0 or less and injKeepDay is positive, and passes
                ' 0 as the eighth argument.
                jA = "ZZZ99085"
                mm = adR.kbysR.KiYs(85)

                If ysAdd(jA, adR.jrR, jyR, True, mm, itt, 0, 0, "", "", False, "0", "", "", False, 0, False, True, adR.kbysR, 0, False, "", "", "", "", "", "", "") Then
                    Dim mx As Integer = UBound(adR.jyR) + 1
                    ReDim Preserve adR.jyR(mx)
                    adR.jyR(mx) = jyR
                    Exit Sub
                End If '事由データ制作

            End If

        ElseIf (Trim(adR.jrR.Ymd) >= "20020101" And Trim(adR.jrR.Ymd) < "20080101") Then 'H20まで

            ' For Ymd 20020101 to 20071231, medKeepDay 1 to 13 maps one to one onto ZZZ99140 to
            ' ZZZ99152; zero or negative matches nothing, and ysAdd is still called.
            Select Case adR.chkR.medKeepDay
                Case 1
                    jA = "ZZZ99140"
                    mm = adR.kbysR.KiYs(140)
                Case 2
                    jA = "ZZZ99141"
                    mm = adR.kbysR.KiYs(141)
                Case 3
                    jA = "ZZZ99142"
                    mm = adR.kbysR.KiYs(142)
                Case 4
                    jA = "ZZZ99143"
                    mm = adR.kbysR.KiYs(143)
                Case 5
                    jA = "ZZZ99144"
                    mm = adR.kbysR.KiYs(144)
                Case 6
                    jA = "ZZZ99145"
                    mm = adR.kbysR.KiYs(145)
                Case 7
                    jA = "ZZZ99146"
                    mm = adR.kbysR.KiYs(146)
                Case 8
                    jA = "ZZZ99147"
                    mm = adR.kbysR.KiYs(147)
                Case 9
                    jA = "ZZZ99148"
                    mm = adR.kbysR.KiYs(148)
                Case 10
                    jA = "ZZZ99149"
                    mm = adR.kbysR.KiYs(149)
                Case 11
                    jA = "ZZZ99150"
                    mm = adR.kbysR.KiYs(150)
                Case 12
                    jA = "ZZZ99151"
                    mm = adR.kbysR.KiYs(151)
                Case 13
                    jA = "ZZZ99152"
                    mm = adR.kbysR.KiYs(152)
                ' Bands widen from here: 25 days falls in 20 To 27 and gives ZZZ99154 with
                ' KiYs(154), and 90 or more gives ZZZ99158.
                Case 14 To 19
                    jA = "ZZZ99153"
                    mm = adR.kbysR.KiYs(153)
                Case 20 To 27
                    jA = "ZZZ99154"
                    mm = adR.kbysR.KiYs(154)
                Case 28 To 39
                    jA = "ZZZ99155"
                    mm = adR.kbysR.KiYs(155)
                Case 40 To 59
                    jA = "ZZZ99156"
                    mm = adR.kbysR.KiYs(156)
                Case 60 To 89
                    jA = "ZZZ99157"
                    mm = adR.kbysR.KiYs(157)
                Case Is >= 90
                    jA = "ZZZ99158"
                    mm = adR.kbysR.KiYs(158)
            End Select

            If ysAdd(jA, adR.jrR, jyR, True, mm, itt, 0, 0, "", "", False, "0", "", "", False, 0, False, True, adR.kbysR, 0, False, "", "", "", "", "", "", "") Then
                Dim mx As Integer = UBound(adR.jyR) + 1
                ReDim Preserve adR.jyR(mx)
                adR.jyR(mx) = jyR
                Exit Sub
            End If '事由データ制作

        ElseIf (Trim(adR.jrR.Ymd) >= "20080101" And
                Trim(adR.jrR.Ymd) < "20110701") Then 'H 20.1～H23.6まで H22より5年となる pary(7065)

            ' For Ymd 20080101 to 20110630 days 1 to 13 keep the previous table, but longer
            ' periods use other codes.
            Select Case adR.chkR.medKeepDay
                Case 1
                    jA = "ZZZ99140"
                    mm = adR.kbysR.KiYs(140)
                Case 2
                    jA = "ZZZ99141"
                    mm = adR.kbysR.KiYs(141)
                Case 3
                    jA = "ZZZ99142"
                    mm = adR.kbysR.KiYs(142)
                Case 4
                    jA = "ZZZ99143"
                    mm = adR.kbysR.KiYs(143)
                Case 5
                    jA = "ZZZ99144"
                    mm = adR.kbysR.KiYs(144)
                Case 6
                    jA = "ZZZ99145"
                    mm = adR.kbysR.KiYs(145)
                Case 7
                    jA = "ZZZ99146"
                    mm = adR.kbysR.KiYs(146)
                Case 8
                    jA = "ZZZ99147"
                    mm = adR.kbysR.KiYs(147)
                Case 9
                    jA = "ZZZ99148"
                    mm = adR.kbysR.KiYs(148)
                Case 10
                    jA = "ZZZ99149"
                    mm = adR.kbysR.KiYs(149)
                Case 11
                    jA = "ZZZ99150"
                    mm = adR.kbysR.KiYs(150)
                Case 12
                    jA = "ZZZ99151"
                    mm = adR.kbysR.KiYs(151)
                Case 13
                    jA = "ZZZ99152"
                    mm = adR.kbysR.KiYs(152)
                ' Days 14 and 15 switch to ZZZ99049 and ZZZ99050, the same code strings that no
                ' other table in this file uses.
                Case 14
                    jA = "ZZZ99049"
                    mm = adR.kbysR.KiYs(49)
                Case 15
                    jA = "ZZZ99050"
                    mm = adR.kbysR.KiYs(50)
                ' Ten-day bands reuse ZZZ99090 to ZZZ99097, codes that autoOutJojeAdd also emits;
                ' for example 35 days gives ZZZ99091 with KiYs(91).
                Case 16 To 20
                    jA = "ZZZ99051"
                    mm = adR.kbysR.KiYs(51)
                Case 21 To 25
                    jA = "ZZZ99052"
                    mm = adR.kbysR.KiYs(52)
                Case 26 To 30
                    jA = "ZZZ99090"
                    mm = adR.kbysR.KiYs(90)
                Case 31 To 40
                    jA = "ZZZ99091"
                    mm = adR.kbysR.KiYs(91)
                Case 41 To 50
                    jA = "ZZZ99092"
                    mm = adR.kbysR.KiYs(92)
                Case 51 To 60
                    jA = "ZZZ99093"
                    mm = adR.kbysR.KiYs(93)
                Case 61 To 70
                    jA = "ZZZ99094"
                    mm = adR.kbysR.KiYs(94)
                Case 71 To 80
                    jA = "ZZZ99095"
                    mm = adR.kbysR.KiYs(95)
                Case 81 To 90
                    jA = "ZZZ99096"
                    mm = adR.kbysR.KiYs(96)
                Case Is >= 91
                    jA = "ZZZ99097"
                    mm = adR.kbysR.KiYs(97)
            End Select

            If ysAdd(jA, adR.jrR, jyR, True, mm, itt, 0, 0, "", "", False, "0", "", "", False, 0, False, True, adR.kbysR, 0, False, "", "", "", "", "", "", "") Then
                Dim mx As Integer = UBound(adR.jyR) + 1
                ReDim Preserve adR.jyR(mx)
                adR.jyR(mx) = jyR
                Exit Sub
            End If '事由データ制作

        ElseIf (Trim(adR.jrR.Ymd) >= "20110701" And
                Trim(adR.jrR.Ymd) < "20120401") Then 'H24提出の分は５年とする pary(6056)上と同じで元のヘッダーが推介に戻る pary(7065 7029)

            ' For Ymd 20110701 to 20120331 any positive medKeepDay gives ZZZ99085; otherwise jA
            ' and mm keep their initial values, yet ysAdd below is still called.
            If adR.chkR.medKeepDay > 0 Then

                jA = "ZZZ99085"
                mm = adR.kbysR.KiYs(85)

            End If

            If ysAdd(jA, adR.jrR, jyR, True, mm, itt, 0, 0, "", "", False, "0", "", "", False, 0, False, True, adR.kbysR, 0, False, "", "", "", "", "", "", "") Then
                Dim mx As Integer = UBound(adR.jyR) + 1
                ReDim Preserve adR.jyR(mx)
                adR.jyR(mx) = jyR
                Exit Sub
            End If '事由データ制作

        ElseIf Trim(adR.jrR.Ymd) >= "20120401" Then '##240401＝提出分は３年とする 確認：７年提出は３年保管となっているpary(7025)

            ' UCase makes the test accept both "m" and "M"; anything else takes the second path.
            If UCase(WSREC.Local) = "M" Then

                '会員の定めはどちらか多い方を採用ではない
                '４月以降でも医科は１年保存だが、１年以上前に作成したものは３年扱いに pary(7067 7068)
                '今後、歯科はさらに規定が変わる可能性があるため医科作成以降すべて３年としておく

                If adR.chkR.medKeepDay < adR.chkR.injKeepDay Then
                    ' The clamp writes into adR.chkR, so the caller sees it: medKeepDay 0 with
                    ' injKeepDay 3 becomes 1 and then yields ZZZ99085, while 5 against 3 is left
                    ' unchanged.
                    adR.chkR.medKeepDay = 1 'injKeepDay は全ての要因で３年だけど、医科単独のときの分で少ない時は１年　
                End If

                ' On this path every positive count gives the single code ZZZ99085, regardless of
                ' its size.
                If adR.chkR.medKeepDay > 0 Then
                    jA = "ZZZ99085"
                    mm = adR.kbysR.KiYs(85)
                End If

            Else
                'H24以降歯科
                If adR.chkR.weImMedDay = 0 And adR.chkR.wePackMedDay > 0 Then
                    '在宅７年 HP 中病院ありしあわせ３年

                    jA = "ZZZ99085"
                    ' Taken when weImMedDay is 0 and wePackMedDay is positive; medKeepDay is
                    ' neither read nor clamped here.
                    mm = adR.kbysR.KiYs(85)

                Else

                    ' Same clamp as the first path: any medKeepDay below injKeepDay is forced to
                    ' 1, however far below it was.
                    If adR.chkR.medKeepDay < adR.chkR.injKeepDay Then
                        adR.chkR.medKeepDay = 1
                    End If

                    ' medKeepDay 2 with injKeepDay 10 is clamped to 1 and gives ZZZ99140 with
                    ' KiYs(140); 1 to 15 map individually, as in the 2008 table for 1 to 15.
                    Select Case adR.chkR.medKeepDay
                        Case 1
                            jA = "ZZZ99140"
                            mm = adR.kbysR.KiYs(140)
                        Case 2
                            jA = "ZZZ99141"
                            mm = adR.kbysR.KiYs(141)
                        Case 3
                            jA = "ZZZ99142"
                            mm = adR.kbysR.KiYs(142)
                        Case 4
                            jA = "ZZZ99143"
                            mm = adR.kbysR.KiYs(143)
                        Case 5
                            jA = "ZZZ99144"
                            mm = adR.kbysR.KiYs(144)
                        Case 6
                            jA = "ZZZ99145"
                            mm = adR.kbysR.KiYs(145)
                        Case 7
                            jA = "ZZZ99146"
                            mm = adR.kbysR.KiYs(146)
                        Case 8
                            jA = "ZZZ99147"
                            mm = adR.kbysR.KiYs(147)
                        Case 9
                            jA = "ZZZ99148"
                            mm = adR.kbysR.KiYs(148)
                        Case 10
                            jA = "ZZZ99149"
                            mm = adR.kbysR.KiYs(149)
                        Case 11
                            jA = "ZZZ99150"
                            mm = adR.kbysR.KiYs(150)
                        Case 12
                            jA = "ZZZ99151"
                            mm = adR.kbysR.KiYs(151)
                        Case 13
                            jA = "ZZZ99152"
                            mm = adR.kbysR.KiYs(152)
                        Case 14
                            jA = "ZZZ99049"
                            mm = adR.kbysR.KiYs(49)
                        Case 15
                            jA = "ZZZ99050"
                            mm = adR.kbysR.KiYs(50)
                        ' Two wide bands follow: 16 To 30 gives ZZZ99179, and 31 or more gives
                        ' ZZZ99180 with KiYs(180).
                        Case 16 To 30
                            jA = "ZZZ99179"
                            mm = adR.kbysR.KiYs(179)
                        Case Is >= 31
                            jA = "ZZZ99180"
                            mm = adR.kbysR.KiYs(180)
                    End Select

                End If

            End If

            ' A single ysAdd call serves every path of the 20120401 window, so a zero or negative
            ' count that set no code still reaches it with jA and mm at their initial values.
            If ysAdd(jA, adR.jrR, jyR, True, mm, itt, 0, 0, "", "", False, "0", "", "", False, 0, False, True, adR.kbysR, 0, False, "", "", "", "", "", "", "") Then
                Dim mx As Integer = UBound(adR.jyR) + 1
                ReDim Preserve adR.jyR(mx)
                adR.jyR(mx) = jyR
                Exit Sub
            End If '事由データ制作

        End If

    End Sub
End Class
