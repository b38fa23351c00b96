' Adds per-day charge records to the day's record array adR.jyR and keeps a running day count in
' mediIlsu. Codes are chosen by the treatment date adR.jrR.Ymd, which is compared as a trimmed
' yyyymmdd string. Dates from 19991115 through 20000331 use a time-of-day rule that adds one or
' two ZZZ99086 records. Later dates that pass the Weibgu, Jaboyn and Jr2 test either add ZZZ99086
' or ZZZ99085 records (before 2002) or count the day (from 2002). On dates that pass the long test
' further down, a selector picks a day-counting helper, and the day total picks a banded code
' priced through getJumdanga; autoTewonMediKeepAdd usually follows. Each record comes back from
' ysAdd in JumRec and is appended only when ysAdd returns True.
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon

Partial Public Class clsCalculate
    ''' <summary>
    ''' adR is ByRef so appended records reach the caller. mediIlsu is ByRef and acts as a running
    ''' day count kept by the caller between calls: it is raised here, used to pick the banded code,
    ''' and reset to 0 when Noonyn is "Y". checkTrue only gates the pre-2002 ZZZ99086 records in the
    ''' second date branch.
    ''' </summary>
    Private Sub autoIbwonMediKeepAdd(ByRef adR As calculateDateRecord,
                                 ByRef itR As ittRecord,
                                 ByRef mediIlsu As Integer,
                                 Optional ByVal checkTrue As Boolean = False)
        ' JumRec is filled by each ysAdd call and copied into the array; a later ysAdd call
        ' refills it, so each copy must happen before the next call.
        Dim JumRec As jyRecord = Nothing
        Dim JY As Double = 0
        Dim JDG As Double = 0
        ' cRow is reused three ways: as a selector from 0 to 9, as the next array index after each
        ' ysAdd, and as a copy of mediIlsu for banding. Each use overwrites the previous value.
        Dim cRow As Integer = 0
        Dim CODE As String = ""
        Dim chkLDRG As Integer = 0
        ' mediJFbuho is "000" on every path; each branch sets or keeps that value before any ysAdd
        ' call.
        Dim mediJFbuho As String = "000"
        Dim TWonMedi As String = ""
        ' The 8-digit date strings order like dates. This band covers 19991115 through 20000331,
        ' and the second branch starts at any Ymd above 20000331, so the two bands meet without a
        ' gap. Every case in this band also requires inMedExist.
        If (Trim(adR.jrR.Ymd) >= "19991115" And Trim(adR.jrR.Ymd) < "20000401") Then
            mediJFbuho = "000"
            ' Discharge on this date at 18:00 or later (Tetime "1800" or above, compared as text)
            ' adds one record. Its price is KiYs(86) scaled by the percentage in KiYs(71), rounded
            ' to two decimals; for example, 1000 and 50 give 500.00.
            If (Trim(itR.Teymd) = Trim(adR.jrR.Ymd) And (Trim(itR.Tetime) >= "1800" And adR.chkR.inMedExist = True)) Then
                CODE = "ZZZ99086"
                Dim dmtemp As Double = adR.kbysR.KiYs(86) * (adR.kbysR.KiYs(71) / 100)   'INTEGER형 계산 주의 
                JY = modCommon.RoundD(dmtemp, 2, False, "") '2::소숫점 재계산 
                If ysAdd(CODE, adR.jrR, JumRec, True, JY, mediJFbuho, 0, 0, "", "", False, "0", "", "", False, 0, False, True, adR.kbysR, 0, False, "", "", "", "", "", "", "") Then
                    ' Append step used after every ysAdd. The new index is UBound + 1, ReDim
                    ' Preserve keeps earlier records, and JumRec is copied into the new slot. A
                    ' False from ysAdd leaves the array unchanged.
                    cRow = UBound(adR.jyR) + 1
                    ReDim Preserve adR.jyR(cRow)
                    adR.jyR(cRow) = JumRec
                End If
            ElseIf Trim(itR.Ibymd) = Trim(adR.jrR.Ymd) And ((Trim(itR.Ibtime) <> "" And itR.Ibtime < "0601") And adR.chkR.inMedExist = True) Then
                ' Admission on this date before 06:00 (Ibtime not empty) adds two records under
                ' the same code. The full KiYs(86) record comes first and the scaled one second.
                ' This case is checked only when the late-discharge case above did not match.
                CODE = "ZZZ99086"
                JY = adR.kbysR.KiYs(86)
                If ysAdd(CODE, adR.jrR, JumRec, True, JY, mediJFbuho, 0, 0, "", "", False, "0", "", "", False, 0, False, True, adR.kbysR, 0, False, "", "", "", "", "", "", "") Then
                    cRow = UBound(adR.jyR) + 1
                    ReDim Preserve adR.jyR(cRow)
                    adR.jyR(cRow) = JumRec
                End If
                ' The second record uses the same KiYs(71) scaling and rounding as the
                ' late-discharge case.
                CODE = "ZZZ99086"
                Dim dmtemp As Double = adR.kbysR.KiYs(86) * (adR.kbysR.KiYs(71) / 100)   'INTEGER형 계산 주의 
                JY = modCommon.RoundD(dmtemp, 2, False, "") '2::소숫점 재계산 
                If ysAdd(CODE, adR.jrR, JumRec, True, JY, mediJFbuho, 0, 0, "", "", False, "0", "", "", False, 0, False, True, adR.kbysR, 0, False, "", "", "", "", "", "", "") Then
                    cRow = UBound(adR.jyR) + 1
                    ReDim Preserve adR.jyR(cRow)
                    adR.jyR(cRow) = JumRec
                End If
            ElseIf (Trim(itR.Teymd) <> Trim(adR.jrR.Ymd) Or (Trim(itR.Teymd) = Trim(adR.jrR.Ymd) And Trim(itR.Tetime) = "")) And adR.chkR.inMedExist = True Then
                ' This is the fallback when today is not the discharge date, or is the discharge
                ' date but no discharge time is recorded; it adds one full KiYs(86) record. A
                ' same-day discharge before 18:00 adds nothing here unless the early-admission
                ' case matched.
                CODE = "ZZZ99086"
                JY = adR.kbysR.KiYs(86)
                If ysAdd(CODE, adR.jrR, JumRec, True, JY, mediJFbuho, 0, 0, "", "", False, "0", "", "", False, 0, False, True, adR.kbysR, 0, False, "", "", "", "", "", "", "") Then
                    cRow = UBound(adR.jyR) + 1
                    ReDim Preserve adR.jyR(cRow)
                    adR.jyR(cRow) = JumRec
                End If
            End If
        ElseIf Trim(adR.jrR.Ymd) > "20000331" And Trim(adR.jrR.Weibgu) = "1" And Trim(itR.Jaboyn) <> "2" And Trim(adR.jrR.Jr2) <> "2" Then
            ' Before 2002, records are added directly. From 2002, this branch only counts the day,
            ' and the banded code further down does the pricing.
            If Trim(adR.jrR.Ymd) < "20020101" Then
                ' The next ZZZ99086 record excludes Jaboyn 1, 3 and 5, Jr2 1 and 3, and Sw5 "Y",
                ' and it needs both Sw18 "Y" and checkTrue. It requires medKeepDay above 0, while
                ' the injKeepDay case below requires medKeepDay 0, so the two paths never both
                ' fire in one call.
                mediJFbuho = "000"
                '기타와 긴급 공상은 역치료 적용하지 않는다.
                If adR.chkR.medKeepDay > 0 And Trim(itR.Jaboyn) <> "1" And Trim(itR.Jaboyn) <> "3" And Trim(itR.Jaboyn) <> "5" _
                                And Trim(adR.jrR.Jr2) <> "1" And Trim(adR.jrR.Jr2) <> "3" _
                                And UCase(adR.swR.Sw5) <> "Y" And (UCase(adR.swR.Sw18) = "Y" And checkTrue = True) Then
                    CODE = "ZZZ99086"
                    JY = adR.kbysR.KiYs(86)
                    If ysAdd(CODE, adR.jrR, JumRec, True, JY, mediJFbuho, 0, 0, "", "", False, "0", "", "", False, 0, False, True, adR.kbysR, 0, False, "", "", "", "", "", "", "") Then
                        cRow = UBound(adR.jyR) + 1
                        ReDim Preserve adR.jyR(cRow)
                        adR.jyR(cRow) = JumRec
                    End If
                End If
                If adR.chkR.teMedDay > 0 Then
                    CODE = "ZZZ99085"
                    JY = adR.kbysR.KiYs(85)
                    ' teMedDay goes in the eighth argument, where the other calls pass 0 or
                    ' mediIlsu, so the ZZZ99085 record carries that day count.
                    If ysAdd(CODE, adR.jrR, JumRec, True, JY, mediJFbuho, 0, adR.chkR.teMedDay, "", "", False, "0", "", "", False, 0, False, True, adR.kbysR, 0, False, "", "", "", "", "", "", "") Then
                        cRow = UBound(adR.jyR) + 1
                        ReDim Preserve adR.jyR(cRow)
                        adR.jyR(cRow) = JumRec
                    End If
                End If
                ' Same exclusions as the medKeepDay case above, but keyed on injKeepDay when
                ' medKeepDay is 0.
                If adR.chkR.medKeepDay = 0 And adR.chkR.injKeepDay > 0 Then
                    If Trim(itR.Jaboyn) <> "1" And Trim(itR.Jaboyn) <> "3" And Trim(itR.Jaboyn) <> "5" _
                                    And Trim(adR.jrR.Jr2) <> "1" And Trim(adR.jrR.Jr2) <> "3" _
                                    And UCase(adR.swR.Sw5) <> "Y" And (UCase(adR.swR.Sw18) = "Y" And checkTrue = True) Then
                        CODE = "ZZZ99086"
                        JY = adR.kbysR.KiYs(86)
                        If ysAdd(CODE, adR.jrR, JumRec, True, JY, mediJFbuho, 0, 0, "", "", False, "0", "", "", False, 0, False, True, adR.kbysR, 0, False, "", "", "", "", "", "", "") Then
                            cRow = UBound(adR.jyR) + 1
                            ReDim Preserve adR.jyR(cRow)
                            adR.jyR(cRow) = JumRec
                        End If
                    End If
                End If
            ElseIf Trim(adR.jrR.Ymd) >= "20020101" Then
                ' One day is counted when inMedExist is set; the banded step below may add more to
                ' the same total.
                If adR.chkR.inMedExist = True Then mediIlsu = mediIlsu + 1
            End If
            '//////////////////////////////////////////
            ' 보험금 지금
            If Trim(adR.jrR.Ymd) > "20011231" And Trim(adR.jrR.Yuhyung) = "08" And UCase(Trim(modCommon.WSREC.Setup51)) = "Y" _
                            And UCase(adR.swR.Sw5) <> "Y" And adR.chkR.inMedExist = True Then
                '보험금 지금인 경우 
                JDG = clsCalcModule.getJumdanga(adR.jrR.Saup, itR.Ibymd, adR.jrR.Yuhyung, adR.kbysR.KiYs(114), False)
                ' When Setup51 is "Y" and the type is "08", ZZZ99159 is added here once, priced at
                ' the admission date Ibymd. The type "08" step further down adds ZZZ99159 only
                ' when Setup51 is not "Y", so the two never both fire.
                CODE = "ZZZ99159"
                JY = adR.kbysR.KiYs(159)
                If ysAdd(CODE, adR.jrR, JumRec, True, JY, mediJFbuho, 0, 0, "", "", False, "0", "", "", False, 0, False, True, adR.kbysR, JDG, False, "", "", "", "", "", "", "") Then
                    cRow = UBound(adR.jyR) + 1
                    ReDim Preserve adR.jyR(cRow)
                    adR.jyR(cRow) = JumRec
                End If
            End If
            ' And binds tighter than Or, so this reads: date after 20011231 and any one of four
            ' cases. Those are: discharge today with Gubun "2" and It5 not "1"; Noonyn "Y";
            ' discharge today with It5 "1"; or discharge today with It17 "4" and It6 neither "1"
            ' nor "9". With Noonyn "Y" the test passes on every date after 2001.
            If Trim(adR.jrR.Ymd) > "20011231" And (Trim(adR.jrR.Ymd) = Trim(itR.Teymd) And Trim(itR.Gubun) = "2" And Trim(itR.It5) <> "1" _
                               Or UCase(adR.swR.Noonyn) = "Y" _
                               Or Trim(adR.jrR.Ymd) = Trim(itR.Teymd) And Trim(itR.It5) = "1" _
                               Or Trim(adR.jrR.Ymd) = Trim(itR.Teymd) And Trim(itR.It17) = "4" And Trim(itR.It6) <> "1" And Trim(itR.It6) <> "9") Then

                ' A selector of 0 means no banded record. Jaboyn 1, 3 or 5 leaves it at 0, which
                ' also skips autoTewonMediKeepAdd below.
                cRow = 0
                '기타와 긴급 공상은 역치료 적용하지 않는다.
                If Trim(itR.Jaboyn) <> "1" And Trim(itR.Jaboyn) <> "3" And Trim(itR.Jaboyn) <> "5" Then
                    ' With It5 not "1", the selector is 9 when It17 is "4" and 1 otherwise. Value
                    ' 9 has no case in the Select below, so its count always falls back to
                    ' Toyakilsu when counting runs.
                    If Trim(itR.It5) <> "1" Then
                        If Trim(itR.It17) = "4" Then
                            cRow = 9
                        Else
                            cRow = 1
                        End If
                    Else
                        ' With It5 "1", Setup104 "Y" picks among 1, 2 and 3 using Setup106 as the
                        ' cut date. Otherwise the choice is among 1, 4 and 5 using Setup239.
                        If UCase(modCommon.WSREC.Setup104) = "Y" Then
                            If Trim(itR.Gubun) = "2" Then
                                ' For Gubun "2", type "04" from itR discharged by Setup106, or
                                ' type "05" discharged before 20080101, gives 1. Otherwise Sw5 or
                                ' Sw18 "Y" gives 2, and anything else gives 3.
                                If (Trim(itR.Yuhyung) = "04" And Trim(itR.Teymd) <= Trim(modCommon.WSREC.Setup106)) Or
                                                        (Trim(itR.Yuhyung) = "05" And Trim(itR.Teymd) < "20080101") Then  '20080101
                                    cRow = 1
                                ElseIf UCase(adR.swR.Sw5) = "Y" Or UCase(adR.swR.Sw18) = "Y" Then
                                    cRow = 2
                                Else
                                    cRow = 3
                                End If
                            ElseIf Trim(itR.Gubun) = "1" And Trim(itR.Teymd) >= Trim(modCommon.WSREC.Setup106) Then
                                ' For Gubun "1" discharged on or after Setup106: exactly Setup106,
                                ' or adR.jrR type "05" on 20071231, gives 1. Neither Sw5 nor Sw18
                                ' "Y" with It7 "1" gives 3; any other case leaves 0.
                                If Trim(itR.Teymd) = Trim(modCommon.WSREC.Setup106) Or
                         (Trim(adR.jrR.Yuhyung) = "05" And Trim(itR.Teymd) = "20071231") Then
                                    cRow = 1
                                ElseIf UCase(adR.swR.Sw5) <> "Y" And UCase(adR.swR.Sw18) <> "Y" And Trim(itR.It7) = "1" Then
                                    cRow = 3
                                End If
                            End If
                        Else
                            ' Any Gubun other than "1" or "2", or a Gubun "1" discharge before the
                            ' cut date, leaves the selector at 0 in both Setup104 cases.
                            If Trim(itR.Gubun) = "2" Then
                                ' For Gubun "2", a discharge on or before Setup239 gives 1; later
                                ' dates give 5 with Sw18 "Y" and 4 without.
                                If Trim(itR.Teymd) <= Trim(modCommon.WSREC.Setup239) Then
                                    cRow = 1
                                ElseIf UCase(adR.swR.Sw18) = "Y" Then
                                    cRow = 5
                                Else
                                    cRow = 4
                                End If
                            ElseIf Trim(itR.Gubun) = "1" And Trim(itR.Teymd) >= Trim(modCommon.WSREC.Setup239) Then
                                ' For Gubun "1", a discharge exactly on Setup239 gives 1.
                                ' Otherwise, without Sw18 "Y", nextWDRGIndexSeek(itR) must return
                                ' "1" to give 4; with Sw18 "Y" the selector stays 0.
                                If Trim(itR.Teymd) = Trim(modCommon.WSREC.Setup239) Then
                                    cRow = 1
                                ElseIf UCase(adR.swR.Sw18) <> "Y" Then  '입실진료료일 수있다 325일이전은 기존대로
                                    If nextWDRGIndexSeek(itR) <> "1" Then
                                        cRow = 0
                                    Else
                                        cRow = 4
                                    End If
                                End If
                            End If
                        End If
                    End If

                    '입실진료료일 수있다 325일이전은 기존대로
                End If
                ' The helper choice below must be made from cRow before it is overwritten by the
                ' append index or by banding.
                If cRow > 0 Then
                    CODE = ""
                    mediJFbuho = "000"

                    ' TWonMedi is the date that picks both the unit price and the code band. It is
                    ' the admission date, or today's date when Noonyn is "Y", and it becomes
                    ' FIbymd when It19 is "2".
                    TWonMedi = Trim(itR.Ibymd)
                    '2018.3.23일 복잡비급여 관련 퇴원날자 수정.
                    If UCase(adR.swR.Noonyn) = "Y" Then TWonMedi = Trim(adR.jrR.Ymd)
                    ' 치료일과 발생일이 다르고 산삭제가 아닌경우 입원료 계산아님(진료내역화면에서)
                    If Trim(itR.Ibymd) <> Trim(itR.Chungymd) And UCase(adR.swR.Noonyn) <> "Y" Then
                        ' Days are counted only when the admission date and Chungymd differ and
                        ' Noonyn is not "Y". Otherwise chkLDRG stays 0 and mediIlsu is unchanged
                        ' here.
                        chkLDRG = 0
                        ' Selector 1 uses mediIlsuAdd, 2 and 3 use LDRGMediIlsuAdd, and 4 and 5
                        ' use wDRGMediIlsuAdd. Each helper receives cRow so it can tell the pair
                        ' apart.
                        Select Case cRow
                            Case 1 '일반 수가
                                chkLDRG = mediIlsuAdd(itR.Ibymd, itR.Chungymd, adR.jrR, adR.swR.Npyn, TWonMedi)
                            Case 2 'Low DRG지정 수가()
                                chkLDRG = LDRGMediIlsuAdd(cRow, itR, adR.jrR, TWonMedi)
                            Case 3 'LDRG지정병원(초기 선택에 따라 작용)
                                chkLDRG = LDRGMediIlsuAdd(cRow, itR, adR.jrR, TWonMedi)
                            Case 4 'Low DRG지정 수가()
                                chkLDRG = wDRGMediIlsuAdd(cRow, itR, adR.jrR, TWonMedi)
                            Case 5 'LDRG지정병원(초기 선택에 따라 작용)
                                chkLDRG = wDRGMediIlsuAdd(cRow, itR, adR.jrR, TWonMedi)
                        End Select
                        ' A result below 1 falls back to Toyakilsu, so a helper returning 0 still
                        ' yields a count. CInt throws if Toyakilsu is not numeric.
                        If chkLDRG < 1 Then chkLDRG = CInt(itR.Toyakilsu)
                    End If

                    ' The total now holds any day counted in the 2002 branch above plus this
                    ' count, and that total selects the band.
                    mediIlsu = mediIlsu + chkLDRG
                    If Trim(itR.It19) = "2" Then 'LDRG일 경우에 전원을 삭제 한자금 
                        TWonMedi = Trim(itR.FIbymd)
                    End If

                    ' JDG is fetched after It19 may have moved TWonMedi to FIbymd, so the price
                    ' and the band use the same date.
                    JDG = clsCalcModule.getJumdanga(adR.jrR.Saup, TWonMedi, adR.jrR.Yuhyung, adR.kbysR.KiYs(114), False)

                    '2018.7.6추가
                    If Trim(adR.jrR.Yuhyung) = "08" And mediIlsu > 0 Then   '보험금지급 가산 없다.
                        ' For type "08" with a positive count, one ZZZ99159 record carrying
                        ' mediIlsu as its count is added, and only when Setup51 is not "Y"; no
                        ' banded record follows. Type "08" with a count of 0 goes to the banded
                        ' branch instead.
                        If UCase(Trim(modCommon.WSREC.Setup51)) <> "Y" Then
                            CODE = "ZZZ99159"
                            JY = adR.kbysR.KiYs(159)
                            If ysAdd(CODE, adR.jrR, JumRec, True, JY, mediJFbuho, 0, mediIlsu, "", "", False, "0", "", "", False, 0, False, True, adR.kbysR, JDG, False, "", "", "", "", "", "", "") Then
                                cRow = UBound(adR.jyR) + 1
                                ReDim Preserve adR.jyR(cRow)
                                adR.jyR(cRow) = JumRec
                            End If
                        End If
                    Else
                        ' Three band tables split on TWonMedi: before 20080101, from 20080101
                        ' through 20110630, and from 20110701. Counts 1 to 13 map the same way in
                        ' all three, and each code's last three digits equal the KiYs index used
                        ' for JY.
                        If Trim(TWonMedi) < "20080101" Then
                            ' Before 2008, counts of 14 and above fall into the ranges 14-19,
                            ' 20-27, 28-39, 40-59, 60-89 and 90 or more. For example, 17 days
                            ' gives ZZZ99172 and 35 days gives ZZZ99174.
                            cRow = mediIlsu
                            If cRow = 1 Then
                                CODE = "ZZZ99159"
                                JY = adR.kbysR.KiYs(159)
                            ElseIf cRow = 2 Then
                                CODE = "ZZZ99160"
                                JY = adR.kbysR.KiYs(160)
                            ElseIf cRow = 3 Then
                                CODE = "ZZZ99161"
                                JY = adR.kbysR.KiYs(161)
                            ElseIf cRow = 4 Then
                                CODE = "ZZZ99162"
                                JY = adR.kbysR.KiYs(162)
                            ElseIf cRow = 5 Then
                                CODE = "ZZZ99163"
                                JY = adR.kbysR.KiYs(163)
                            ElseIf cRow = 6 Then
                                CODE = "ZZZ99164"
                                JY = adR.kbysR.KiYs(164)
                            ElseIf cRow = 7 Then
                                CODE = "ZZZ99165"
                                JY = adR.kbysR.KiYs(165)
                            ElseIf cRow = 8 Then
                                CODE = "ZZZ99166"
                                JY = adR.kbysR.KiYs(166)
                            ElseIf cRow = 9 Then
                                CODE = "ZZZ99167"
                                JY = adR.kbysR.KiYs(167)
                            ElseIf cRow = 10 Then
                                CODE = "ZZZ99168"
                                JY = adR.kbysR.KiYs(168)
                            ElseIf cRow = 11 Then
                                CODE = "ZZZ99169"
                                JY = adR.kbysR.KiYs(169)
                            ElseIf cRow = 12 Then
                                CODE = "ZZZ99170"
                                JY = adR.kbysR.KiYs(170)
                            ElseIf cRow = 13 Then
                                CODE = "ZZZ99171"
                                JY = adR.kbysR.KiYs(171)
                            ElseIf cRow >= 14 And cRow <= 19 Then
                                CODE = "ZZZ99172"
                                JY = adR.kbysR.KiYs(172)
                            ElseIf cRow >= 20 And cRow <= 27 Then
                                CODE = "ZZZ99173"
                                JY = adR.kbysR.KiYs(173)
                            ElseIf cRow >= 28 And cRow <= 39 Then
                                CODE = "ZZZ99174"
                                JY = adR.kbysR.KiYs(174)
                            ElseIf cRow >= 40 And cRow <= 59 Then
                                CODE = "ZZZ99175"
                                JY = adR.kbysR.KiYs(175)
                            ElseIf cRow >= 60 And cRow <= 89 Then
                                CODE = "ZZZ99176"
                                JY = adR.kbysR.KiYs(176)
                            ElseIf cRow >= 90 Then
                                CODE = "ZZZ99177"
                                JY = adR.kbysR.KiYs(177)
                            End If

                        ElseIf Trim(TWonMedi) >= "20080101" And Trim(TWonMedi) < "20110701" Then    '2011.07.01
                            ' In this table, 14 and 15 have their own codes, followed by ranges of
                            ' five up to 30, ranges of ten up to 90, and then 91 or more. For
                            ' example, 17 gives ZZZ99100 and 35 gives ZZZ99103.
                            cRow = mediIlsu
                            If cRow = 1 Then
                                CODE = "ZZZ99159"
                                JY = adR.kbysR.KiYs(159)
                            ElseIf cRow = 2 Then
                                CODE = "ZZZ99160"
                                JY = adR.kbysR.KiYs(160)
                            ElseIf cRow = 3 Then
                                CODE = "ZZZ99161"
                                JY = adR.kbysR.KiYs(161)
                            ElseIf cRow = 4 Then
                                CODE = "ZZZ99162"
                                JY = adR.kbysR.KiYs(162)
                            ElseIf cRow = 5 Then
                                CODE = "ZZZ99163"
                                JY = adR.kbysR.KiYs(163)
                            ElseIf cRow = 6 Then
                                CODE = "ZZZ99164"
                                JY = adR.kbysR.KiYs(164)
                            ElseIf cRow = 7 Then
                                CODE = "ZZZ99165"
                                JY = adR.kbysR.KiYs(165)
                            ElseIf cRow = 8 Then
                                CODE = "ZZZ99166"
                                JY = adR.kbysR.KiYs(166)
                            ElseIf cRow = 9 Then
                                CODE = "ZZZ99167"
                                JY = adR.kbysR.KiYs(167)
                            ElseIf cRow = 10 Then
                                CODE = "ZZZ99168"
                                JY = adR.kbysR.KiYs(168)
                            ElseIf cRow = 11 Then
                                CODE = "ZZZ99169"
                                JY = adR.kbysR.KiYs(169)
                            ElseIf cRow = 12 Then
                                CODE = "ZZZ99170"
                                JY = adR.kbysR.KiYs(170)
                            ElseIf cRow = 13 Then
                                CODE = "ZZZ99171"
                                JY = adR.kbysR.KiYs(171)
                            ElseIf cRow = 14 Then
                                CODE = "ZZZ99098"
                                JY = adR.kbysR.KiYs(98)
                            ElseIf cRow = 15 Then
                                CODE = "ZZZ99099"
                                JY = adR.kbysR.KiYs(99)
                            ElseIf cRow >= 16 And cRow <= 20 Then
                                CODE = "ZZZ99100"
                                JY = adR.kbysR.KiYs(100)
                            ElseIf cRow >= 21 And cRow <= 25 Then
                                CODE = "ZZZ99101"
                                JY = adR.kbysR.KiYs(101)
                            ElseIf cRow >= 26 And cRow <= 30 Then
                                CODE = "ZZZ99102"
                                JY = adR.kbysR.KiYs(102)
                            ElseIf cRow >= 31 And cRow <= 40 Then
                                CODE = "ZZZ99103"
                                JY = adR.kbysR.KiYs(103)
                            ElseIf cRow >= 41 And cRow <= 50 Then
                                CODE = "ZZZ99104"
                                JY = adR.kbysR.KiYs(104)
                            ElseIf cRow >= 51 And cRow <= 60 Then
                                CODE = "ZZZ99105"
                                JY = adR.kbysR.KiYs(105)
                            ElseIf cRow >= 61 And cRow <= 70 Then
                                CODE = "ZZZ99106"
                                JY = adR.kbysR.KiYs(106)
                            ElseIf cRow >= 71 And cRow <= 80 Then
                                CODE = "ZZZ99107"
                                JY = adR.kbysR.KiYs(107)
                            ElseIf cRow >= 81 And cRow <= 90 Then
                                CODE = "ZZZ99108"
                                JY = adR.kbysR.KiYs(108)
                            ElseIf cRow >= 91 Then
                                CODE = "ZZZ99109"
                                JY = adR.kbysR.KiYs(109)
                            End If

                        ElseIf Trim(TWonMedi) >= "20110701" Then    'New 2011.07.01
                            ' From 20110701, counts 16 to 30 share ZZZ99100 and 31 or more use
                            ' ZZZ99101. For example, 17 gives ZZZ99100 and 35 gives ZZZ99101.
                            cRow = mediIlsu
                            If cRow = 1 Then
                                CODE = "ZZZ99159"
                                JY = adR.kbysR.KiYs(159)
                            ElseIf cRow = 2 Then
                                CODE = "ZZZ99160"
                                JY = adR.kbysR.KiYs(160)
                            ElseIf cRow = 3 Then
                                CODE = "ZZZ99161"
                                JY = adR.kbysR.KiYs(161)
                            ElseIf cRow = 4 Then
                                CODE = "ZZZ99162"
                                JY = adR.kbysR.KiYs(162)
                            ElseIf cRow = 5 Then
                                CODE = "ZZZ99163"
                                JY = adR.kbysR.KiYs(163)
                            ElseIf cRow = 6 Then
                                CODE = "ZZZ99164"
                                JY = adR.kbysR.KiYs(164)
                            ElseIf cRow = 7 Then
                                CODE = "ZZZ99165"
                                JY = adR.kbysR.KiYs(165)
                            ElseIf cRow = 8 Then
                                CODE = "ZZZ99166"
                                JY = adR.kbysR.KiYs(166)
                            ElseIf cRow = 9 Then
                                CODE = "ZZZ99167"
                                JY = adR.kbysR.KiYs(167)
                            ElseIf cRow = 10 Then
                                CODE = "ZZZ99168"
                                JY = adR.kbysR.KiYs(168)
                            ElseIf cRow = 11 Then
                                CODE = "ZZZ99169"
                                JY = adR.kbysR.KiYs(169)
                            ElseIf cRow = 12 Then
                                CODE = "ZZZ99170"
                                JY = adR.kbysR.KiYs(170)
                            ElseIf cRow = 13 Then
                                CODE = "ZZZ99171"
                                JY = adR.kbysR.KiYs(171)
                            ElseIf cRow = 14 Then
                                CODE = "ZZZ99098"
                                JY = adR.kbysR.KiYs(98)
                            ElseIf cRow = 15 Then
                                CODE = "ZZZ99099"
                                JY = adR.kbysR.KiYs(99)
                            ElseIf cRow >= 16 And cRow <= 30 Then
                                CODE = "ZZZ99100"
                                JY = adR.kbysR.KiYs(100)
                            ElseIf cRow >= 31 Then
                                CODE = "ZZZ99101"
                                JY = adR.kbysR.KiYs(101)
                            End If
                            ' A count of 0 with ibPackMedDay above 0 switches to ZZZ99258. In any
                            ' table, a count of 0 or less otherwise matches no band, and CODE
                            ' keeps the empty value set above.
                            If mediIlsu = 0 And adR.chkR.ibPackMedDay > 0 Then
                                CODE = "ZZZ99258"  'ZZZ99257에서 번호 변경 
                                JY = adR.kbysR.KiYs(258)
                            End If
                        End If

                        ' Unlike the other calls, this one passes False as the fourth argument and
                        ' TWonMedi as the last, with JDG as the price input.
                        If ysAdd(CODE, adR.jrR, JumRec, False, JY, mediJFbuho, 0, 0, "", "", False, "0", "", "", False, 0, False, True, adR.kbysR, JDG, False, "", "", "", "", "", "", TWonMedi) Then
                            ' mediSymd is set on JumRec after ysAdd returns, so the copy placed in
                            ' the array carries TWonMedi.
                            JumRec.mediSymd = TWonMedi
                            cRow = UBound(adR.jyR) + 1
                            ReDim Preserve adR.jyR(cRow)
                            adR.jyR(cRow) = JumRec
                        End If
                    End If
                    ' Weibgu is always "1" in this branch, so autoTewonMediKeepAdd is skipped only
                    ' when Npyn is "Y" and today is 20210401 or later. It receives teMedDay and
                    ' False.
                    If Not (Trim(adR.jrR.Weibgu) = "1" And UCase(adR.swR.Npyn) = "Y" And Trim(adR.jrR.Ymd) >= "20210401") Then
                        autoTewonMediKeepAdd(adR, itR, adR.chkR.teMedDay, False)
                    End If
                End If
            End If
            ' With Noonyn "Y", the running count is cleared at the end of the call, so the
            ' caller's next day starts from 0.
            If UCase(adR.swR.Noonyn) = "Y" Then mediIlsu = 0
        End If
    End Sub
End Class
