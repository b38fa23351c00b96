' Works out one share amount for a single charge line and returns it as a Double. The function
' picks a group from hCode, narrows it with sub-codes such as omCode, bedIndex, bedGubun, ibIndex,
' Yuhyung and mCode, and with flags, then picks a rate. That rate is either handed to
' kumakBonCalculate with Kumak and Gu, or multiplied into Kumak and rounded here with
' modCommon.RoundD. Rates come from the caller as fractions (bonPercent, ctPercent, dietPercent,
' dietGPercent, psyPercent) or from kbysR.KiYs entries, which are divided by 100 or scaled by
' KiYs(217). Groups 03, 04, 08, 09, 11/12 and Case Else share one split-claim rule when
' tejangExist is set, charging all of Kumak or nothing. Any path that assigns nothing returns 0.
Imports pelnodexModCommon

Partial Public Class clsCalculate
    ''' <summary>
    ''' Every branch only writes the local ibwonKumak, which is copied to the result at the end, so
    ''' the function touches no fields. Optional text parameters default to "" or "0", and the text
    ''' tests below treat those defaults as non-matching values.
    ''' </summary>
    Private Function codeBonCalculateOne(ByVal kbysR As ixdeRelStructure.clsCalculateStructure.kibonRecord, ByVal Kumak As Double, ByVal Gu As String, ByVal Gasan As String,
                                         ByVal hCode As String, ByVal mCode As String, ByVal ohCode As String, ByVal omCode As String, ByVal Weibgu As String, ByVal Yuhyung As String,
                                         ByVal swNai As Integer, ByVal medGubun As String, ByVal ibIndex As String, ByVal Wecode As String,
                                         ByVal bonPercent As Double, ByVal ctPercent As Double,
                                         ByVal dietPercent As Double, ByVal dietGPercent As Double,
                                         ByVal jinBon As Double, ByVal ibBonKumak As Double, ByVal toyakBon As Double, ByVal npInjBon As Double, ByVal jaeryoBon As Double,
                                         Optional ByVal psyBonKumak As Double = 0, Optional ByVal psyPercent As Double = 0,
                                         Optional ByVal voucherTestWork As String = "", Optional ByVal yCode As String = "", Optional ByVal Gongsang As String = "", Optional ByVal exCheck As String = "0",
                                         Optional ByVal Jongbl As String = "", Optional ByVal bedGubun As String = "", Optional ByVal bedIndex As String = "",
                                         Optional ByVal bedResaon As String = "", Optional ByVal bedDay As String = "0", Optional ByVal Sw1 As String = "",
                                         Optional ByVal drgBaseIbwonKumak As Double = 0, Optional ByVal drgAddIbwonKumak As Double = 0,
                                         Optional ByVal tejangExist As Boolean = False, Optional ByVal roomException As Boolean = False, Optional ByVal saupKiho As String = "", Optional ByVal requestBonKumak As Double = 0,
                                         Optional ByVal Ymd As String = "", Optional ByVal resClinic As String = "0", Optional ByVal coronaTherapyCenter As String = "") As Double
        ' Starting at 0 means every empty Case arm, and every If without an Else, yields a zero
        ' share.
        Dim ibwonKumak As Double = 0

        ' hCode is trimmed, so " 01" and "01" pick the same group. Codes not listed fall to Case
        ' Else.
        Select Case Trim(hCode)
            Case "01"
                ' exCheck "1" leaves before any assignment, so the function returns the Double
                ' default of 0 for this group.
                If Trim(exCheck) = "1" Then Exit Function
                ' Val turns mCode "1", "01" or "2" into 1 or 2, so leading zeros don't matter
                ' here, unlike the trimmed text tests on mCode in groups 02, 03 and 16. Weibgu
                ' "2", a positive jinBon and that mCode must all hold for the KiYs(263) rate.
                If Trim(Weibgu) = "2" And jinBon > 0 And (Val(mCode) = 1 Or Val(mCode) = 2) Then
                    ' For swNai 1 to 3 the rate passed is KiYs(263) multiplied by KiYs(217)/100,
                    ' with no other division.
                    If swNai >= 1 And swNai <= 3 Then
                        '보철내원중
                        ibwonKumak = kumakBonCalculate(Kumak, Gu, kbysR.KiYs(263) * (kbysR.KiYs(217) / 100), False)
                    Else
                        ' Outside the swNai 1 to 3 band the table value is read as a percent, so
                        ' KiYs(263)=20 gives a rate of 0.2.
                        ibwonKumak = kumakBonCalculate(Kumak, Gu, kbysR.KiYs(263) / 100, False)
                    End If
                Else
                    ' VB Select Case does not fall through. The empty arms 61, 62, 63, 64, 66 and
                    ' 74 therefore leave the share at 0, and only "43" runs the requestBonKumak
                    ' test.
                    Select Case Trim(omCode)
                        Case "61"
                        Case "62"
                        Case "63"
                        Case "64"
                        Case "66"
                        Case "74"
                        Case "43"
                            If requestBonKumak > 0 Then
                                ' Any positive requestBonKumak switches omCode 43 to a fixed 0.3
                                ' rate. Zero or negative keeps bonPercent.
                                ibwonKumak = kumakBonCalculate(Kumak, Gu, 0.3, False)
                            Else
                                ibwonKumak = kumakBonCalculate(Kumak, Gu, bonPercent, False)
                            End If
                        Case "58"
                            ' resClinic defaults to "0", so callers that omit it get bonPercent.
                            If Trim(resClinic) = "1" Then
                                ibwonKumak = kumakBonCalculate(Kumak, Gu, 0.1, False)
                            Else
                                ibwonKumak = kumakBonCalculate(Kumak, Gu, bonPercent, False)
                            End If
                        Case "59"
                            ' The flag "Y" and Yuhyung "04" are both needed for the 0.1 rate.
                            ' Either one alone falls back to bonPercent.
                            If Trim(coronaTherapyCenter) = "Y" And Trim(Yuhyung) = "04" Then
                                ibwonKumak = kumakBonCalculate(Kumak, Gu, 0.1, False)
                            Else
                                ibwonKumak = kumakBonCalculate(Kumak, Gu, bonPercent, False)
                            End If
                        Case "65", "67"
                            ' Gongsang is compared as text, so both the default "" and "0" sort
                            ' below "1" and qualify. When the test fails there is no Else, and the
                            ' share stays 0.
                            If Trim(Yuhyung) = "04" And Trim(Gongsang) < "1" Then
                                ibwonKumak = kumakBonCalculate(Kumak, Gu, 0.1, False)
                            End If
                        Case "73"
                            ' omCode 73 uses 0.2 whatever bonPercent is.
                            ibwonKumak = kumakBonCalculate(Kumak, Gu, 0.2, False)
                        Case Else
                            ibwonKumak = kumakBonCalculate(Kumak, Gu, bonPercent, False)
                    End Select
                End If
            Case "02"
                ' bedIndex "1" and "2" apply bed rules keyed by bedGubun (and also by ibIndex for
                ' "2"). Any other bedIndex takes the rule under Case Else.
                Select Case Trim(bedIndex)
                    Case "1"
                        ' For Yuhyung "07", Kumak is multiplied by a fixed rate and rounded with
                        ' modCommon.RoundD instead of going through kumakBonCalculate. The
                        ' exception is saupKiho "88", which takes bonPercent.
                        If Trim(Yuhyung) = "07" Then
                            If Trim(saupKiho) = "88" Then
                                ibwonKumak = kumakBonCalculate(Kumak, Gu, bonPercent, False)
                            Else
                                Select Case Trim(bedGubun)
                                    Case "2" 'Drg
                                        ' bedResaon is upper-cased but not trimmed, so "m" matches
                                        ' M while " M" matches no arm and leaves 0. M gives 0, E
                                        ' charges only when Val(bedDay) is exactly 1, and W
                                        ' charges every time.
                                        Select Case UCase(bedResaon) '입원사유
                                            Case "M"
                                            Case "E"
                                                ' bedDay defaults to "0", so E with the default
                                                ' yields 0. Both "1" and "01" pass through Val.
                                                If Val(bedDay) = 1 Then
                                                    ' Example: Kumak 12345 gives 4938 before RoundD is
                                                    ' applied.
                                                    ibwonKumak = modCommon.RoundD(Kumak * 0.4, 0, True, "")
                                                End If
                                            Case "W"
                                                ibwonKumak = modCommon.RoundD(Kumak * 0.4, 0, True, "")
                                        End Select
                                    Case "3"
                                        Select Case UCase(bedResaon) '입원사유
                                            Case "M"
                                            Case "E"
                                                If Val(bedDay) = 1 Then
                                                    ibwonKumak = modCommon.RoundD(Kumak * 0.3, 0, True, "")
                                                End If
                                            Case "W"
                                                ibwonKumak = modCommon.RoundD(Kumak * 0.3, 0, True, "")
                                        End Select
                                    ' Any other bedGubun leaves the share at 0.
                                    Case Else
                                End Select
                            End If
                        Else
                            ' Outside Yuhyung 07 the bed rate goes through kumakBonCalculate. When
                            ' Sw1 is "Y" it is taken from the DRG amounts instead.
                            Select Case Trim(bedGubun)
                                Case "2" 'Drg
                                    If UCase(Sw1) = "Y" Then
                                        ' With Sw1 "Y" the share is the rounded 40% of
                                        ' drgAddIbwonKumak minus the rounded bonPercent share of
                                        ' drgBaseIbwonKumak. The second product passes through
                                        ' CSng first, so it is cut to Single precision. Example:
                                        ' 100000 and 80000 with bonPercent 0.2 give 40000 - 16000
                                        ' = 24000.
                                        ibwonKumak = modCommon.RoundD(drgAddIbwonKumak * 0.4, 0, True, "") - modCommon.Round(CSng((drgBaseIbwonKumak * bonPercent)), 0, True, "")
                                    Else
                                        ibwonKumak = kumakBonCalculate(Kumak, Gu, 0.4, False)
                                    End If
                                Case "3"
                                    If UCase(Sw1) = "Y" Then
                                        ibwonKumak = modCommon.RoundD(drgAddIbwonKumak * 0.3, 0, True, "") - modCommon.Round(CSng((drgBaseIbwonKumak * bonPercent)), 0, True, "")
                                    Else
                                        ibwonKumak = kumakBonCalculate(Kumak, Gu, 0.3, False)
                                    End If
                            End Select
                        End If
                    ' bedIndex "2" uses the same layout with rates picked by ibIndex. For bedGubun
                    ' 2, ibIndex 1 gives 45% and 2 gives 50%; for bedGubun 3 they give 35% and
                    ' 40%. An ibIndex other than "1" or "2" matches no arm and leaves 0.
                    Case "2"
                        If Trim(Yuhyung) = "07" Then
                            If Trim(saupKiho) = "88" Then
                                ibwonKumak = kumakBonCalculate(Kumak, Gu, bonPercent, False)
                            Else
                                Select Case Trim(bedGubun)
                                    Case "2" 'Drg
                                        Select Case Trim(ibIndex)
                                            Case "1"
                                                ' Same reason rules as under bedIndex 1: M gives 0,
                                                ' E needs Val(bedDay) = 1, and W charges every time.
                                                Select Case UCase(bedResaon) '입원사유
                                                    Case "M"
                                                    Case "E"
                                                        If Val(bedDay) = 1 Then
                                                            ibwonKumak = modCommon.RoundD(Kumak * 0.45, 0, True, "")
                                                        End If
                                                    Case "W"
                                                        ibwonKumak = modCommon.RoundD(Kumak * 0.45, 0, True, "")
                                                End Select
                                            Case "2"
                                                Select Case UCase(bedResaon) '입원사유
                                                    Case "M"
                                                    Case "E"
                                                        If Val(bedDay) = 1 Then
                                                            ibwonKumak = modCommon.RoundD(Kumak * 0.5, 0, True, "")
                                                        End If
                                                    Case "W"
                                                        ibwonKumak = modCommon.RoundD(Kumak * 0.5, 0, True, "")
                                                End Select
                                        End Select
                                    Case "3"
                                        Select Case Trim(ibIndex)
                                            Case "1"
                                                Select Case UCase(bedResaon) '입원사유
                                                    Case "M"
                                                    Case "E"
                                                        If Val(bedDay) = 1 Then
                                                            ibwonKumak = modCommon.RoundD(Kumak * 0.35, 0, True, "")
                                                        End If
                                                    Case "W"
                                                        ibwonKumak = modCommon.RoundD(Kumak * 0.35, 0, True, "")
                                                End Select
                                            Case "2"
                                                Select Case UCase(bedResaon) '입원사유
                                                    Case "M"
                                                    Case "E"
                                                        If Val(bedDay) = 1 Then
                                                            ibwonKumak = modCommon.RoundD(Kumak * 0.4, 0, True, "")
                                                        End If
                                                    Case "W"
                                                        ibwonKumak = modCommon.RoundD(Kumak * 0.4, 0, True, "")
                                                End Select
                                        End Select
                                    Case Else
                                End Select
                            End If
                        Else
                            Select Case Trim(bedGubun)
                                Case "2" 'Drg
                                    Select Case Trim(ibIndex)
                                        Case "1"
                                            If UCase(Sw1) = "Y" Then
                                                ' Same DRG difference as under bedIndex 1, with the
                                                ' add amount taken at 45% and the base still at
                                                ' bonPercent.
                                                ibwonKumak = modCommon.RoundD(drgAddIbwonKumak * 0.45, 0, True, "") - modCommon.Round(CSng((drgBaseIbwonKumak * bonPercent)), 0, True, "")
                                            Else
                                                ' roomException replaces the ibIndex rate with 0.4
                                                ' for both ibIndex values under bedGubun 2. It has
                                                ' no effect when Sw1 is "Y", because that test comes
                                                ' first.
                                                If roomException = True Then
                                                    ibwonKumak = kumakBonCalculate(Kumak, Gu, 0.4, False)
                                                Else
                                                    ibwonKumak = kumakBonCalculate(Kumak, Gu, 0.45, False)
                                                End If
                                            End If
                                        Case "2"
                                            If UCase(Sw1) = "Y" Then
                                                ibwonKumak = modCommon.RoundD(drgAddIbwonKumak * 0.5, 0, True, "") - modCommon.Round(CSng((drgBaseIbwonKumak * bonPercent)), 0, True, "")
                                            Else
                                                If roomException = True Then
                                                    ibwonKumak = kumakBonCalculate(Kumak, Gu, 0.4, False)
                                                Else
                                                    ibwonKumak = kumakBonCalculate(Kumak, Gu, 0.5, False)
                                                End If
                                            End If
                                    End Select
                                ' bedGubun 3 repeats the pattern at 35% and 40%. Here
                                ' roomException lowers both to 0.3.
                                Case "3"
                                    Select Case Trim(ibIndex)
                                        Case "1"
                                            If UCase(Sw1) = "Y" Then
                                                ibwonKumak = modCommon.RoundD(drgAddIbwonKumak * 0.35, 0, True, "") - modCommon.Round(CSng((drgBaseIbwonKumak * bonPercent)), 0, True, "")
                                            Else
                                                If roomException = True Then
                                                    ibwonKumak = kumakBonCalculate(Kumak, Gu, 0.3, False)
                                                Else
                                                    ibwonKumak = kumakBonCalculate(Kumak, Gu, 0.35, False)
                                                End If
                                            End If
                                        Case "2"
                                            If UCase(Sw1) = "Y" Then
                                                ibwonKumak = modCommon.RoundD(drgAddIbwonKumak * 0.4, 0, True, "") - modCommon.Round(CSng((drgBaseIbwonKumak * bonPercent)), 0, True, "")
                                            Else
                                                If roomException = True Then
                                                    ibwonKumak = kumakBonCalculate(Kumak, Gu, 0.3, False)
                                                Else
                                                    ibwonKumak = kumakBonCalculate(Kumak, Gu, 0.4, False)
                                                End If
                                            End If
                                    End Select
                                ' Any other bedGubun sets nothing, so the share stays 0.
                                Case Else
                            End Select
                        End If
                    ' Any other bedIndex reaches this rule, including the default "".
                    Case Else
                        '직접보철
                        If Trim(Weibgu) = "1" And Trim(Yuhyung) = "04" And (Trim(ibIndex) = "1" Or Trim(ibIndex) = "2") And ibBonKumak > 0 Then
                            Select Case Trim(ibIndex)
                                Case "1"
                                    ibwonKumak = kumakBonCalculate(Kumak, Gu, kbysR.KiYs(276) / 100, False)
                                Case "2"
                                    ibwonKumak = kumakBonCalculate(Kumak, Gu, kbysR.KiYs(277) / 100, False)
                            End Select
                        Else
                            ' Here mCode is matched as trimmed text, so "4" does not equal "04"
                            ' and takes bonPercent.
                            If ibBonKumak > 0 And Trim(mCode) = "04" Then
                                ibwonKumak = kumakBonCalculate(Kumak, Gu, 0.1, False)
                            Else
                                ibwonKumak = kumakBonCalculate(Kumak, Gu, bonPercent, False)
                            End If
                        End If
                End Select
                '입원료
            Case "03"
                ' Split-claim rule: Yuhyung 06 or 09 charges all of Kumak, and 07 or 08 charges
                ' all of it only for saupKiho 88 or 99. Every other combination charges 0. The
                ' same block is repeated in groups 04, 08, 09, 11/12 and Case Else, so a change
                ' here must be copied to each.
                If tejangExist = True Then
                    '분할청구 본인부담률 100%
                    Select Case Trim(Yuhyung)
                        Case "06", "09" '유형
                            ibwonKumak = Kumak
                        Case "07", "08" '유형
                            Select Case Trim(saupKiho)    '사업소 기호 1자리
                                Case "88", "99"
                                    ibwonKumak = Kumak
                                Case Else
                                    ibwonKumak = 0
                            End Select
                        Case Else
                            ibwonKumak = 0
                    End Select
                Else
                    '입원진찰료 
                    If Trim(Weibgu) = "2" And toyakBon > 0 And Trim(Wecode) >= "13" And Trim(Wecode) <= "29" And (Trim(mCode) = "01" Or Trim(mCode) = "02") Then
                        ' The test above compares Wecode as text between "13" and "29". So "2" and
                        ' "130" also pass, while "3" does not. Once it passes, swNai 1 to 3 scales
                        ' KiYs(198) by KiYs(217)/100, and other ages read KiYs(198) as a percent.
                        If swNai >= 1 And swNai <= 3 Then
                            '토요가산
                            ibwonKumak = kumakBonCalculate(Kumak, Gu, kbysR.KiYs(198) * (kbysR.KiYs(217) / 100), False)
                        Else
                            ibwonKumak = kumakBonCalculate(Kumak, Gu, kbysR.KiYs(198) / 100, False)
                        End If
                    Else
                        ibwonKumak = kumakBonCalculate(Kumak, Gu, bonPercent, False)
                    End If
                End If
                '협진료
            Case "04"
                ' Same split-claim rule as group 03.
                If tejangExist = True Then
                    '분할청구 본인부담률 100%
                    Select Case Trim(Yuhyung)
                        Case "06", "09" '유형
                            ibwonKumak = Kumak
                        Case "07", "08" '유형
                            Select Case Trim(saupKiho)    '사업소 기호 1자리
                                Case "88", "99"
                                    ibwonKumak = Kumak
                                Case Else
                                    ibwonKumak = 0
                            End Select
                        Case Else
                            ibwonKumak = 0
                    End Select
                Else
                    ' Only medGubun "4" with a positive npInjBon gets the reduced rates. Ymd is
                    ' compared as text against the cutoff, so an empty or earlier Ymd gets 0.1 and
                    ' a later one gets 0.05.
                    If npInjBon > 0 And Trim(medGubun) = "4" Then
                        '2021.4.20 협진진찰료 본인일부부담금 50% 인하
                        If Trim(Ymd) >= "20210420" Then
                            ibwonKumak = kumakBonCalculate(Kumak, Gu, 0.05, False)
                        Else
                            ibwonKumak = kumakBonCalculate(Kumak, Gu, 0.1, False)
                        End If
                    Else
                        ibwonKumak = kumakBonCalculate(Kumak, Gu, bonPercent, False)
                    End If
                End If
                '정신요법 
            Case "07"
                ' AndAlso stops at the first false test. In this branch psyPercent is used as a
                ' fraction, and Kumak is rounded with modCommon.RoundD directly rather than
                ' through kumakBonCalculate.
                If Trim(Weibgu) = "2" AndAlso psyBonKumak > 0 AndAlso Trim(omCode) = "13" Then
                    If swNai >= 1 And swNai <= 3 Then
                        ' For swNai 1 to 3 the rate is psyPercent times KiYs(217)/100, so
                        ' psyPercent 0.2 with KiYs(217) 50 gives 0.1.
                        ibwonKumak = modCommon.RoundD(Kumak * (psyPercent * (kbysR.KiYs(217) / 100)), 0, True, "")
                    Else
                        ibwonKumak = modCommon.RoundD(Kumak * psyPercent, 0, True, "")
                    End If
                Else
                    ' Group 07 has no split-claim test, so tejangExist is ignored here.
                    ibwonKumak = kumakBonCalculate(Kumak, Gu, bonPercent, False)
                End If
            Case "08"
                ' Same split-claim rule as group 03.
                If tejangExist = True Then
                    '분할청구 본인부담률 100%
                    Select Case Trim(Yuhyung)
                        Case "06", "09" '유형
                            ibwonKumak = Kumak
                        Case "07", "08" '유형
                            Select Case Trim(saupKiho)    '사업소 기호 1자리
                                Case "88", "99"
                                    ibwonKumak = Kumak
                                Case Else
                                    ibwonKumak = 0
                            End Select
                        Case Else
                            ibwonKumak = 0
                    End Select
                Else
                    '재료대 가산
                    If Trim(Weibgu) = "2" And jaeryoBon > 0 And Trim(omCode) = "13" And Trim(Gasan) = "1" Then
                        ' This branch is reached only when Weibgu is "2", jaeryoBon is positive,
                        ' omCode is "13" and Gasan is "1". The KiYs(262) rate then follows the
                        ' same swNai 1 to 3 scaling as groups 01 and 03.
                        If swNai >= 1 And swNai <= 3 Then
                            '재료대
                            ibwonKumak = kumakBonCalculate(Kumak, Gu, kbysR.KiYs(262) * (kbysR.KiYs(217) / 100), False)
                        Else
                            ibwonKumak = kumakBonCalculate(Kumak, Gu, kbysR.KiYs(262) / 100, False)
                        End If
                    Else
                        ibwonKumak = kumakBonCalculate(Kumak, Gu, bonPercent, False)
                    End If
                End If
            Case "09"
                ' Same split-claim rule as group 03.
                If tejangExist = True Then
                    '분할청구 본인부담률 100%
                    Select Case Trim(Yuhyung)
                        Case "06", "09" '유형
                            ibwonKumak = Kumak
                        Case "07", "08" '유형
                            Select Case Trim(saupKiho)    '사업소 기호 1자리
                                Case "88", "99"
                                    ibwonKumak = Kumak
                                Case Else
                                    ibwonKumak = 0
                            End Select
                        Case Else
                            ibwonKumak = 0
                    End Select
                Else
                    ' This exCheck exit comes after the split-claim test. With tejangExist set,
                    ' group 09 still returns the split-claim amount even when exCheck is "1".
                    If Trim(exCheck) = "1" Then Exit Function
                    '700번대 cc 가산제외  cc+보험가산
                    If UCase(voucherTestWork) = "Y" Then
                        '특수치료재료 치과
                        Select Case UCase(Left(yCode, 5))
                            ' With voucherTestWork "Y" the share depends on yCode's first five
                            ' characters, upper-cased. D2800 is charged unless its first seven
                            ' characters are D280002 or D280006, the codes listed with it are left
                            ' at 0, and any other code takes bonPercent. A yCode shorter than five
                            ' characters is compared whole, since Left returns the full string.
                            Case "D2800"
                                Select Case UCase(Left(yCode, 7))
                                    Case "D280002", "D280006"
                                    Case Else
                                        ibwonKumak = kumakBonCalculate(Kumak, Gu, bonPercent, False)
                                End Select
                            Case "E6541", "D3001", "D3002", "D3061", "D3062", "D3063", "D3064", "D3065", "E6660", "E6670"
                            Case Else
                                ibwonKumak = kumakBonCalculate(Kumak, Gu, bonPercent, False)
                        End Select
                    Else
                        ' Yuhyung 04 or 05 with omCode 16 takes 20% of Kumak, with no rounding and
                        ' without kumakBonCalculate, so 12345 gives 2469.
                        If (Trim(Yuhyung) = "04" Or Trim(Yuhyung) = "05") And Trim(omCode) = "16" Then '유형
                            ibwonKumak = Kumak * 0.2
                        Else
                            ibwonKumak = kumakBonCalculate(Kumak, Gu, bonPercent, False)
                        End If
                    End If
                End If
            Case "11", "12"
                ' Same split-claim rule as group 03.
                If tejangExist = True Then
                    '분할청구 본인부담률 100%
                    Select Case Trim(Yuhyung)
                        Case "06", "09" '유형
                            ibwonKumak = Kumak
                        Case "07", "08" '유형
                            Select Case Trim(saupKiho)    '사업소 기호 1자리
                                Case "88", "99"
                                    ibwonKumak = Kumak
                                Case Else
                                    ibwonKumak = 0
                            End Select
                        Case Else
                            ibwonKumak = 0
                    End Select
                Else
                    ' Outside the split-claim rule, groups 11 and 12 use ctPercent instead of
                    ' bonPercent.
                    ibwonKumak = kumakBonCalculate(Kumak, Gu, ctPercent, False)
                End If
            Case "16"
                ' Group 16 has no split-claim test. Yuhyung "04" with mCode "02" takes
                ' dietGPercent, and anything else takes dietPercent.
                If Trim(Yuhyung) = "04" And Trim(mCode) = "02" Then
                    ibwonKumak = kumakBonCalculate(Kumak, Gu, dietGPercent, False)
                Else
                    ibwonKumak = kumakBonCalculate(Kumak, Gu, dietPercent, False)
                End If
            Case Else
                ' Unlisted hCode values, including an empty one, apply the split-claim rule or
                ' bonPercent.
                If tejangExist = True Then
                    '분할청구 본인부담률 100%
                    Select Case Trim(Yuhyung)
                        Case "06", "09" '유형
                            ibwonKumak = Kumak
                        Case "07", "08" '유형
                            Select Case Trim(saupKiho)    '사업소 기호 1자리
                                Case "88", "99"
                                    ibwonKumak = Kumak
                                Case Else
                                    ibwonKumak = 0
                            End Select
                        Case Else
                            ibwonKumak = 0
                    End Select
                Else
                    ibwonKumak = kumakBonCalculate(Kumak, Gu, bonPercent, False)
                End If
        End Select
        ' This is the only assignment of the result. An earlier Exit Function skips it and returns
        ' 0.
        codeBonCalculateOne = ibwonKumak
    End Function
End Class
