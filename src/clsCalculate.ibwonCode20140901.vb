' Picks the fee code for one billing day of an inpatient stay and appends a record for it to
' adR.jyR whenever ysAdd returns True. The code is built from a base code plus, when needed, a
' three-character suffix for time of day, length of stay and room-type surcharges. The single Sub
' walks one decision tree: first the lDrg package path (when adR.adrgCode is set), then the wDrg
' path, then the Chojae "9" and "A" special charges, and otherwise the ordinary ward, ICU and
' newborn fee codes. Day counters on itR (Ibwonilsu, wDrgIlsu, Icuilsu, Isoilsu, bedGradeIlsu) are
' raised here and passed back by reference, so every threshold below compares against a running
' total kept across calls for the same itR. When Drg is "Y" and Yuhyung is "04", the ordinary path
' also prices a room add-on against a base code and writes the difference onto the record it has
' just appended.
Option Explicit On
Imports pelnodexModCommon

Partial Public Class clsCalculate

    ''' <summary>
    ''' Every parameter except notIlsuPlus and drgYmd is ByRef, so changes to adR, itR and the
    ''' option flags reach the caller. lDrg, wDrg and Drg are upper-cased and compared with "Y", and
    ''' wDrgAdd is trimmed and compared with "Y". ibwonAdd turns on the early-admission surcharge.
    ''' notIlsuPlus, when True, stops only the ordinary fee path from raising itR.Ibwonilsu; the
    ''' lDrg path counts its days regardless. drgYmd is only forwarded to ysAdd.
    ''' </summary>
    Private Sub ibwonCode20140901(ByRef adR As ixdeRelStructure.clsCalculateStructure.calculateDateRecord, ByRef itR As ixdeRelStructure.clsCalculateStructure.ittRecord, Optional ByRef ibwonAdd As Boolean = False, Optional ByRef lDrg As String = "", Optional ByRef wDrg As String = "", Optional ByRef wDrgAdd As String = "", Optional ByRef Drg As String = "", Optional ByVal notIlsuPlus As Boolean = False, Optional ByVal drgYmd As String = "")
        Dim itCode As String
        Dim tempIlsu As Long
        Dim tempDate1, tempDate2 As Date
        Dim tempHeader As Boolean
        Dim tempCode As String
        Dim drg2Name As String = ""
        Dim Suga2 As Double
        ' tempjyRecord is the one record handed to every ysAdd call in this Sub. After a True
        ' result it is stored in a new last slot of adR.jyR. Every such append is followed by Exit
        ' Sub or by the end of the Sub, and the DRG add-on only edits that same slot, so one call
        ' appends at most one record.
        Dim tempjyRecord As ixdeRelStructure.clsCalculateStructure.jyRecord = New ixdeRelStructure.clsCalculateStructure.jyRecord
        Dim tempjyIndex As Integer
        ' tempGubun holds the upper-cased Chojae for the Select blocks of the wDrg path. In the
        ' DRG add-on block it holds the trimmed Chojae instead.
        Dim tempGubun As String = ""
        ' tempSaekgin is the three-character surcharge suffix. Its first character marks
        ' discharge-evening ("2"), early admission ("1"), a short same-day stay ("3") or a
        ' length-of-stay tier. Its second character becomes "9" for It23 values 9 to 14, and its
        ' third becomes "4" under the age and Kwamok rule. It starts as "" and each fee path
        ' resets it to "000" before use. When its value is above zero, it replaces everything
        ' after the fifth character of itCode.
        Dim tempSaekgin As String = ""
        Dim tempGong As String
        Dim tempYm As String
        ' tempNotMyAge becomes "A" only in the Chojae "5" and "6" branches of the ordinary path.
        ' It is forwarded to ysAdd and otherwise stays "".
        Dim tempNotMyAge As String
        Dim tempIcu As String
        Dim tempChojae As String
        Dim tempGrade As String
        Dim tempRegion As String
        Dim tempResult As String
        Dim tempbed As String = ""
        ' tempYsRate is set only on the ordinary Chojae "7" path, where it goes to ysAdd as the
        ' seventh argument.
        Dim tempYsRate As Double
        ' tempWonChe is passed to every ysAdd call and, in the DRG add-on, copied into Jy38. Only
        ' the long-stay branches of the ordinary Chojae "1"/"2" path raise it to "1" or "2".
        Dim tempWonChe As String


        tempYm = ""
        tempNotMyAge = ""
        tempResult = ""

        tempbed = ""
        ' A nonblank It12 makes tempbed "05". tempbed is passed to every ysAdd call in the ninth
        ' argument position.
        If Trim(itR.It12) <> "" Then
            tempbed = "05"
        End If
        tempWonChe = "0"

        tempRegion = ""
        tempGrade = ""
        tempChojae = ""

        ' And binds tighter than Or, and every comparison is on strings. The test therefore reads
        ' (Jaboyn < "1" And Chojae <> "8") Or ((Jaboyn >= "1" Or Jr2 >= "1") And Chojae = "9").
        ' Example: Jaboyn "0" or blank with Chojae "8" charges nothing. Jaboyn "1" with Chojae "3"
        ' is skipped as well, because once Jaboyn is "1" or more only Chojae "9" gets through.
        If Trim(itR.Jaboyn) < "1" And Trim(adR.jrR.Chojae) <> "8" Or (Trim(itR.Jaboyn) >= "1" Or Trim(adR.jrR.Jr2) >= "1") And Trim(adR.jrR.Chojae) = "9" Then '명절 처리로 (Trim(adR.jrR.Jr2) >= "1") 추가함.

            ' 명절 추가 2017.01.20
            If IsDate(Format(Val(itR.Ibymd), "0000-00-00")) Then
                tempYm = Format(DateAdd("d", 3, Format(Val(itR.Ibymd), "0000-00-00")), "yyyyMMdd")
            Else
                tempYm = adR.jrR.Ymd
            End If
            ' Any Gongdong other than "1" is rewritten as "0" on adR.jrR itself, so the caller
            ' sees the change.
            If Trim(adR.jrR.Gongdong) <> "1" Then
                adR.jrR.Gongdong = "0"
            End If

            ' This path needs both lDrg "Y" and a nonblank adrgCode. With lDrg "Y" but a blank
            ' adrgCode, control goes to the wDrg test and the later branches instead.
            If UCase(lDrg) = "Y" And Trim(adR.adrgCode) <> "" Then

                ' Under this path, Chojae "9" neither counts a day nor charges anything.
                If Trim(adR.jrR.Chojae) <> "9" Then

                    ' Discharge day before 18:00: the day is added to Ibwonilsu but no fee record
                    ' is made. Times compare as four-character strings, so "1730" is below "1800".
                    ' A blank Tetime is excluded. This count ignores notIlsuPlus.
                    If Trim(itR.Teymd) = Trim(adR.jrR.Ymd) And Trim(itR.Tetime) <> "" And Trim(itR.Tetime) < "1800" And Trim(itR.Gubun) = "2" Then
                        itR.Ibwonilsu = itR.Ibwonilsu + 1
                        Exit Sub
                    End If

                    ' adrgCode is the base code as stored. Only the Etc15 rule below may rewrite
                    ' its fourth and fifth characters before the suffix is attached.
                    itCode = adR.adrgCode

                    '2020.01.01 5차 시행 종별가산 제도 시작
                    If Trim(adR.jrR.Ymd) >= "20200101" And Trim(adR.jrR.Etc15) = "1" Then
                        Dim tempType As String
                        Dim tempFunction As String
                        tempType = Mid(adR.adrgCode, 4, 1)
                        tempFunction = Mid(adR.adrgCode, 5, 1)

                        '병원 분류 값 수정
                        If Trim(adR.jrR.Ymd) >= "20210101" Then
                            Select Case Trim(tempType)
                                Case "5"
                                Case Else
                                    tempType = "0"
                            End Select
                        Else
                            Select Case Trim(tempType)
                                Case "3"
                                Case "4"
                                Case "5"
                                Case Else
                                    tempType = "0"
                            End Select
                        End If

                        Select Case Trim(tempFunction)
                            Case "6"
                            Case Else
                                tempFunction = "0"
                        End Select
                        itCode = Left(adR.adrgCode, 3) & tempType & tempFunction
                    End If

                    ' The suffix starts as "000" so that each later rule can overwrite just its
                    ' own character position.
                    tempSaekgin = "000"
                    ' Discharge on the billing day at or after 18:00, with Gubun "2", gets the "2"
                    ' surcharge.
                    If Trim(itR.Gubun) = "2" And Trim(itR.Teymd) = Trim(adR.jrR.Ymd) And Trim(itR.Tetime) >= "1800" Then

                        ' With Chojae "7", this discharge-evening case does nothing at all: no day
                        ' is counted, no record is made, and control runs to the end of the Sub.
                        If Trim(adR.jrR.Chojae) <> "7" Then
                            itR.Ibwonilsu = itR.Ibwonilsu + 1
                            tempSaekgin = "2" & Mid(tempSaekgin, 2, 2)


                            'If it23 >=9 and it23<= 14 pay 9 갱신
                            If Trim(adR.jrR.Ymd) >= "20220101" And Val(itR.It23) >= 9 And Val(itR.It23) <= 14 And Trim(itR.deferBed) <> "1" Then
                                tempSaekgin = Left(tempSaekgin, 1) & "9" & Mid(tempSaekgin, 3, 1)
                            End If

                            ' Val reads the suffix as a number, so "000" leaves the five-character
                            ' code untouched. "290" gives the first five characters of itCode
                            ' followed by "290", an eight-character code.
                            If Val(tempSaekgin) > 0 Then
                                itCode = Left(itCode, 5) & Left(tempSaekgin, 3)
                            End If
                            '20150527 conde bedGubun 추가함.
                            '20190905 conde cho변경
                            If ysAdd(itCode, adR.jrR, tempjyRecord, , , , , , tempbed, itR.dpCode, , tempWonChe, , itR.Jinchal, , , , , , , , itR.It23) = True Then
                                ' UBound is taken on adR.jyR, so the array must already be
                                ' allocated. ReDim Preserve grows it by one slot and keeps the
                                ' existing entries.
                                tempjyIndex = UBound(adR.jyR) + 1
                                ReDim Preserve adR.jyR(tempjyIndex)
                                tempjyRecord.NotLDRG = "1"
                                adR.jyR(tempjyIndex) = tempjyRecord
                                Exit Sub
                            End If
                        End If
                    Else
                        ' Early admission: the admission day itself, an Ibtime before "0601" and
                        ' ibwonAdd True set the first character to "1". Unlike the ordinary day
                        ' below, this path does not raise Ibwonilsu.
                        If Trim(itR.Ibymd) = adR.jrR.Ymd And Trim(itR.Ibtime) <> "" And Trim(itR.Ibtime) < "0601" And ibwonAdd = True Then
                            tempSaekgin = "1" & Mid(tempSaekgin, 2, 2)


                            'If it23 >=9 and it23<= 14 pay 9 갱신
                            If Trim(adR.jrR.Ymd) >= "20220101" And Val(itR.It23) >= 9 And Val(itR.It23) <= 14 And Trim(itR.deferBed) <> "1" Then
                                tempSaekgin = Left(tempSaekgin, 1) & "9" & Mid(tempSaekgin, 3, 1)
                            End If

                            If Val(tempSaekgin) > 0 Then
                                itCode = Left(itCode, 5) & Left(tempSaekgin, 3)
                            End If
                            '20150527 conde bedGubun 추가함.
                            If ysAdd(itCode, adR.jrR, tempjyRecord, , , , , , tempbed, itR.dpCode, , tempWonChe, , itR.Jinchal, , , , , , , , itR.It23) = True Then
                                tempjyIndex = UBound(adR.jyR) + 1
                                ReDim Preserve adR.jyR(tempjyIndex)
                                tempjyRecord.NotLDRG = "1"
                                adR.jyR(tempjyIndex) = tempjyRecord
                                Exit Sub
                            End If
                        Else
                            ' Every ordinary day on this path is counted, whatever notIlsuPlus
                            ' says. The length-of-stay tiers that follow apply only when Chojae is
                            ' not "7".
                            itR.Ibwonilsu = itR.Ibwonilsu + 1
                            If Trim(adR.jrR.Chojae) <> "7" Then

                                ' On or after the cutoff, counts 181 to 270 give "3", 271 to 360
                                ' give "4", and anything above 360 gives "5". Before it, 181 to
                                ' 360 give "6" and above 360 give "7". Example: the 200th counted
                                ' day yields "300", then possibly "390" if the It23 rule below
                                ' applies.
                                If Trim(adR.jrR.Ymd) >= "20200101" Then
                                    If itR.Ibwonilsu > 180 And itR.Ibwonilsu < 271 Then
                                        tempSaekgin = "3" & Mid(tempSaekgin, 2, 2)
                                    ElseIf itR.Ibwonilsu > 270 And itR.Ibwonilsu < 361 Then
                                        tempSaekgin = "4" & Mid(tempSaekgin, 2, 2)
                                    ElseIf itR.Ibwonilsu > 360 Then
                                        tempSaekgin = "5" & Mid(tempSaekgin, 2, 2)
                                    End If
                                Else
                                    '20190506 180일 경과시부터 30%로 수정함.
                                    If itR.Ibwonilsu > 180 And itR.Ibwonilsu < 361 Then
                                        tempSaekgin = "6" & Mid(tempSaekgin, 2, 2)
                                    ElseIf itR.Ibwonilsu > 360 Then
                                        tempSaekgin = "7" & Mid(tempSaekgin, 2, 2)
                                    End If
                                End If
                            End If

                            'If it23 >=9 and it23<= 14 pay 9 갱신
                            If Trim(adR.jrR.Ymd) >= "20220101" And Val(itR.It23) >= 9 And Val(itR.It23) <= 14 And Trim(itR.deferBed) <> "1" Then
                                tempSaekgin = Left(tempSaekgin, 1) & "9" & Mid(tempSaekgin, 3, 1)
                            End If

                            If Val(tempSaekgin) > 0 Then
                                itCode = Left(itCode, 5) & Left(tempSaekgin, 3)
                            End If
                            '20150527 conde bedGubun 추가함.
                            '20190905 conde cho변경
                            If ysAdd(itCode, adR.jrR, tempjyRecord, , , , , , tempbed, itR.dpCode, , tempWonChe, , itR.Jinchal, , , , , , , , itR.It23) = True Then
                                tempjyIndex = UBound(adR.jyR) + 1
                                ReDim Preserve adR.jyR(tempjyIndex)
                                tempjyRecord.NotLDRG = "1"
                                adR.jyR(tempjyIndex) = tempjyRecord
                                Exit Sub
                            End If
                        End If
                    End If
                End If
            Else
                '2016/10/24 입원 중증치매 관련 옵션 처리 ldrg옵션 미선택시 사용
                If UCase(wDrg) = "Y" Then   'wDrg옵션 2016년6월미만에서는 무조건 'Y'로 옴 
                    ' The newest wDrg rules build W-family codes: WJ, WL and WK, or WM, WO and WN
                    ' when Etc7 is "1". The older branches below use the WA to WF family and then
                    ' the AP family.
                    If Trim(adR.jrR.Ymd) >= "20180804" Then

                        ' tempGong becomes the third character of the code: "3" when WSREC.Local
                        ' is "M", otherwise "4".
                        If UCase(modCommon.WSREC.Local) = "M" Then
                            tempGong = "3"
                        Else
                            tempGong = "4"
                        End If
                        ' Any wdrgGrade outside 1 to 2 becomes 0. Assigning the number to this
                        ' String variable stores the text "0", which is what gets concatenated
                        ' into the code.
                        tempGrade = adR.hinfoR.wdrgGrade
                        If modCommon.myVal(tempGrade) < 1 Or modCommon.myVal(tempGrade) > 2 Then
                            tempGrade = 0
                        End If
                        ' The region digit from wdrgCheck2 is used only when wdrgCheck1 is "1" and
                        ' the value is 1 or 2; otherwise it is "0".
                        tempRegion = adR.hinfoR.wdrgCheck2
                        If Trim(adR.hinfoR.wdrgCheck1) = "1" Then
                            If modCommon.myVal(tempRegion) < 1 Or modCommon.myVal(tempRegion) > 2 Then
                                tempRegion = 0
                            End If
                        Else
                            tempRegion = "0"
                        End If

                        ' tempResult combines room type and grade. It23 "1" gives 6, 7 or 8; "2"
                        ' or "3" gives 3, 4 or 5; anything else gives 0, 1 or 2, for grades 0, 1
                        ' and 2 in that order. Etc15 "1" or Chojae "7" forces the grade-0 value of
                        ' each group.
                        Select Case Trim(itR.It23)
                            Case "1"
                                Select Case Trim(tempGrade)
                                    Case "1"
                                        tempResult = "7"
                                    Case "2"
                                        tempResult = "8"
                                    Case Else
                                        tempResult = "6"
                                End Select
                                '2020.1.1 요양병원 간호간병통합서비스 종별가산 시행
                                If Trim(adR.jrR.Etc15) = "1" Or Trim(adR.jrR.Chojae) = "7" Then
                                    tempResult = "6"
                                End If
                            Case "2", "3"
                                Select Case Trim(tempGrade)
                                    Case "1"
                                        tempResult = "4"
                                    Case "2"
                                        tempResult = "5"
                                    Case Else
                                        tempResult = "3"
                                End Select
                                '2020.1.1 요양병원 간호간병통합서비스 종별가산 시행
                                If Trim(adR.jrR.Etc15) = "1" Or Trim(adR.jrR.Chojae) = "7" Then
                                    tempResult = "3"
                                End If
                            Case Else
                                Select Case Trim(tempGrade)
                                    Case "1"
                                        tempResult = "1"
                                    Case "2"
                                        tempResult = "2"
                                    Case Else
                                        tempResult = "0"
                                End Select
                                '2020.1.1 요양병원 간호간병통합서비스 종별가산 시행
                                If Trim(adR.jrR.Etc15) = "1" Or Trim(adR.jrR.Chojae) = "7" Then
                                    tempResult = "0"
                                End If
                        End Select

                        ' The final five characters are the two-letter prefix, tempGong, then
                        ' tempResult or tempGrade, then tempRegion. Example: Chojae "1", Local
                        ' "M", It23 "1", grade "2", region "1" and Etc7 blank give "WJ" & "3" &
                        ' "8" & "1" = "WJ381". Chojae "3"/"4" and "5"/"6" put tempGrade in the
                        ' fourth place instead of tempResult.
                        Select Case UCase(adR.jrR.Chojae)
                            Case "1", "2", "A"
                                '2020.1.1 요양병원 간호간병통합서비스 종별가산 시행
                                If Trim(adR.jrR.Etc15) = "1" Then
                                    ' With Etc15 "1", the region character is replaced by "8" for
                                    ' this family and for Chojae "5"/"6". Chojae "3"/"4" keep
                                    ' their region.
                                    tempRegion = "8"
                                End If

                                itCode = "WJ000" '입원료 상급종합병원
                                If Trim(adR.jrR.Etc7) = "1" Then
                                    itCode = "WM000" '입원료 상급종합병원
                                End If
                                itCode = Left(itCode, 2) & tempGong & tempResult & tempRegion
                            Case "3", "4"
                                itCode = "WL000" '입원료 종합병원
                                If Trim(adR.jrR.Etc7) = "1" Then
                                    itCode = "WO000" '입원료 종합병원
                                End If
                                itCode = Left(itCode, 2) & tempGong & tempGrade & tempRegion
                            Case "5", "6"
                                '2020.1.1 요양병원 간호간병통합서비스 종별가산 시행
                                If Trim(adR.jrR.Etc15) = "1" Then
                                    tempRegion = "8"
                                End If
                                itCode = "WK000" '입원료 병원
                                If Trim(adR.jrR.Etc7) = "1" Then
                                    itCode = "WN000" '입원료 병원
                                End If
                                itCode = Left(itCode, 2) & tempGong & tempGrade & tempRegion
                            ' Chojae "7" shares the Chojae "1"/"2"/"A" prefix but always ends in
                            ' "9" instead of a region character.
                            Case "7"
                                itCode = "WJ000" '입원료 요양
                                If Trim(adR.jrR.Etc7) = "1" Then
                                    itCode = "WM000" '입원료 상급종합병원
                                End If
                                itCode = Left(itCode, 2) & tempGong & tempResult & "9" '20190828
                            ' Any other Chojae counts the day in wDrgIlsu and leaves without a
                            ' charge.
                            Case Else
                                itR.wDrgIlsu = itR.wDrgIlsu + 1
                                Exit Sub
                        End Select
                        ' Chojae "7" only counts the day here and skips the suffix reset. It then
                        ' reaches the shared ysAdd at the end of the wDrg block with tempSaekgin
                        ' still "".
                        tempGubun = UCase(adR.jrR.Chojae)
                        Select Case tempGubun
                            Case "7"
                                itR.wDrgIlsu = itR.wDrgIlsu + 1
                            Case Else

                                tempSaekgin = "000"
                                ' Discharge evening on the billing day gets "2". A same-day stay,
                                ' where It10, Ibymd and Teymd are all equal, is excluded and is
                                ' measured by the hours check below instead.
                                If Trim(itR.Gubun) = "2" And Trim(itR.Teymd) = adR.jrR.Ymd And Trim(itR.Tetime) >= "1800" And Not (Trim(itR.It10) = Trim(itR.Ibymd) And Trim(itR.Ibymd) = Trim(itR.Teymd)) Then
                                    ' In this newest wDrg branch, Etc15 "1" ends a
                                    ' discharge-evening day with neither a charge nor a count.
                                    If Trim(adR.jrR.Etc15) = "1" Then
                                        Exit Sub
                                    End If
                                    tempSaekgin = "2" & Mid(tempSaekgin, 2, 2)
                                    If modCommon.myVal(tempSaekgin) > 0 Then
                                        itCode = Left(itCode, 5) & Left(tempSaekgin, 3)
                                    End If
                                    ' wDrg calls pass True as the twenty-first argument, which the
                                    ' lDrg path leaves empty. They also do not set NotLDRG. A
                                    ' False result ends the Sub without appending.
                                    If ysAdd(itCode, adR.jrR, tempjyRecord, , , , , , tempbed, itR.dpCode, , tempWonChe, , itR.Jinchal, , , , , , , True, itR.It23) = False Then
                                        Exit Sub
                                    End If
                                    tempjyIndex = UBound(adR.jyR) + 1
                                    ReDim Preserve adR.jyR(tempjyIndex)
                                    adR.jyR(tempjyIndex) = tempjyRecord
                                    Exit Sub
                                Else
                                    ' Early admission, as on the lDrg path: no wDrgIlsu count,
                                    ' first character "1".
                                    If Trim(itR.Ibymd) = adR.jrR.Ymd _
                                       And Trim(itR.Ibtime) <> "" And Trim(itR.Ibtime) < "0601" _
                                       And ibwonAdd = True Then
                                        tempSaekgin = "1" & Mid(tempSaekgin, 2, 2)
                                        If modCommon.myVal(tempSaekgin) > 0 Then
                                            itCode = Left(itCode, 5) & Left(tempSaekgin, 3)
                                        End If
                                        If ysAdd(itCode, adR.jrR, tempjyRecord, , , , , , tempbed, itR.dpCode, , tempWonChe, , itR.Jinchal, , , , , , , True, itR.It23) = False Then
                                            Exit Sub
                                        End If
                                        tempjyIndex = UBound(adR.jyR) + 1
                                        ReDim Preserve adR.jyR(tempjyIndex)
                                        adR.jyR(tempjyIndex) = tempjyRecord
                                        Exit Sub
                                    Else
                                        ' tempHeader marks a same-day admission and discharge with
                                        ' valid four-digit times. It stops the
                                        ' discharge-before-18:00 exit below from dropping a stay
                                        ' that lasted long enough.
                                        tempHeader = False
                                        If Trim(itR.Ibymd) = Trim(itR.Teymd) _
                                       And Trim(itR.Gubun) = "2" _
                                       And IsNumeric(itR.Ibtime) And IsNumeric(itR.Tetime) _
                                       And Len(itR.Ibtime) = 4 And Len(itR.Tetime) = 4 Then
                                            ' The date, the HHmm time and "01" for the seconds
                                            ' make fourteen digits. The mask turns them into a
                                            ' "yyyy-MM-dd HH:mm:ss" shape, which is then converted
                                            ' to Date.
                                            tempDate1 = Format(modCommon.myVal(itR.Ibymd & itR.Ibtime & "01"), "0000-00-00 00:00:00")
                                            tempDate2 = Format(modCommon.myVal(itR.Teymd & itR.Tetime & "01"), "0000-00-00 00:00:00")
                                            ' Minutes are integer-divided by 60, so partial hours
                                            ' are dropped. Example: "0900" to "1430" is 330
                                            ' minutes, which gives 5 hours, and the day is not
                                            ' charged. "0900" to "1600" is 420 minutes, which
                                            ' gives 7 hours, and the suffix becomes "300". Twelve
                                            ' hours or more keeps "000".
                                            tempIlsu = DateDiff("n", tempDate1, tempDate2)
                                            tempIlsu = tempIlsu \ 60
                                            If tempIlsu < 6 Then
                                                Exit Sub
                                            End If
                                            If tempIlsu >= 6 And tempIlsu < 12 Then
                                                tempSaekgin = "3" & Mid(tempSaekgin, 2, 2)
                                            End If
                                            tempHeader = True
                                        End If
                                        ' Discharge before 18:00 that was not measured as a
                                        ' same-day stay ends here without raising wDrgIlsu. The
                                        ' lDrg path counts such a day instead.
                                        If Trim(itR.Teymd) = Trim(adR.jrR.Ymd) And Trim(itR.Tetime) <> "" And Trim(itR.Tetime) < "1800" And Trim(itR.Gubun) = "2" And tempHeader = False Then
                                            Exit Sub
                                        End If

                                        ' The count rises before the test, so the first call gives
                                        ' 1. For Chojae "1", "2", "5" and "6", the 61st counted
                                        ' day onward (without Etc15 "1") gets "4", which replaces
                                        ' a "3" from the hours check.
                                        itR.wDrgIlsu = itR.wDrgIlsu + 1
                                        tempGubun = UCase(adR.jrR.Chojae)
                                        Select Case tempGubun
                                            Case "1", "2", "5", "6"
                                                If itR.wDrgIlsu > 60 And Trim(adR.jrR.Etc15) <> "1" Then
                                                    '2020.1.1 요양병원 간호간병통합서비스 종별가산 시행
                                                    tempSaekgin = "4" & Mid(tempSaekgin, 2, 2)
                                                End If
                                            Case Else
                                        End Select
                                    End If
                                End If
                        End Select
                    ElseIf Trim(adR.jrR.Ymd) >= "20150715" Then
                        If UCase(modCommon.WSREC.Local) = "M" Then
                            tempGong = "3"
                        Else
                            tempGong = "4"
                        End If
                        tempGrade = adR.hinfoR.wdrgGrade
                        If modCommon.myVal(tempGrade) < 1 Or modCommon.myVal(tempGrade) > 2 Then
                            tempGrade = 0
                        End If
                        tempRegion = adR.hinfoR.wdrgCheck2
                        If Trim(adR.hinfoR.wdrgCheck1) = "1" Then
                            If modCommon.myVal(tempRegion) < 1 Or modCommon.myVal(tempRegion) > 2 Then
                                tempRegion = 0
                            End If
                        Else
                            tempRegion = "0"
                        End If

                        Select Case Trim(itR.It23)
                            Case "1"
                                Select Case Trim(tempGrade)
                                    Case "1"
                                        tempResult = "7"
                                    Case "2"
                                        tempResult = "8"
                                    Case Else
                                        tempResult = "6"
                                End Select
                                '2020.1.1 요양병원 간호간병통합서비스 종별가산 시행
                                If Trim(adR.jrR.Etc15) = "1" Then
                                    tempResult = "6"
                                End If
                            Case "2", "3", "4"
                                Select Case Trim(tempGrade)
                                    Case "1"
                                        tempResult = "4"
                                    Case "2"
                                        tempResult = "5"
                                    Case Else
                                        tempResult = "3"
                                End Select
                                '2020.1.1 요양병원 간호간병통합서비스 종별가산 시행
                                If Trim(adR.jrR.Etc15) = "1" Then
                                    tempResult = "3"
                                End If
                            Case Else
                                Select Case Trim(tempGrade)
                                    Case "1"
                                        tempResult = "1"
                                    Case "2"
                                        tempResult = "2"
                                    Case Else
                                        tempResult = "0"
                                End Select
                                '2020.1.1 요양병원 간호간병통합서비스 종별가산 시행
                                If Trim(adR.jrR.Etc15) = "1" Then
                                    tempResult = "0"
                                End If
                        End Select

                        Select Case UCase(adR.jrR.Chojae)
                            Case "1", "2", "A"
                                '2020.1.1 요양병원 간호간병통합서비스 종별가산 시행
                                If Trim(adR.jrR.Etc15) = "1" Then
                                    tempRegion = "8"
                                End If

                                itCode = "WA000" '입원료 상급종합병원
                                If Trim(adR.jrR.Etc7) = "1" Then
                                    itCode = "WD000" '입원료 상급종합병원
                                End If
                                itCode = Left(itCode, 2) & tempGong & tempResult & tempRegion
                            Case "3", "4"
                                itCode = "WC000" '입원료 종합병원
                                If Trim(adR.jrR.Etc7) = "1" Then
                                    itCode = "WF000" '입원료 종합병원
                                End If
                                itCode = Left(itCode, 2) & tempGong & tempGrade & tempRegion
                            Case "5", "6"
                                '2020.1.1 요양병원 간호간병통합서비스 종별가산 시행
                                If Trim(adR.jrR.Etc15) = "1" Then
                                    tempRegion = "8"
                                End If
                                itCode = "WB000" '입원료 병원
                                If Trim(adR.jrR.Etc7) = "1" Then
                                    itCode = "WE000" '입원료 병원
                                End If
                                itCode = Left(itCode, 2) & tempGong & tempGrade & tempRegion
                            ' Example: Local not "M" and It23 "2" give "WA" & "4" & "39" =
                            ' "WA439". Etc7 "1" would switch the prefix to "WD".
                            Case "7"
                                itCode = "WA000" '입원료 요양
                                If Trim(adR.jrR.Etc7) = "1" Then
                                    itCode = "WD000" '입원료 상급종합병원
                                End If
                                Select Case Trim(itR.It23)
                                    Case "1"
                                        itCode = Left(itCode, 2) & tempGong & "69"
                                    Case "2", "3", "4"
                                        itCode = Left(itCode, 2) & tempGong & "39"
                                    Case Else
                                        itCode = Left(itCode, 2) & tempGong & "09"
                                End Select
                            Case Else
                                itR.wDrgIlsu = itR.wDrgIlsu + 1
                                Exit Sub
                        End Select
                        tempGubun = UCase(adR.jrR.Chojae)

                        Select Case tempGubun
                            Case "7"

                                itR.wDrgIlsu = itR.wDrgIlsu + 1
                            Case Else
                                tempSaekgin = "000"
                                ' Same discharge-evening rule as the newest block, but with no
                                ' early exit for Etc15 "1".
                                If Trim(itR.Gubun) = "2" And Trim(itR.Teymd) = adR.jrR.Ymd And Trim(itR.Tetime) >= "1800" And Not (Trim(itR.It10) = Trim(itR.Ibymd) And Trim(itR.Ibymd) = Trim(itR.Teymd)) Then
                                    tempSaekgin = "2" & Mid(tempSaekgin, 2, 2)
                                    If modCommon.myVal(tempSaekgin) > 0 Then
                                        itCode = Left(itCode, 5) & Left(tempSaekgin, 3)
                                    End If
                                    If ysAdd(itCode, adR.jrR, tempjyRecord, , , , , , tempbed, itR.dpCode, , tempWonChe, , itR.Jinchal, , , , , , , True, itR.It23) = False Then
                                        Exit Sub
                                    End If
                                    tempjyIndex = UBound(adR.jyR) + 1
                                    ReDim Preserve adR.jyR(tempjyIndex)
                                    adR.jyR(tempjyIndex) = tempjyRecord
                                    Exit Sub
                                Else
                                    If Trim(itR.Ibymd) = adR.jrR.Ymd _
                                        And Trim(itR.Ibtime) <> "" And Trim(itR.Ibtime) < "0601" _
                                        And ibwonAdd = True Then
                                        tempSaekgin = "1" & Mid(tempSaekgin, 2, 2)
                                        If modCommon.myVal(tempSaekgin) > 0 Then
                                            itCode = Left(itCode, 5) & Left(tempSaekgin, 3)
                                        End If
                                        If ysAdd(itCode, adR.jrR, tempjyRecord, , , , , , tempbed, itR.dpCode, , tempWonChe, , itR.Jinchal, , , , , , , True, itR.It23) = False Then
                                            Exit Sub
                                        End If
                                        tempjyIndex = UBound(adR.jyR) + 1
                                        ReDim Preserve adR.jyR(tempjyIndex)
                                        adR.jyR(tempjyIndex) = tempjyRecord
                                        Exit Sub
                                    Else
                                        tempHeader = False
                                        If Trim(itR.Ibymd) = Trim(itR.Teymd) _
                                            And Trim(itR.Gubun) = "2" _
                                            And IsNumeric(itR.Ibtime) And IsNumeric(itR.Tetime) _
                                            And Len(itR.Ibtime) = 4 And Len(itR.Tetime) = 4 Then
                                            tempDate1 = Format(modCommon.myVal(itR.Ibymd & itR.Ibtime & "01"), "0000-00-00 00:00:00")
                                            tempDate2 = Format(modCommon.myVal(itR.Teymd & itR.Tetime & "01"), "0000-00-00 00:00:00")
                                            tempIlsu = DateDiff("n", tempDate1, tempDate2)
                                            tempIlsu = tempIlsu \ 60
                                            If tempIlsu < 6 Then
                                                Exit Sub
                                            End If
                                            If tempIlsu >= 6 And tempIlsu < 12 Then
                                                tempSaekgin = "3" & Mid(tempSaekgin, 2, 2)
                                            End If
                                            tempHeader = True
                                        End If
                                        If Trim(itR.Teymd) = Trim(adR.jrR.Ymd) And Trim(itR.Tetime) <> "" And Trim(itR.Tetime) < "1800" And Trim(itR.Gubun) = "2" And tempHeader = False Then
                                            Exit Sub
                                        End If
                                        ' As in the newest block, the counter rises before the
                                        ' over-60 test, so "4" first appears on the 61st counted
                                        ' day.
                                        itR.wDrgIlsu = itR.wDrgIlsu + 1
                                        tempGubun = UCase(adR.jrR.Chojae)
                                        Select Case tempGubun
                                            Case "1", "2", "5", "6"
                                                If itR.wDrgIlsu > 60 And Trim(adR.jrR.Etc15) <> "1" Then
                                                    '2020.1.1 요양병원 간호간병통합서비스 종별가산 시행
                                                    tempSaekgin = "4" & Mid(tempSaekgin, 2, 2)
                                                End If
                                            Case Else
                                        End Select
                                    End If
                                End If
                        End Select
                    Else
                        ' Local "M" selects AP3.., anything else AP4... It23 "4" puts "4" in the
                        ' fourth place; any other It23 puts "0" there.
                        If UCase(modCommon.WSREC.Local) = "M" Then

                            Select Case Trim(itR.It23)
                                Case "4"
                                    itCode = "AP340"
                                Case Else
                                    itCode = "AP300"
                            End Select

                        Else

                            Select Case Trim(itR.It23)
                                Case "4"
                                    itCode = "AP440"
                                Case Else
                                    itCode = "AP400"
                            End Select


                        End If

                        ' Grade "1" puts "10", or "50" for It23 "4", into the fourth and fifth
                        ' places; grade "2" puts "20" or "60"; any other grade leaves "00" or
                        ' "40". Example: Local not "M", It23 "4" and grade "2" give "AP440", then
                        ' "AP460".
                        tempGrade = adR.hinfoR.wdrgGrade
                        Select Case Trim(tempGrade)
                            Case "1"

                                Select Case Trim(itR.It23)
                                    Case "4"
                                        itCode = Left(itCode, 3) & "50"
                                    Case Else
                                        itCode = Left(itCode, 3) & "10"
                                End Select

                            Case "2"

                                Select Case Trim(itR.It23)
                                    Case "4"
                                        itCode = Left(itCode, 3) & "60"
                                    Case Else
                                        itCode = Left(itCode, 3) & "20"
                                End Select


                        End Select
                        ' wdrgCheck1 "1" replaces the fifth character with "1", so "AP460" becomes
                        ' "AP461".
                        If Trim(adR.hinfoR.wdrgCheck1) = "1" Then
                            itCode = Left(itCode, 4) & "1"
                        End If
                        ' Chojae "7" overwrites the fourth and fifth characters with "48" or "09",
                        ' which drops any grade or region marking. It then only counts the day.
                        Select Case UCase(adR.jrR.Chojae)
                            Case "7"

                                Select Case Trim(itR.It23)
                                    Case "4"
                                        itCode = Left(itCode, 3) & "48"
                                    Case Else
                                        itCode = Left(itCode, 3) & "09"
                                End Select

                                itR.wDrgIlsu = itR.wDrgIlsu + 1
                            Case Else
                                tempSaekgin = "000"
                                ' In this oldest branch, any stay with Ibymd equal to Teymd is
                                ' excluded from the discharge-evening surcharge, without the It10
                                ' comparison used by the newer blocks.
                                If Trim(itR.Gubun) = "2" And Trim(itR.Teymd) = adR.jrR.Ymd And Trim(itR.Tetime) >= "1800" And Trim(itR.Ibymd) <> Trim(itR.Teymd) Then
                                    tempSaekgin = "2" & Mid(tempSaekgin, 2, 2)
                                    If modCommon.myVal(tempSaekgin) > 0 Then
                                        itCode = Left(itCode, 5) & Left(tempSaekgin, 3)
                                    End If
                                    If ysAdd(itCode, adR.jrR, tempjyRecord, , , , , , tempbed, itR.dpCode, , tempWonChe, , itR.Jinchal, , , , , , , True, itR.It23) = False Then
                                        Exit Sub
                                    End If
                                    tempjyIndex = UBound(adR.jyR) + 1
                                    ReDim Preserve adR.jyR(tempjyIndex)
                                    adR.jyR(tempjyIndex) = tempjyRecord
                                    Exit Sub
                                Else
                                    If Trim(itR.Ibymd) = adR.jrR.Ymd _
                                        And Trim(itR.Ibtime) <> "" And Trim(itR.Ibtime) < "0601" _
                                        And ibwonAdd = True Then
                                        tempSaekgin = "1" & Mid(tempSaekgin, 2, 2)
                                        If modCommon.myVal(tempSaekgin) > 0 Then
                                            itCode = Left(itCode, 5) & Left(tempSaekgin, 3)
                                        End If
                                        If ysAdd(itCode, adR.jrR, tempjyRecord, , , , , , tempbed, itR.dpCode, , tempWonChe, , itR.Jinchal, , , , , , , True, itR.It23) = False Then
                                            Exit Sub
                                        End If
                                        tempjyIndex = UBound(adR.jyR) + 1
                                        ReDim Preserve adR.jyR(tempjyIndex)
                                        adR.jyR(tempjyIndex) = tempjyRecord
                                        Exit Sub
                                    Else
                                        tempHeader = False
                                        If Trim(itR.Ibymd) = Trim(itR.Teymd) _
                                            And Trim(itR.Gubun) = "2" _
                                            And IsNumeric(itR.Ibtime) And IsNumeric(itR.Tetime) _
                                            And Len(itR.Ibtime) = 4 And Len(itR.Tetime) = 4 Then
                                            tempDate1 = Format(modCommon.myVal(itR.Ibymd & itR.Ibtime & "01"), "0000-00-00 00:00:00")
                                            tempDate2 = Format(modCommon.myVal(itR.Teymd & itR.Tetime & "01"), "0000-00-00 00:00:00")
                                            tempIlsu = DateDiff("n", tempDate1, tempDate2)
                                            tempIlsu = tempIlsu \ 60
                                            If tempIlsu < 6 Then
                                                Exit Sub
                                            End If
                                            If tempIlsu >= 6 And tempIlsu < 12 Then
                                                tempSaekgin = "3" & Mid(tempSaekgin, 2, 2)
                                            End If
                                            tempHeader = True
                                        End If
                                        If Trim(itR.Teymd) = Trim(adR.jrR.Ymd) And Trim(itR.Tetime) <> "" And Trim(itR.Tetime) < "1800" And Trim(itR.Gubun) = "2" And tempHeader = False Then
                                            Exit Sub
                                        End If
                                        ' Tiers start after 15 counted days. Days 16 to 30 give
                                        ' "6" for It23 "4", otherwise "8"; later days give "7" or
                                        ' "9". Example: the 20th counted day in a room with It23
                                        ' "2" gives "800".
                                        itR.wDrgIlsu = itR.wDrgIlsu + 1
                                        If itR.wDrgIlsu > 15 And itR.wDrgIlsu < 31 Then

                                            Select Case Trim(itR.It23)
                                                Case "4"
                                                    tempSaekgin = "6" & Mid(tempSaekgin, 2, 2)
                                                Case Else
                                                    tempSaekgin = "8" & Mid(tempSaekgin, 2, 2)
                                            End Select
                                        ElseIf itR.wDrgIlsu > 30 Then

                                            Select Case Trim(itR.It23)
                                                Case "4"
                                                    tempSaekgin = "7" & Mid(tempSaekgin, 2, 2)
                                                Case Else
                                                    tempSaekgin = "9" & Mid(tempSaekgin, 2, 2)
                                            End Select

                                        End If
                                    End If
                                End If


                        End Select

                    End If
                    ' Shared tail of all three wDrg blocks, reached by Chojae "7" and by ordinary
                    ' days. The suffix is attached, and the record is appended only if ysAdd
                    ' returns True.
                    If modCommon.myVal(tempSaekgin) > 0 Then
                        itCode = Left(itCode, 5) & Left(tempSaekgin, 3)
                    End If
                    If ysAdd(itCode, adR.jrR, tempjyRecord, , , , , , tempbed, itR.dpCode, , tempWonChe, , itR.Jinchal, , , , , , , True, itR.It23) = True Then
                        tempjyIndex = UBound(adR.jyR) + 1
                        ReDim Preserve adR.jyR(tempjyIndex)
                        adR.jyR(tempjyIndex) = tempjyRecord
                        Exit Sub
                    End If
                ElseIf Trim(adR.jrR.Chojae) = "9" And ibwonAdd = False Then
                    If UCase(modCommon.WSREC.Local) = "M" Then
                        If UCase(Trim(modCommon.WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then '20200305 종합병원으로 변경
                            '20190226 종합병원 종별가산시 입원 명절의료관리료 청구수가 변경함.
                            itCode = "AH800" '입원 종합병원 명절의료관리료
                        Else
                            itCode = "AH700" '입원 상급종합병원 명절의료관리료
                        End If
                    Else
                        itCode = "AH900" '입원 병원,요양 명절의료관리료
                    End If
                    If ysAdd(itCode, adR.jrR, tempjyRecord, , , , , , tempbed, itR.dpCode, , tempWonChe, , adR.jrR.Jinchal) = True Then
                        tempjyIndex = UBound(adR.jyR) + 1
                        ReDim Preserve adR.jyR(tempjyIndex)
                        adR.jyR(tempjyIndex) = tempjyRecord
                        Exit Sub
                    End If
                ElseIf Trim(adR.jrR.Chojae) = "A" And ibwonAdd = False Then
                    If UCase(modCommon.WSREC.Local) = "M" Then
                        If UCase(Trim(modCommon.WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then '20200305 종합병원으로 변경
                            itCode = Me.LDRGGradeAdded(adR.hinfoR, "AF500", adR.jrR.Ymd)
                        Else
                            itCode = "AF300" '상급종합병원 퇴원위로수가
                        End If
                    Else
                        itCode = "AF400" '병원,요양 퇴원위로수가
                    End If
                    If ysAdd(itCode, adR.jrR, tempjyRecord, , , , , , tempbed, itR.dpCode, , tempWonChe, , itR.Jinchal) = True Then
                        tempjyIndex = UBound(adR.jyR) + 1
                        ReDim Preserve adR.jyR(tempjyIndex)
                        adR.jyR(tempjyIndex) = tempjyRecord
                        Exit Sub
                    End If
                Else
                    ' The ordinary fee path starts here. A same-day stay whose It10 equals Ibymd
                    ' is charged only if it lasted at least 6 whole hours. If its times are not
                    ' four digits, it is charged only when It20 is "1".
                    tempHeader = False
                    If Trim(itR.Ibymd) = Trim(itR.Teymd) _
                        And Trim(itR.Gubun) = "2" _
                        And Trim(itR.It10) = Trim(itR.Ibymd) _
                        And Trim(itR.Ibymd) = Trim(itR.Teymd) Then
                        If IsNumeric(itR.Ibtime) And IsNumeric(itR.Tetime) _
                           And Len(itR.Ibtime) = 4 And Len(itR.Tetime) = 4 Then
                            tempDate1 = Format(modCommon.myVal(itR.Ibymd & itR.Ibtime & "01"), "0000-00-00 00:00:00")
                            tempDate2 = Format(modCommon.myVal(itR.Teymd & itR.Tetime & "01"), "0000-00-00 00:00:00")
                            tempIlsu = DateDiff("n", tempDate1, tempDate2)
                            tempIlsu = tempIlsu \ 60
                            If tempIlsu < 6 Then
                                Exit Sub
                            End If
                            tempHeader = True
                        Else
                            If Trim(itR.It20) <> "1" Then Exit Sub
                        End If
                    End If
                    ' Discharge before 18:00 that was not measured above counts the day (unless
                    ' notIlsuPlus) and leaves without a charge.
                    If Trim(itR.Teymd) = Trim(adR.jrR.Ymd) _
                       And Trim(itR.Tetime) <> "" And Trim(itR.Tetime) < "1800" _
                       And Trim(itR.Gubun) = "2" _
                       And tempHeader = False Then
                        If notIlsuPlus = False Then
                            itR.Ibwonilsu = itR.Ibwonilsu + 1
                        End If

                        Exit Sub
                    Else
                        ' tempChojae chooses the code family. The day-count Select blocks further
                        ' down still read adR.jrR.Chojae.
                        tempChojae = adR.jrR.Chojae

                        ' selectUniqueForFunc을 하면  ysJrSaupExtend에서 고쳐져있던 chojae로 받아와짐. 특히 A,B,C ->2로 하면서 된게 영향을 받음
                        '////20160520 icu수가 옵션에 맞게 변경  아래부분 수정
                        If UCase(modCommon.WSREC.Setup238) = "Y" And Trim(wDrgAdd) = "Y" Then
                            Select Case UCase(adR.jrR.Chojae)
                                Case "3"
                                    tempChojae = "1"
                                Case "4"
                                    tempChojae = "2"
                            End Select


                        End If

                        ' itCode is cleared so that each family below sets it completely.
                        ' tempSaekgin is reset for the surcharge rules.
                        itCode = ""
                        tempSaekgin = "000"
                        Select Case UCase(tempChojae)
                            Case "1", "2", "7"

                                If UCase(modCommon.WSREC.Local) = "M" Then
                                    ' The kSetup4 "Y" sites take their code from LDRGGradeAdded
                                    ' with "AB500" as the starting code. Chojae "7" then replaces
                                    ' that code with "AB500" itself.
                                    If UCase(Trim(modCommon.WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then '20200305 종합병원으로 변경
                                        itCode = Me.LDRGGradeAdded(adR.hinfoR, "AB500", adR.jrR.Ymd)
                                        If Trim(adR.jrR.Ymd) >= "20200101" And Trim(adR.jrR.Etc15) = "1" Then
                                            '병원 분류 값 수정
                                            Dim tempType As String
                                            Dim tempFunction As String
                                            tempType = Mid(itCode, 4, 1)
                                            tempFunction = Mid(itCode, 5, 1)

                                            If Trim(adR.jrR.Ymd) >= "20210101" Then
                                                Select Case Trim(tempType)
                                                    Case "5"
                                                    Case Else
                                                        tempType = "0"
                                                End Select
                                            Else
                                                Select Case Trim(tempType)
                                                    Case "3"
                                                    Case "4"
                                                    Case "5"
                                                    Case Else
                                                        tempType = "0"
                                                End Select
                                            End If

                                            Select Case Trim(tempFunction)
                                                Case "6"
                                                Case Else
                                                    tempFunction = "0"
                                            End Select
                                            itCode = Left(itCode, 3) & tempType & tempFunction
                                        End If

                                        If Trim(adR.jrR.Chojae) = "7" Then '항정추가
                                            itCode = "AB500"
                                        End If
                                    Else
                                        ' Val of nurseGrade is stored as text, so grade 3 becomes
                                        ' "3" and can be concatenated directly as the fifth
                                        ' character of the code.
                                        tempGrade = Val(adR.hinfoR.nurseGrade)
                                        ' After this block, the allowed grades are 0 to 5, 7 and
                                        ' 9, with 9 also dropped when regionCheck1 is "1"; before
                                        ' the cutoff they are 0 to 5 and 7. Every other grade
                                        ' becomes "0", which leaves the base code ending in "0".
                                        If Trim(adR.jrR.Ymd) >= "20200101" Then

                                            If modCommon.myVal(tempGrade) = 6 Or modCommon.myVal(tempGrade) = 8 Or modCommon.myVal(tempGrade) > 9 Then
                                                tempGrade = 0
                                            End If
                                            '2020.01.01 야간전담간호사 제외
                                            If modCommon.myVal(tempGrade) = 9 And Trim(adR.hinfoR.regionCheck1) = "1" Then
                                                tempGrade = 0
                                            End If
                                        Else
                                            If modCommon.myVal(tempGrade) = 6 Or modCommon.myVal(tempGrade) > 7 Then
                                                tempGrade = 0
                                            End If
                                        End If

                                        '여기서 여성가산 적용
                                        '20190701 7->9 변경
                                        If Trim(adR.jrR.Ymd) >= "20190701" Then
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

                                            ' It23 "1" with Yuhyung "04", "05" or "08" takes AB903
                                            ' or AB902, subject to the age and It18 exclusion
                                            ' before the cutoff and the hinfoTwinBed test after
                                            ' it. The day is counted, then GoTo jumps straight to
                                            ' the shared ysAdd. That skips the discharge-evening,
                                            ' early-admission and length-of-stay rules, so the
                                            ' suffix stays "000".
                                            Select Case Trim(itR.It23)
                                                Case "1"
                                                    If Not (Trim(adR.jrR.Ymd) < "20200701" And (adR.swR.Nai >= 1 And adR.swR.Nai <= 3 Or UCase(itR.It18) = "O")) Then
                                                        If Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05" Or Trim(adR.jrR.Yuhyung) = "08" Then
                                                            If Trim(adR.jrR.Ymd) < "20200701" OrElse Trim(adR.hinfoR.hinfoTwinBed) <> "1" Then
                                                                If modCommon.WSREC.HanLocalYn Then
                                                                    itCode = "AB903"
                                                                Else
                                                                    itCode = "AB902"
                                                                End If
                                                                If notIlsuPlus = False Then
                                                                    itR.Ibwonilsu = itR.Ibwonilsu + 1
                                                                End If
                                                                GoTo ibwonYsAdd
                                                            End If
                                                        End If
                                                    End If
                                            End Select

                                            ' Grade 7 fixes the whole code from regionCheck1 and
                                            ' It23. Example: regionCheck1 "2" with It23 "3" gives
                                            ' "AB367". Other grades take the base code by It23 and
                                            ' put the grade in the fifth place: It23 "4" with
                                            ' grade "3" gives "AB343".
                                            If modCommon.myVal(tempGrade) = 7 Then
                                                '이학 6퍼 야간5퍼 정신건강7퍼  20191220
                                                Select Case Trim(adR.hinfoR.regionCheck1)
                                                    Case "1"
                                                        Select Case Trim(itR.It23)
                                                            Case "2"
                                                                itCode = "AB370"
                                                            Case "3"
                                                                itCode = "AB360"
                                                            Case "5"
                                                                itCode = "AB320"
                                                            Case "4"
                                                                itCode = "AB340"
                                                            Case Else
                                                                itCode = "AB300"
                                                        End Select
                                                    Case "2"
                                                        Select Case Trim(itR.It23)
                                                            Case "2"
                                                                itCode = "AB377"
                                                            Case "3"
                                                                itCode = "AB367"
                                                            Case "5"
                                                                itCode = "AB327"
                                                            Case "4"
                                                                itCode = "AB347"
                                                            Case Else
                                                                itCode = "AB307"
                                                        End Select
                                                    Case Else
                                                        Select Case Trim(itR.It23)
                                                            Case "2"
                                                                itCode = "AB397"
                                                            Case "3"
                                                                itCode = "AB387"
                                                            Case "5"
                                                                itCode = "AB337"
                                                            Case "4"
                                                                itCode = "AB357"
                                                            Case Else
                                                                itCode = "AB317"
                                                        End Select
                                                End Select
                                            Else
                                                Select Case Trim(itR.It23)
                                                    Case "2"
                                                        itCode = "AB370"
                                                    Case "3"
                                                        itCode = "AB360"
                                                    Case "5"
                                                        itCode = "AB320"
                                                    Case "4"
                                                        itCode = "AB340"
                                                    Case Else
                                                        itCode = "AB300"
                                                End Select

                                                itCode = Left(itCode, 4) & tempGrade

                                            End If


                                            ' For Chojae "7", "AB300" replaces whatever the grade
                                            ' rules produced.
                                            If Trim(adR.jrR.Chojae) = "7" Then '항정추가
                                                itCode = "AB300"
                                            End If


                                        Else
                                            ' Before the cutoff there are no separate codes for
                                            ' It23 "2" and "3"; they fall to the same default as
                                            ' any room other than "4" and "5".
                                            If modCommon.myVal(tempGrade) = 7 Then '20150715 7등급 post 추가
                                                Select Case Trim(adR.hinfoR.regionCheck1)
                                                    Case "1"
                                                        Select Case Trim(itR.It23)
                                                            Case "5"
                                                                itCode = "AB320"
                                                            Case "4"
                                                                itCode = "AB340"
                                                            Case Else
                                                                itCode = "AB300"
                                                        End Select
                                                    Case "2"
                                                        Select Case Trim(itR.It23)
                                                            Case "5"
                                                                itCode = "AB327"
                                                            Case "4"
                                                                itCode = "AB347"
                                                            Case Else
                                                                itCode = "AB307"
                                                        End Select
                                                    Case Else
                                                        Select Case Trim(itR.It23)
                                                            Case "5"
                                                                itCode = "AB337"
                                                            Case "4"
                                                                itCode = "AB357"
                                                            Case Else
                                                                itCode = "AB317"
                                                        End Select
                                                End Select
                                            Else
                                                '20150624
                                                Select Case Trim(itR.It23)
                                                    Case "5"
                                                        itCode = "AB320"
                                                    Case "4"
                                                        itCode = "AB340"
                                                    Case Else
                                                        itCode = "AB300"
                                                End Select

                                                itCode = Left(itCode, 4) & tempGrade


                                            End If

                                            If Trim(adR.jrR.Chojae) = "7" Then '항정추가
                                                itCode = "AB300"
                                            End If


                                        End If

                                        '20180807 옵션추가로 인해 재설정
                                        If UCase(modCommon.WSREC.Setup238) = "Y" And Trim(wDrgAdd) = "Y" Then 'ICU수가
                                            itCode = "AB321"
                                        End If
                                    End If

                                Else

                                    ' Outside Local "M", grades 6 and above become "0". Example:
                                    ' It23 "5" with grade "2" gives "AB422".
                                    tempGrade = Val(adR.hinfoR.nurseGrade)
                                    If modCommon.myVal(tempGrade) >= 6 Then
                                        tempGrade = 0
                                    End If
                                    Select Case Trim(itR.It23)
                                        Case "5"
                                            itCode = "AB420"
                                        Case "4"
                                            itCode = "AB440"
                                        Case Else
                                            itCode = "AB400"
                                    End Select

                                    itCode = Left(itCode, 4) & tempGrade

                                    '20180807 옵션추가로 인해 재설정
                                    If UCase(modCommon.WSREC.Setup238) = "Y" And Trim(wDrgAdd) = "Y" Then 'ICU수가
                                        itCode = "AB421"
                                    End If


                                    ' Here the Chojae "7" reset comes after the ICU override, so
                                    ' for Chojae "7" it is "AB400" that wins.
                                    If Trim(adR.jrR.Chojae) = "7" Then '항정추가
                                        itCode = "AB400"
                                    End If

                                End If

                            ' ICU codes keep icuGrade from 1 to 9 except 7 and turn anything else
                            ' into "0". Example: grade 4 at a kSetup4 "Y" site gives "AJ540",
                            ' otherwise "AJ340". A Local other than "M" always uses "AJ400".
                            Case "3", "4"

                                If UCase(modCommon.WSREC.Local) = "M" Then
                                    If UCase(Trim(modCommon.WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
                                        tempIcu = adR.hinfoR.icuGrade
                                        If modCommon.myVal(tempIcu) < 1 Or modCommon.myVal(tempIcu) > 9 Or modCommon.myVal(tempIcu) = 7 Then
                                            tempIcu = 0
                                        End If
                                        itCode = "AJ5" & tempIcu & "0"
                                    Else
                                        tempIcu = adR.hinfoR.icuGrade
                                        If modCommon.myVal(tempIcu) < 1 Or modCommon.myVal(tempIcu) > 9 Or modCommon.myVal(tempIcu) = 7 Then
                                            tempIcu = 0
                                        End If
                                        itCode = "AJ3" & tempIcu & "0"
                                    End If
                                Else
                                    itCode = "AJ400"
                                End If

                            ' Chojae "5": kSetup4 "Y" sites after the cutoff use AK500 to AK502 by
                            ' It23. Otherwise AK30x or AK40x apply, where spyGubun "9" marks
                            ' tempNotMyAge "A" only if the billing day is no later than tempYm and
                            ' on or after the per-room cutoff.
                            Case "5"

                                If UCase(modCommon.WSREC.Local) = "M" Then
                                    If Trim(adR.jrR.Ymd) >= "20190101" And UCase(modCommon.WorkRecords(adR.jrR.Saup).kSetup4) = "Y" Then
                                        Select Case Trim(itR.It23)
                                            Case "1"
                                                itCode = "AK500"
                                            Case "2"
                                                itCode = "AK501"
                                            Case Else
                                                itCode = "AK502"
                                        End Select
                                    Else
                                        Select Case Trim(itR.It23)
                                            Case "1"
                                                itCode = "AK300"
                                                If Trim(adR.jrR.Ymd) >= "20200513" And Trim(itR.spyGubun) = "9" And Trim(adR.jrR.Ymd) <= Trim(tempYm) Then
                                                    tempNotMyAge = "A"
                                                End If
                                            Case "2"
                                                itCode = "AK302"
                                                If Trim(adR.jrR.Ymd) >= "20211201" And Trim(itR.spyGubun) = "9" And Trim(adR.jrR.Ymd) <= Trim(tempYm) Then
                                                    tempNotMyAge = "A"
                                                End If
                                            Case Else
                                                itCode = "AK301"
                                                If Trim(adR.jrR.Ymd) >= "20211201" And Trim(itR.spyGubun) = "9" And Trim(adR.jrR.Ymd) <= Trim(tempYm) Then
                                                    tempNotMyAge = "A"
                                                End If
                                        End Select
                                    End If
                                Else
                                    Select Case Trim(itR.It23)
                                        Case "1"
                                            itCode = "AK400"
                                            If Trim(adR.jrR.Ymd) >= "20200513" And Trim(itR.spyGubun) = "9" And Trim(adR.jrR.Ymd) <= Trim(tempYm) Then
                                                tempNotMyAge = "A"
                                            End If
                                        Case "2"
                                            itCode = "AK402"
                                            If Trim(adR.jrR.Ymd) >= "20211201" And Trim(itR.spyGubun) = "9" And Trim(adR.jrR.Ymd) <= Trim(tempYm) Then
                                                tempNotMyAge = "A"
                                            End If
                                        Case Else
                                            itCode = "AK401"
                                            If Trim(adR.jrR.Ymd) >= "20211201" And Trim(itR.spyGubun) = "9" And Trim(adR.jrR.Ymd) <= Trim(tempYm) Then
                                                tempNotMyAge = "A"
                                            End If
                                    End Select
                                End If

                            ' Chojae "6" follows the Chojae "5" rules, with AK31x or AK41x codes
                            ' and only two room groups: It23 "1" and the rest.
                            Case "6"

                                If UCase(modCommon.WSREC.Local) = "M" Then
                                    If Trim(adR.jrR.Ymd) >= "20190101" And UCase(modCommon.WorkRecords(adR.jrR.Saup).kSetup4) = "Y" Then
                                        Select Case Trim(itR.It23)
                                            Case "1"
                                                itCode = "AK500"
                                            Case "2"
                                                itCode = "AK501"
                                            Case Else
                                                itCode = "AK502"
                                        End Select
                                    Else
                                        Select Case Trim(itR.It23)
                                            Case "1"
                                                itCode = "AK310"
                                                If Trim(adR.jrR.Ymd) >= "20200513" And Trim(itR.spyGubun) = "9" And Trim(adR.jrR.Ymd) <= Trim(tempYm) Then
                                                    tempNotMyAge = "A"
                                                End If
                                            Case Else
                                                itCode = "AK311"
                                                If Trim(adR.jrR.Ymd) >= "20211201" And Trim(itR.spyGubun) = "9" And Trim(adR.jrR.Ymd) <= Trim(tempYm) Then
                                                    tempNotMyAge = "A"
                                                End If
                                        End Select
                                    End If
                                Else
                                    Select Case Trim(itR.It23)
                                        Case "1"
                                            itCode = "AK410"
                                            If Trim(adR.jrR.Ymd) >= "20200513" And Trim(itR.spyGubun) = "9" And Trim(adR.jrR.Ymd) <= Trim(tempYm) Then
                                                tempNotMyAge = "A"
                                            End If
                                        Case Else
                                            itCode = "AK411"
                                            If Trim(adR.jrR.Ymd) >= "20211201" And Trim(itR.spyGubun) = "9" And Trim(adR.jrR.Ymd) <= Trim(tempYm) Then
                                                tempNotMyAge = "A"
                                            End If
                                    End Select
                                End If

                            ' Any other Chojae, including "A" or "9" when ibwonAdd is True, leaves
                            ' with nothing counted or charged.
                            Case Else
                                Exit Sub

                        End Select


                        ' Chojae "7" skips the time-of-day and length-of-stay rules. Only the "9"
                        ' middle-character rule applies, and here it also needs kSetup4 "Y".
                        ' Example: "000" becomes "090", and since Val gives 90 the suffix is
                        ' attached.
                        If Trim(adR.jrR.Chojae) = "7" Then
                            If notIlsuPlus = False Then
                                itR.Ibwonilsu = itR.Ibwonilsu + 1
                            End If

                            ' KiYs(63) is divided by 100 and goes to ysAdd in the seventh argument
                            ' position. This call leaves the tempNotMyAge slot empty.
                            tempYsRate = adR.kbysR.KiYs(63) / 100 '20190812
                            '2016년 6월~ 정신정애자 사회복귀시설 입원시 경감 적용안됨
                            '20170227 명절 더해서 적용되도록 수정
                            '20190219 종합병원 명절의료관리료 7일째부터 경감적용되지 않음.

                            If (Trim(UCase(modCommon.WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" AndAlso Trim(adR.jrR.Ymd) >= "20220101") And Val(itR.It23) >= 9 And Val(itR.It23) <= 14 And Trim(itR.deferBed) <> "1" Then
                                tempSaekgin = Left(tempSaekgin, 1) & "9" & Mid(tempSaekgin, 3, 1)
                            End If

                            If Val(tempSaekgin) > 0 Then
                                itCode = Left(itCode, 5) & Left(tempSaekgin, 3)
                            End If

                            If ysAdd(itCode, adR.jrR, tempjyRecord, , , , tempYsRate, , tempbed, itR.dpCode, , tempWonChe, , itR.Jinchal, , , , , , , , itR.It23, itR.bedReason, itR.bedReasonText, itR.bedYmd, itR.bedGradeIlsu, , drgYmd) = False Then
                                Exit Sub
                            End If
                            '20140901 bedGubun에 입력하기 위한 부분

                            tempjyIndex = UBound(adR.jyR) + 1
                            ReDim Preserve adR.jyR(tempjyIndex)
                            adR.jyR(tempjyIndex) = tempjyRecord

                            Exit Sub
                        Else
                            ' Discharge evening at or after 18:00. Unlike the earlier paths, Gubun
                            ' is not checked here, and tempHeader excludes a same-day stay that
                            ' was measured above.
                            If Trim(itR.Teymd) = Trim(adR.jrR.Ymd) And Trim(itR.Tetime) >= "1800" And tempHeader = False Then
                                If notIlsuPlus = False Then
                                    itR.Ibwonilsu = itR.Ibwonilsu + 1
                                End If

                                'chojae 가산 추가

                                Select Case Trim(adR.jrR.Chojae)
                                    ' For Chojae "1"/"2", age 1 to 4 or a Kwamok or tKwamok of
                                    ' "01" to "03" puts "4" in the third place. Example: age 3
                                    ' gives "004", then "204" after the next line, and "294" if
                                    ' It23 is 10 at a kSetup4 "Y" site after the cutoff.
                                    Case "1", "2"
                                        '20160113 입원5~365일 이학퍼센트 가산 수정

                                        If adR.swR.Nai > 0 And adR.swR.Nai < 5 Or Trim(adR.Kwamok) = "01" Or Trim(adR.Kwamok) = "02" Or Trim(adR.Kwamok) = "03" Or Trim(adR.tKwamok) = "01" Or Trim(adR.tKwamok) = "02" Or Trim(adR.tKwamok) = "03" Then
                                            tempSaekgin = Left(tempSaekgin, 2) & "4"

                                        End If
                                End Select


                                tempSaekgin = "2" & Mid(tempSaekgin, 2, 2)


                                If (Trim(UCase(modCommon.WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" AndAlso Trim(adR.jrR.Ymd) >= "20220101") And Val(itR.It23) >= 9 And Val(itR.It23) <= 14 And Trim(itR.deferBed) <> "1" Then
                                    tempSaekgin = Left(tempSaekgin, 1) & "9" & Mid(tempSaekgin, 3, 1)
                                End If

                                If Val(tempSaekgin) > 0 Then
                                    itCode = Left(itCode, 5) & Left(tempSaekgin, 3)
                                End If

                                '20150527 conde bedGubun 추가함.
                                If ysAdd(itCode, adR.jrR, tempjyRecord, , , , , , tempbed, itR.dpCode, , tempWonChe, , itR.Jinchal, , , , , , , , itR.It23, itR.bedReason, itR.bedReasonText, itR.bedYmd, itR.bedGradeIlsu, tempNotMyAge, drgYmd) = False Then
                                    Exit Sub
                                End If
                                '20140901 bedGubun에 입력하기 위한 부분

                                tempjyIndex = UBound(adR.jyR) + 1
                                ReDim Preserve adR.jyR(tempjyIndex)
                                adR.jyR(tempjyIndex) = tempjyRecord
                                Exit Sub
                            Else
                                ' Early admission on the ordinary path: same third-character rule
                                ' and a first character of "1", but no day is counted.
                                If Trim(itR.Ibymd) = Trim(adR.jrR.Ymd) _
                                    And Trim(itR.Ibtime) <> "" And Trim(itR.Ibtime) < "0601" _
                                    And ibwonAdd = True And tempHeader = False Then

                                    Select Case Trim(adR.jrR.Chojae)
                                        Case "1", "2"
                                            If adR.swR.Nai > 0 And adR.swR.Nai < 5 Or Trim(adR.Kwamok) = "01" Or Trim(adR.Kwamok) = "02" Or Trim(adR.Kwamok) = "03" Or Trim(adR.tKwamok) = "01" Or Trim(adR.tKwamok) = "02" Or Trim(adR.tKwamok) = "03" Then
                                                tempSaekgin = Left(tempSaekgin, 2) & "4"
                                            End If


                                    End Select

                                    tempSaekgin = "1" & Mid(tempSaekgin, 2, 2)


                                    If (Trim(UCase(modCommon.WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" AndAlso Trim(adR.jrR.Ymd) >= "20220101") And Val(itR.It23) >= 9 And Val(itR.It23) <= 14 And Trim(itR.deferBed) <> "1" Then
                                        tempSaekgin = Left(tempSaekgin, 1) & "9" & Mid(tempSaekgin, 3, 1)
                                    End If

                                    If Val(tempSaekgin) > 0 Then
                                        itCode = Left(itCode, 5) & Left(tempSaekgin, 3)
                                    End If


                                    '20150527 conde bedGubun 추가함.
                                    If ysAdd(itCode, adR.jrR, tempjyRecord, , , , , , tempbed, itR.dpCode, , tempWonChe, , itR.Jinchal, , , , , , , , itR.It23, itR.bedReason, itR.bedReasonText, itR.bedYmd, itR.bedGradeIlsu, tempNotMyAge, drgYmd) = False Then
                                        Exit Sub
                                    End If
                                    '20140901 bedGubun에 입력하기 위한 부분
                                    tempjyIndex = UBound(adR.jyR) + 1
                                    ReDim Preserve adR.jyR(tempjyIndex)
                                    adR.jyR(tempjyIndex) = tempjyRecord
                                    Exit Sub
                                Else

                                    ' Ordinary day. Each Case counts the day itself (unless
                                    ' notIlsuPlus) before applying its tiers, so each threshold is
                                    ' crossed on the call that reaches it.
                                    Select Case Trim(adR.jrR.Chojae)
                                        Case "1", "2"

                                            If notIlsuPlus = False Then
                                                itR.Ibwonilsu = itR.Ibwonilsu + 1
                                            End If

                                            If adR.swR.Nai > 0 And adR.swR.Nai < 5 Or Trim(adR.Kwamok) = "01" Or Trim(adR.Kwamok) = "02" Or Trim(adR.Kwamok) = "03" Or Trim(adR.tKwamok) = "01" Or Trim(adR.tKwamok) = "02" Or Trim(adR.tKwamok) = "03" Then
                                                tempSaekgin = Left(tempSaekgin, 2) & "4"
                                            End If

                                            ' String comparison: Yuhyung up to "05" covers values
                                            ' such as "01", "04" and "05". kSetup4 "Y" sites with
                                            ' these values use the 181-day tiers, and after the
                                            ' later cutoff they also get the "9" rule without the
                                            ' kSetup4 check used on the discharge paths.
                                            If UCase(Trim(modCommon.WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" And Trim(adR.jrR.Yuhyung) <= "05" Then '20200305 종합병원으로 변경
                                                If Trim(adR.jrR.Ymd) >= "20200101" Then
                                                    If itR.Ibwonilsu > 180 And itR.Ibwonilsu < 271 Then
                                                        tempSaekgin = "3" & Mid(tempSaekgin, 2, 2)
                                                    ElseIf itR.Ibwonilsu > 270 And itR.Ibwonilsu < 361 Then
                                                        tempSaekgin = "4" & Mid(tempSaekgin, 2, 2)
                                                    ElseIf itR.Ibwonilsu > 360 Then
                                                        tempSaekgin = "5" & Mid(tempSaekgin, 2, 2)
                                                    End If

                                                    '20220101 가산 수정

                                                    If (Trim(adR.jrR.Ymd) >= "20220101" And Val(itR.It23) >= 9 And Val(itR.It23) <= 14 And Trim(itR.deferBed) <> "1") Then
                                                        tempSaekgin = Left(tempSaekgin, 1) & "9" & Mid(tempSaekgin, 3, 1)
                                                    End If


                                                Else
                                                    If itR.Ibwonilsu > 180 And itR.Ibwonilsu < 361 Then
                                                        tempSaekgin = "6" & Mid(tempSaekgin, 2, 2)
                                                    ElseIf itR.Ibwonilsu > 360 Then
                                                        tempSaekgin = "7" & Mid(tempSaekgin, 2, 2)
                                                    End If
                                                End If
                                            Else
                                                ' The kSetup4 "Y" sites with Yuhyung "01", "04" or
                                                ' "05" already took the branch above. So the kSetup4
                                                ' "Y" test below can only be met by Yuhyung "09".
                                                If Trim(adR.jrR.Yuhyung) = "01" Or Trim(adR.jrR.Yuhyung) = "05" Or Trim(adR.jrR.Yuhyung) = "09" Or (Trim(adR.jrR.Yuhyung) = "04" And Not (Trim(adR.jrR.Gongsang) = "1" Or Trim(adR.jrR.Gongsang) = "8" Or Trim(adR.jrR.Gongsang) = "9")) Then
                                                    If UCase(modCommon.WorkRecords(adR.jrR.Saup).kSetup4) = "Y" Then '20200305 종합병원으로 변경
                                                        If Trim(adR.jrR.Ymd) >= "20200101" Then
                                                            If itR.Ibwonilsu > 180 And itR.Ibwonilsu < 271 Then
                                                                tempSaekgin = "3" & Mid(tempSaekgin, 2, 2)
                                                            ElseIf itR.Ibwonilsu > 270 And itR.Ibwonilsu < 361 Then
                                                                tempSaekgin = "4" & Mid(tempSaekgin, 2, 2)
                                                            ElseIf itR.Ibwonilsu > 360 Then
                                                                tempSaekgin = "5" & Mid(tempSaekgin, 2, 2)
                                                            End If

                                                            '20220101 가산 수정

                                                            If (Trim(adR.jrR.Ymd) >= "20220101" And Val(itR.It23) >= 9 And Val(itR.It23) <= 14 And Trim(itR.deferBed) <> "1") Then
                                                                tempSaekgin = Left(tempSaekgin, 1) & "9" & Mid(tempSaekgin, 3, 1)
                                                            End If

                                                        Else
                                                            If itR.Ibwonilsu > 180 And itR.Ibwonilsu < 361 Then
                                                                tempSaekgin = "6" & Mid(tempSaekgin, 2, 2)
                                                            ElseIf itR.Ibwonilsu > 360 Then
                                                                tempSaekgin = "7" & Mid(tempSaekgin, 2, 2)
                                                            End If
                                                        End If
                                                    Else
                                                        ' Sites other than kSetup4 "Y" get "8" for counted
                                                        ' days 16 to 30 and "9" after 30. Example: Yuhyung
                                                        ' "04" with It23 "5", It21 not "F014", It10 on or
                                                        ' after its cutoff and no ICU or Iso days gives
                                                        ' "800" and tempWonChe "1" on the 20th day.
                                                        If itR.Ibwonilsu > 15 And itR.Ibwonilsu < 31 Then
                                                            '20131113 각병실에 따라 구분할 수 있도록 수정

                                                            tempSaekgin = "8" & Mid(tempSaekgin, 2, 2)

                                                            Select Case Trim(itR.It23)
                                                                Case "2", "3"
                                                                    If (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And Trim(adR.jrR.Ymd) >= "20200101" Then
                                                                        tempWonChe = "1"
                                                                    End If
                                                                Case Else
                                                                    If Trim(adR.jrR.Yuhyung) = "04" And UCase(itR.It21) <> "F014" And Trim(itR.It10) >= "20160701" And itR.Icuilsu = 0 And itR.Isoilsu = 0 Then
                                                                        tempWonChe = "1"
                                                                    End If
                                                            End Select

                                                        ElseIf itR.Ibwonilsu > 30 Then
                                                            tempSaekgin = "9" & Mid(tempSaekgin, 2, 2)

                                                            '20131113 각병실에 따라 구분할 수 있도록 수정
                                                            '20220101부터 4인실 제외
                                                            Select Case Trim(itR.It23)
                                                                Case "2", "3"
                                                                    If (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And Trim(adR.jrR.Ymd) >= "20200101" Then
                                                                        tempWonChe = "2"
                                                                    End If
                                                                Case Else
                                                                    If Trim(adR.jrR.Yuhyung) = "04" And UCase(itR.It21) <> "F014" And Trim(itR.It10) >= "20160701" And itR.Icuilsu = 0 And itR.Isoilsu = 0 Then
                                                                        tempWonChe = "2"
                                                                    End If
                                                            End Select
                                                        End If
                                                    End If
                                                ElseIf Trim(adR.jrR.Yuhyung) = "07" Then
                                                    If Trim(adR.jrR.Ymd) >= "20040801" And UCase(Trim(modCommon.WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
                                                        If Trim(adR.jrR.Ymd) >= "20200101" Then
                                                            If itR.Ibwonilsu > 180 And itR.Ibwonilsu < 271 Then
                                                                tempSaekgin = "3" & Mid(tempSaekgin, 2, 2)
                                                            ElseIf itR.Ibwonilsu > 270 And itR.Ibwonilsu < 361 Then
                                                                tempSaekgin = "4" & Mid(tempSaekgin, 2, 2)
                                                            ElseIf itR.Ibwonilsu > 360 Then
                                                                tempSaekgin = "5" & Mid(tempSaekgin, 2, 2)
                                                            End If
                                                        Else
                                                            If itR.Ibwonilsu > 180 And itR.Ibwonilsu < 361 Then
                                                                tempSaekgin = "6" & Mid(tempSaekgin, 2, 2)
                                                            ElseIf itR.Ibwonilsu > 360 Then
                                                                tempSaekgin = "7" & Mid(tempSaekgin, 2, 2)
                                                            End If
                                                        End If
                                                    Else
                                                        If itR.Ibwonilsu > 50 And itR.Ibwonilsu < 151 Then
                                                            tempSaekgin = "8" & Mid(tempSaekgin, 2, 2)
                                                            If Trim(adR.jrR.Ymd) >= "20200101" Then
                                                                tempWonChe = "1"
                                                            End If
                                                        ElseIf itR.Ibwonilsu > 150 Then
                                                            tempSaekgin = "9" & Mid(tempSaekgin, 2, 2)
                                                            If Trim(adR.jrR.Ymd) >= "20200101" Then
                                                                tempWonChe = "2"
                                                            End If
                                                        End If
                                                    End If
                                                ElseIf Trim(adR.jrR.Yuhyung) = "08" Or (Trim(adR.jrR.Yuhyung) = "04" And (Trim(adR.jrR.Gongsang) = "1" Or Trim(adR.jrR.Gongsang) = "8" Or Trim(adR.jrR.Gongsang) = "9")) Then

                                                    If Trim(adR.jrR.Ymd) >= "20040801" And UCase(Trim(modCommon.WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
                                                        If Trim(adR.jrR.Ymd) >= "20200101" Then
                                                            If itR.Ibwonilsu > 180 And itR.Ibwonilsu < 271 Then
                                                                tempSaekgin = "3" & Mid(tempSaekgin, 2, 2)
                                                            ElseIf itR.Ibwonilsu > 270 And itR.Ibwonilsu < 361 Then
                                                                tempSaekgin = "4" & Mid(tempSaekgin, 2, 2)
                                                            ElseIf itR.Ibwonilsu > 360 Then
                                                                tempSaekgin = "5" & Mid(tempSaekgin, 2, 2)
                                                            End If
                                                        Else
                                                            If itR.Ibwonilsu > 180 And itR.Ibwonilsu < 361 Then
                                                                tempSaekgin = "6" & Mid(tempSaekgin, 2, 2)
                                                            ElseIf itR.Ibwonilsu > 360 Then
                                                                tempSaekgin = "7" & Mid(tempSaekgin, 2, 2)
                                                            End If
                                                        End If
                                                    Else
                                                        If itR.Ibwonilsu > 50 And itR.Ibwonilsu < 151 Then
                                                            tempSaekgin = "8" & Mid(tempSaekgin, 2, 2)
                                                        ElseIf itR.Ibwonilsu > 150 Then
                                                            tempSaekgin = "9" & Mid(tempSaekgin, 2, 2)
                                                        End If
                                                    End If
                                                End If ' end of 급여구분별
                                            End If 'end of 종합인지 일반인지여부


                                        ' ICU days raise both Ibwonilsu (unless notIlsuPlus) and
                                        ' Icuilsu, and get no length-of-stay surcharge.
                                        Case "3", "4"
                                            If notIlsuPlus = False Then
                                                itR.Ibwonilsu = itR.Ibwonilsu + 1
                                            End If

                                            itR.Icuilsu = itR.Icuilsu + 1
                                        ' Newborn days raise Isoilsu every time, whatever
                                        ' notIlsuPlus says. Only Local "M" kSetup4 "Y" sites after
                                        ' the cutoff add tiers: for example, the 20th Isoilsu day
                                        ' gives "800".
                                        Case "5", "6"
                                            '신생아(5,6)
                                            If notIlsuPlus = False Then
                                                itR.Ibwonilsu = itR.Ibwonilsu + 1
                                            End If

                                            itR.Isoilsu = itR.Isoilsu + 1
                                            If UCase(modCommon.WSREC.Local) = "M" And UCase(modCommon.WorkRecords(adR.jrR.Saup).kSetup4) = "Y" And Trim(adR.jrR.Ymd) >= "20190101" Then                      '종합병원 소아입원료 추가
                                                If itR.Isoilsu > 15 And itR.Isoilsu < 31 Then
                                                    tempSaekgin = "8" & Mid(tempSaekgin, 2, 2)
                                                ElseIf itR.Isoilsu > 30 Then
                                                    tempSaekgin = "9" & Mid(tempSaekgin, 2, 2)
                                                End If
                                            End If
                                    End Select
' Besides the ordinary day, this label is reached by the GoTo on the It23 "1" path, which arrives
' with the suffix still "000".
ibwonYsAdd:
                                    If modCommon.myVal(tempSaekgin) > 0 Then

                                        itCode = Left(itCode, 5) & Left(tempSaekgin, 3)
                                    End If
                                    '20150527 conde bedGubun 추가함.
                                    If ysAdd(itCode, adR.jrR, tempjyRecord, , , , , , tempbed, itR.dpCode, , tempWonChe, , itR.Jinchal, , , , , , , , itR.It23, itR.bedReason, itR.bedReasonText, itR.bedYmd, itR.bedGradeIlsu, tempNotMyAge, drgYmd) = True Then

                                        tempjyIndex = UBound(adR.jyR) + 1
                                        ReDim Preserve adR.jyR(tempjyIndex)
                                        adR.jyR(tempjyIndex) = tempjyRecord

                                        ' The DRG add-on runs only after a successful append, and
                                        ' only when Drg is "Y" and Yuhyung is "04". Every write
                                        ' below goes to the slot just appended at tempjyIndex.
                                        If UCase(Drg) = "Y" And Trim(adR.jrR.Yuhyung) = "04" Then
                                            itCode = ""
                                            tempGubun = Trim(adR.jrR.Chojae)
                                            Select Case tempGubun
                                                Case "1", "2", "7"

                                                    ' Local "M" kSetup4 "Y" sites leave here, keeping
                                                    ' the base record without add-on amounts.
                                                    If UCase(modCommon.WSREC.Local) = "M" Then
                                                        If UCase(Trim(modCommon.WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then '20200305 종합병원으로 변경
                                                            Exit Sub
                                                        End If
                                                        ' tempCode is the base code that the add-on is
                                                        ' measured against. After the cutoff, It23 "1"
                                                        ' leaves itCode empty, so only the base amount is
                                                        ' stored and the difference block is skipped.
                                                        tempCode = "AB300" '병원 2인실 입원료 추가가산
                                                        '20190701 추가
                                                        If Trim(adR.jrR.Ymd) >= "20190701" Then
                                                            Select Case Trim(itR.It23)
                                                                Case "1"
                                                                Case "2"
                                                                    itCode = "AB370"
                                                                    drg2Name = "병원 2인실 입원료 추가비용"
                                                                Case "3"
                                                                    itCode = "AB360"
                                                                    drg2Name = "병원 3인실 입원료 추가비용"
                                                                Case "5"
                                                                    itCode = "AB320"
                                                                    drg2Name = "병원 5인실 입원료 추가비용"
                                                                Case "4"
                                                                    itCode = "AB340"
                                                                    drg2Name = "병원 4인실 입원료 추가비용"
                                                                ' Any other room leaves here, keeping the appended
                                                                ' record without add-on amounts.
                                                                Case Else
                                                                    Exit Sub
                                                            End Select
                                                        Else
                                                            Select Case Trim(itR.It23)
                                                                Case "5"
                                                                    itCode = "AB320"
                                                                    drg2Name = "병원 5인실 입원료 추가비용"
                                                                Case "4"
                                                                    itCode = "AB340"
                                                                    drg2Name = "병원 4인실 입원료 추가비용"
                                                                Case Else
                                                                    Exit Sub
                                                            End Select

                                                        End If
                                                    Else
                                                        ' Outside Local "M" only rooms "5" and "4" have an
                                                        ' add-on, measured against "AB400".
                                                        tempCode = "AB400" '의원 2인실 입원료 추가가산
                                                        Select Case Trim(itR.It23)
                                                            Case "5"
                                                                itCode = "AB420"
                                                                drg2Name = "의원 5인실 입원료 추가비용"
                                                            Case "4"
                                                                itCode = "AB440"
                                                                drg2Name = "의원 4인실 입원료 추가비용"
                                                            Case Else
                                                                Exit Sub
                                                        End Select

                                                    End If

                                                    '2017.11.09 명절수가 복수단가슈가 반영안됨..
                                                    If Trim(tempCode) <> "" Then
                                                        Dim tempSuga, tempYmd, tempYuhyung, tempBaesup As String
                                                        Dim tempDanga As Double
                                                        Dim tempSuga1, tempSuga2, tempSuga3, tempSuga5, tempSuga6 As String
                                                        Dim tempSuga7 As Boolean
                                                        tempSuga = tempCode
                                                        tempYmd = adR.jrR.Ymd
                                                        tempYuhyung = adR.jrR.Yuhyung
                                                        ' The Gu and Danga of the appended record seed
                                                        ' jkDangaSeek, whose result replaces tempDanga.
                                                        ' jumsuDangGaesan then combines it with the billing
                                                        ' day, KiYs(114) and the record's Gasan into the
                                                        ' base amount.
                                                        tempBaesup = adR.jyR(tempjyIndex).Gu
                                                        tempDanga = adR.jyR(tempjyIndex).Danga
                                                        tempSuga2 = ""
                                                        tempSuga3 = ""
                                                        tempSuga5 = ""
                                                        tempSuga6 = ""
                                                        tempSuga7 = False
                                                        tempSuga1 = "1"

                                                        ' The literal "1" goes in the last argument and the
                                                        ' other optional slots get "" or False. The call in
                                                        ' the next block fills the same slots in the same
                                                        ' order, even though its variable names differ.
                                                        tempDanga = jkDangaSeek(tempSuga, tempYmd, tempYuhyung, tempBaesup, tempDanga, tempSuga2, tempSuga3, tempSuga7, tempSuga6, , tempSuga5, tempSuga1)
                                                        Suga2 = jumsuDangGaesan(adR.jrR.Ymd, tempDanga, adR.kbysR.KiYs(114), adR.jyR(tempjyIndex).Gasan)
                                                        adR.jyR(tempjyIndex).drgBaseIbwonKumak = Suga2
                                                    End If

                                                    If Trim(itCode) <> "" Then
                                                        ' These Dim statements live only inside their If
                                                        ' block, so they do not clash with the same names
                                                        ' declared in the block above.
                                                        Dim tempSuga, tempYmd, tempYuhyung, tempBaesup As String
                                                        Dim tempDanga As Double
                                                        Dim tempSuga2, tempSuga3, tempSuga5, tempSuga6, tempSuga8 As String
                                                        Dim tempSuga7, tempSuga9 As Boolean
                                                        tempSuga = itCode
                                                        tempYmd = adR.jrR.Ymd
                                                        tempYuhyung = adR.jrR.Yuhyung
                                                        tempBaesup = adR.jyR(tempjyIndex).Gu
                                                        tempDanga = adR.jyR(tempjyIndex).Danga
                                                        tempSuga3 = ""
                                                        tempSuga6 = ""
                                                        tempSuga7 = False
                                                        tempSuga5 = ""
                                                        tempSuga9 = False
                                                        tempSuga8 = ""
                                                        tempSuga2 = "1"

                                                        tempDanga = jkDangaSeek(tempSuga, tempYmd, tempYuhyung, tempBaesup, tempDanga, tempSuga3, tempSuga6, tempSuga7, tempSuga5, tempSuga9, tempSuga8, tempSuga2)
                                                        Suga2 = jumsuDangGaesan(adR.jrR.Ymd, tempDanga, adR.kbysR.KiYs(114), adR.jyR(tempjyIndex).Gasan)
                                                        adR.jyR(tempjyIndex).drgAddIbwonKumak = Suga2
                                                        ' The add-on is the amount difference divided by
                                                        ' KiYs(114) and rounded to two places. Example: add
                                                        ' 52000 and base 48000 with KiYs(114) 80 give 4000 /
                                                        ' 80 = 50. drgKumak receives the same value.
                                                        adR.jyR(tempjyIndex).tKumak1 = modCommon.RoundD(((Suga2 - adR.jyR(tempjyIndex).drgBaseIbwonKumak) / adR.kbysR.KiYs(114)), 2)
                                                        adR.jyR(tempjyIndex).drgKumak = adR.jyR(tempjyIndex).tKumak1
                                                        ' Jy30 and drgAddSuga mark the record as carrying an
                                                        ' add-on. Jy31, drgAddCode, Jy32 and drgAddCodeName
                                                        ' hold the add-on code and its label.
                                                        adR.jyR(tempjyIndex).Jy30 = "1"
                                                        adR.jyR(tempjyIndex).drgAddSuga = "1"
                                                        adR.jyR(tempjyIndex).Jy31 = itCode
                                                        adR.jyR(tempjyIndex).drgAddCode = itCode
                                                        adR.jyR(tempjyIndex).Jy32 = drg2Name
                                                        adR.jyR(tempjyIndex).drgAddCodeName = adR.jyR(tempjyIndex).Jy32

                                                        '2차 청구 phase2
                                                        adR.jyR(tempjyIndex).Jy38 = tempWonChe
                                                        adR.jyR(tempjyIndex).bedGubun = "0"
                                                        If Trim(adR.jrR.Ymd) >= "20190701" Then
                                                            adR.jyR(tempjyIndex).bedGubun = itR.It23
                                                        End If
                                                    End If
                                            End Select

                                        End If
                                    End If

                                End If
                            End If
                        End If


                    End If
                End If
            End If
        End If

    End Sub

End Class
