' Picks one daily charge code for the date adR.jrR.Ymd, prices it through ysAdd and appends the
' result to adR.jyR, while advancing the day counters in itR (Ibwonilsu, wDrgIlsu, Icuilsu,
' Isoilsu). Control takes one of three paths: the lDrg path, which starts from adR.adrgCode; the
' wDrg path, which builds a W-prefixed code from hospital settings; or the general path at
' Ibwon_General, which chooses by ysJu, the site's kSetup10 and kSetup4 flags, and It23. A path
' may hand the day to another method and return, count the day without charging it, or settle on a
' five-character base code plus the three-character 연장입원코드적용 suffix. The counters persist in itR
' between calls and feed the day-count bands, so the bands assume one call per charged date.
Option Strict Off
Option Explicit On

Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon

Partial Public Class clsCalculate

    ''' <summary>
    ''' adR supplies the date record jrR (Ymd, Saup, Chojae, Yuhyung and more), hinfoR and the
    ''' output array jyR; itR supplies the Ibymd/Ibtime and Teymd/Tetime stamps, Gubun, It23 and the
    ''' running counters, which are updated in place. lDrg and wDrg select the first two paths when
    ''' "Y". wDrgAdd lets ysJu "3"/"4" fall back to "1"/"2". Drg requests the extra-cost fields
    ''' after a general code. notIlsuPlus stops the general path from adding to Ibwonilsu. ibwonAdd
    ''' must be True for an Ibtime before "0601" to earn the "1" suffix.
    ''' </summary>
    Private Sub ibwonCode20240101(ByRef adR As calculateDateRecord, ByRef itR As ittRecord, Optional ByRef ibwonAdd As Boolean = False, Optional ByRef lDrg As String = "", Optional ByRef wDrg As String = "", Optional ByRef wDrgAdd As String = "", Optional ByRef Drg As String = "", Optional ByVal notIlsuPlus As Boolean = False)
        ' Code under construction: five base characters, to which the 연장입원코드적용 suffix may be
        ' appended before the code is handed to ysAdd.
        Dim tmpIbwonCode As String
        ' The same record is passed to every ysAdd call; each path appends at most one row per
        ' call, so jy is stored once at most.
        Dim jy As jyRecord : jy = New jyRecord
        ' Whole hours between the Ibymd/Ibtime and Teymd/Tetime stamps; it is measured only for
        ' stays whose two dates are equal.
        Dim drgTime As Long
        Dim drgTime1 As Date
        Dim drgTime2 As Date
        ' Set once a same-date stay has been measured at six hours or more; while True it blocks
        ' the before-18:00 rule that would otherwise end the call without a code.
        Dim drgFlag As Boolean
        ' Upper bound, as yyyyMMdd, for setting spyFlag in the ysJu "5"/"6" branches.
        Dim nextDate As String

        ' The four amounts below are used only in the Drg extra-cost block at the end: raw prices
        ' from jkDangaSeek and the same prices after jumsuDangGaesan.
        Dim drgAddKumak As Double
        Dim drgAddKumak2 As Double
        Dim drgBaseKumak As Double
        Dim drgBaseKumak1 As Double
        Dim drgBaseCode As String
        Dim drgAddName As String = ""
        Dim iCnt As Integer
        ' Three-character suffix. Its first position holds an edge-of-day or day-count mark ("1"
        ' to "5", "8", "9"), the second becomes "9" for the It23 bed case, and the third carries
        ' the swR.Nai mark. A suffix of "000" is never kept on the code.
        Dim 연장입원코드적용 As String = ""

        Dim isKebul As String
        Dim wdrgKebul As String
        Dim ibyMok As String
        Dim nurseGrade As String
        Dim icuGrade As String
        ' Used only for ysJu "7" in the general path, where it is KiYs(63) divided by 100; for
        ' example, 30 gives 0.3. Every other ysAdd call passes 0 in this position.
        Dim krate As Double
        ' Working copy of jrR.Chojae that drives most branches. It is reassigned in two cases ("E"
        ' to "1", and "3"/"4" to "1"/"2") while jrR.Chojae itself stays unchanged.
        Dim ysJu As String = Trim(adR.jrR.Chojae)
        ' Becomes "A" only during the ysJu "5"/"6" code choice. It is then passed to the general
        ' path's edge-of-day calls and to its final ysAdd call, but not to the ysJu "7" call.
        Dim spyFlag As String = ""

        ' In the wDrg path this becomes the fifth code character. It takes wdrgCheck2 only when
        ' wdrgCheck1 is "1" and the value is 1 or 2; otherwise it is "0". Etc15 "1" turns it into
        ' "8" for some ysJu values.
        Dim gigwanumYn As String = "" '기관지원금 적용한 경우 작용한다.

        isKebul = ""
        ' Every ysAdd call below receives isKebul, so a non-blank It12 changes how each charged
        ' row is priced.
        If Trim(itR.It12) <> "" Then isKebul = "05"

        '급여 입원년수 체크
        Dim ibwonSan As String = "0"

        ' Used only in the wDrg path. It holds hinfoR.wdrgGrade when that is 1 or 2, otherwise 0,
        ' which becomes "0" when stored in this String. It selects ibyMok and is itself the fourth
        ' code character for ysJu "3" to "6".
        Dim villageYn As String
        ' Nothing is charged or counted unless either Jaboyn is below "1" and ysJu is not "8", or
        ' Jaboyn or Jr2 is at least "1" and ysJu is "9". These are string comparisons, so a blank
        ' Jaboyn counts as below "1".
        If (Trim(itR.Jaboyn) < "1" And Trim(ysJu) <> "8") Or ((Trim(itR.Jaboyn) >= "1" Or Trim(adR.jrR.Jr2) >= "1") And Trim(ysJu) = "9") Then
            ' Ibymd is read as a number and reformatted, so "20240105" becomes "2024-01-05" and
            ' nextDate becomes "20240108". If Ibymd fails IsDate, nextDate is the charged date
            ' itself, and the later Ymd <= nextDate tests always pass.
            If IsDate(Format(Val(itR.Ibymd), "0000-00-00")) Then
                nextDate = Format(DateAdd("d", 3, Format(Val(itR.Ibymd), "0000-00-00")), "yyyyMMdd")
            Else
                nextDate = adR.jrR.Ymd
            End If
            ' The normalisation is written back into adR.jrR, so the caller sees "0" for any
            ' Gongdong value other than "1".
            If Trim(adR.jrR.Gongdong) <> "1" Then adR.jrR.Gongdong = "0"

            ' From 20240801 at kSetup10 "M" sites, ysJu "E" is handled first. With notIlsuPlus it
            ' becomes "1" and jumps past the lDrg and wDrg paths and the Isoilsu reset. Otherwise
            ' 요양병원임종실입원료 (kSetup4 "Y" with lastRoom "1") or 급성기임종실입원료 (kSetup4 not "Y") takes the
            ' day and this call ends.
            If UCase(WorkRecords(adR.jrR.Saup).kSetup10) = "M" And Trim(adR.jrR.Ymd) >= "20240801" Then
                If UCase(ysJu) = "E" Then
                    If notIlsuPlus = True Then
                        ysJu = "1"
                        GoTo Ibwon_General
                    ElseIf UCase(WorkRecords(adR.jrR.Saup).kSetup4) = "Y" Then
                        ' With kSetup4 "Y" and lastRoom not "1", ysJu stays "E". No Select Case in
                        ' the general path lists "E", so that path ends without a code.
                        If Trim(itR.lastRoom) = "1" Then
                            요양병원임종실입원료(adR, itR, ibwonAdd, notIlsuPlus)
                            Exit Sub
                        End If
                    Else
                        급성기임종실입원료(adR, itR, ibwonAdd, notIlsuPlus)
                        Exit Sub
                    End If
                End If
            End If
            ' At kSetup4 "Y" with Chungymd from 20240501, every day whose ysJu is not "5" to "8"
            ' resets Isoilsu. The Isoilsu bands in the ysJu "5"/"6" branch therefore restart after
            ' any other kind of day.
            If UCase(WorkRecords(adR.jrR.Saup).kSetup4) = "Y" And Trim(itR.Chungymd) >= "20240501" Then
                Select Case UCase(ysJu)
                    Case "5", "6", "7", "8"
                    Case Else
                        itR.Isoilsu = 0
                End Select
            End If
            '장기요양 입원
            If UCase(lDrg) = "Y" And Trim(adR.adrgCode) <> "" Then
                ' The lDrg path runs when lDrg is "Y" and adrgCode is set. It charges adrgCode,
                ' filtered when Etc15 is "1", counts days in Ibwonilsu and marks each appended row
                ' with NotLDRG "1". Every outcome here ends the call, so the wDrg and general
                ' paths never run afterwards.
                If Trim(ysJu) = "9" Then GoTo Ibwon_When_Next '항병동은 보험급여 안한다.
                ' A Gubun "2" stay whose Teymd is today and whose Tetime is before 18:00 is
                ' counted but not charged. The blank test matters because an empty Tetime sorts
                ' below "1800" and would otherwise fall into this case.
                If Trim(itR.Teymd) = Trim(adR.jrR.Ymd) And (Trim(itR.Tetime) <> "" And Trim(itR.Tetime) < "1800") And Trim(itR.Gubun) = "2" Then   '결과적으로 당일 가퇴원인 경우 입원일수 1일 추가로 인식한다.
                    itR.Ibwonilsu = itR.Ibwonilsu + 1
                    Exit Sub
                End If
                tmpIbwonCode = adR.adrgCode
                ' With Etc15 "1" the code is cut to five characters, and characters 4 and 5 are
                ' kept only when allowed. From 20210101 character 4 must be "5" (before that date
                ' "3", "4" or "5"), character 5 must be "6", and anything else becomes "0". For
                ' example, "XYZ36" charged on 20210301 becomes "XYZ06".
                If Trim(adR.jrR.Etc15) = "1" Then '의료보호 간호 8등급 조정 간병 6단계
                    Dim sanjung As String = Mid(adR.adrgCode, 4, 1)
                    Dim sanjung1 As String = Mid(adR.adrgCode, 5, 1)  '간병도 5번째 부터
                    If Trim(adR.jrR.Ymd) >= "20210101" Then
                        Select Case Trim(sanjung)
                            Case "5"
                            Case Else
                                sanjung = "0"
                        End Select
                    Else
                        Select Case Trim(sanjung)
                            Case "3", "4", "5"
                            Case Else
                                sanjung = "0"
                        End Select
                    End If
                    Select Case Trim(sanjung1)
                        Case "6"
                        Case Else
                            sanjung1 = "0"
                    End Select

                    tmpIbwonCode = Left(adR.adrgCode, 3) & sanjung & sanjung1
                End If
                '1. 6시이후 당일 입원하고 가퇴원인 경우 처리루틴
                연장입원코드적용 = "000"
                ' A Gubun "2" stay with Teymd today and Tetime at or after 18:00 counts the day
                ' and takes suffix "2". ysJu "7" skips the whole lDrg path at this point, without
                ' being counted or charged.
                If Trim(itR.Gubun) = "2" And Trim(itR.Teymd) = Trim(adR.jrR.Ymd) And Trim(itR.Tetime) >= "1800" Then
                    If Trim(ysJu) = "7" Then GoTo Ibwon_When_Next '토요금식대 항목 입원으로 처리.
                    itR.Ibwonilsu = itR.Ibwonilsu + 1
                    연장입원코드적용 = "2" & Mid(연장입원코드적용, 2, 2)
                    ' An It23 between 9 and 14 (read by Val) puts "9" in the suffix's second
                    ' position unless deferBed is "1", so "200" becomes "290". The same rule
                    ' recurs wherever this pattern appears below.
                    If Val(itR.It23) >= 9 And Val(itR.It23) <= 14 And Trim(itR.deferBed) <> "1" Then
                        연장입원코드적용 = Left(연장입원코드적용, 1) & "9" & Mid(연장입원코드적용, 3, 1)
                    End If
                    ' Once any position holds a non-zero digit, Val of the suffix is positive, so
                    ' the code becomes its first five characters followed by the suffix, e.g.
                    ' "XYZ06" plus "290" gives "XYZ06290".
                    If Val(연장입원코드적용) > 0 Then tmpIbwonCode = Left(tmpIbwonCode, 5) & Left(연장입원코드적용, 3)
                    ' If ysAdd returns False, control jumps to the end and nothing is appended,
                    ' but Ibwonilsu has already been increased for this day.
                    If ysAdd(tmpIbwonCode, adR.jrR, jy, False, 0, "000", 0, 0, isKebul, itR.dpCode, False, "0", "", itR.Jinchal, False, 0, False, False, Nothing, 0, False, itR.It23, "", "", "", "", "", "") = False Then GoTo Ibwon_When_Next
                    ' UBound plus one grows jyR by a single slot and the new last slot receives
                    ' jy. UBound needs jyR to be an allocated array on entry. The same pattern
                    ' appears at every append below.
                    iCnt = UBound(adR.jyR) + 1
                    ReDim Preserve adR.jyR(iCnt)
                    ' NotLDRG is set after ysAdd has filled jy, so the stored row carries it. The
                    ' wDrg and general paths never set it.
                    jy.NotLDRG = "1"
                    adR.jyR(iCnt) = jy
                    Exit Sub
                ElseIf Trim(itR.Ibymd) = adR.jrR.Ymd And (Trim(itR.Ibtime) <> "" And Trim(itR.Ibtime) < "0601") And ibwonAdd = True Then
                    연장입원코드적용 = "1" & Mid(연장입원코드적용, 2, 2)
                    ' This branch covers ibwonAdd True with Ibymd today and an Ibtime from "0000"
                    ' to "0600". It has set suffix "1", and unlike the 18:00 case it does not add
                    ' to Ibwonilsu.
                    If Val(itR.It23) >= 9 And Val(itR.It23) <= 14 And Trim(itR.deferBed) <> "1" Then
                        연장입원코드적용 = Left(연장입원코드적용, 1) & "9" & Mid(연장입원코드적용, 3, 1)
                    End If
                    If Val(연장입원코드적용) > 0 Then tmpIbwonCode = Left(tmpIbwonCode, 5) & Left(연장입원코드적용, 3)
                    If ysAdd(tmpIbwonCode, adR.jrR, jy, False, 0, "000", 0, 0, isKebul, itR.dpCode, False, "0", "", itR.Jinchal, False, 0, False, False, Nothing, 0, False, itR.It23, "", "", "", "", "", "") = False Then GoTo Ibwon_When_Next
                    iCnt = UBound(adR.jyR) + 1
                    ReDim Preserve adR.jyR(iCnt)
                    jy.NotLDRG = "1"
                    adR.jyR(iCnt) = jy
                    Exit Sub
                End If
                ' Ibwonilsu is increased before the band test, so the test includes today.
                itR.Ibwonilsu = itR.Ibwonilsu + 1
                ' For ysJu other than "7", days 181–270 get "3", days 271–360 get "4" and day 361
                ' onward gets "5". For example, the 200th day with It23 "10" and no deferBed
                ' produces suffix "390".
                If Trim(ysJu) <> "7" Then
                    '2. 입원 구간 별 연장입원 처리 루틴
                    If itR.Ibwonilsu > 180 And itR.Ibwonilsu < 271 Then
                        연장입원코드적용 = "3" & Mid(연장입원코드적용, 2, 2)
                    ElseIf itR.Ibwonilsu > 270 And itR.Ibwonilsu < 361 Then
                        연장입원코드적용 = "4" & Mid(연장입원코드적용, 2, 2)
                    ElseIf itR.Ibwonilsu > 360 Then
                        연장입원코드적용 = "5" & Mid(연장입원코드적용, 2, 2)
                    End If
                End If
                If Val(itR.It23) >= 9 And Val(itR.It23) <= 14 And Trim(itR.deferBed) <> "1" Then
                    연장입원코드적용 = Left(연장입원코드적용, 1) & "9" & Mid(연장입원코드적용, 3, 1)
                End If
                If Val(연장입원코드적용) > 0 Then tmpIbwonCode = Left(tmpIbwonCode, 5) & Left(연장입원코드적용, 3)
                If ysAdd(tmpIbwonCode, adR.jrR, jy, False, 0, "000", 0, 0, isKebul, itR.dpCode, False, "0", "", itR.Jinchal, False, 0, False, False, Nothing, 0, False, itR.It23, "", "", "", "", "", "") = False Then GoTo Ibwon_When_Next
                iCnt = UBound(adR.jyR) + 1
                ReDim Preserve adR.jyR(iCnt)
                jy.NotLDRG = "1"
                adR.jyR(iCnt) = jy
                Exit Sub
            ElseIf UCase(wDrg) = "Y" Then
                '일반 입원
                If UCase(WorkRecords(adR.jrR.Saup).kSetup10) = "M" And UCase(WorkRecords(adR.jrR.Saup).kSetup4) = "Y" And Trim(adR.jrR.Ymd) >= "20250101" Then '모병원 인상요인
                    요양병원호스피스20250101(adR, itR, ibwonAdd)
                    ' From 20250101, at sites with kSetup10 "M" and kSetup4 "Y", the whole wDrg
                    ' day is handed to 요양병원호스피스20250101 and nothing else runs here.
                    Exit Sub
                End If

                ' The wDrg path builds a five-character code: a two-letter prefix (the alternate
                ' one when Etc7 is "1"), then wdrgKebul, a room digit and gigwanumYn. It counts
                ' wDrgIlsu instead of Ibwonilsu. wdrgKebul is "3" at kSetup10 "M" sites and "4"
                ' elsewhere.
                If UCase(WorkRecords(adR.jrR.Saup).kSetup10) = "M" Then
                    wdrgKebul = "3"
                Else
                    wdrgKebul = "4"
                End If

                villageYn = adR.hinfoR.wdrgGrade
                ' Values outside 1..2 are replaced by the number 0, which this String holds as
                ' "0". The same applies to gigwanumYn just below.
                If myVal(villageYn) < 1 Or myVal(villageYn) > 2 Then villageYn = 0
                gigwanumYn = adR.hinfoR.wdrgCheck2
                If Trim(adR.hinfoR.wdrgCheck1) = "1" Then
                    If myVal(gigwanumYn) < 1 Or myVal(gigwanumYn) > 2 Then gigwanumYn = 0
                Else
                    gigwanumYn = "0"
                End If


                ' ibyMok combines It23 and villageYn into one digit. It23 "1" gives 6, 7 or 8; "2"
                ' and "3" give 3, 4 or 5; any other It23 gives 0, 1 or 2, for villageYn of other,
                ' 1 or 2 respectively. Etc15 "1" or ysJu "7" pins it to the first digit of each
                ' trio.
                Select Case Trim(itR.It23)
                    Case "1" '일반
                        Select Case Trim(villageYn)
                            Case "1"
                                ibyMok = "7"
                            Case "2"
                                ibyMok = "8"
                            Case Else
                                ibyMok = "6"
                        End Select
                        If Trim(adR.jrR.Etc15) = "1" Or Trim(ysJu) = "7" Then
                            ibyMok = "6"
                        End If
                    Case "2", "3" '2인실, 3인실
                        Select Case Trim(villageYn)
                            Case "1"
                                ibyMok = "4"
                            Case "2"
                                ibyMok = "5"
                            Case Else
                                ibyMok = "3"
                        End Select
                        If Trim(adR.jrR.Etc15) = "1" Or Trim(ysJu) = "7" Then
                            ibyMok = "3"
                        End If
                    Case Else
                        Select Case Trim(villageYn)
                            Case "1"
                                ibyMok = "1"
                            Case "2"
                                ibyMok = "2"
                            Case Else
                                ibyMok = "0"
                        End Select
                        If Trim(adR.jrR.Etc15) = "1" Or Trim(ysJu) = "7" Then
                            ibyMok = "0"
                        End If
                End Select
                ' The fourth character is ibyMok for ysJu "1", "2", "A" and "7", and villageYn for
                ' "3" to "6". Example: ysJu "1" at a kSetup10 "M" site with It23 "1", villageYn
                ' "2" and gigwanumYn "1" gives "WJ" & "3" & "8" & "1" = "WJ381".
                Select Case UCase(ysJu)
                    Case "1", "2", "A" '일반 40%
                        ' Etc15 "1" replaces the last character with "8" here and for ysJu
                        ' "5"/"6", but not for "3"/"4".
                        If Trim(adR.jrR.Etc15) = "1" Then gigwanumYn = "8"
                        tmpIbwonCode = "WJ000"
                        If Trim(adR.jrR.Etc7) = "1" Then tmpIbwonCode = "WM000"
                        tmpIbwonCode = Left(tmpIbwonCode, 2) & wdrgKebul & ibyMok & gigwanumYn
                    Case "3", "4" '2인실, 3인실 60%
                        tmpIbwonCode = "WL000"
                        If Trim(adR.jrR.Etc7) = "1" Then tmpIbwonCode = "WO000"
                        tmpIbwonCode = Left(tmpIbwonCode, 2) & wdrgKebul & villageYn & gigwanumYn
                    Case "5", "6" '4, 5인실 40% 60%
                        If Trim(adR.jrR.Etc15) = "1" Then gigwanumYn = "8"
                        tmpIbwonCode = "WK000"
                        If Trim(adR.jrR.Etc7) = "1" Then tmpIbwonCode = "WN000"
                        tmpIbwonCode = Left(tmpIbwonCode, 2) & wdrgKebul & villageYn & gigwanumYn
                    Case "7" '토요금식대 항목만 입원일수에 포함한다.
                        tmpIbwonCode = "WJ000"
                        If Trim(adR.jrR.Etc7) = "1" Then tmpIbwonCode = "WM000"
                        tmpIbwonCode = Left(tmpIbwonCode, 2) & wdrgKebul & ibyMok & "9"

                    Case Else
                        ' Any other ysJu only counts the day in wDrgIlsu and charges nothing.
                        itR.wDrgIlsu = itR.wDrgIlsu + 1
                        Exit Sub
                End Select

                Select Case UCase(ysJu)
                    ' ysJu "7" counts wDrgIlsu and moves straight to charging. No suffix is set
                    ' for it in this path, so 연장입원코드적용 is still the empty string it was declared
                    ' with.
                    Case "7"
                        itR.wDrgIlsu = itR.wDrgIlsu + 1
                        '입원일수 Update

                    Case Else

                        연장입원코드적용 = "000"
                        ' A Gubun "2" stay with Teymd today at or after 18:00 takes suffix "2"
                        ' without counting wDrgIlsu. The exception is a stay whose It10, Ibymd and
                        ' Teymd are all the same date, which falls to the same-date rules below.
                        ' With Etc15 "1" the call ends with neither a code nor a count.
                        If Trim(itR.Gubun) = "2" And Trim(itR.Teymd) = adR.jrR.Ymd And Trim(itR.Tetime) >= "1800" And Not (Trim(itR.It10) = Trim(itR.Ibymd) And Trim(itR.Ibymd) = Trim(itR.Teymd)) Then
                            If Trim(adR.jrR.Etc15) = "1" Then Exit Sub
                            연장입원코드적용 = "2" & Mid(연장입원코드적용, 2, 2)
                            If myVal(연장입원코드적용) > 0 Then tmpIbwonCode = Left(tmpIbwonCode, 5) & Left(연장입원코드적용, 3)
                            If ysAdd(tmpIbwonCode, adR.jrR, jy, False, 0, "000", 0, 0, isKebul, itR.dpCode, False, "0", "", itR.Jinchal, False, 0, False, False, Nothing, 0, True, itR.It23, "", "", "", "", "", "") = False Then GoTo Ibwon_When_Next
                            iCnt = UBound(adR.jyR) + 1
                            ReDim Preserve adR.jyR(iCnt)
                            adR.jyR(iCnt) = jy
                            Exit Sub
                        ElseIf Trim(itR.Ibymd) = adR.jrR.Ymd And (Trim(itR.Ibtime) <> "" And Trim(itR.Ibtime) < "0601") And ibwonAdd = True Then
                            연장입원코드적용 = "1" & Mid(연장입원코드적용, 2, 2)
                            ' This branch covers ibwonAdd with Ibymd today and Ibtime before
                            ' "0601". It takes suffix "1", and wDrgIlsu is not counted on this day
                            ' either.
                            If myVal(연장입원코드적용) > 0 Then tmpIbwonCode = Left(tmpIbwonCode, 5) & Left(연장입원코드적용, 3)
                            If ysAdd(tmpIbwonCode, adR.jrR, jy, False, 0, "000", 0, 0, isKebul, itR.dpCode, False, "0", "", itR.Jinchal, False, 0, False, False, Nothing, 0, True, itR.It23, "", "", "", "", "", "") = False Then GoTo Ibwon_When_Next
                            iCnt = UBound(adR.jyR) + 1
                            ReDim Preserve adR.jyR(iCnt)
                            adR.jyR(iCnt) = jy
                            Exit Sub
                        Else
                            drgFlag = False
                            ' A same-date Gubun "2" stay with four-digit numeric times is measured
                            ' in whole hours. Under 6 hours ends the call with nothing counted; 6
                            ' to 11 hours sets suffix "3"; 12 hours or more keeps "000". Any stay
                            ' measured here sets drgFlag.
                            If Trim(itR.Ibymd) = Trim(itR.Teymd) And Trim(itR.Gubun) = "2" Then
                                If IsNumeric(itR.Ibtime) And IsNumeric(itR.Tetime) And Len(itR.Ibtime) = 4 And Len(itR.Tetime) = 4 Then
                                    ' Each stamp is built as date, time and "01" seconds, then
                                    ' reformatted: "20240105" and "0900" give "2024-01-05
                                    ' 09:00:01". From 0900 to 1630 is 450 minutes, so drgTime is 7
                                    ' and the suffix becomes "300".
                                    drgTime1 = Format(myVal(itR.Ibymd & itR.Ibtime & "01"), "0000-00-00 00:00:00")
                                    drgTime2 = Format(myVal(itR.Teymd & itR.Tetime & "01"), "0000-00-00 00:00:00")
                                    drgTime = DateDiff("n", drgTime1, drgTime2)
                                    ' Integer division truncates, so 359 minutes gives 5 hours and
                                    ' the call ends at the next test.
                                    drgTime = drgTime \ 60
                                    If drgTime < 6 Then Exit Sub
                                    If drgTime >= 6 And drgTime < 12 Then 연장입원코드적용 = "3" & Mid(연장입원코드적용, 2, 2)
                                    drgFlag = True
                                End If
                            End If
                            ' Without a measured stay, a Gubun "2" stay with Teymd today before
                            ' 18:00 ends the call with nothing counted or charged.
                            If Trim(itR.Teymd) = Trim(adR.jrR.Ymd) And (Trim(itR.Tetime) <> "" And Trim(itR.Tetime) < "1800") And Trim(itR.Gubun) = "2" And drgFlag = False Then Exit Sub
                            ' wDrgIlsu includes today. For ysJu "1", "2", "5" and "6", the 61st
                            ' day onward takes "4" in the first position unless Etc15 is "1",
                            ' replacing any "3" set above.
                            itR.wDrgIlsu = itR.wDrgIlsu + 1
                            Select Case UCase(ysJu)
                                Case "1", "2", "5", "6"
                                    If itR.wDrgIlsu > 60 Then
                                        If Trim(adR.jrR.Etc15) = "1" Then
                                        Else
                                            연장입원코드적용 = "4" & Mid(연장입원코드적용, 2, 2)
                                        End If
                                    End If
                            End Select
                        End If
                End Select

                If myVal(연장입원코드적용) > 0 Then tmpIbwonCode = Left(tmpIbwonCode, 5) & Left(연장입원코드적용, 3)
                ' If ysAdd fails, the call ends with wDrgIlsu already counted and no row appended.
                If ysAdd(tmpIbwonCode, adR.jrR, jy, False, 0, "000", 0, 0, isKebul, itR.dpCode, False, "0", "", itR.Jinchal, False, 0, False, False, Nothing, 0, True, itR.It23, "", "", "", "", "", "") = False Then GoTo Ibwon_When_Next
                iCnt = UBound(adR.jyR) + 1
                ReDim Preserve adR.jyR(iCnt)
                adR.jyR(iCnt) = jy
                Exit Sub
            End If
