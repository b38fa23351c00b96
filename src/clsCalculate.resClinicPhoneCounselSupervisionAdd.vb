' Each Sub here decides whether one claim item applies to a single date's record and, if it does,
' appends it as a detail record to adR.jyR. Each one follows the same steps: check a field of adR
' and exit early if it does not qualify, build a code from that field (and sometimes from
' WSREC.Local or the date), then pass the code to ysAdd or AddHanbangClaimItem. Only when that
' call returns True is jyR1 appended and its Jy9 set from its own Jkymd. Because adR is ByRef, the
' grown array reaches the caller.
Option Strict Off
Option Explicit On

Imports ixdeRelStructure.clsCalculateStructure
Imports ixdeRelStructure.clsCalculateCommonStructure
Imports ixdeRelStructure.clsCalculateReceCdStructure
Imports ixdeRelStructure.clsCalculateMasterStructure
Imports ixdeRelStructure.clsCalculateErrorStructure
Imports ixdeRelStructure.clsCalculateVariousStructure
Imports ixdeRelStructure.clsCalculateItemStructure

Imports pelnodexModCommon.modCommon
Imports pelnodexModCommon.modReceMessage
Imports pelnodexModCommon.modSysParam
Imports pelnodexModCommon.modValidate
Imports System.Windows.Forms

