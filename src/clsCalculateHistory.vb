' Picks an examination fee code for one visit and appends the matching entry to the visit's list
' in adR.jyR. jinchalCode20170701 builds the key from Chojae, examIndex, Local (where "M" selects
' a separate code set) and swR.Nai, and may then rewrite its seventh character.
' jinchalSaturdayCodeInsert chooses one of three dated Saturday variants by the visit date in
' jrR.Ymd; jinchalSaturdayCode20131001 is one of them. Both code builders end the same way: the
' key and D go to ysAdd, and D is appended only when ysAdd returns True. Dates are "yyyymmdd"
' strings compared as text, so they must be eight digits for the cutoffs to order correctly.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModels
Imports pelnodexModels.clsModels
Imports pelnodexModels.clsModels.clsConnectionInfo


Partial Public Class clsCalculate
    '#################################
    Public Sub jinchalCode20170701(ByRef adR As calculateDateRecord, ByRef Chojae As String, ByRef Local As String)
        ' jyK holds the chosen key, D is the entry handed to ysAdd, and s becomes the index of the
        ' new slot in adR.jyR.
        Dim jyK As String
        Dim D As jyRecord
        Dim s As Integer
        jyK = "" : D = Nothing
        ' Chojae 7, 8 and E add no code; they leave before the Weibgu reset below, so examIndex
        ' stays unchanged for them.
        If Trim(Chojae) = "7" Or Trim(Chojae) = "8" Or UCase(Chojae) = "E" Then
            'I.검사자격&검사지 1차/2차
            Exit Sub
        End If

        ' Weibgu "1" forces examIndex to "0". Because adR is ByRef, the caller's record keeps this
        ' change, and every examIndex switch below then takes its Case Else or matches nothing,
        ' which also skips the seventh-character rewrite.
        If Trim(adR.jrR.Weibgu) = "1" Then
            adR.jrR.examIndex = "0"
        End If

        ' A Chojae that matches no case leaves jyK empty, and that empty key still goes to ysAdd.
        Select Case UCase(Chojae)
            ' Groups 1/3/5 and 2/4/6 use the same layout. The third character is 1 or 2 by group,
            ' the fifth is 5 for Local "M" and 4 otherwise, and the suffix depends on examIndex.
            Case "1", "3", "5" 'I.input
                Select Case Trim(adR.jrR.examIndex)
                    Case "1"
                        If UCase(Local) = "M" Then
                            ' For examIndex "1" the code also depends on Nai: 1 gets one code, 2
                            ' and 3 share another, and any other Nai leaves jyK empty.
                            Select Case adR.swR.Nai
                                Case 1 '일반
                                    jyK = "AA155102" '9
                                Case 2, 3 '보훈; '제주이주
                                    jyK = "AA155602" '10
                            End Select
                        Else
                            Select Case adR.swR.Nai
                                Case 1 '일반
                                    jyK = "AA154102" '9
                                Case 2, 3 '보훈; '제주이주
                                    jyK = "AA154602" '10
                            End Select
                        End If
                    Case "2"
                        If UCase(Local) = "M" Then
                            jyK = "AA155003" '3
                        Else
                            jyK = "AA154003" '3
                        End If
                    Case "3"
                        If UCase(Local) = "M" Then
                            jyK = "AA155004" '4
                        Else
                            jyK = "AA154004" '4
                        End If
                    Case "4"
                        If UCase(Local) = "M" Then
                            jyK = "AA155005" '5
                        Else
                            jyK = "AA154005" '5
                        End If
                    ' An examIndex outside 1-4, including the "0" set for Weibgu "1", gets only a
                    ' five-character key, and the rewrite below never touches it because that
                    ' needs examIndex 1-4.
                    Case Else
                        If UCase(Local) = "M" Then
                            jyK = "AA155" '6
                        Else
                            jyK = "AA154" '6
                        End If
                End Select
            Case "2", "4", "6"
                Select Case Trim(adR.jrR.examIndex)
                    Case "1"
                        If UCase(Local) = "M" Then
                            Select Case adR.swR.Nai
                                Case 1 '일반
                                    jyK = "AA255102" '9
                                Case 2, 3 '보훈; '제주이주
                                    jyK = "AA255602" '10
                            End Select
                        Else
                            Select Case adR.swR.Nai
                                Case 1 '일반
                                    jyK = "AA254102" '9
                                Case 2, 3 '보훈; '제주이주
                                    jyK = "AA254602" '10
                            End Select
                        End If
                    Case "2"
                        If UCase(Local) = "M" Then
                            jyK = "AA255003" '3
                        Else
                            jyK = "AA254003" '3
                        End If
                    Case "3"
                        If UCase(Local) = "M" Then
                            jyK = "AA255004" '4
                        Else
                            jyK = "AA254004" '4
                        End If
                    Case "4"
                        If UCase(Local) = "M" Then
                            jyK = "AA255005" '5
                        Else
                            jyK = "AA254005" '5
                        End If
                    Case Else
                        If UCase(Local) = "M" Then
                            jyK = "AA255" '6
                        Else
                            jyK = "AA254" '6
                        End If
                End Select
            Case "9" '각종 진찰사용안함
                jyK = "AA222"
            Case "A"
                If UCase(Local) = "M" Then
                    jyK = "AA255090"
                Else
                    jyK = "AA254090"
                End If
            Case "B"
                If UCase(Local) = "M" Then
                    jyK = "AN400" '알콜추가검진 일반건강검진 M000_H0202
                Else
                    jyK = "AN500" '알콜추가검진
                End If
            Case "C"
                ' Dates from 20200101 on get the five-character keys; earlier dates get the
                ' eight-character ones.
                If Trim(adR.jrR.Ymd) >= "20200101" Then
                    If UCase(Local) = "M" Then
                        jyK = "AN400"
                    Else
                        jyK = "AN500"
                    End If
                Else
                    If UCase(Local) = "M" Then
                        jyK = "AN400010"
                    Else
                        jyK = "AN500010"
                    End If
                End If


            Case "D" '요도성병
                ' Yuhyung "04", or any date from 20180801 on, selects the 080 keys. Otherwise only
                ' Yuhyung "05" gets AA900, and any other Yuhyung leaves jyK empty.
                If Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Ymd) >= "20180801" Then
                    If UCase(Local) = "M" Then
                        jyK = "AA255080" '변경
                    Else
                        jyK = "AA254080" '변경
                    End If
                Else
                    If Trim(adR.jrR.Yuhyung) = "05" Then
                        '유해및이벤트
                        jyK = "AA900"
                    End If
                End If
            Case "F", "G"
                ' Only Weibgu "2" with a non-"M" Local gets a code here. AA250 is the default and
                ' is replaced for examIndex 1-4; examIndex "1" with a Nai outside 1-3 keeps AA250.
                If ((Trim(adR.jrR.Weibgu) = "2") And UCase(Local) <> "M") Then
                    '2015-03-188
                    jyK = "AA250"
                    Select Case Trim(adR.jrR.examIndex)
                        Case "1"
                            Select Case adR.swR.Nai
                                Case 1 '일반
                                    jyK = "AA250102" '5
                                Case 2
                                    jyK = "AA250702" '6
                                Case 3
                                    jyK = "AA250602" '7
                            End Select
                        Case "2"
                            jyK = "AA250003" '1
                        Case "3"
                            jyK = "AA250004" '2
                        Case "4"
                            jyK = "AA250005" '3
                    End Select
                End If
        End Select
        If UCase(Left(jyK, 3)) <> "ZZZ" Then
            ' For examIndex 1-4 the seventh character is replaced. It becomes "5" when Ghyn is "Y"
            ' (Chojae 1-6, F, G); otherwise it becomes "1", but only for Chojae 3, 4, 5, 6 and G,
            ' so Chojae 1, 2 and F without Ghyn keep their key.
            Select Case Trim(adR.jrR.examIndex)
                Case "1", "2", "3", "4"
                    ' 51 추가검진 시 사회복무요원은 3번째 구분 코드 차등 적용(검진종류 구분1번째 U1~U5, 4번째 이후-검진번호)
                    If Trim(adR.swR.Ghyn) = "Y" Then
                        Select Case UCase(Chojae)
                            Case "1", "2", "3", "4", "5", "6", "F", "G"
                                ' Keeps the first six characters and the eighth and swaps the
                                ' seventh: AA155102 becomes AA1551 & 5 & 2 = AA155152.
                                jyK = Left(jyK, 6) & "5" & Mid(jyK, 8, 1)
                        End Select
                    Else
                        Select Case UCase(Chojae)
                            Case "3", "5", "4", "6", "G"
                                ' Example: Chojae 3, examIndex 2 and Local M give AA155003, which
                                ' becomes AA1550 & 1 & 3 = AA155013.
                                jyK = Left(jyK, 6) & "1" & Mid(jyK, 8, 1)
                        End Select
                    End If
            End Select
        End If
        ' Only a True result from ysAdd keeps D. The IJinchal value from jrR is passed here, where
        ' the Saturday variant passes an empty string in the same position.
        If ysAdd(jyK, adR.jrR, D, False, 0, "000", 0, 0, "", "", False, "0", "", adR.jrR.IJinchal, False, 0, False, False, Nothing, 0, False, "", "", "", "", "", "", "") Then
            ' Grows adR.jyR by one slot and stores D in it. UBound needs jyR to be an allocated
            ' array: an empty array (UBound -1) gets its first entry at index 0, while a Nothing
            ' array raises an exception.
            s = UBound(adR.jyR) + 1
            ReDim Preserve adR.jyR(s)
            adR.jyR(s) = D
            ' From 20200224 on, when Jr1 is "1", a reference note with code JX999 is attached to
            ' the entry just added and linked by its Key. It runs only after the append, so
            ' adR.jyR(s) already exists.
            If Trim(adR.jrR.Ymd) >= "20200224" And Trim(adR.jrR.Jr1) = "1" Then
                Call chamgoAdd(adR.jyR(s).cgR, "전화상담", adR.jrR.Ymd, "2", "JX999", adR.jyR(s).Key, 0, "", False, 0)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Routes to exactly one dated Saturday variant: before 20170701, from 20170701 up to but not
    ''' including 20250101, or from 20250101 on. These three string ranges cover every Ymd value.
    ''' </summary>
    Public Sub jinchalSaturdayCodeInsert(ByRef adR As calculateDateRecord, ByRef Chojae As String)
        If Trim(adR.jrR.Ymd) < "20170701" Then

            Call jinchalSaturdayCode20131001(adR, Chojae)
        ElseIf Trim(adR.jrR.Ymd) >= "20170701" And Trim(adR.jrR.Ymd) < "20250101" Then

            Call jinchalSaturdayCode20170701(adR, Chojae)
        ElseIf Trim(adR.jrR.Ymd) >= "20250101" Then
            Call jinchalSaturdayCode20250101(adR, Chojae)
        End If
    End Sub
    ''' <summary>
    ''' Saturday variant for visits before 20170701. Only Chojae 1, 2 and F produce a code, and
    ''' Local plays no part.
    ''' </summary>
    Public Sub jinchalSaturdayCode20131001(ByRef adR As calculateDateRecord, ByRef Chojae As String)
        Dim jyK As String
        Dim D As jyRecord
        Dim s As Integer
        jyK = "" : D = Nothing
        ' Same Weibgu reset as in jinchalCode20170701; it also persists in the caller's record and
        ' sends examIndex to Case Else below.
        If Trim(adR.jrR.Weibgu) = "1" Then
            adR.jrR.examIndex = "0"
        End If

        Select Case UCase(Chojae)
            Case "1"
                Select Case Trim(adR.jrR.examIndex)
                    Case "1"
                        ' Nai 1, 2 and 3 each get their own code, and any other Nai falls back to
                        ' a default. Unlike jinchalCode20170701, every path through Chojae 1, 2 or
                        ' F sets jyK.
                        Select Case adR.swR.Nai
                            Case 1 '일반
                                jyK = "AA154132" '3
                            Case 2 '보훈
                                jyK = "AA154732" '6
                            Case 3 '제주이주
                                jyK = "AA154632" '5
                            Case Else
                                jyK = "AA154030" '3
                        End Select
                    Case "2"
                        jyK = "AA154033" '3
                    Case "3"
                        jyK = "AA154034" '3
                    Case "4"
                        jyK = "AA154035" '3
                    ' An examIndex outside 1-4, including the "0" forced by Weibgu "1", uses a
                    ' parallel Nai table. Its codes differ from the examIndex "1" table only in
                    ' the final character, except the Chojae 1 and 2 defaults, which are
                    ' identical.
                    Case Else
                        Select Case adR.swR.Nai
                            Case 1 '일반
                                jyK = "AA154130" '3
                            Case 2 '보훈
                                jyK = "AA154730" '6
                            Case 3 '제주이주
                                jyK = "AA154630" '5
                            Case Else
                                jyK = "AA154030" '3
                        End Select
                End Select
            Case "2"
                Select Case Trim(adR.jrR.examIndex)
                    Case "1"
                        Select Case adR.swR.Nai
                            Case 1 '일반
                                jyK = "AA254132" '3
                            Case 2 '보훈
                                jyK = "AA254732" '6
                            Case 3 '제주이주
                                jyK = "AA254632" '5
                            Case Else
                                jyK = "AA254030" '3
                        End Select
                    Case "2"
                        jyK = "AA254033" '3
                    Case "3"
                        jyK = "AA254034" '3
                    Case "4"
                        jyK = "AA254035" '3
                    Case Else
                        Select Case adR.swR.Nai
                            Case 1 '일반
                                jyK = "AA254130" '3
                            Case 2 '보훈
                                jyK = "AA254730" '6
                            Case 3 '제주이주
                                jyK = "AA254630" '5
                            Case Else
                                jyK = "AA254030" '3
                        End Select
                End Select
            Case "F" 'II.업무
                Select Case Trim(adR.jrR.examIndex)
                    Case "1"
                        Select Case adR.swR.Nai
                            Case 1 '일반
                                jyK = "AA250132" '3
                            Case 2 '보훈
                                jyK = "AA250732" '6
                            Case 3 '제주이주
                                jyK = "AA250632" '5
                            Case Else
                                jyK = "AA250032" '3
                        End Select
                    Case "2"
                        jyK = "AA250033" '3
                    Case "3"
                        jyK = "AA250034" '3
                    Case "4"
                        jyK = "AA250035" '3
                    Case Else
                        Select Case adR.swR.Nai
                            Case 1 '일반
                                jyK = "AA250130" '3
                            Case 2 '보훈
                                jyK = "AA250730" '6
                            Case 3 '제주이주
                                jyK = "AA250630" '5
                            Case Else
                                jyK = "AA250030" '3
                        End Select
                End Select
            ' Any other Chojae adds nothing and leaves before ysAdd is called.
            Case Else
                Exit Sub
        End Select
        ' Same append path as jinchalCode20170701, without the seventh-character rewrite or the
        ' reference note. adR.jyR must likewise be an allocated array when UBound reads it.
        If ysAdd(jyK, adR.jrR, D, False, 0, "000", 0, 0, "", "", False, "0", "", "", False, 0, False, False, Nothing, 0, False, "", "", "", "", "", "", "") Then
            s = UBound(adR.jyR) + 1
            ReDim Preserve adR.jyR(s)
            adR.jyR(s) = D
        End If

    End Sub
End Class