' The general path is also reached directly for ysJu "E" under notIlsuPlus. ysJu "9" and "A"
' without ibwonAdd receive a fixed code chosen by kSetup10 and kSetup4, and no counter changes.
Ibwon_General:
            If Trim(ysJu) = "9" And ibwonAdd = False Then
                If UCase(WorkRecords(adR.jrR.Saup).kSetup10) = "M" Then
                    If UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
                        tmpIbwonCode = "AH800"
                    Else
                        tmpIbwonCode = "AH700"
                    End If
                Else
                    tmpIbwonCode = "AH900"
                End If
                ' This call takes Jinchal from jrR instead of itR and passes no It23. If ysAdd
                ' fails, control leaves the If block and the call ends with nothing appended.
                If True = ysAdd(tmpIbwonCode, adR.jrR, jy, False, 0, "000", 0, 0, isKebul, itR.dpCode, False, "0", "", adR.jrR.Jinchal, False, 0, False, False, Nothing, 0, False, "", "", "", "", "", "", "") Then
                    iCnt = UBound(adR.jyR) + 1
                    ReDim Preserve adR.jyR(iCnt)
                    adR.jyR(iCnt) = jy
                    Exit Sub
                End If

            ElseIf Trim(ysJu) = "A" And ibwonAdd = False Then

                If UCase(WorkRecords(adR.jrR.Saup).kSetup10) = "M" Then
                    If UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
                        ' With kSetup4 "Y", the code comes from LDRGGradeAdded applied to "AF500"
                        ' with hinfoR and the charged date.
                        tmpIbwonCode = LDRGGradeAdded(adR.hinfoR, "AF500", adR.jrR.Ymd, "", False, "")
                    Else
                        tmpIbwonCode = "AF300"
                    End If
                Else
                    tmpIbwonCode = "AF400"
                End If

                If True = ysAdd(tmpIbwonCode, adR.jrR, jy, False, 0, "000", 0, 0, isKebul, itR.dpCode, False, "0", "", itR.Jinchal, False, 0, False, False, Nothing, 0, False, "", "", "", "", "", "", "") Then
                    iCnt = UBound(adR.jyR) + 1
                    ReDim Preserve adR.jyR(iCnt)
                    adR.jyR(iCnt) = jy
                    Exit Sub
                End If
            Else
                ' Here drgFlag marks a same-date stay (It10, Ibymd and Teymd equal, Gubun "2")
                ' that lasted at least six hours; no six-to-eleven-hour suffix is set in this
                ' path. Shorter stays end the call uncounted. Stays without valid four-digit times
                ' end the call unless It20 is "1".
                drgFlag = False '코드 적용할거냐? 안할거냐
                If Trim(itR.Ibymd) = Trim(itR.Teymd) And Trim(itR.Gubun) = "2" And Trim(itR.It10) = Trim(itR.Ibymd) And Trim(itR.Ibymd) = Trim(itR.Teymd) Then
                    If IsNumeric(itR.Ibtime) And IsNumeric(itR.Tetime) And Len(itR.Ibtime) = 4 And Len(itR.Tetime) = 4 Then
                        drgTime1 = Format(myVal(itR.Ibymd & itR.Ibtime & "01"), "0000-00-00 00:00:00")
                        drgTime2 = Format(myVal(itR.Teymd & itR.Tetime & "01"), "0000-00-00 00:00:00")
                        drgTime = DateDiff("n", drgTime1, drgTime2)
                        drgTime = drgTime \ 60
                        If drgTime < 6 Then Exit Sub
                        drgFlag = True
                    Else
                        If Trim(itR.It20) <> "1" Then
                            Exit Sub
                        End If
                    End If
                End If

                ' A Gubun "2" stay with Teymd today before 18:00 and no drgFlag counts the day
                ' (unless notIlsuPlus is set) but charges nothing.
                If Trim(itR.Teymd) = Trim(adR.jrR.Ymd) And (Trim(itR.Tetime) <> "" And Trim(itR.Tetime) < "1800") And Trim(itR.Gubun) = "2" And drgFlag = False Then
                    If notIlsuPlus = False Then itR.Ibwonilsu = itR.Ibwonilsu + 1
                    Exit Sub
                Else
                    ' With Setup238 "Y" and wDrgAdd "Y", ysJu "3" and "4" are priced and counted
                    ' as "1" and "2", so Icuilsu does not advance on those days.
                    If UCase(WSREC.Setup238) = "Y" And Trim(wDrgAdd) = "Y" Then
                        Select Case UCase(ysJu)
                            Case "3"
                                ysJu = "1"
                            Case "4"
                                ysJu = "2"
                        End Select
                    End If
                    ' From here the code is chosen by ysJu. Any kind the Select does not list ends
                    ' the call with nothing counted.
                    tmpIbwonCode = ""
                    연장입원코드적용 = "000"
                    Select Case UCase(ysJu)
                        Case "1", "2", "7"
                            ' For ysJu "1", "2" and "7" at kSetup10 "M" sites with kSetup4 "Y",
                            ' LDRGGradeAdded builds on "AB500". Etc15 then trims characters 4 and
                            ' 5 as in the lDrg path, and ysJu "7" overrides the result with a
                            ' plain "AB500".
                            If UCase(WorkRecords(adR.jrR.Saup).kSetup10) = "M" Then
                                If UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
                                    tmpIbwonCode = LDRGGradeAdded(adR.hinfoR, "AB500", adR.jrR.Ymd, "", False, "")
                                    If Trim(adR.jrR.Etc15) = "1" Then
                                        ' This applies the same allow-list to characters 4 and 5
                                        ' as for adrgCode, and also cuts the result to five
                                        ' characters.
                                        Dim sanjung As String = Mid(tmpIbwonCode, 4, 1)
                                        Dim sanjung1 As String = Mid(tmpIbwonCode, 5, 1)
                                        If Trim(adR.jrR.Ymd) >= "20210101" Then
                                            Select Case Trim(sanjung)
                                                Case "5"
                                                Case Else
                                                    sanjung = "0"
                                            End Select
                                        Else
                                            Select Case Trim(sanjung)
                                                Case "3", "4", "5"
                                                Case Else
                                                    sanjung = "0"
                                            End Select
                                        End If
                                        Select Case Trim(sanjung1)
                                            Case "6"
                                            Case Else
                                                sanjung1 = "0"
                                        End Select
                                        tmpIbwonCode = Left(tmpIbwonCode, 3) & sanjung & sanjung1
                                    End If
                                    If Trim(ysJu) = "7" Then tmpIbwonCode = "AB500"
                                Else
                                    ' For Yuhyung "07", It23 "2" or "3" sets bedReason to "W"
                                    ' unless it is already "M", "E" or "W", and adds one to
                                    ' bedGradeIlsu. Other It23 values clear bedReason and
                                    ' bedReasonText. These fields are passed to the later ysAdd
                                    ' calls.
                                    If Trim(adR.jrR.Yuhyung) = "07" Then
                                        Select Case Trim(itR.It23)
                                            Case "2", "3"
                                                Select Case UCase(itR.bedReason)
                                                    Case "M", "E", "W"
                                                    Case Else
                                                        itR.bedReason = "W"
                                                End Select
                                                itR.bedGradeIlsu = itR.bedGradeIlsu + 1
                                            Case Else
                                                itR.bedReason = ""
                                                itR.bedReasonText = ""
                                        End Select
                                    End If
                                    ' A nurseGrade outside the listed values becomes "0". bsYewe
                                    ' "6" together with nurseLockWardEx "1" forces "6" whatever
                                    ' hinfoR holds.
                                    nurseGrade = adR.hinfoR.nurseGrade
                                    Select Case UCase(nurseGrade)
                                        Case "1", "2", "3", "4", "5", "6", "9", "A"
                                        Case Else
                                            nurseGrade = "0"
                                    End Select
                                    If Trim(itR.bsYewe) = "6" And Trim(adR.hinfoR.nurseLockWardEx) = "1" Then
                                        nurseGrade = "6"
                                    End If
                                    ' It23 "1" with Yuhyung "04", "05" or "08", and hinfoTwinBed
                                    ' not "1", takes AB903 or AB902 depending on HanLocalYn,
                                    ' counts the day and jumps to Ibwon_Code_Add. The ysJu "7"
                                    ' override and all suffix logic are skipped, even for ysJu
                                    ' "7", so the code is charged with five characters.
                                    If Trim(itR.It23) = "1" AndAlso (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05" Or Trim(adR.jrR.Yuhyung) = "08") AndAlso Trim(adR.hinfoR.hinfoTwinBed) <> "1" Then
                                        If WSREC.HanLocalYn Then
                                            tmpIbwonCode = "AB903"
                                        Else
                                            tmpIbwonCode = "AB902"
                                        End If
                                        If notIlsuPlus = False Then itR.Ibwonilsu = itR.Ibwonilsu + 1
                                        GoTo Ibwon_Code_Add
                                    End If
                                    ' nurseGrade "6" picks a fully fixed code from regionCheck1
                                    ' and It23. Other grades pick a base code by It23 and replace
                                    ' its fifth character with the grade; for example, It23 "4"
                                    ' with grade "3" gives "AB3J3".
                                    Select Case Trim(nurseGrade)
                                        Case "6"
                                            Select Case Trim(adR.hinfoR.regionCheck1)
                                                Case "1"
                                                    Select Case Trim(itR.It23)
                                                        Case "2"
                                                            tmpIbwonCode = "AB3T6"
                                                        Case "3"
                                                            tmpIbwonCode = "AB3P6"
                                                        Case "4"
                                                            tmpIbwonCode = "AB3K6"
                                                        Case "5"
                                                            tmpIbwonCode = "AB3F6"
                                                        Case Else
                                                            tmpIbwonCode = "AB3B6"
                                                    End Select
                                                Case "2"
                                                    Select Case Trim(itR.It23)
                                                        Case "2"
                                                            tmpIbwonCode = "AB3U6"
                                                        Case "3"
                                                            tmpIbwonCode = "AB3Q6"
                                                        Case "4"
                                                            tmpIbwonCode = "AB3L6"
                                                        Case "5"
                                                            tmpIbwonCode = "AB3G6"
                                                        Case Else
                                                            tmpIbwonCode = "AB3C6"
                                                    End Select
                                                Case Else
                                                    Select Case Trim(itR.It23)
                                                        Case "2"
                                                            tmpIbwonCode = "AB3V6"
                                                        Case "3"
                                                            tmpIbwonCode = "AB3R6"
                                                        Case "4"
                                                            tmpIbwonCode = "AB3M6"
                                                        Case "5"
                                                            tmpIbwonCode = "AB3H6"
                                                        Case Else
                                                            tmpIbwonCode = "AB3D6"
                                                    End Select
                                            End Select
                                        Case Else
                                            Select Case Trim(itR.It23)
                                                Case "2"
                                                    tmpIbwonCode = "AB3S0"
                                                Case "3"
                                                    tmpIbwonCode = "AB3N0"
                                                Case "4"
                                                    tmpIbwonCode = "AB3J0"
                                                Case "5"
                                                    tmpIbwonCode = "AB3E0"
                                                Case Else
                                                    tmpIbwonCode = "AB3A0"
                                            End Select
                                            tmpIbwonCode = Left(tmpIbwonCode, 4) & nurseGrade
                                    End Select
                                    ' ysJu "7" ignores nurse grade and region and takes the It23
                                    ' base code with fifth character "0".
                                    If Trim(ysJu) = "7" Then
                                        Select Case Trim(itR.It23)
                                            Case "2"
                                                tmpIbwonCode = "AB3S0"
                                            Case "3"
                                                tmpIbwonCode = "AB3N0"
                                            Case "4"
                                                tmpIbwonCode = "AB3J0"
                                            Case "5"
                                                tmpIbwonCode = "AB3E0"
                                            Case Else
                                                tmpIbwonCode = "AB3A0"
                                        End Select
                                    End If
                                End If
                            Else
                                ' At sites other than kSetup10 "M", nurseGrade defaults to "6" and
                                ' becomes the fifth character of the It23 base code ("5", "4" or
                                ' other). ysJu "7" always gets "6".
                                nurseGrade = adR.hinfoR.nurseGrade
                                Select Case UCase(nurseGrade)
                                    Case "1", "2", "3", "4", "5", "6"
                                    Case Else
                                        nurseGrade = "6"
                                End Select
                                If Trim(itR.bsYewe) = "6" And Trim(adR.hinfoR.nurseLockWardEx) = "1" Then
                                    nurseGrade = "6"
                                End If
                                Select Case Trim(itR.It23)
                                    Case "5"
                                        tmpIbwonCode = "AB4E0"
                                    Case "4"
                                        tmpIbwonCode = "AB4J0"
                                    Case Else
                                        tmpIbwonCode = "AB4A0"
                                End Select
                                tmpIbwonCode = Left(tmpIbwonCode, 4) & nurseGrade
                                If Trim(ysJu) = "7" Then tmpIbwonCode = Left(tmpIbwonCode, 4) & "6"
                            End If
                        Case "3", "4", "C", "D"
                            ' ysJu "3", "4", "C" and "D" are charged only at kSetup10 "M" sites,
                            ' and "C" and "D" also stop at kSetup4 "Y"; each stop ends the call
                            ' with nothing counted. The grade from hinfoR becomes the fifth
                            ' character, falling back to "0" when it is not in that kind's list.
                            If UCase(WorkRecords(adR.jrR.Saup).kSetup10) <> "M" Then Exit Sub
                            Select Case UCase(ysJu)
                                Case "C"
                                    If UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then Exit Sub
                                    icuGrade = adR.hinfoR.icuBabyGrade
                                    Select Case Trim(icuGrade)
                                        Case "S", "A", "1", "2", "3", "4"
                                        Case Else
                                            icuGrade = "0"
                                    End Select
                                    tmpIbwonCode = "AJ3C0"
                                Case "D"
                                    If UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then Exit Sub
                                    icuGrade = adR.hinfoR.icuChildGrade
                                    Select Case Trim(icuGrade)
                                        Case "S", "A", "1", "2", "3"
                                        Case Else
                                            icuGrade = "0"
                                    End Select
                                    tmpIbwonCode = "AJ3D0"
                                Case Else
                                    icuGrade = adR.hinfoR.icuGrade
                                    Select Case Trim(icuGrade)
                                        Case "1", "2", "3", "4", "5", "6", "7", "A", "S"
                                        Case Else
                                            icuGrade = "0"
                                    End Select
                                    If UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
                                        tmpIbwonCode = "AJ5B0"
                                    Else
                                        tmpIbwonCode = "AJ3B0"
                                    End If
                            End Select
                            tmpIbwonCode = Left(tmpIbwonCode, 4) & icuGrade
                        ' For ysJu "5", kSetup4 "Y" chooses by It23 alone. Otherwise spyFlag
                        ' becomes "A" when spyGubun is "9", Ymd is no later than nextDate, and Ymd
                        ' is on or after a start date that is earlier for It23 "1" than for other
                        ' It23 values.
                        Case "5"
                            If UCase(WorkRecords(adR.jrR.Saup).kSetup10) = "M" Then
                                If UCase(WorkRecords(adR.jrR.Saup).kSetup4) = "Y" Then
                                    Select Case Trim(itR.It23)
                                        Case "1"
                                            tmpIbwonCode = "AK500"
                                        Case "2"
                                            tmpIbwonCode = "AK501"
                                        Case Else
                                            tmpIbwonCode = "AK502"
                                    End Select
                                Else
                                    Select Case Trim(itR.It23)
                                        Case "1"
                                            tmpIbwonCode = "AK300"
                                            If Trim(adR.jrR.Ymd) >= "20200513" And Trim(itR.spyGubun) = "9" And Trim(adR.jrR.Ymd) <= Trim(nextDate) Then spyFlag = "A"
                                        Case "2"
                                            tmpIbwonCode = "AK302"
                                            If Trim(adR.jrR.Ymd) >= "20211201" And Trim(itR.spyGubun) = "9" And Trim(adR.jrR.Ymd) <= Trim(nextDate) Then spyFlag = "A"
                                        Case Else
                                            tmpIbwonCode = "AK301"
                                            If Trim(adR.jrR.Ymd) >= "20211201" And Trim(itR.spyGubun) = "9" And Trim(adR.jrR.Ymd) <= Trim(nextDate) Then spyFlag = "A"
                                    End Select
                                End If
                            Else
                                Select Case Trim(itR.It23)
                                    Case "1"
                                        tmpIbwonCode = "AK400"
                                        If Trim(adR.jrR.Ymd) >= "20200513" And Trim(itR.spyGubun) = "9" And Trim(adR.jrR.Ymd) <= Trim(nextDate) Then spyFlag = "A"
                                    Case "2"
                                        tmpIbwonCode = "AK402"
                                        If Trim(adR.jrR.Ymd) >= "20211201" And Trim(itR.spyGubun) = "9" And Trim(adR.jrR.Ymd) <= Trim(nextDate) Then spyFlag = "A"
                                    Case Else
                                        tmpIbwonCode = "AK401"
                                        If Trim(adR.jrR.Ymd) >= "20211201" And Trim(itR.spyGubun) = "9" And Trim(adR.jrR.Ymd) <= Trim(nextDate) Then spyFlag = "A"
                                End Select
                            End If
                        Case "6"
                            ' ysJu "6" follows the same pattern as "5", with one choice for It23
                            ' "1" and one for every other value.
                            If UCase(WorkRecords(adR.jrR.Saup).kSetup10) = "M" Then
                                If UCase(WorkRecords(adR.jrR.Saup).kSetup4) = "Y" Then
                                    Select Case Trim(itR.It23)
                                        Case "1"
                                            tmpIbwonCode = "AK500"
                                        Case "2"
                                            tmpIbwonCode = "AK501"
                                        Case Else
                                            tmpIbwonCode = "AK502"
                                    End Select
                                Else
                                    Select Case Trim(itR.It23)
                                        Case "1"
                                            tmpIbwonCode = "AK310"
                                            If Trim(adR.jrR.Ymd) >= "20200513" And Trim(itR.spyGubun) = "9" And Trim(adR.jrR.Ymd) <= Trim(nextDate) Then spyFlag = "A"
                                        Case Else
                                            tmpIbwonCode = "AK311"
                                            If Trim(adR.jrR.Ymd) >= "20211201" And Trim(itR.spyGubun) = "9" And Trim(adR.jrR.Ymd) <= Trim(nextDate) Then spyFlag = "A"
                                    End Select
                                End If
                            Else
                                Select Case Trim(itR.It23)
                                    Case "1"
                                        tmpIbwonCode = "AK410"
                                        If Trim(adR.jrR.Ymd) >= "20200513" And Trim(itR.spyGubun) = "9" And Trim(adR.jrR.Ymd) <= Trim(nextDate) Then spyFlag = "A"
                                    Case Else
                                        tmpIbwonCode = "AK411"
                                        If Trim(adR.jrR.Ymd) >= "20211201" And Trim(itR.spyGubun) = "9" And Trim(adR.jrR.Ymd) <= Trim(nextDate) Then spyFlag = "A"
                                End Select
                            End If
                        Case Else
                            ' Any other ysJu ends the call here with nothing counted or charged.
                            Exit Sub
                    End Select

                    ' For ysJu "7" the day is counted, krate is passed and spyFlag is not. Only
                    ' the bed mark under kSetup4 "Y" can create a suffix, so the code gains "090"
                    ' or stays at five characters.
                    If Trim(ysJu) = "7" Then
                        If notIlsuPlus = False Then itR.Ibwonilsu = itR.Ibwonilsu + 1
                        krate = adR.kbysR.KiYs(63) / 100
                        If UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" AndAlso Val(itR.It23) >= 9 And Val(itR.It23) <= 14 And Trim(itR.deferBed) <> "1" Then
                            연장입원코드적용 = Left(연장입원코드적용, 1) & "9" & Mid(연장입원코드적용, 3, 1)
                        End If
                        If Val(연장입원코드적용) > 0 Then tmpIbwonCode = Left(tmpIbwonCode, 5) & Left(연장입원코드적용, 3)
                        If ysAdd(tmpIbwonCode, adR.jrR, jy, False, 0, "000", krate, 0, isKebul, itR.dpCode, False, ibwonSan, "", itR.Jinchal, False, 0, False, False, Nothing, 0, False, itR.It23, itR.bedReason, itR.bedReasonText, itR.bedYmd, CStr(itR.bedGradeIlsu), "", "") = False Then GoTo Ibwon_When_Next
                        iCnt = UBound(adR.jyR) + 1
                        ReDim Preserve adR.jyR(iCnt)
                        adR.jyR(iCnt) = jy
                        Exit Sub
                    End If

                    ' A stay with Teymd today at or after 18:00 and no drgFlag is handled here;
                    ' this test does not check Gubun. The day is counted and the first position
                    ' becomes "2". For ysJu "1"/"2" the third position comes from swR.Nai: 1 gives
                    ' "A" and 2 to 4 give "4", so Nai 3 yields "204". Icuilsu and Isoilsu do not
                    ' advance on such a day.
                    If Trim(itR.Teymd) = Trim(adR.jrR.Ymd) And Trim(itR.Tetime) >= "1800" And drgFlag = False Then
                        If notIlsuPlus = False Then itR.Ibwonilsu = itR.Ibwonilsu + 1
                        Select Case Trim(ysJu)
                            Case "1", "2"
                                Select Case adR.swR.Nai
                                    Case 1
                                        연장입원코드적용 = Left(연장입원코드적용, 2) & "A"
                                    Case 2, 3, 4
                                        연장입원코드적용 = Left(연장입원코드적용, 2) & "4"
                                End Select
                        End Select
                        연장입원코드적용 = "2" & Mid(연장입원코드적용, 2, 2)
                        ' In the general path the bed mark applies only at kSetup4 "Y" sites.
                        If UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" AndAlso Val(itR.It23) >= 9 And Val(itR.It23) <= 14 And Trim(itR.deferBed) <> "1" Then
                            연장입원코드적용 = Left(연장입원코드적용, 1) & "9" & Mid(연장입원코드적용, 3, 1)
                        End If
                        If Val(연장입원코드적용) > 0 Then tmpIbwonCode = Left(tmpIbwonCode, 5) & Left(연장입원코드적용, 3)
                        If ysAdd(tmpIbwonCode, adR.jrR, jy, False, 0, "000", 0, 0, isKebul, itR.dpCode, False, ibwonSan, "", itR.Jinchal, False, 0, False, False, Nothing, 0, False, itR.It23, itR.bedReason, itR.bedReasonText, itR.bedYmd, CStr(itR.bedGradeIlsu), spyFlag, "") = False Then GoTo Ibwon_When_Next
                        iCnt = UBound(adR.jyR) + 1
                        ReDim Preserve adR.jyR(iCnt)
                        adR.jyR(iCnt) = jy
                        Exit Sub
                    End If

                    ' A stay with ibwonAdd, Ibymd today and Ibtime before "0601" gets the same
                    ' marks with "1" in the first position and changes no counters at all.
                    If Trim(itR.Ibymd) = Trim(adR.jrR.Ymd) And (Trim(itR.Ibtime) <> "" And Trim(itR.Ibtime) < "0601") And ibwonAdd = True And drgFlag = False Then
                        Select Case Trim(ysJu)
                            Case "1", "2"
                                Select Case adR.swR.Nai
                                    Case 1
                                        연장입원코드적용 = Left(연장입원코드적용, 2) & "A"
                                    Case 2, 3, 4
                                        연장입원코드적용 = Left(연장입원코드적용, 2) & "4"
                                End Select
                        End Select
                        연장입원코드적용 = "1" & Mid(연장입원코드적용, 2, 2)
                        If UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" AndAlso Val(itR.It23) >= 9 And Val(itR.It23) <= 14 And Trim(itR.deferBed) <> "1" Then
                            연장입원코드적용 = Left(연장입원코드적용, 1) & "9" & Mid(연장입원코드적용, 3, 1)
                        End If
                        If Val(연장입원코드적용) > 0 Then tmpIbwonCode = Left(tmpIbwonCode, 5) & Left(연장입원코드적용, 3)
                        If ysAdd(tmpIbwonCode, adR.jrR, jy, False, 0, "000", 0, 0, isKebul, itR.dpCode, False, ibwonSan, "", itR.Jinchal, False, 0, False, False, Nothing, 0, False, itR.It23, itR.bedReason, itR.bedReasonText, itR.bedYmd, CStr(itR.bedGradeIlsu), spyFlag, "") = False Then GoTo Ibwon_When_Next
                        iCnt = UBound(adR.jyR) + 1
                        ReDim Preserve adR.jyR(iCnt)
                        adR.jyR(iCnt) = jy
                        Exit Sub
                    End If

                    ' On ordinary days the counters advance, and the band depends on Yuhyung,
                    ' Gongsang and kSetup4. ibwonSan, which goes to ysAdd and is later copied to
                    ' Jy38, rises to "1" or "2" only in some bands.
                    Select Case Trim(ysJu)
                        Case "1", "2"
                            If notIlsuPlus = False Then itR.Ibwonilsu = itR.Ibwonilsu + 1
                            Select Case adR.swR.Nai
                                Case 1
                                    연장입원코드적용 = Left(연장입원코드적용, 2) & "A"
                                Case 2, 3, 4
                                    연장입원코드적용 = Left(연장입원코드적용, 2) & "4"
                            End Select
                            ' kSetup4 "Y" with Yuhyung up to "05" (string order) uses the 181–270,
                            ' 271–360 and 361-plus bands, giving "3", "4" and "5", and applies the
                            ' bed mark.
                            If UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" And Trim(adR.jrR.Yuhyung) <= "05" Then
                                If itR.Ibwonilsu > 180 And itR.Ibwonilsu < 271 Then
                                    연장입원코드적용 = "3" & Mid(연장입원코드적용, 2, 2)
                                ElseIf itR.Ibwonilsu > 270 And itR.Ibwonilsu < 361 Then
                                    연장입원코드적용 = "4" & Mid(연장입원코드적용, 2, 2)
                                ElseIf itR.Ibwonilsu > 360 Then
                                    연장입원코드적용 = "5" & Mid(연장입원코드적용, 2, 2)
                                End If
                                If Val(itR.It23) >= 9 And Val(itR.It23) <= 14 And Trim(itR.deferBed) <> "1" Then
                                    연장입원코드적용 = Left(연장입원코드적용, 1) & "9" & Mid(연장입원코드적용, 3, 1)
                                End If
                            ElseIf Trim(adR.jrR.Yuhyung) = "01" Or Trim(adR.jrR.Yuhyung) = "05" Or Trim(adR.jrR.Yuhyung) = "09" Or (Trim(adR.jrR.Yuhyung) = "04" And Not (Trim(adR.jrR.Gongsang) = "1" Or Trim(adR.jrR.Gongsang) = "8" Or Trim(adR.jrR.Gongsang) = "9")) Then
                                ' In this branch kSetup4 "Y" can only still apply to Yuhyung "09",
                                ' because lower values were taken above. Other sites use days
                                ' 16–30 for "8" and day 31 onward for "9". Example: Yuhyung "01",
                                ' day 20, Nai 3 gives "804".
                                If UCase(WorkRecords(adR.jrR.Saup).kSetup4) = "Y" Then
                                    If itR.Ibwonilsu > 180 And itR.Ibwonilsu < 271 Then
                                        연장입원코드적용 = "3" & Mid(연장입원코드적용, 2, 2)
                                    ElseIf itR.Ibwonilsu > 270 And itR.Ibwonilsu < 361 Then
                                        연장입원코드적용 = "4" & Mid(연장입원코드적용, 2, 2)
                                    ElseIf itR.Ibwonilsu > 360 Then
                                        연장입원코드적용 = "5" & Mid(연장입원코드적용, 2, 2)
                                    End If
                                    If Val(itR.It23) >= 9 And Val(itR.It23) <= 14 And Trim(itR.deferBed) <> "1" Then
                                        연장입원코드적용 = Left(연장입원코드적용, 1) & "9" & Mid(연장입원코드적용, 3, 1)
                                    End If
                                ElseIf itR.Ibwonilsu > 15 And itR.Ibwonilsu < 31 Then
                                    연장입원코드적용 = "8" & Mid(연장입원코드적용, 2, 2)
                                    ' For It23 "2"/"3", ibwonSan needs Yuhyung "04" or "05" and a
                                    ' date from 20200101. For other It23 values it needs Yuhyung
                                    ' "04", It21 not "F014", It10 from 20160701, and Icuilsu and
                                    ' Isoilsu both still 0.
                                    Select Case Trim(itR.It23)
                                        Case "2", "3"
                                            If (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And Trim(adR.jrR.Ymd) >= "20200101" Then
                                                ibwonSan = "1"
                                            End If
                                        Case Else
                                            If Trim(adR.jrR.Yuhyung) = "04" And UCase(itR.It21) <> "F014" And Trim(itR.It10) >= "20160701" And itR.Icuilsu = 0 And itR.Isoilsu = 0 Then
                                                ibwonSan = "1"
                                            End If
                                    End Select
                                ElseIf itR.Ibwonilsu > 30 Then
                                    연장입원코드적용 = "9" & Mid(연장입원코드적용, 2, 2)
                                    ' These are the same conditions as for the 16–30 band, giving
                                    ' ibwonSan "2" from day 31 onward.
                                    Select Case Trim(itR.It23)
                                        Case "2", "3"
                                            If (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And Trim(adR.jrR.Ymd) >= "20200101" Then
                                                ibwonSan = "2"
                                            End If
                                        Case Else
                                            If Trim(adR.jrR.Yuhyung) = "04" And UCase(itR.It21) <> "F014" And Trim(itR.It10) >= "20160701" And itR.Icuilsu = 0 And itR.Isoilsu = 0 Then
                                                ibwonSan = "2"
                                            End If
                                    End Select
                                End If
                            ElseIf Trim(adR.jrR.Yuhyung) = "07" Then
                                ' For Yuhyung "07", kSetup4 "Y" uses the long bands without the
                                ' bed mark. Other sites give "8" with ibwonSan "1" for days
                                ' 51–150, and "9" with "2" from day 151.
                                If UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
                                    If itR.Ibwonilsu > 180 And itR.Ibwonilsu < 271 Then
                                        연장입원코드적용 = "3" & Mid(연장입원코드적용, 2, 2)
                                    ElseIf itR.Ibwonilsu > 270 And itR.Ibwonilsu < 361 Then
                                        연장입원코드적용 = "4" & Mid(연장입원코드적용, 2, 2)
                                    ElseIf itR.Ibwonilsu > 360 Then
                                        연장입원코드적용 = "5" & Mid(연장입원코드적용, 2, 2)
                                    End If
                                ElseIf itR.Ibwonilsu > 50 And itR.Ibwonilsu < 151 Then
                                    연장입원코드적용 = "8" & Mid(연장입원코드적용, 2, 2)
                                    ibwonSan = "1"
                                ElseIf itR.Ibwonilsu > 150 Then
                                    연장입원코드적용 = "9" & Mid(연장입원코드적용, 2, 2)
                                    ibwonSan = "2"
                                End If
                            ElseIf Trim(adR.jrR.Yuhyung) = "08" Or (Trim(adR.jrR.Yuhyung) = "04" And (Trim(adR.jrR.Gongsang) = "1" Or Trim(adR.jrR.Gongsang) = "8" Or Trim(adR.jrR.Gongsang) = "9")) Then
                                ' Yuhyung "08", or "04" with Gongsang "1", "8" or "9", uses the
                                ' same day ranges as "07", but ibwonSan stays "0".
                                If UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
                                    If itR.Ibwonilsu > 180 And itR.Ibwonilsu < 271 Then
                                        연장입원코드적용 = "3" & Mid(연장입원코드적용, 2, 2)
                                    ElseIf itR.Ibwonilsu > 270 And itR.Ibwonilsu < 361 Then
                                        연장입원코드적용 = "4" & Mid(연장입원코드적용, 2, 2)
                                    ElseIf itR.Ibwonilsu > 360 Then
                                        연장입원코드적용 = "5" & Mid(연장입원코드적용, 2, 2)
                                    End If
                                ElseIf itR.Ibwonilsu > 50 And itR.Ibwonilsu < 151 Then
                                    연장입원코드적용 = "8" & Mid(연장입원코드적용, 2, 2)
                                ElseIf itR.Ibwonilsu > 150 Then
                                    연장입원코드적용 = "9" & Mid(연장입원코드적용, 2, 2)
                                End If
                            End If
                            ' The reset comes after band selection, so any ysJu "1"/"2" day at
                            ' kSetup4 "Y" from 20240501 restarts the Isoilsu count.
                            If UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" AndAlso Trim(adR.jrR.Ymd) >= "20240501" Then itR.Isoilsu = 0
                        Case "3", "4", "C", "D"
                            ' Icuilsu advances along with Ibwonilsu, and no day-count band applies
                            ' to these kinds.
                            If notIlsuPlus = False Then itR.Ibwonilsu = itR.Ibwonilsu + 1
                            itR.Icuilsu = itR.Icuilsu + 1
                            If UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" AndAlso Trim(adR.jrR.Ymd) >= "20240501" Then itR.Isoilsu = 0
                        Case "5", "6"
                            ' Isoilsu advances. At sites with kSetup10 "M" and kSetup4 "Y", its
                            ' 16th to 30th days take "8" and later days "9".
                            If notIlsuPlus = False Then itR.Ibwonilsu = itR.Ibwonilsu + 1
                            itR.Isoilsu = itR.Isoilsu + 1
                            If UCase(WorkRecords(adR.jrR.Saup).kSetup10) = "M" And UCase(WorkRecords(adR.jrR.Saup).kSetup4) = "Y" Then
                                If itR.Isoilsu > 15 And itR.Isoilsu < 31 Then
                                    연장입원코드적용 = "8" & Mid(연장입원코드적용, 2, 2)
                                ElseIf itR.Isoilsu > 30 Then
                                    연장입원코드적용 = "9" & Mid(연장입원코드적용, 2, 2)
                                End If
                            End If
                        Case Else
                            If UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" AndAlso Trim(adR.jrR.Ymd) >= "20240501" Then itR.Isoilsu = 0
                    End Select
                End If
Ibwon_Code_Add:
                ' The suffix is always appended here and removed only when it is exactly "000". A
                ' band-less day with a Nai mark therefore keeps, for example, "00A". The
                ' AB902/AB903 jump arrives with "000" and stays at five characters.
                tmpIbwonCode = Left(tmpIbwonCode, 5) & Left(연장입원코드적용, 3)
                If Trim(Mid(tmpIbwonCode, 6, 4)) = "000" Then tmpIbwonCode = Left(tmpIbwonCode, 5)

                ' If ysAdd fails, the counters stay advanced and the extra-cost block is skipped.
                If ysAdd(tmpIbwonCode, adR.jrR, jy, False, 0, "000", 0, 0, isKebul, itR.dpCode, False, ibwonSan, "", itR.Jinchal, False, 0, False, False, Nothing, 0, False, itR.It23, itR.bedReason, itR.bedReasonText, itR.bedYmd, CStr(itR.bedGradeIlsu), spyFlag, "") = False Then GoTo Ibwon_When_Next
                iCnt = UBound(adR.jyR) + 1
                ReDim Preserve adR.jyR(iCnt)
                adR.jyR(iCnt) = jy
                ' With Drg "Y" and Yuhyung "04", the row just appended gets extra-cost fields that
                ' compare a base code with an It23-specific code. Only ysJu "1", "2" and "7"
                ' qualify, and kSetup4 "Y" sites stop here. It23 values without an add-on code end
                ' the call, except It23 "1" at kSetup10 "M" sites, which records only the base
                ' amount.
                If UCase(Drg) = "Y" And Trim(adR.jrR.Yuhyung) = "04" Then
                    tmpIbwonCode = ""
                    Select Case Trim(ysJu)
                        Case "1", "2", "7"
                            If UCase(WorkRecords(adR.jrR.Saup).kSetup10) = "M" Then
                                If UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then Exit Sub
                                drgBaseCode = "AB3A0"
                                Select Case Trim(itR.It23)
                                    Case "1"
                                    Case "2"
                                        tmpIbwonCode = "AB3S0"
                                        drgAddName = "병원 2인실 입원료 추가비용"
                                    Case "3"
                                        tmpIbwonCode = "AB3N0"
                                        drgAddName = "병원 3인실 입원료 추가비용"
                                    Case "4"
                                        tmpIbwonCode = "AB3J0"
                                        drgAddName = "병원 4인실 입원료 추가비용"
                                    Case "5"
                                        tmpIbwonCode = "AB3E0"
                                        drgAddName = "병원 5인실 입원료 추가비용"
                                    Case Else
                                        Exit Sub
                                End Select
                            Else
                                drgBaseCode = "AB4A6"
                                Select Case Trim(itR.It23)
                                    Case "4"
                                        tmpIbwonCode = "AB4J6"
                                        drgAddName = "의원 4인실 입원료 추가비용"
                                    Case "5"
                                        tmpIbwonCode = "AB4E6"
                                        drgAddName = "의원 5인실 입원료 추가비용"
                                    Case Else
                                        Exit Sub
                                End Select
                            End If
                            If Trim(drgBaseCode) <> "" Then
                                ' The base price comes from jkDangaSeek using the appended row's
                                ' Gu and Danga, then passes through jumsuDangGaesan with KiYs(114)
                                ' and the row's Gasan to become drgBaseIbwonKumak.
                                drgBaseKumak = jkDangaSeek(drgBaseCode, adR.jrR.Ymd, adR.jrR.Yuhyung, adR.jyR(iCnt).Gu, adR.jyR(iCnt).Danga, "", "", False, "", False, "", "1")
                                drgBaseKumak1 = jumsuDangGaesan(adR.jrR.Ymd, drgBaseKumak, adR.kbysR.KiYs(114), adR.jyR(iCnt).Gasan)
                                adR.jyR(iCnt).drgBaseIbwonKumak = drgBaseKumak1
                                If Trim(tmpIbwonCode) <> "" Then
                                    drgAddKumak = jkDangaSeek(tmpIbwonCode, adR.jrR.Ymd, adR.jrR.Yuhyung, adR.jyR(iCnt).Gu, adR.jyR(iCnt).Danga, "", "", False, "", False, "", "1")
                                    drgAddKumak2 = jumsuDangGaesan(adR.jrR.Ymd, drgAddKumak, adR.kbysR.KiYs(114), adR.jyR(iCnt).Gasan)
                                    With adR.jyR(iCnt)
                                        .drgAddIbwonKumak = drgAddKumak2
                                        ' tKumak1 is the add-on amount minus the base amount,
                                        ' divided by KiYs(114) and passed to RoundD with 2. For
                                        ' example, 60000 and 50000 with KiYs(114) of 80 give 125
                                        ' before RoundD. drgKumak copies tKumak1.
                                        .tKumak1 = RoundD((drgAddKumak2 - drgBaseKumak1) / adR.kbysR.KiYs(114), 2, False, "")
                                        .drgKumak = .tKumak1
                                        .Jy30 = "1"
                                        .drgAddSuga = "1"
                                        ' The add-on code and its name are each written to two
                                        ' fields (Jy31/drgAddCode and Jy32/drgAddCodeName), and
                                        ' Jy38 receives the ibwonSan chosen above.
                                        .Jy31 = tmpIbwonCode
                                        .drgAddCode = tmpIbwonCode
                                        .Jy32 = drgAddName
                                        .drgAddCodeName = .Jy32
                                        .Jy38 = ibwonSan
                                        .bedGubun = "0"
                                        ' bedGubun stays "0" for dates before 20190701 and takes
                                        ' It23 from that date on.
                                        If Trim(adR.jrR.Ymd) >= "20190701" Then .bedGubun = itR.It23
                                    End With
                                End If
                            End If
                    End Select
                End If
                Exit Sub
            End If
        End If
' Control lands here when the opening gate fails, when ysJu "9" skips the lDrg path, or when any
' ysAdd call returns False. Nothing further is appended.
Ibwon_When_Next:
    End Sub

End Class