Partial Public Class clsCalculate
    Public Sub nightOnlyNurseAdd(ByRef adR As calculateDateRecord, ByVal itR As ittRecord)                                 ' 夜間勤務等看護の明細を生成
        Dim cCode As String
        Dim jyR1 As New jyRecord
        ' Val turns a blank or non-numeric value into 0, so only values 1 to 5 go on; for example
        ' "3" gives the code "AI033".
        If Val(adR.hinfoR.nurseNightOnly) < 1 Or Val(adR.hinfoR.nurseNightOnly) > 5 Then Exit Sub
        cCode = "AI03" & Trim(adR.hinfoR.nurseNightOnly)
        If ysAdd(cCode, adR.jrR, jyR1) Then
            ' adR.jyR must already be dimensioned before this call, because UBound raises an error
            ' on an unallocated array.
            ReDim Preserve adR.jyR(UBound(adR.jyR) + 1)
            adR.jyR(UBound(adR.jyR)) = jyR1
            ' This runs after the copy, so it writes to the stored element, and Jy9 ends up equal
            ' to that record's own Jkymd.
            adR.jyR(UBound(adR.jyR)).Jy9 = adR.jyR(UBound(adR.jyR)).Jkymd
        End If
    End Sub

    Public Sub nightOnlyNurseAddH(ByRef adR As calculateDateRecord, ByVal itR As ittRecord)                                 ' 夜間勤務等看護の明細を生成
        Dim cCode As String
        Dim jyR1 As New jyRecord
        If Val(adR.hinfoR.nurseNightOnly) < 1 Or Val(adR.hinfoR.nurseNightOnly) > 5 Then Exit Sub
        ' This uses the same 1 to 5 guard as the method above, but the code is built on the "1303"
        ' prefix and goes to AddHanbangClaimItem instead.
        cCode = "1303" & Trim(adR.hinfoR.nurseNightOnly)
        If AddHanbangClaimItem(cCode, adR.jrR, jyR1) Then
            ReDim Preserve adR.jyR(UBound(adR.jyR) + 1)
            adR.jyR(UBound(adR.jyR)) = jyR1
            adR.jyR(UBound(adR.jyR)).Jy9 = adR.jyR(UBound(adR.jyR)).Jkymd
        End If
    End Sub
    Public Sub nightNursingAdd(ByRef adR As calculateDateRecord, ByVal itR As ittRecord)                               ' 夜間・早朝訪問看護加算の明細を生成
        Dim cCode As String
        Dim jyR1 As New jyRecord
        If Trim(adR.hinfoR.nurseNight) <> "1" Then Exit Sub
        ' An eight-digit yyyymmdd string compares the same way as the date it holds, so "20220101"
        ' itself gives AI030 and "20211231" gives AI130.
        If Trim(adR.jrR.Ymd) >= "20220101" Then
            cCode = "AI030"
        Else
            cCode = "AI130"
        End If
        If ysAdd(cCode, adR.jrR, jyR1) Then
            ReDim Preserve adR.jyR(UBound(adR.jyR) + 1)
            adR.jyR(UBound(adR.jyR)) = jyR1
            adR.jyR(UBound(adR.jyR)).Jy9 = adR.jyR(UBound(adR.jyR)).Jkymd
        End If
    End Sub
    Public Sub nightNursingAddH(ByRef adR As calculateDateRecord, ByVal itR As ittRecord)                               ' 夜間・早朝訪問看護加算の明細を生成
        Dim cCode As String
        Dim jyR1 As New jyRecord
        If Trim(adR.hinfoR.nurseNight) <> "1" Then Exit Sub
        ' Unlike the ysAdd variant, this method uses one fixed code whatever the date.
        cCode = "13130"
        If AddHanbangClaimItem(cCode, adR.jrR, jyR1) Then
            ReDim Preserve adR.jyR(UBound(adR.jyR) + 1)
            adR.jyR(UBound(adR.jyR)) = jyR1
            adR.jyR(UBound(adR.jyR)).Jy9 = adR.jyR(UBound(adR.jyR)).Jkymd
        End If
    End Sub
    Public Sub resClinicPhoneCounselSupervisionAdd(ByRef adR As calculateDateRecord)                                   ' 外来服薬等管理指導料生成
        Dim cCode As String
        Dim jyR1 As New jyRecord
        ' Odd values 1, 3 and 5 choose the first pair of codes and even values 2, 4 and 6 the
        ' second; any other value, blank included, adds nothing.
        Select Case Trim(adR.jrR.Chojae)
            Case "1", "3", "5"
                ' Ａ２０１（令和２年度改正前点数）
                cCode = If(UCase(WSREC.Local) = "M", "AH361", "AH362")

            Case "2", "4", "6"
                ' Ａ２０１（令和２年度改正後点数）
                cCode = If(UCase(WSREC.Local) = "M", "AH363", "AH364")

            Case Else
                Exit Sub

        End Select
        If ysAdd(cCode, adR.jrR, jyR1) Then
            ReDim Preserve adR.jyR(UBound(adR.jyR) + 1)
            adR.jyR(UBound(adR.jyR)) = jyR1
            adR.jyR(UBound(adR.jyR)).Jy9 = adR.jyR(UBound(adR.jyR)).Jkymd
        End If
    End Sub
    Public Sub resClinicInfectSupervisionAdd(ByRef adR As calculateDateRecord)                                         ' 二種感染症対応指導管理加算生成
        Dim cCode As String
        Dim jyR1 As New jyRecord
        ' Only "8" is excluded, so a blank Chojae still adds the item.
        If Trim(adR.jrR.Chojae) = "8" Then Exit Sub
        cCode = If(UCase(WSREC.Local) = "M", "AH313", "AH314")
        If ysAdd(cCode, adR.jrR, jyR1) Then
            ReDim Preserve adR.jyR(UBound(adR.jyR) + 1)
            adR.jyR(UBound(adR.jyR)) = jyR1
            adR.jyR(UBound(adR.jyR)).Jy9 = adR.jyR(UBound(adR.jyR)).Jkymd
        End If
    End Sub
    Public Sub resClinicIsolationSupervisionAdd(ByRef adR As calculateDateRecord)                                      ' 結核・新型インフル感染症入院診療加算
        Dim cCode As String
        Dim jyR1 As New jyRecord
        If Trim(adR.jrR.Chojae) = "8" Then Exit Sub
        ' Jr2 is not trimmed here, so a value with padding such as " A" falls to Case Else and
        ' adds nothing.
        Select Case UCase(adR.jrR.Jr2)
            Case "A"
                cCode = If(UCase(WSREC.Local) = "M", "AH333", "AH334")
            Case "B"
                cCode = If(UCase(WSREC.Local) = "M", "AH343", "AH344")
            Case Else
                Exit Sub
        End Select

        If ysAdd(cCode, adR.jrR, jyR1) Then
            ReDim Preserve adR.jyR(UBound(adR.jyR) + 1)
            adR.jyR(UBound(adR.jyR)) = jyR1
            adR.jyR(UBound(adR.jyR)).Jy9 = adR.jyR(UBound(adR.jyR)).Jkymd
        End If
    End Sub
End Class
