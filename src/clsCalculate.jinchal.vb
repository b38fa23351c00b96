' Builds the single consultation fee item for one treatment date and appends it to the date
' record's claim array. jinchalCodeInsertH compares the trimmed date string against fixed cut-over
' dates and hands the record to the rule set for that period. Each rule set maps the Chojae
' category to a code; the later ones build a five-digit base plus a three-character suffix set
' digit by digit from age group, time of day and other flags. The code goes to
' AddHanbangClaimItem, and only when that returns True is adR.jyR grown by one slot to hold the
' filled jyRecord.
Imports VB = Microsoft.VisualBasic
Imports ixdeRelStructure
Imports pelnodexModCommon

Partial Public Class clsCalculate
    ''' <summary>
    ''' Dates are compared as text, which orders correctly only for fixed-width yyyymmdd strings.
    ''' Each range is half-open, so a date equal to a boundary goes to the later rule set. Local
    ''' reaches only the rule sets from the third period onward, and hanLocalYn only the last two.
    ''' </summary>
    Public Sub jinchalCodeInsertH(ByRef adR As clsCalculateStructure.calculateDateRecord, ByRef Chojae As String, ByRef Local As String, Optional hanLocalYn As Boolean = False)
        ' 요양기관종별(Chojae: (adR.swR.Jjbn == "F01 ? 1 : 3)-->사용않함)
        ' 로컬일경우 지역보조금 (Z99012-Z99014) 코드는 제약사에서 넣지 않고 게시글의 경우 지역보조금을 업체에 계산하여 게시 함함
        ' 같은 지역인데 로컬을 구분자로 사용 한이유: 실무에서 아산 지역내 타업체 와 같은 지역의 업체는 지역보조금 금액이 일치 하였으나
        ' 로컬업체들은 금액이 틀림 하여 경유 처방의 경우에만 구분자로 사용

        If VB.Trim(adR.jrR.Ymd) < "20000401" Then
            Call jinchalCode19950101H(adR, Chojae)
        ElseIf VB.Trim(adR.jrR.Ymd) >= "20000401" And VB.Trim(adR.jrR.Ymd) < "20030301" Then
            Call jinchalCode20000401H(adR, Chojae)
        ElseIf VB.Trim(adR.jrR.Ymd) >= "20030301" And VB.Trim(adR.jrR.Ymd) < "20150901" Then
            Call jinchalCode20030301H(adR, Chojae, Local)
        ElseIf VB.Trim(adR.jrR.Ymd) >= "20150901" And VB.Trim(adR.jrR.Ymd) < "20170701" Then
            Call jinchalCode20150901H(adR, Chojae, Local, hanLocalYn)
        ElseIf VB.Trim(adR.jrR.Ymd) >= "20170701" Then
            Call jinchalCode20170701H(adR, Chojae, Local, hanLocalYn)
        End If
    End Sub
    ''' <summary>
    ''' Earliest period: categories 1, 3, 5 and 2, 4, 6 each map to one fixed code, and the amount
    ''' is read from the KiYs slot whose index matches the code's last two digits.
    ''' </summary>
    Private Sub jinchalCode19950101H(ByRef adR As clsCalculateStructure.calculateDateRecord, ByRef Chojae As String)
        Dim mBogin As Double
        Dim sCode As String = ""
        Dim jR As New clsCalculateStructure.jyRecord
        Dim Jy As Integer

        '==========================================
        If VB.Trim(Chojae) <> "7" And VB.Trim(Chojae) <> "8" Then

            Select Case UCase(Chojae)
                Case "1", "3", "5"
                    sCode = "ZZZ99015"
                    mBogin = adR.kbysR.KiYs(15)
                Case "2", "4", "6"
                    sCode = "ZZZ99016"
                    mBogin = adR.kbysR.KiYs(16)
            End Select

            ' The flag is True here, so mBogin is passed along with the code; jR is filled by the
            ' call.
            If AddHanbangClaimItem(sCode, adR.jrR, jR, True, mBogin, "000", 0, 0, "", "", False, "0", "", "", False, 0, False, False, Nothing, "", "", "", "", "") = True Then
                ' UBound plus one is the next free index, and ReDim Preserve keeps the items
                ' already stored, so adR.jyR must already be allocated before this runs.
                Jy = UBound(adR.jyR) + 1
                ReDim Preserve adR.jyR(Jy)
                adR.jyR(Jy) = jR

            End If

        End If
    End Sub
    ''' <summary>
    ''' Second period: adds category A and moves 1, 3, 5 and 2, 4, 6 to other fixed codes, again
    ''' reading the amount from the KiYs slot numbered like the code.
    ''' </summary>
    Private Sub jinchalCode20000401H(ByRef adR As clsCalculateStructure.calculateDateRecord, ByRef Chojae As String)
        Dim mBogin As Double
        Dim sCode As String = ""
        Dim jR As New clsCalculateStructure.jyRecord
        Dim Jy As Integer

        '==========================================
        If VB.Trim(Chojae) <> "7" And VB.Trim(Chojae) <> "8" Then

            Select Case UCase(Chojae)
                Case "1", "3", "5" '-- 경유(Z99054)
                    sCode = "ZZZ99054"
                    mBogin = adR.kbysR.KiYs(54)

                Case "2", "4", "6" '-- 진정제(Z99055)
                    sCode = "ZZZ99055"
                    mBogin = adR.kbysR.KiYs(55)

                Case "A" '-마약 처방환자 20040401
                    sCode = "ZZZ99186"
                    mBogin = adR.kbysR.KiYs(186)

            End Select

            If AddHanbangClaimItem(sCode, adR.jrR, jR, True, mBogin, "000", 0, 0, "", "", False, "0", "", "", False, 0, False, False, Nothing, "", "", "", "", "") = True Then
                Jy = UBound(adR.jyR) + 1
                ReDim Preserve adR.jyR(Jy)
                adR.jyR(Jy) = jR

            End If

        End If
    End Sub
    Private Sub jinchalCode20030301H(ByRef adR As clsCalculateStructure.calculateDateRecord, ByRef Chojae As String, ByRef Local As String)
        Dim mBogin As Double
        Dim sCode As String = ""
        Dim jR As New clsCalculateStructure.jyRecord
        Dim iJy As Integer
        Dim sJinchal As String = ""

        ' Categories 7 and 8 skip everything, so no item is added for them.
        If VB.Trim(Chojae) <> "7" And VB.Trim(Chojae) <> "8" Then
            Select Case UCase(Chojae)
                Case "1", "3", "5" '-- 경유(Z99054)
                    sCode = "ZZZ99054"
                    mBogin = adR.kbysR.KiYs(54)

                Case "2", "4", "6" '-- 진정제(Z99055)
                    sCode = "ZZZ99055"
                    mBogin = adR.kbysR.KiYs(55)

                Case "A" '-마약 처방환자 20040401
                    sCode = "ZZZ99187"
                    mBogin = adR.kbysR.KiYs(187)

                Case "B" ' 마약처방 노인환자(65세 이상) (Z99188)
                    ' Suffix digits: the first is set by age group (Nai 1-4 give 3, Nai 7 gives
                    ' 4), the second becomes 5 when Ghyn is Y, and the third stays 0. Example:
                    ' Local M, Nai 2, Ghyn Y gives 000, then 300, then 350, and the code 13400350.
                    ' Nai 0 with Ghyn N leaves 000, myVal is 0, and the code stays 13400.
                    If VB.Trim(adR.jrR.Ymd) >= "20140801" Then
                        sJinchal = "000"
                        If VB.UCase(Local) = "M" Then
                            ' Local equal to M in any case selects base 13400; every other value
                            ' selects 13500.
                            sCode = "13400" '수가(13400)+시도코드(3자리)+수인번호(2자리)
                        Else
                            sCode = "13500"
                        End If

                        Select Case adR.swR.Nai
                            Case 1, 2, 3, 4: sJinchal = "3" & Mid(sJinchal, 2, 2)
                            Case 7: sJinchal = "4" & Mid(sJinchal, 2, 2)
                        End Select

                        If VB.UCase(adR.swR.Ghyn) = "Y" Then
                            sJinchal = Left(sJinchal, 1) & "5" & Mid(sJinchal, 3, 1)
                        End If

                        If myVal(sJinchal) > 0 Then
                            sCode = Left(sCode, 5) & Left(sJinchal, 3)
                        End If
                    Else
                        sCode = "ZZZ99066"
                        mBogin = adR.kbysR.KiYs(66)
                    End If

                Case "C" ' 마약의 질관 투여 - 영유아만 해당함(Z99066)
                    If VB.Trim(adR.jrR.Ymd) >= "20140801" Then
                        ' C starts from suffix 010, so myVal is always positive and the suffix
                        ' always replaces the base's tail. For example, Local not M with Nai 7
                        ' gives 410 and the code 13500410.
                        sJinchal = "010"
                        If VB.UCase(Local) = "M" Then
                            sCode = "13400010""" '수가(13400)+시도코드(3자리)+수인번호(2자리)
                        Else
                            sCode = "13500010"
                        End If

                        Select Case adR.swR.Nai
                            Case 1, 2, 3, 4: sJinchal = "3" & Mid(sJinchal, 2, 2)
                            Case 7: sJinchal = "4" & Mid(sJinchal, 2, 2)
                        End Select

                        If myVal(sJinchal) > 0 Then
                            sCode = Left(sCode, 5) & Left(sJinchal, 3)
                        End If

                    Else
                        sCode = "ZZZ99066"
                        mBogin = adR.kbysR.KiYs(66)

                    End If
            End Select

            If AddHanbangClaimItem(sCode, adR.jrR, jR, False, 0, "000", 0, 0, "", "", False, "0", "", "", False, 0, False, False, Nothing, "", "", "", "", "") = True Then
                iJy = UBound(adR.jyR) + 1
                ReDim Preserve adR.jyR(iJy)
                adR.jyR(iJy) = jR

            End If
        End If

    End Sub
    ''' <summary>
    ''' Latest shown period: every category now uses a base code plus a suffix. The 01 variants of
    ''' the base for categories 1 to 6 and A are chosen only when the trimmed Local is exactly M and
    ''' hanLocalYn is True.
    ''' </summary>
    Private Sub jinchalCode20150901H(ByRef adR As clsCalculateStructure.calculateDateRecord, ByRef Chojae As String, ByRef Local As String, Optional hanLocalYn As Boolean = False)
        Dim sCode As String = ""
        Dim jR As New clsCalculateStructure.jyRecord
        Dim iJy As Integer
        Dim sJinchal As String = ""

        If VB.Trim(Chojae) <> "7" And VB.Trim(Chojae) <> "8" Then

            ' The suffix starts at 000 for every category. The B and C branches adjust it first,
            ' and the block after this Select rewrites it for categories 1 to 6.
            sJinchal = "000"
            Select Case UCase(Chojae)
                Case "1", "3", "5" '-- 경유(Z99054)
                    If (Trim(Local) = "M") And (hanLocalYn = True) Then
                        sCode = "10101"
                    Else
                        sCode = "10100"
                    End If

                Case "2", "4", "6" '-- 진정제(Z99055)
                    If (Trim(Local) = "M") And (hanLocalYn = True) Then
                        sCode = "10201"
                    Else
                        sCode = "10200"
                    End If

                Case "A" '-마약 처방환자 20040401
                    If (Trim(Local) = "M") And (hanLocalYn = True) Then
                        sCode = "10201090"
                    Else
                        sCode = "10200090"
                    End If


                ' B follows the same suffix rules as in the previous period. Example: Local not M,
                ' Nai 7, Ghyn Y gives 400, then 450, and the code 13500450.
                Case "B" ' 마약처방 노인환자(65세 이상) (Z99188)
                    If VB.UCase(Local) = "M" Then
                        sCode = "13400" '수가(13400)+시도코드(3자리)+수인번호(2자리)
                    Else
                        sCode = "13500"
                    End If

                    Select Case adR.swR.Nai
                        Case 1, 2, 3, 4
                            sJinchal = "3" & Mid(sJinchal, 2, 2)
                        Case 7
                            sJinchal = "4" & Mid(sJinchal, 2, 2)
                    End Select

                    If VB.UCase(adR.swR.Ghyn) = "Y" Then
                        sJinchal = Left(sJinchal, 1) & "5" & Mid(sJinchal, 3, 1)
                    End If

                    If myVal(sJinchal) > 0 Then
                        sCode = Left(sCode, 5) & Left(sJinchal, 3)
                    End If

                ' Here the suffix starts at 000, not 010, so C keeps its full eight-character code
                ' unless Nai sets the first digit. Nai 3 gives 300 and the code 13500300; Nai 0
                ' leaves 13500010.
                Case "C" ' 마약의 질관 투여 - 영유아만 해당함(Z99066)
                    If VB.UCase(Local) = "M" Then
                        sCode = "13400010" '수가(13400)+시도코드(3자리)+수인번호(2자리)
                    Else
                        sCode = "13500010"
                    End If

                    Select Case adR.swR.Nai
                        Case 1, 2, 3, 4 : sJinchal = "3" & Mid(sJinchal, 2, 2)
                        Case 7 : sJinchal = "4" & Mid(sJinchal, 2, 2)
                    End Select

                    If myVal(sJinchal) > 0 Then
                        sCode = Left(sCode, 5) & Left(sJinchal, 3)
                    End If
            End Select

            '---------------------------------------------------------------------
            Select Case UCase(Chojae)
                ' Only categories 1 to 6 get this second pass, so A, B and C keep the code chosen
                ' above. For 3 to 6 the middle digit becomes 1, or 2 at night; for 1 and 2 it
                ' becomes 5 when Ghyn is Y.
                Case "1", "2", "3", "4", "5", "6"
                    Select Case UCase(Chojae)
                        Case "3", "5"
                            sJinchal = Left(sJinchal, 1) & "1" & Mid(sJinchal, 3, 1)
                            ' The third digit becomes 1 only when all five conditions hold: type
                            ' 04, on or after the cut-over, Weibgu 2, Sw16 not 1, and Local not M.
                            If VB.Trim(adR.jrR.Yuhyung) = "04" And VB.Trim(adR.jrR.Ymd) >= "20100701" And VB.Trim(adR.jrR.Weibgu) = "2" And VB.Trim(adR.swR.Sw16) <> "1" And VB.UCase(Local) <> "M" Then
                                ' From a later cut-over, the third-digit change is skipped on
                                ' Saturdays. Format turns the numeric date into yyyy-mm-dd text
                                ' for CDate, and Weekday with vbSunday returns 7 for Saturday.
                                If Not (VB.Trim(adR.jrR.Ymd) >= "20151201" And Weekday(CDate(Format(myVal(adR.jrR.Ymd), "0000-00-00")), vbSunday) = 7) Then
                                    sJinchal = Left(sJinchal, 2) & "1"
                                End If
                            End If
                            '야간
                            If VB.Trim(adR.jrR.Ymd) >= "20130301" And adR.swR.Nai >= 1 And adR.swR.Nai <= 3 And _
                             (VB.Trim(adR.jrR.Time) >= "2000" Or VB.Trim(adR.jrR.Time) < "0700") Then
                                ' Night means Time from 2000 through 0659, compared as four-digit
                                ' text, and applies only to Nai 1 to 3. It overwrites the middle
                                ' digit with 2 and keeps the third digit set above.
                                sJinchal = Left(sJinchal, 1) & "2" & Mid(sJinchal, 3, 1)
                            End If

                        Case "4", "6"
                            sJinchal = Left(sJinchal, 1) & "1" & Mid(sJinchal, 3, 1)
                            If VB.Trim(adR.jrR.Yuhyung) = "04" And VB.Trim(adR.jrR.Ymd) >= "20100701" And VB.Trim(adR.jrR.Weibgu) = "2" And VB.Trim(adR.swR.Sw16) <> "1" And VB.UCase(Local) <> "M" Then
                                If Not (VB.Trim(adR.jrR.Ymd) >= "20151201" And Weekday(CDate(Format(myVal(adR.jrR.Ymd), "0000-00-00")), vbSunday) = 7) Then
                                    sJinchal = Left(sJinchal, 2) & "1"
                                End If
                            End If
                            '야간
                            If VB.Trim(adR.jrR.Ymd) >= "20130301" And adR.swR.Nai >= 1 And adR.swR.Nai <= 3 And _
                             (VB.Trim(adR.jrR.Time) >= "2000" Or VB.Trim(adR.jrR.Time) < "0700") Then
                                sJinchal = Left(sJinchal, 1) & "2" & Mid(sJinchal, 3, 1)
                            End If
                        ' Categories 1 and 2 reach this branch; their middle digit changes only
                        ' when Ghyn is Y.
                        Case Else
                            If VB.UCase(adR.swR.Ghyn) = "Y" Then
                                sJinchal = Left(sJinchal, 1) & "5" & Mid(sJinchal, 3, 1)
                            End If
                    End Select

                    ' The first digit is set by age group. Outside M, Nai 1, 2 and 3 give 1, 7 and
                    ' 8; under M all three give 6; other Nai values keep 0. Example: category 3,
                    ' Local not M, Nai 2, Time 2130, third-digit rule not met, gives 000, then
                    ' 010, 020, 720, and the code 10100720.
                    If VB.UCase(Trim(Local)) <> "M" Then
                        Select Case adR.swR.Nai
                            Case 1 : sJinchal = "1" & Mid(sJinchal, 2, 2)
                            Case 2 : sJinchal = "7" & Mid(sJinchal, 2, 2)
                            Case 3 : sJinchal = "8" & Mid(sJinchal, 2, 2)
                        End Select
                    Else
                        Select Case adR.swR.Nai
                            Case 1, 2, 3 : sJinchal = "6" & Mid(sJinchal, 2, 2)
                        End Select
                    End If

                    ' A suffix of 000 leaves the bare five-digit base; any other suffix is added
                    ' after the first five characters.
                    If myVal(sJinchal) > 0 Then
                        sCode = Left(sCode, 5) & Left(sJinchal, 3)
                    End If
            End Select

            ' As in the older rule sets, jR is appended to adR.jyR only when AddHanbangClaimItem
            ' returns True.
            If AddHanbangClaimItem(sCode, adR.jrR, jR, False, 0, "000", 0, 0, "", "", False, "0", "", "", False, 0, False, False, Nothing, "", "", "", "", "") = True Then
                iJy = UBound(adR.jyR) + 1
                ReDim Preserve adR.jyR(iJy)
                adR.jyR(iJy) = jR

            End If

        End If
    End Sub
End Class
