' Three date-named variants each pick one item code and a value for a day's calculation record.
' The choice rests on Chojae and, depending on the variant, on Jinryogye, Weibgu, Sahoiyn,
' Yuhyung, Ymd and Local. Each variant resolves a code name and a value from the KiYs table in
' adR.kbysR, then hands the name to ysAdd along with adR.jrR and a freshly created jyRecord. Only
' when ysAdd returns True is that record appended to adR.jyR, so each call grows the array by at
' most one entry. All state moves through adR; no class fields are read or written here.
Option Explicit On
Option Strict On
Imports pelnodexModCommon.modCommon
Imports ixdeRelStructure.clsCalculateStructure

Partial Public Class clsCalculate

    ''' <summary>
    ''' Chooses between two codes by Chojae alone. "7" and "8" produce nothing, and any other
    ''' unmatched value still reaches ysAdd with the name and position left at their initial values.
    ''' </summary>
    Private Sub jinchalCode20000401(ByRef adR As calculateDateRecord, ByRef Chojae As String)
        Dim jinchalName As String = ""
        Dim jinchalPosition As Double
        Dim jyR As jyRecord = New jyRecord
        If Trim(Chojae) = "7" Or Trim(Chojae) = "8" Then Exit Sub
        Select Case UCase(Chojae)
            Case "1", "3", "5"
                jinchalName = "ZZZ99054"
                ' In every branch of this file, the KiYs index matches the numeric tail of the
                ' chosen code: for example, ZZZ99054 reads KiYs(54).
                jinchalPosition = adR.kbysR.KiYs(54)
            Case "2", "4", "6"
                jinchalName = "ZZZ99055"
                jinchalPosition = adR.kbysR.KiYs(55)
        End Select
        '진찰료 중복 방지
        If ysAdd(jinchalName, adR.jrR, jyR, True, jinchalPosition) = True Then
        Else
            Exit Sub
        End If

        ' adR.jyR must already be allocated, because UBound fails on an unallocated array. ReDim
        ' Preserve copies the existing entries into an array one slot longer, and jyR goes into
        ' that last slot.
        ReDim Preserve adR.jyR(UBound(adR.jyR) + 1)
        adR.jyR(UBound(adR.jyR)) = jyR
    End Sub

    ''' <summary>
    ''' Adds a Jinryogye dimension. Values 1 to 4 each select their own codes for Chojae groups
    ''' 1/3/5 and 2/4/6 and for "A". In all four, "9" maps to ZZZ99185, and "B" and "C" both map to
    ''' ZZZ99066.
    ''' </summary>
    Private Sub jinchalCode20010701(ByRef adR As calculateDateRecord, ByRef Chojae As String)
        Dim jinchalName As String = ""
        Dim jinchalPosition As Double
        Dim jyR As jyRecord = New jyRecord
        ' A zero from myVal ends the call before Chojae is checked. A nonzero value outside 1 to 4
        ' matches no Case and leaves the name and position unset.
        If myVal(adR.jrR.Jinryogye) = 0 Then Exit Sub
        If Trim(Chojae) = "7" Or Trim(Chojae) = "8" Then Exit Sub
        Select Case myVal(adR.jrR.Jinryogye)
            Case 1
                Select Case UCase(Chojae)
                    Case "1", "3", "5"
                        jinchalName = "ZZZ99122"
                        jinchalPosition = adR.kbysR.KiYs(122)
                    Case "2", "4", "6"
                        jinchalName = "ZZZ99123"
                        jinchalPosition = adR.kbysR.KiYs(123)
                    Case "9"
                        jinchalName = "ZZZ99185"
                        jinchalPosition = adR.kbysR.KiYs(185)
                    Case "A"
                        jinchalName = "ZZZ99186"
                        jinchalPosition = adR.kbysR.KiYs(186)
                    Case "B"
                        jinchalName = "ZZZ99066"
                        jinchalPosition = adR.kbysR.KiYs(66)
                    Case "C"
                        jinchalName = "ZZZ99066"
                        jinchalPosition = adR.kbysR.KiYs(66)
                End Select
            Case 2
                Select Case UCase(Chojae)
                    Case "1", "3", "5"
                        jinchalName = "ZZZ99124"
                        jinchalPosition = adR.kbysR.KiYs(124)
                    Case "2", "4", "6"
                        jinchalName = "ZZZ99125"
                        jinchalPosition = adR.kbysR.KiYs(125)
                    Case "9"
                        jinchalName = "ZZZ99185"
                        jinchalPosition = adR.kbysR.KiYs(185)
                    Case "A"
                        jinchalName = "ZZZ99187"
                        jinchalPosition = adR.kbysR.KiYs(187)
                    Case "B"
                        jinchalName = "ZZZ99066"
                        jinchalPosition = adR.kbysR.KiYs(66)
                    Case "C"
                        jinchalName = "ZZZ99066"
                        jinchalPosition = adR.kbysR.KiYs(66)
                End Select
            Case 3
                Select Case UCase(Chojae)
                    Case "1", "3", "5"
                        jinchalName = "ZZZ99126"
                        jinchalPosition = adR.kbysR.KiYs(126)
                    Case "2", "4", "6"
                        jinchalName = "ZZZ99127"
                        jinchalPosition = adR.kbysR.KiYs(127)
                    Case "9"
                        jinchalName = "ZZZ99185"
                        jinchalPosition = adR.kbysR.KiYs(185)
                    Case "A"
                        jinchalName = "ZZZ99188"
                        jinchalPosition = adR.kbysR.KiYs(188)
                    Case "B"
                        jinchalName = "ZZZ99066"
                        jinchalPosition = adR.kbysR.KiYs(66)
                    Case "C"
                        jinchalName = "ZZZ99066"
                        jinchalPosition = adR.kbysR.KiYs(66)
                End Select
            Case 4
                Select Case UCase(Chojae)
                    Case "1", "3", "5"
                        jinchalName = "ZZZ99182"
                        jinchalPosition = adR.kbysR.KiYs(182)
                    Case "2", "4", "6"
                        jinchalName = "ZZZ99183"
                        jinchalPosition = adR.kbysR.KiYs(183)
                    Case "9"
                        jinchalName = "ZZZ99185"
                        jinchalPosition = adR.kbysR.KiYs(185)
                    Case "A"
                        jinchalName = "ZZZ99189"
                        jinchalPosition = adR.kbysR.KiYs(189)
                    Case "B"
                        jinchalName = "ZZZ99066"
                        jinchalPosition = adR.kbysR.KiYs(66)
                    Case "C"
                        jinchalName = "ZZZ99066"
                        jinchalPosition = adR.kbysR.KiYs(66)
                End Select
        End Select

        ' This check runs after the Select and overrides whatever it chose. Yuhyung is compared as
        ' text: "04" gives ZZZ99180, "05" gives ZZZ99179, and "06" matches neither, so the earlier
        ' choice stands.
        If Trim(adR.jrR.Weibgu) = "2" And UCase(Trim(adR.swR.Sahoiyn)) = "Y" Then
            If Trim(adR.jrR.Yuhyung) < "05" Then
                jinchalName = "ZZZ99180"
                jinchalPosition = adR.kbysR.KiYs(180)
            ElseIf Trim(adR.jrR.Yuhyung) = "05" Then
                jinchalName = "ZZZ99179"
                jinchalPosition = adR.kbysR.KiYs(179)
            End If
        End If


        '진찰료 중복 방지
        If ysAdd(jinchalName, adR.jrR, jyR, True, jinchalPosition) = True Then
        Else
            ' When ysAdd returns False, adR.jyR is not grown and the new record is dropped.
            Exit Sub
        End If

        ReDim Preserve adR.jyR(UBound(adR.jyR) + 1)
        adR.jyR(UBound(adR.jyR)) = jyR
    End Sub

    ''' <summary>
    ''' Uses the same codes as the Jinryogye 2 mapping of the previous variant, without reading
    ''' Jinryogye. It adds Chojae "D", whose code depends on Ymd, Weibgu, Yuhyung and Local.
    ''' </summary>
    Private Sub jinchalCode20030301(ByRef adR As calculateDateRecord, ByRef Chojae As String, ByRef Local As String)
        Dim jinchalName As String = ""
        Dim jinchalPosition As Double
        Dim jyR As jyRecord = New jyRecord
        If Trim(Chojae) = "7" Or Trim(Chojae) = "8" Then Exit Sub
        Select Case UCase(Chojae)
            Case "1", "3", "5"
                jinchalName = "ZZZ99124"
                jinchalPosition = adR.kbysR.KiYs(124)
            Case "2", "4", "6"
                jinchalName = "ZZZ99125"
                jinchalPosition = adR.kbysR.KiYs(125)
            Case "9"
                jinchalName = "ZZZ99185"
                jinchalPosition = adR.kbysR.KiYs(185)
            Case "A"
                jinchalName = "ZZZ99187"
                jinchalPosition = adR.kbysR.KiYs(187)
            Case "B"
                jinchalName = "ZZZ99066"
                jinchalPosition = adR.kbysR.KiYs(66)
            Case "C"
                jinchalName = "ZZZ99066"
                jinchalPosition = adR.kbysR.KiYs(66)
            Case "D"

                ' Ymd is compared as text against an eight-digit literal, which orders correctly
                ' only while both are equal-length digit strings. If the date or Weibgu test
                ' fails, or Yuhyung is neither "04" nor "05", the name stays as initialized. The
                ' "D" branch never sets jinchalPosition.
                If Trim(adR.jrR.Ymd) >= "20080701" And Trim(adR.jrR.Weibgu) = "2" Then
                    If Trim(adR.jrR.Yuhyung) = "04" Then
                        ' Local is upper-cased, so "m" and "M" both choose AA255080; every other
                        ' value gives AA254080.
                        If UCase(Local) = "M" Then
                            jinchalName = "AA255080"
                        Else
                            jinchalName = "AA254080"
                        End If

                    ElseIf Trim(adR.jrR.Yuhyung) = "05" Then '2008년7월부터
                        jinchalName = "AA900"
                    End If
                End If

        End Select
        ' This is the same override as in jinchalCode20010701, and it also replaces any "D"
        ' result. For example, Weibgu "2", Sahoiyn " y" and Yuhyung "04" yield ZZZ99180 instead of
        ' AA255080, since Sahoiyn is trimmed and upper-cased first.
        If Trim(adR.jrR.Weibgu) = "2" And UCase(Trim(adR.swR.Sahoiyn)) = "Y" Then
            If Trim(adR.jrR.Yuhyung) < "05" Then
                jinchalName = "ZZZ99180"
                jinchalPosition = adR.kbysR.KiYs(180)
            ElseIf Trim(adR.jrR.Yuhyung) = "05" Then
                jinchalName = "ZZZ99179"
                jinchalPosition = adR.kbysR.KiYs(179)
            End If
        End If

        '진찰료 중복 방지
        If ysAdd(jinchalName, adR.jrR, jyR, False) = True Then
        Else
            Exit Sub
        End If

        ' Growth works as in the other variants. This variant, however, called ysAdd with False
        ' and no position argument, unlike the other two.
        ReDim Preserve adR.jyR(UBound(adR.jyR) + 1)
        adR.jyR(UBound(adR.jyR)) = jyR
    End Sub
End Class
