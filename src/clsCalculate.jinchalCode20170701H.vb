' Builds claim items on clsCalculate for one date record and appends them to adR.jyR. Each routine
' derives a code string from Chojae, Local and fields of adR.jrR and adR.swR, then passes it to
' AddHanbangClaimItem, which fills a new jyRecord; only when that call returns True is the record
' appended. The dispatch routines choose a date-specific variant by comparing the trimmed Ymd with
' eight-digit yyyymmdd strings. This works as a date order only because every value has the same
' width. Callers must supply adR with jyR already dimensioned, since appending starts from UBound.
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon

Partial Public Class clsCalculate
    ''' <summary>
    ''' Works out one code from Chojae and the visit data and adds it as a claim item. dNo is a
    ''' three-character modifier whose first, second and third characters are set independently, and
    ''' it replaces the code's tail only when it is not "000".
    ''' </summary>
    Sub jinchalCode20170701H(ByRef adR As calculateDateRecord, ByRef Chojae As String, ByRef Local As String, Optional hanLocalYn As Boolean = False)
        Dim jcode As String = ""
        Dim dNo As String = ""
        Dim inR As New jyRecord
        Dim hInsert As Boolean
        Dim jCnt As Integer

        ' Chojae "7" or "8" adds nothing and leaves adR unchanged.
        If Trim(Chojae) = "7" Or Trim(Chojae) = "8" Then
            Exit Sub
        End If

        dNo = "000"
        Select Case UCase(Chojae)
            Case "1", "3", "5"
                If Trim(Local) = "M" And hanLocalYn Then
                    jcode = "10101"
                Else
                    jcode = "10100"
                End If
            Case "2", "4", "6"
                If Trim(Local) = "M" And hanLocalYn Then
                    jcode = "10201"
                Else
                    jcode = "10200"
                End If
            Case "A"
                If Trim(Local) = "M" And hanLocalYn Then
                    jcode = "10201090"
                Else
                    jcode = "10200090"
                End If
            Case "B"
                If UCase(Local) = "M" Then
                    jcode = "13400"
                Else
                    jcode = "13500"
                End If

                ' Before 2020 the B code takes an age-driven first character and an optional
                ' fifth-digit middle. For example Local "M", Nai 7 and Ghyn "Y" give "000" to
                ' "400" to "450", so jcode becomes "13400450".
                If Trim(adR.jrR.Ymd) < "20200101" Then
                    Select Case adR.swR.Nai
                        Case 1
                            dNo = "1" & Mid(dNo, 2, 2)
                        Case 2, 3
                            dNo = "6" & Mid(dNo, 2, 2)
                        Case 7
                            dNo = "4" & Mid(dNo, 2, 2)
                    End Select

                    If UCase(adR.swR.Ghyn) = "Y" Then
                        dNo = Left(dNo, 1) & "5" & Mid(dNo, 3, 1)
                    End If

                    If myVal(dNo) > 0 Then
                        jcode = Left(jcode, 5) & Left(dNo, 3)
                    End If
                End If
            Case "C"
                ' For dates from 2020 onward, C takes a five-character code and no modifier.
                ' Earlier dates start with an eight-character code ending in "010", and
                ' Left(jcode, 5) swaps that ending for dNo whenever dNo is nonzero.
                If Trim(adR.jrR.Ymd) >= "20200101" Then
                    If UCase(Local) = "M" Then
                        jcode = "13400"
                    Else
                        jcode = "13500"
                    End If
                Else
                    If UCase(Local) = "M" Then
                        jcode = "13400010"
                    Else
                        jcode = "13500010"
                    End If
                End If
                If Trim(adR.jrR.Ymd) < "20200101" Then
                    Select Case adR.swR.Nai
                        Case 1
                            dNo = "1" & Mid(dNo, 2, 2)
                        Case 2, 3
                            dNo = "6" & Mid(dNo, 2, 2)
                        Case 7
                            dNo = "4" & Mid(dNo, 2, 2)
                    End Select

                    If myVal(dNo) > 0 Then
                        jcode = Left(jcode, 5) & Left(dNo, 3)
                    End If
                End If
        End Select

        ' Only Chojae "1" to "6" reach this modifier logic. A, B and C keep the jcode chosen
        ' above.
        Select Case UCase(Chojae)
            Case "1", "2", "3", "4", "5", "6"
                Select Case UCase(Chojae)
                    Case "3", "5"
                        ' Chojae "3" to "6" set the middle character to "1" before the checks
                        ' below.
                        dNo = Left(dNo, 1) & "1" & Mid(dNo, 3, 1)
                        If Trim(adR.jrR.Yuhyung) = "04" And Trim(adR.jrR.Ymd) >= "20100701" And Trim(adR.jrR.Weibgu) = "2" And Trim(adR.swR.Sw16) <> "1" And UCase(Local) <> "M" Then
                            ' Formats the eight-digit Ymd as yyyy-mm-dd for CDate. With the
                            ' default first day of week, Weekday = 7 is Saturday, so from 20151201
                            ' Saturdays skip the third-character flag.
                            If Not (Trim(adR.jrR.Ymd) >= "20151201" And Weekday(CDate(Format(myVal(adR.jrR.Ymd), "0000-00-00"))) = 7) Then
                                dNo = Left(dNo, 2) & "1"
                            End If
                        End If
                        ' The night-time and Nai 1 to 3 check runs after the line above, so "2"
                        ' overwrites the middle "1". Time is compared as a four-character string:
                        ' "2000" or later, or before "0700".
                        If Trim(adR.jrR.Ymd) >= "20130301" And adR.swR.Nai >= 1 And adR.swR.Nai <= 3 And (Trim(adR.jrR.Time) >= "2000" Or Trim(adR.jrR.Time) < "0700") Then
                            dNo = Left(dNo, 1) & "2" & Mid(dNo, 3, 1)
                        End If
                    Case "4", "6"
                        dNo = Left(dNo, 1) & "1" & Mid(dNo, 3, 1)
                        If Trim(adR.jrR.Yuhyung) = "04" And Trim(adR.jrR.Ymd) >= "20100701" And Trim(adR.jrR.Weibgu) = "2" And Trim(adR.swR.Sw16) <> "1" And UCase(Local) <> "M" Then
                            If Not (Trim(adR.jrR.Ymd) >= "20151201" And Weekday(CDate(Format(myVal(adR.jrR.Ymd), "0000-00-00"))) = 7) Then
                                dNo = Left(dNo, 2) & "1"
                            End If
                        End If
                        If Trim(adR.jrR.Ymd) >= "20130301" And adR.swR.Nai >= 1 And adR.swR.Nai <= 3 And (Trim(adR.jrR.Time) >= "2000" Or Trim(adR.jrR.Time) < "0700") Then
                            dNo = Left(dNo, 1) & "2" & Mid(dNo, 3, 1)
                        End If
                End Select

                ' Ghyn applies only while the middle character is below "2", so a night "2" takes
                ' precedence over "5".
                If UCase(adR.swR.Ghyn) = "Y" And Mid(dNo, 2, 1) < "2" Then
                    dNo = Left(dNo, 1) & "5" & Mid(dNo, 3, 1)
                End If

                ' The age character is set last. For example Chojae "3", Nai 2, Time "2100" and
                ' Ymd "20200301" go "000" to "010" to "020" to "620", giving "10100620".
                Select Case adR.swR.Nai
                    Case 1
                        dNo = "1" & Mid(dNo, 2, 2)
                    Case 2, 3
                        dNo = "6" & Mid(dNo, 2, 2)
                End Select

                ' If dNo stays "000", jcode keeps its five-character form, or its eight-character
                ' form for case A.
                If myVal(dNo) > 0 Then
                    jcode = Left(jcode, 5) & Left(dNo, 3)
                End If
        End Select

        hInsert = AddHanbangClaimItem(jcode, adR.jrR, inR, False, 0, "000", 0, 0, "", "", False, "0", "", "", False, 0, False, False, Nothing, "", "", "", "", "")

        If hInsert = True Then
            ' Grows jyR by one with ReDim Preserve and stores the filled record in the new last
            ' slot.
            jCnt = UBound(adR.jyR) + 1
            ReDim Preserve adR.jyR(jCnt)
            adR.jyR(jCnt) = inR

            If Trim(adR.jrR.Ymd) >= "20200224" And Trim(adR.jrR.Jr1) = "1" Then '20200224 추가(의미없고 마우스로 찍어서 클릭됨)
                ' Attaches a reference entry to the item just appended, keyed by that item's Key.
                chamgoAdd(adR.jyR(jCnt).cgR, "전화상담", adR.jrR.Ymd, "2", "JX999", adR.jyR(jCnt).Key, 0, "", False, 0)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Chooses the Saturday routine by date. Ymd before 20170701 goes to the older variant and
    ''' every other value goes to the newer one.
    ''' </summary>
    Sub jinchalSaturdayCodeInsertH(ByRef adR As calculateDateRecord, ByRef Chojae As String)

        If Trim(adR.jrR.Ymd) < "20170701" Then
            '20131001 토요일 가산
            jinchalSaturdayCode20131001H(adR, Chojae)
        ElseIf Trim(adR.jrR.Ymd) >= "20170701" Then
            jinchalSaturdayCode20170701H(adR, Chojae)
        End If

    End Sub
    ''' <summary>
    ''' Adds a Saturday item only for Chojae "1" or "2". Nai 1 to 3 pick the "63" form and every
    ''' other Nai picks the "03" form. Any other Chojae exits without adding.
    ''' </summary>
    Sub jinchalSaturdayCode20131001H(ByRef adR As calculateDateRecord, ByRef Chojae As String)
        Dim jcode As String = ""
        Dim inR As New jyRecord
        Dim hInsert As Boolean
        Dim jCnt As Integer

        Select Case UCase(Chojae)
            Case "1"
                Select Case adR.swR.Nai
                    Case 1, 2, 3
                        jcode = "1010063" & "0"
                        '5667e 200182
                    Case Else
                        jcode = "1010003" & "0"
                End Select

            Case "2"
                Select Case adR.swR.Nai
                    Case 1, 2, 3
                        jcode = "1020063" & "0"
                        '566 7e 420535
                    Case Else
                        jcode = "1020003" & "0"
                End Select

            Case Else
                Exit Sub
        End Select

        hInsert = AddHanbangClaimItem(jcode, adR.jrR, inR, False, 0, "000", 0, 0, "", "", False, "0", "", "", False, 0, False, False, Nothing, "", "", "", "", "")

        If hInsert = True Then
            jCnt = UBound(adR.jyR) + 1
            ReDim Preserve adR.jyR(jCnt)
            adR.jyR(jCnt) = inR
        End If
    End Sub
    ''' <summary>
    ''' Extends the older Saturday routine to Chojae "3" and "4". It also gives Nai 1 its own "13"
    ''' form, separate from Nai 2 and 3.
    ''' </summary>
    Sub jinchalSaturdayCode20170701H(ByRef adR As calculateDateRecord, ByRef Chojae As String)
        Dim jcode As String = ""
        Dim inR As New jyRecord
        Dim hInsert As Boolean
        Dim jCnt As Integer

        Select Case UCase(Chojae)
            Case "1", "3"
                Select Case adR.swR.Nai
                    Case 1
                        jcode = "1010013" & "0"
                        '566 7e 231190
                    Case 2, 3
                        jcode = "1010063" & "0"
                        '567 2e 800341
                        '567 2e 800260
                    Case Else
                        jcode = "1010003" & "0"
                        '562 2e 200182
                End Select

            Case "2", "4"
                Select Case adR.swR.Nai
                    Case 1
                        jcode = "1020013" & "0"
                        '566 7e 441223
                    Case 2, 3
                        jcode = "1020063" & "0"
                        '567 2e 820264
                    Case Else
                        jcode = "1020003" & "0"
                        '562 2e 420535
                End Select

            Case Else
                Exit Sub
        End Select

        ' The append below runs only when AddHanbangClaimItem accepts the code.
        hInsert = AddHanbangClaimItem(jcode, adR.jrR, inR, False, 0, "000", 0, 0, "", "", False, "0", "", "", False, 0, False, False, Nothing, "", "", "", "", "")

        If hInsert = True Then
            jCnt = UBound(adR.jyR) + 1
            ReDim Preserve adR.jyR(jCnt)
            adR.jyR(jCnt) = inR
        End If
    End Sub
    ''' <summary>
    ''' Chooses an ibwon routine by Ymd range, with each threshold acting as an exclusive upper
    ''' bound. Later variants receive more of the ByRef arguments, so values they assign to lDrg,
    ''' wDrg, wDrgAdd and Drg reach the caller. notIlsuPlus is forwarded only for dates from
    ''' 20240101.
    ''' </summary>
    Sub ibwonCodeInsertH(ByRef adR As calculateDateRecord, ByRef itR As ittRecord, Optional ByRef ibwonAdd As Boolean = False, Optional ByRef lDrg As String = "", Optional ByRef wDrg As String = "", Optional ByRef wDrgAdd As String = "", Optional ByRef Drg As String = "", Optional notIlsuPlus As Boolean = False)

        If Trim(adR.jrR.Ymd) < "20000401" Then
            '1995년 2월 1일
            ibwonCode19950101H(adR, itR, ibwonAdd)
        ElseIf Trim(adR.jrR.Ymd) < "20070401" Then
            '1999년 7월 1일
            ibwonCode20000401H(adR, itR, ibwonAdd, lDrg)
        ElseIf Trim(adR.jrR.Ymd) < "20140901" Then
            '2002년 11월 1일(일반입원료)
            '2002년 12월 1일(소아입원료 개정)
            '2007년 4월 1일 입원료 체계 개편(상급, 일반, 특수,정신,결핵입원료)
            ibwonCode20070401H(adR, itR, ibwonAdd, lDrg, wDrg)
        ElseIf Trim(adR.jrR.Ymd) < "20240101" Then
            '2014년09월01일 입원료
            ibwonCode20140901H(adR, itR, ibwonAdd, lDrg, wDrg, wDrgAdd, Drg)
        Else
            '2024 입원료
            ibwonCode20240101H(adR, itR, ibwonAdd, lDrg, wDrg, wDrgAdd, Drg, notIlsuPlus)
        End If

    End Sub
End Class
