' Works out at most one inpatient fee line for a single day and appends it to adR.jyR. A gate on
' Jaboyn, Jr2 and Chojae decides whether anything is billed at all. A Select on Chojae then picks
' the fee code and its base amount from the rate table adR.kbysR.KiYs. For the ordinary Chojae
' values, the admission day, the discharge day and other days are handled apart: surcharges and a
' second percentage are added, and day-count reductions cut the amount. The running day counters
' Ibwonilsu, Icuilsu and Isoilsu on itR are raised ByRef on each call, so the tier chosen depends
' on how many earlier days were already passed through here, and the caller must feed the days in
' order. Each success of AddHanbangClaimItem adds one element to the end of adR.jyR.
Option Strict Off
Option Explicit On

Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon
Partial Public Class clsCalculate

#Region "보험수가 audit 코드 생성"
    ''' <summary>
    ''' adR supplies the day (jrR), the rate table, the patient age (swR.Nai), the department codes
    ''' and the output array; itR supplies the stay dates and times and the counters it updates.
    ''' ibwonAdd True skips Chojae "A" and is required for the admission-day branch.
    ''' </summary>
    Private Sub ibwonCode20000401H(ByRef adR As calculateDateRecord, ByRef itR As ittRecord, Optional ByRef ibwonAdd As Boolean = False, Optional ByRef lDrg As String = "")
        Dim usCode As String
        Dim usJdiv As String
        Dim usAmt As Double
        Dim usPiryo As String

        Dim mv110 As Boolean
        Dim mv112 As Double
        Dim mv114d As Date
        Dim mv115d As Date
        Dim mv115 As Boolean
        Dim mv112T As Double
        ' Each path calls AddHanbangClaimItem at most once, so this single record is appended at
        ' most once per call.
        Dim jyR As New jyRecord
        Dim mvSang As Integer
        Dim FmcNo As String = ""


        usPiryo = ""
        ' Any non-blank It12 makes FmcNo "05" for every line added below; otherwise it stays
        ' empty.
        If Trim(itR.It12) <> "" Then
            FmcNo = "05"
        End If

        'est.It12   FMC audit code
        If Trim(itR.Jaboyn) < "1" And Trim(adR.jrR.Chojae) <> "8" _
            Or ((Trim(itR.Jaboyn) >= "1" Or Trim(adR.jrR.Jr2) >= "1") And Trim(adR.jrR.Chojae) = "9") Then			'입원비지급코드(5018430) '20020824 ""->Null 수정
            ' The outer test passes when Jaboyn is below "1" and Chojae isn't "8", or when Chojae
            ' is "9" with Jaboyn or Jr2 at least "1". And binds tighter than Or, and a blank
            ' Jaboyn compares below "1". usJdiv starts as "000": its first character later takes a
            ' stage digit and its last two may become "04".
            usJdiv = "000"
            ' UCase lets lowercase Chojae values such as "a" match the letter cases.
            Select Case UCase(adR.jrR.Chojae)
                Case "7"             '보건소환자
                    '1회 방문시 입원보험수가 청구(5290972)
                    itR.Ibwonilsu += 1
                    ' The counter is raised before the code choice and even if the line is not
                    ' added. Ymd is compared as a yyyymmdd string, which orders the same as the
                    ' dates. A Setup flag "Y" on the WorkRecords entry indexed by CInt(Saup) picks
                    ' entry 194 after the cutoff, and entry 65 otherwise.
                    If Trim(adR.jrR.Ymd) >= "20040801" And UCase(Trim(WorkRecords(CInt(adR.jrR.Saup)).kSetup4)) = "Y" Then
                        usCode = "ZZZ99194"
                        usAmt = adR.kbysR.KiYs(194)
                    Else
                        usCode = "ZZZ99065"
                        usAmt = adR.kbysR.KiYs(65)
                    End If
                    '입원환자 기산일부터 계산
                    If AddHanbangClaimItem(usCode, adR.jrR, jyR, True, usAmt, usJdiv, (adR.kbysR.KiYs(63) / 100), Nothing _
                    , FmcNo, itR.dpCode, False, "0", "", itR.Jinchal, False, Nothing, Nothing, Nothing, Nothing, "", "", "", "", "") Then
                        ' The append pattern grows the array by one and writes at the new top
                        ' index, so adR.jyR must already be an array. Unlike the other cases, this
                        ' call passes KiYs(63)/100 and Nothing in the two slots where the others
                        ' pass 0, 0.
                        Dim jyRCnt As Integer = UBound(adR.jyR) + 1
                        ReDim Preserve adR.jyR(jyRCnt)
                        adR.jyR(jyRCnt) = jyR
                    End If

                Case "9"
                    '감염병당일자(5290923)
                    usCode = "ZZZ99190"
                    ' Chojae "9" uses entry 190 as the amount with no counter change, no surcharge
                    ' and no percentage scaling.
                    usAmt = adR.kbysR.KiYs(190)
                    If AddHanbangClaimItem(usCode, adR.jrR, jyR, True, usAmt, usJdiv, 0, 0 _
                       , FmcNo, itR.dpCode, False, "0", "", itR.Jinchal, False, Nothing, Nothing, Nothing, Nothing, "", "", "", "", "") Then
                        Dim jyRCnt As Integer = UBound(adR.jyR) + 1
                        ReDim Preserve adR.jyR(jyRCnt)
                        adR.jyR(jyRCnt) = jyR
                    End If
                Case "A"             '입원명세서발행

                    '의료법시행규칙 79조 유형별 보존기간 [시행 2000.6.15] [보건복지부령 제87호, 2000.6.15, 일부개정]
                    '2010-11-08 : 5290924 : 의료법 시행규칙 개정으로 환자에게 입원명세서,퇴원진단서 발급해야 함

                    If ibwonAdd Then Exit Sub
                    ' This is reached only when ibwonAdd is False, because the line above leaves
                    ' the method before any amount is set.
                    usCode = "ZZZ99191"
                    usAmt = adR.kbysR.KiYs(191)

                    If AddHanbangClaimItem(usCode, adR.jrR, jyR, True, usAmt, usJdiv, 0, 0 _
                      , FmcNo, itR.dpCode, False, "0", "", itR.Jinchal, False, Nothing, Nothing, Nothing, Nothing, "", "", "", "", "") Then
                        Dim jyRCnt As Integer = UBound(adR.jyR) + 1
                        ReDim Preserve adR.jyR(jyRCnt)
                        adR.jyR(jyRCnt) = jyR
                    End If

                Case Else
                    ' Every other Chojae lands here; values other than "1" to "6" still leave in
                    ' the inner Selects without billing. mv110 marks a same-day stay that is long
                    ' enough to bill.
                    mv110 = False
                    If Trim(itR.Ibymd) = Trim(itR.Teymd) And Trim(itR.Gubun) = "2" Then
                        '당일 감염병 입원시 기간환산 가산x 2004.01.29
                        If Not ((IsNumeric(itR.Ibtime) And IsNumeric(itR.Tetime) And Len(itR.Ibtime) = 4 And Len(itR.Tetime) = 4)) Then Exit Sub
                        ' Both times were checked above to be four numeric characters. The 14
                        ' digits yyyymmdd+hhmm+"01" are formatted as a date-time text and
                        ' converted to Date implicitly, which Option Strict Off permits.
                        mv115d = Format(myVal(itR.Ibymd & itR.Ibtime & "01"), "0000-00-00 00:00:00")
                        mv114d = Format(myVal(itR.Teymd & itR.Tetime & "01"), "0000-00-00 00:00:00")

                        ' Whole hours come from integer division of the minutes. For example, 0900
                        ' to 1430 gives 330 \ 60 = 5, so the method leaves; 0900 to 1500 gives 6,
                        ' so billing goes on.
                        If DateDiff("n", mv115d, mv114d) \ 60 < 6 Then Exit Sub
                        mv110 = True
                    End If

                    ' All billing here is skipped when Gubun is "2" and this is the discharge day
                    ' with a discharge time before 1800, or with any discharge time before an
                    ' early cutoff, unless the same-day test set mv110. A blank Tetime never
                    ' triggers the skip.
                    If Not (((Trim(itR.Teymd) = Trim(adR.jrR.Ymd) And ((Trim(itR.Tetime) <> "" And Trim(itR.Tetime) < "1800") _
                     Or (Trim(itR.Tetime) <> "" And Trim(adR.jrR.Ymd) < "19991115"))) _
                     And Trim(itR.Gubun) = "2") And mv110 = False) Then

                        '퇴원일
                        If adR.kbysR.KiYs(121) > 0 Then
                            ' Only exact values of 50, 40, 30, 20 and 10 in entry 121 map to "1"
                            ' through "5"; CInt rounds first, so 49.6 counts as 50. Any other
                            ' positive value leaves usPiryo empty. Cases "3" to "6" clear it again
                            ' later.
                            Select Case CInt(adR.kbysR.KiYs(121))
                                Case 50
                                    usPiryo = "1"
                                Case 40
                                    usPiryo = "2"
                                Case 30
                                    usPiryo = "3"
                                Case 20
                                    usPiryo = "4"
                                Case 10
                                    usPiryo = "5"
                            End Select
                        End If

                        If Trim(adR.jrR.Ymd) > "19991114" And Trim(itR.Teymd) = Trim(adR.jrR.Ymd) _
                             And Trim(itR.Tetime) >= "1800" And mv110 = False Then               '퇴원일
                            ' This is the discharge-day branch. The day is counted before the
                            ' Select, so a Chojae that leaves through Case Else has still raised
                            ' Ibwonilsu.
                            mv112T = 0
                            itR.Ibwonilsu += 1
                            Select Case UCase(adR.jrR.Chojae)
                                Case "1", "2"        '보호2인 가산
                                    If Trim(adR.jrR.Ymd) >= "20040801" And UCase(Trim(WorkRecords(CInt(adR.jrR.Saup)).kSetup4)) = "Y" Then
                                        usCode = "ZZZ99194"
                                        usAmt = adR.kbysR.KiYs(194)
                                    Else
                                        usCode = "ZZZ99065"
                                        usAmt = adR.kbysR.KiYs(65)
                                    End If


                                    ' Age 1 to 4, or department 80 or 84 in either code, adds 30%
                                    ' of the base and sets the last two usJdiv characters to "04".
                                    ' Entry 121 is then applied as a percentage of the same
                                    ' unchanged base. For example, base 10000, age 3 and entry 121
                                    ' = 20 give 3000 + 2000, so the amount is 15000.
                                    If (adR.swR.Nai > 0 And adR.swR.Nai < 5) Or _
                                       (Trim(adR.Kwamok) = "80" Or Trim(adR.Kwamok) = "84") Or (Trim(adR.tKwamok) = "80" Or Trim(adR.tKwamok) = "84") Then
                                        mv112T = mv112T + RoundD(usAmt * 0.3, 2, False, "")
                                        usJdiv = Left(usJdiv, 1) & "04"
                                    End If
                                    mv112T = mv112T + (usAmt * (adR.kbysR.KiYs(121) / 100))
                                    usAmt = usAmt + mv112T
                                Case "3", "4"
                                    ' Chojae "3" to "6" take a flat rate-table amount here, with
                                    ' no surcharge, no reduction and no usPiryo.
                                    usPiryo = ""
                                    usCode = "ZZZ99087"
                                    usAmt = adR.kbysR.KiYs(87)
                                Case "5", "6"
                                    usPiryo = ""
                                    usCode = "ZZZ99088"
                                    usAmt = adR.kbysR.KiYs(88)
                                Case Else
                                    Exit Sub
                            End Select

                            ' The stage digit "2" replaces the first character and keeps the other
                            ' two, so "004" becomes "204".
                            usJdiv = "2" & Mid(usJdiv, 2, 2)
                            '입원환산
                            usAmt = RoundD(usAmt * (adR.kbysR.KiYs(71) / 100), 2, False, "")

                            ' Unlike Chojae "7", "9" and "A", this call passes usPiryo, which
                            ' carries the code chosen from entry 121.
                            If AddHanbangClaimItem(usCode, adR.jrR, jyR, True, usAmt, usJdiv, 0, 0 _
                                  , FmcNo, itR.dpCode, False, "0", usPiryo, itR.Jinchal, False, Nothing, Nothing, Nothing, Nothing, "", "", "", "", "") Then
                                Dim jyRCnt As Integer = UBound(adR.jyR) + 1
                                ReDim Preserve adR.jyR(jyRCnt)
                                adR.jyR(jyRCnt) = jyR
                            End If

                        ElseIf Trim(itR.Ibymd) = Trim(adR.jrR.Ymd) And ((Trim(itR.Ibtime) <> "" And Trim(itR.Ibtime) < "0601")) _
                            And Trim(itR.Ibymd) > "19990507" And ibwonAdd = True And mv110 = False Then            '입원일
                            ' This is the admission-day branch. It runs only with ibwonAdd True,
                            ' when admission falls on this day before 0601 and after an early
                            ' cutoff. It bills like the discharge branch but leaves Ibwonilsu
                            ' unchanged.
                            mv112T = 0
                            Select Case UCase(adR.jrR.Chojae)
                                Case "1", "2"        '보호2인 가산
                                    If Trim(adR.jrR.Ymd) >= "20040801" And UCase(Trim(WorkRecords(CInt(adR.jrR.Saup)).kSetup4)) = "Y" Then
                                        usCode = "ZZZ99194"
                                        usAmt = adR.kbysR.KiYs(194)
                                    Else
                                        usCode = "ZZZ99065"
                                        usAmt = adR.kbysR.KiYs(65)
                                    End If
                                    If (adR.swR.Nai > 0 And adR.swR.Nai < 5) Or _
                                       (Trim(adR.Kwamok) = "80" Or Trim(adR.Kwamok) = "84") Or (Trim(adR.tKwamok) = "80" Or Trim(adR.tKwamok) = "84") Then
                                        mv112T = mv112T + RoundD(usAmt * 0.3, 2, False, "")
                                        usJdiv = Left(usJdiv, 1) & "04"
                                    End If
                                    mv112T = mv112T + (usAmt * (adR.kbysR.KiYs(121) / 100))
                                    usAmt = usAmt + mv112T
                                Case "3", "4"
                                    usPiryo = ""
                                    usCode = "ZZZ99087"
                                    usAmt = adR.kbysR.KiYs(87)
                                Case "5", "6"
                                    usPiryo = ""
                                    usCode = "ZZZ99088"
                                    usAmt = adR.kbysR.KiYs(88)
                                Case Else
                                    Exit Sub
                            End Select

                            ' The stage digit "1" marks this line as an admission-day charge.
                            usJdiv = "1" & Mid(usJdiv, 2, 2)
                            '입원환산
                            usAmt = RoundD(usAmt * (adR.kbysR.KiYs(71) / 100), 2, False, "")

                            If AddHanbangClaimItem(usCode, adR.jrR, jyR, True, usAmt, usJdiv, 0, 0 _
                                  , FmcNo, itR.dpCode, False, "0", usPiryo, itR.Jinchal, False, Nothing, Nothing, Nothing, Nothing, "", "", "", "", "") Then
                                Dim jyRCnt As Integer = UBound(adR.jyR) + 1
                                ReDim Preserve adR.jyR(jyRCnt)
                                adR.jyR(jyRCnt) = jyR
                            End If
                        Else
                            ' This branch covers every other billable day. Amounts are reduced by
                            ' how many days have been counted, and entry 71 is not applied to
                            ' them.
                            mv112T = 0
                            Select Case UCase(adR.jrR.Chojae)
                                Case "1", "2"        '보호2인 가산
                                    '2002.08.06
                                    itR.Ibwonilsu += 1
                                    ' The counter was raised just above, so today is included in
                                    ' the tiers below: the 15th day still bills in full, and the
                                    ' 16th is reduced.
                                    If Trim(adR.jrR.Ymd) >= "20040801" And UCase(Trim(WorkRecords(CInt(adR.jrR.Saup)).kSetup4)) = "Y" Then
                                        usCode = "ZZZ99194"
                                        usAmt = adR.kbysR.KiYs(194)
                                    Else
                                        usCode = "ZZZ99065"
                                        usAmt = adR.kbysR.KiYs(65)
                                    End If
                                    ' Under the Setup flag, this branch catches every Yuhyung up
                                    ' to "05" in string order, including "01", "04" and "05". That
                                    ' is why the 15/30-day tiers below apply to those types only
                                    ' when the flag is off or before the cutoff. Days 1 to 180
                                    ' bill in full, days 181 to 360 at 0.95 with stage "6", and
                                    ' later days at 0.9 with stage "7".
                                    If Trim(adR.jrR.Ymd) >= "20040801" And UCase(WorkRecords(CInt(adR.jrR.Saup)).kSetup4) = "Y" And Trim(adR.jrR.Yuhyung) <= "05" Then
                                        ' After the later cutoff, It5 "1" with It6 "0" or "3"
                                        ' skips every reduction, so the full amount is kept.
                                        If (Trim(adR.jrR.Ymd) >= "20050701" And Trim(itR.It5) = "1" And (Trim(itR.It6) = "0" Or Trim(itR.It6) = "3")) Then

                                        ElseIf itR.Ibwonilsu < 181 Then
                                            usAmt = usAmt
                                        ElseIf itR.Ibwonilsu < 361 Then
                                            usAmt = RoundD((usAmt * 0.95), 2, False, "")
                                            usJdiv = "6" & Mid(usJdiv, 2, 2)
                                        ElseIf itR.Ibwonilsu > 360 Then
                                            usAmt = RoundD((usAmt * 0.9), 2, False, "")
                                            usJdiv = "7" & Mid(usJdiv, 2, 2)
                                        Else
                                        End If

                                    ElseIf Trim(adR.jrR.Yuhyung) = "01" Or Trim(adR.jrR.Yuhyung) = "05" _
                                       Or Trim(adR.jrR.Yuhyung) = "09" Or (Trim(adR.jrR.Yuhyung) = "04" And _
                                                                          Not (Trim(adR.jrR.Gongsang) = "1" Or Trim(adR.jrR.Gongsang) = "8" Or Trim(adR.jrR.Gongsang) = "9")) Then  '2004.0.7.23 유형 091 변경 '뮤한 유형 (04)일때 95년 이후 입사(연장)은 제외. 2004.08.13'

                                        ' This branch applies to Yuhyung "01", "05" or "09", or
                                        ' "04" whose Gongsang is not 1, 8 or 9. Days 1 to 15 bill
                                        ' in full, days 16 to 30 at 0.9 with stage "8", and later
                                        ' days at 0.85 with stage "9". For example, a base of
                                        ' 10000 on day 20 becomes 9000 with usJdiv "800".
                                        If (Trim(adR.jrR.Ymd) >= "20050701" And Trim(itR.It5) = "1" And (Trim(itR.It6) = "0" Or Trim(itR.It6) = "3")) Then
                                            '2014.02.28 : 장기요양 대상자는 제외 (5290871) 소득기준, 급여기간설정, 마지막조회조건
                                        ElseIf itR.Ibwonilsu < 16 Then
                                            usAmt = usAmt
                                        ElseIf itR.Ibwonilsu < 31 Then
                                            usAmt = RoundD((usAmt * 0.9), 2, False, "")
                                            usJdiv = "8" & Mid(usJdiv, 2, 2)
                                        ElseIf itR.Ibwonilsu > 30 Then
                                            usAmt = RoundD((usAmt * 0.85), 2, False, "")
                                            usJdiv = "9" & Mid(usJdiv, 2, 2)
                                        Else
                                        End If
                                    ElseIf Trim(adR.jrR.Yuhyung) = "07" Then
                                        ' Yuhyung "07" has no It5/It6 exemption. It uses the
                                        ' 180/360 tiers under the flag after the cutoff, and
                                        ' otherwise the 50/150 tiers at 0.9 and 0.85.
                                        If Trim(adR.jrR.Ymd) >= "20040801" And UCase(Trim(WorkRecords(CInt(adR.jrR.Saup)).kSetup4)) = "Y" Then
                                            If itR.Ibwonilsu < 181 Then
                                                usAmt = usAmt
                                            ElseIf itR.Ibwonilsu < 361 Then
                                                usAmt = RoundD((usAmt * 0.95), 2, False, "")
                                                usJdiv = "6" & Mid(usJdiv, 2, 2)
                                            ElseIf itR.Ibwonilsu > 360 Then
                                                usAmt = RoundD((usAmt * 0.9), 2, False, "")
                                                usJdiv = "7" & Mid(usJdiv, 2, 2)
                                            Else
                                            End If
                                        Else
                                            If itR.Ibwonilsu < 51 Then
                                                usAmt = usAmt
                                            ElseIf itR.Ibwonilsu < 151 Then
                                                usAmt = RoundD((usAmt * 0.9), 2, False, "")
                                                usJdiv = "8" & Mid(usJdiv, 2, 2)
                                            ElseIf itR.Ibwonilsu > 150 Then
                                                usAmt = RoundD((usAmt * 0.85), 2, False, "")
                                                usJdiv = "9" & Mid(usJdiv, 2, 2)
                                            Else
                                            End If
                                        End If
                                    ElseIf Trim(adR.jrR.Yuhyung) = "08" _
                                       Or (Trim(adR.jrR.Yuhyung) = "04" And (Trim(adR.jrR.Gongsang) = "1" Or Trim(adR.jrR.Gongsang) = "8" Or Trim(adR.jrR.Gongsang) = "9")) Then   '2004.08.13
                                        ' Yuhyung "08", or "04" with Gongsang 1, 8 or 9, is tiered
                                        ' exactly like "07". Any Yuhyung not matched in this chain
                                        ' gets no reduction.
                                        If Trim(adR.jrR.Ymd) >= "20040801" And UCase(Trim(WorkRecords(CInt(adR.jrR.Saup)).kSetup4)) = "Y" Then
                                            If itR.Ibwonilsu < 181 Then
                                                usAmt = usAmt
                                            ElseIf itR.Ibwonilsu < 361 Then
                                                usAmt = RoundD((usAmt * 0.95), 2, False, "")
                                                usJdiv = "6" & Mid(usJdiv, 2, 2)
                                            ElseIf itR.Ibwonilsu > 360 Then
                                                usAmt = RoundD((usAmt * 0.9), 2, False, "")
                                                usJdiv = "7" & Mid(usJdiv, 2, 2)
                                            Else
                                            End If
                                        Else
                                            If itR.Ibwonilsu < 51 Then
                                                usAmt = usAmt
                                            ElseIf itR.Ibwonilsu < 151 Then
                                                usAmt = RoundD((usAmt * 0.9), 2, False, "")
                                                usJdiv = "8" & Mid(usJdiv, 2, 2)
                                            ElseIf itR.Ibwonilsu > 150 Then
                                                usAmt = RoundD((usAmt * 0.85), 2, False, "")
                                                usJdiv = "9" & Mid(usJdiv, 2, 2)
                                            Else
                                            End If
                                        End If
                                    End If

                                    '2002.08
                                    If (adR.swR.Nai > 0 And adR.swR.Nai < 5) Or _
                                        (Trim(adR.Kwamok) = "80" Or Trim(adR.Kwamok) = "84") Or (Trim(adR.tKwamok) = "80" Or Trim(adR.tKwamok) = "84") Then
                                        ' The surcharge and entry 121 are applied after the
                                        ' reduction, so they scale the reduced amount. "04"
                                        ' replaces only the last two characters, so "800" becomes
                                        ' "804". For example, day 20 at 10000 gives 9000; age 2
                                        ' adds 2700 and entry 121 = 10 adds 900, so the amount is
                                        ' 12600.
                                        mv112T = mv112T + RoundD((usAmt * 0.3), 2, False, "")
                                        usJdiv = Left(usJdiv, 1) & "04"
                                    End If
                                    mv112T = mv112T + (usAmt * (adR.kbysR.KiYs(121) / 100))
                                    usAmt = usAmt + mv112T
                                Case "3", "4"
                                    usPiryo = ""
                                    ' Chojae "3" and "4" raise both Ibwonilsu and Icuilsu, but the
                                    ' tiers count Icuilsu only. There is no flag-based 180/360
                                    ' path, no exemption, no surcharge and no entry 121.
                                    itR.Ibwonilsu += 1
                                    itR.Icuilsu += 1
                                    usCode = "ZZZ99087"
                                    usAmt = adR.kbysR.KiYs(87)
                                    '2002.08.06
                                    If Trim(adR.jrR.Yuhyung) = "01" Or Trim(adR.jrR.Yuhyung) = "05" _
                                       Or Trim(adR.jrR.Yuhyung) = "09" Or (Trim(adR.jrR.Yuhyung) = "04" And _
                                                                          Not (Trim(adR.jrR.Gongsang) = "1" Or Trim(adR.jrR.Gongsang) = "8" Or Trim(adR.jrR.Gongsang) = "9")) Then  '2004.07.23 유형 091 변경'뮤한 유형 (04)일때 95년 이후 입사(연장)은 제외. 2004.08.13'
                                        ' This uses the same 15/30-day tiers and stage digits as
                                        ' the ordinary path, applied to Icuilsu.
                                        If itR.Icuilsu < 16 Then
                                            usAmt = usAmt
                                        ElseIf itR.Icuilsu < 31 Then
                                            usAmt = RoundD((usAmt * 0.9), 2, False, "")
                                            usJdiv = "8" & Mid(usJdiv, 2, 2)
                                        ElseIf itR.Icuilsu > 30 Then
                                            usAmt = RoundD((usAmt * 0.85), 2, False, "")
                                            usJdiv = "9" & Mid(usJdiv, 2, 2)
                                        Else
                                        End If
                                    ElseIf Trim(adR.jrR.Yuhyung) = "07" Then
                                        ' Yuhyung "07" uses the 50/150-day tiers on Icuilsu with
                                        ' no Setup-flag check.
                                        If itR.Icuilsu < 51 Then
                                            usAmt = usAmt
                                        ElseIf itR.Icuilsu < 151 Then
                                            usAmt = RoundD((usAmt * 0.9), 2, False, "")
                                            usJdiv = "8" & Mid(usJdiv, 2, 2)
                                        ElseIf itR.Icuilsu > 150 Then
                                            usAmt = RoundD((usAmt * 0.85), 2, False, "")
                                            usJdiv = "9" & Mid(usJdiv, 2, 2)
                                        Else
                                        End If
                                    ElseIf Trim(adR.jrR.Yuhyung) = "08" _
                                       Or (Trim(adR.jrR.Yuhyung) = "04" And (Trim(adR.jrR.Gongsang) = "1" Or Trim(adR.jrR.Gongsang) = "8" Or Trim(adR.jrR.Gongsang) = "9")) Then
                                        ' Yuhyung "08", or "04" with Gongsang 1, 8 or 9, uses the
                                        ' 50/150-day tiers on Icuilsu. Any other Yuhyung keeps the
                                        ' full entry 87 amount.
                                        If itR.Icuilsu < 51 Then
                                            usAmt = usAmt
                                        ElseIf itR.Icuilsu < 151 Then
                                            usAmt = RoundD((usAmt * 0.9), 2, False, "")
                                            usJdiv = "8" & Mid(usJdiv, 2, 2)
                                        ElseIf itR.Icuilsu > 150 Then
                                            usAmt = RoundD((usAmt * 0.85), 2, False, "")
                                            usJdiv = "9" & Mid(usJdiv, 2, 2)
                                        Else
                                        End If
                                        '2002.08
                                    Else
                                    End If

                                Case "5", "6"        '계속관리
                                    usPiryo = ""
                                    ' Chojae "5" and "6" mirror "3" and "4", but keep their own
                                    ' counter Isoilsu and use rate entry 88.
                                    itR.Ibwonilsu += 1
                                    itR.Isoilsu += 1
                                    usCode = "ZZZ99088"
                                    usAmt = adR.kbysR.KiYs(88)
                                    '2002.08.06
                                    If Trim(adR.jrR.Yuhyung) = "01" Or Trim(adR.jrR.Yuhyung) = "05" _
                                       Or Trim(adR.jrR.Yuhyung) = "09" Or (Trim(adR.jrR.Yuhyung) = "04" And _
                                                                          Not (Trim(adR.jrR.Gongsang) = "1" Or Trim(adR.jrR.Gongsang) = "8" Or Trim(adR.jrR.Gongsang) = "9")) Then '2004.07.23 유형 091 변경'뮤한 유형 (04)일때 95년 이후 입사(연장)은 제외. 2004.08.13'
                                        ' This uses the same 15/30-day tiers as above, applied to
                                        ' Isoilsu.
                                        If itR.Isoilsu < 16 Then
                                            usAmt = usAmt
                                        ElseIf itR.Isoilsu < 31 Then
                                            usAmt = RoundD((usAmt * 0.9), 2, False, "")
                                            usJdiv = "8" & Mid(usJdiv, 2, 2)
                                        ElseIf itR.Isoilsu > 30 Then
                                            usAmt = RoundD((usAmt * 0.85), 2, False, "")
                                            usJdiv = "9" & Mid(usJdiv, 2, 2)
                                        Else
                                        End If
                                    ElseIf Trim(adR.jrR.Yuhyung) = "07" Then
                                        ' Yuhyung "07" uses the 50/150-day tiers on Isoilsu.
                                        If itR.Isoilsu < 51 Then
                                            usAmt = usAmt
                                        ElseIf itR.Isoilsu < 151 Then
                                            usAmt = RoundD((usAmt * 0.9), 2, False, "")
                                            usJdiv = "8" & Mid(usJdiv, 2, 2)
                                        ElseIf itR.Isoilsu > 150 Then
                                            usAmt = RoundD((usAmt * 0.85), 2, False, "")
                                            usJdiv = "9" & Mid(usJdiv, 2, 2)
                                        Else
                                        End If
                                    ElseIf Trim(adR.jrR.Yuhyung) = "08" _
                                       Or (Trim(adR.jrR.Yuhyung) = "04" And (Trim(adR.jrR.Gongsang) = "1" Or Trim(adR.jrR.Gongsang) = "8" Or Trim(adR.jrR.Gongsang) = "9")) Then
                                        ' Yuhyung "08", or "04" with Gongsang 1, 8 or 9, uses the
                                        ' 50/150-day tiers on Isoilsu; any other type keeps the
                                        ' full amount.
                                        If itR.Isoilsu < 51 Then
                                            usAmt = usAmt
                                        ElseIf itR.Isoilsu < 151 Then
                                            usAmt = RoundD((usAmt * 0.9), 2, False, "")
                                            usJdiv = "8" & Mid(usJdiv, 2, 2)
                                        ElseIf itR.Isoilsu > 150 Then
                                            usAmt = RoundD((usAmt * 0.85), 2, False, "")
                                            usJdiv = "9" & Mid(usJdiv, 2, 2)
                                        Else
                                        End If
                                    Else
                                    End If
                                Case Else
                                    ' An unrecognised Chojae leaves without billing and without
                                    ' changing any counter on this path.
                                    Exit Sub
                            End Select

                            ' All three Chojae groups of the ordinary-day path share this append.
                            ' The amount is passed as it stands after tiering and surcharges.
                            If AddHanbangClaimItem(usCode, adR.jrR, jyR, True, usAmt, usJdiv, 0, 0 _
                                 , FmcNo, itR.dpCode, False, "0", usPiryo, itR.Jinchal, False, Nothing, Nothing, Nothing, Nothing, "", "", "", "", "") Then
                                Dim jyRCnt As Integer = UBound(adR.jyR) + 1
                                ReDim Preserve adR.jyR(jyRCnt)
                                adR.jyR(jyRCnt) = jyR
                            End If
                        End If
                    End If
            End Select
        End If
    End Sub
#End Region

End Class
