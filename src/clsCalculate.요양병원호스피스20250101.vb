' Builds one day's inpatient fee code for a patient and appends the resulting jyRecord to adR.jyR.
' The code is made of a three-letter base chosen by Chojae and Etc7, then a detail or grade digit,
' then a check digit, and it may get a three-digit suffix taken from a1. itR.wDrgIlsu grows by one
' on most calls, so the over-60 rule depends on how many earlier calls were counted. ysAdd fills
' jyR, and when it returns False no record is added.
Option Strict Off
Option Explicit On
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon
Partial Public Class clsCalculate

    ''' <summary>
    ''' ibwonAdd matters only for the early-morning admission case. adR.jyR must already be
    ''' dimensioned, because UBound is taken on it before each append.
    ''' </summary>
    Private Sub 요양병원호스피스20250101(ByRef adR As calculateDateRecord, ByRef itR As ittRecord, Optional ByRef ibwonAdd As Boolean = False)

        Dim a1 As String = "", wDrgs As String = Trim(adR.jrR.Chojae)
        Dim wDrgGrade As String = "", wDrgHangMok As String, wDrgDetail As String, wDrgHangDetail As String, wDrgCheck As String
        Dim jYCnt As Integer
        Dim jyR As jyRecord = Nothing
        Dim sbDrg As String
        Dim jinTimes As Integer, jinTimeCheck As Boolean

        ' sbDrg is "05" when It12 has any non-blank text, and it is passed to every ysAdd call
        ' below.
        sbDrg = If(Trim(itR.It12) <> "", "05", "") '반복산정구분

        wDrgGrade = adR.hinfoR.wdrgGrade
        ' Any grade outside 1 to 2 becomes "0" through implicit conversion under Option Strict
        ' Off, so the later Selects see only "0", "1" or "2".
        If myVal(wDrgGrade) < 1 Or myVal(wDrgGrade) > 2 Then wDrgGrade = 0  '1등급,2등급
        wDrgCheck = adR.hinfoR.wdrgCheck2
        ' The check digit keeps wdrgCheck2 only when wdrgCheck1 is "1" and the value is 1 or 2;
        ' otherwise it is "0".
        If Trim(adR.hinfoR.wdrgCheck1) = "1" Then '항생제 사용여부
            If myVal(wDrgCheck) < 1 Or myVal(wDrgCheck) > 2 Then wDrgCheck = 0
        Else
            wDrgCheck = "0"
        End If
        ' It23 picks a band of detail digits, with the grade adding 0, 1 or 2 within the band: "1"
        ' gives 6 to 8, "2" and "3" give 3 to 5, and anything else gives 0 to 2. Etc15 "1" or
        ' Chojae "7" forces the lowest digit of the band.
        Select Case Trim(itR.It23)
            Case "1"
                Select Case Trim(wDrgGrade)
                    Case "1"
                        wDrgDetail = "7"
                    Case "2"
                        wDrgDetail = "8"
                    Case Else
                        wDrgDetail = "6"
                End Select
                '100인 이상
                If Trim(adR.jrR.Etc15) = "1" Or Trim(wDrgs) = "7" Then
                    wDrgDetail = "6"
                End If
            Case "2", "3"
                Select Case Trim(wDrgGrade)
                    Case "1"
                        wDrgDetail = "4"
                    Case "2"
                        wDrgDetail = "5"
                    Case Else
                        wDrgDetail = "3"
                End Select
                '100인 이상
                If Trim(adR.jrR.Etc15) = "1" Or Trim(wDrgs) = "7" Then
                    wDrgDetail = "3"
                End If
            Case Else
                Select Case Trim(wDrgGrade)
                    Case "1"
                        wDrgDetail = "1"
                    Case "2"
                        wDrgDetail = "2"
                    Case Else
                        wDrgDetail = "0"
                End Select
                '100인 이상
                If Trim(adR.jrR.Etc15) = "1" Or Trim(wDrgs) = "7" Then
                    wDrgDetail = "0"
                End If
        End Select
        ' Example: Chojae "1", It23 "1", grade "2", check "1", with Etc15 and Etc7 not "1", gives
        ' "IW1" + "8" + "1" = "IW181". Groups 3 to 6 use the grade rather than the detail digit.
        Select Case UCase(wDrgs)
            Case "1", "2", "A"
                If Trim(adR.jrR.Etc15) = "1" Then wDrgCheck = "8" '요양병원인 경우
                wDrgHangMok = "IW100" '급성기치료 입원수가(인원배치군)
                If Trim(adR.jrR.Etc7) = "1" Then '신규기관
                    wDrgHangMok = "IW400"
                End If
                wDrgHangMok = Left(wDrgHangMok, 3) + wDrgDetail + wDrgCheck
            Case "3", "4"
                wDrgHangMok = "IW300" '회복기치료 입원수가(인원배치군)
                If Trim(adR.jrR.Etc7) = "1" Then '신규기관
                    wDrgHangMok = "IW600"
                End If

                wDrgHangMok = Left(wDrgHangMok, 3) + wDrgGrade + wDrgCheck
            Case "5", "6"
                If Trim(adR.jrR.Etc15) = "1" Then wDrgCheck = "8" '요양병원인 경우
                wDrgHangMok = "IW200" '의존성비의존성치료 입원수가(인원배치군)
                If Trim(adR.jrR.Etc7) = "1" Then '신규기관
                    wDrgHangMok = "IW500"
                End If

                wDrgHangMok = Left(wDrgHangMok, 3) + wDrgGrade + wDrgCheck
            Case "7"
                wDrgHangMok = "IW100" '급성기치료 입원수가(인원배치군)
                If Trim(adR.jrR.Etc7) = "1" Then '신규기관
                    wDrgHangMok = "IW400"
                End If
                wDrgHangMok = Left(wDrgHangMok, 3) + wDrgDetail + "9"
            Case Else
                ' An unrecognised Chojae still counts the day but produces no record.
                itR.wDrgIlsu += 1
                Exit Sub
        End Select
        Select Case UCase(wDrgs)
            Case "7" '100인이상조건
                itR.wDrgIlsu += 1 '정산기간 증가
            Case Else
                ' a1 starts as "000" and each rule below replaces only its first digit, so at most
                ' one suffix of 100, 200, 300 or 400 is applied.
                a1 = "000" '100%50%구분
                '총입원기간이 60일을 초과하는 환자에 대한 50% 감산
                If Trim(itR.Gubun) = "2" And (Trim(itR.Teymd) = adR.jrR.Ymd) And (Trim(itR.Tetime) >= "1800") Then
                    If Trim(itR.It10) = Trim(itR.Ibymd) And Trim(itR.Ibymd) = Trim(itR.Teymd) Then '시술실, 분만실, 수술실 이용후 바로 퇴원
                    Else
                        '요양병원제외
                        If Trim(adR.jrR.Etc15) = "1" Then Exit Sub
                        ' A discharge at or after 18:00 on this date adds a record with a "200"
                        ' suffix and returns without raising wDrgIlsu. When Etc15 is "1", nothing
                        ' is added.
                        a1 = "2" + Mid(a1, 2, 2)
                        If myVal(a1) > 0 Then wDrgHangMok = Left(wDrgHangMok, 5) + Left(a1, 3) '50%,0% 감산구분
                        If Not ysAdd(wDrgHangMok, adR.jrR, jyR, False, 0, "000", 0, 0, sbDrg, itR.dpCode, False, "0", "", itR.Jinchal, False, 0, False, False, Nothing, 0, True, itR.It23) Then Exit Sub
                        ' ReDim Preserve grows the array by one slot and keeps the earlier
                        ' entries, so the new record lands at the old upper bound plus one.
                        jYCnt = UBound(adR.jyR) + 1
                        ReDim Preserve adR.jyR(jYCnt)
                        adR.jyR(jYCnt) = jyR
                        Exit Sub
                    End If
                End If
                '입원일
                If Trim(itR.Ibymd) = adR.jrR.Ymd And (Trim(itR.Ibtime) <> "" And Trim(itR.Ibtime) < "0601") And ibwonAdd = True Then '당일 06시이전 입원
                    ' An admission before 06:01 on this date, with ibwonAdd set, yields a "100"
                    ' suffix, for example "IW181100", and skips the day count.
                    a1 = "1" + Mid(a1, 2, 2)
                    If myVal(a1) > 0 Then wDrgHangMok = Left(wDrgHangMok, 5) + Left(a1, 3) '50%,0% 감산구분
                    If Not ysAdd(wDrgHangMok, adR.jrR, jyR, False, 0, "000", 0, 0, sbDrg, itR.dpCode, False, "0", "", itR.Jinchal, False, 0, False, False, Nothing, 0, True, itR.It23) Then Exit Sub
                    jYCnt = UBound(adR.jyR) + 1
                    ReDim Preserve adR.jyR(jYCnt)
                    adR.jyR(jYCnt) = jyR
                    Exit Sub
                End If
                '퇴원일
                jinTimeCheck = False
                ' A same-day admission and discharge is judged by the span getTimes returns: below
                ' 6 gives no record, 6 up to 12 gives a "300" suffix, and 12 or more gives no
                ' suffix. The span is checked only when both times are four numeric characters.
                If (Trim(itR.Ibymd) = Trim(itR.Teymd)) And Trim(itR.Gubun) = "2" Then '입원 퇴원 같을때 시간 체크
                    If IsNumeric(itR.Ibtime) And IsNumeric(itR.Tetime) And Len(itR.Ibtime) = 4 And Len(itR.Tetime) = 4 Then
                        jinTimes = getTimes(itR.Ibymd & itR.Ibtime & "01", itR.Teymd & itR.Tetime & "01")
                        If jinTimes < 6 Then Exit Sub '환자진료시간이 6시간미만
                        If jinTimes >= 6 And jinTimes < 12 Then
                            a1 = "3" + Mid(a1, 2, 2)
                        End If
                        jinTimeCheck = True
                    End If
                End If
                ' jinTimeCheck stops this exit from cancelling a same-day stay that already passed
                ' the span check.
                If Trim(itR.Teymd) = Trim(adR.jrR.Ymd) And (Trim(itR.Tetime) <> "" And Trim(itR.Tetime) < "1800") And Trim(itR.Gubun) = "2" And Not jinTimeCheck Then '퇴원시간 6시이전 경우 적용안함
                    Exit Sub
                End If
                itR.wDrgIlsu += 1 '정산기간 증가
                wDrgHangDetail = UCase(wDrgs) '입원실 타입구분
                If wDrgHangDetail = "1" OrElse wDrgHangDetail = "2" OrElse wDrgHangDetail = "5" OrElse wDrgHangDetail = "6" Then
                    ' In groups 1, 2, 5 and 6, the 61st counted day and later get "400", for
                    ' example "IW181400", unless Etc15 is "1".
                    If itR.wDrgIlsu > 60 Then
                        '요양병원 제외
                        If Not Trim(adR.jrR.Etc15) = "1" Then
                            a1 = "4" + Mid(a1, 2, 2)
                        End If
                    End If
                End If
        End Select
        ' Left(wDrgHangMok, 5) drops any earlier suffix before appending a1. The Chojae "7" path
        ' reaches here without any rule touching a1.
        If myVal(a1) > 0 Then wDrgHangMok = Left(wDrgHangMok, 5) + Left(a1, 3) '50%,0% 감산구분
        ' A False result from ysAdd leaves adR.jyR unchanged, even though the day count may
        ' already have been raised.
        If Not ysAdd(wDrgHangMok, adR.jrR, jyR, False, 0, "000", 0, 0, sbDrg, itR.dpCode, False, "0", "", itR.Jinchal, False, 0, False, False, Nothing, 0, True, itR.It23) Then GoTo EndPart
        jYCnt = UBound(adR.jyR) + 1
        ReDim Preserve adR.jyR(jYCnt)
        adR.jyR(jYCnt) = jyR
EndPart:
        Exit Sub
    End Sub

End Class
