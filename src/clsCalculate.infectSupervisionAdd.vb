' Adds supervision and phone-counsel claim rows to one day's calculation record adR by appending
' them to the adR.jyR array. Each method filters on the kSetup4 setting for adR.jrR.Saup, the
' visit date adR.jrR.Ymd and patient fields, and picks one code. It hands that code to ysAdd or,
' in the methods ending in H, to AddHanbangClaimItem. On success the returned row is appended with
' ReDim Preserve and flagged. Dates are compared as text, so Ymd must be eight-digit
' year-month-day text for text order to match date order.
Option Explicit On


Imports System.Math
Imports ixdeRel.clsCalculateSub
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.DataModule
Imports pelnodexModCommon.modCommon
Imports pelnodexModels.modelMain
Imports pelnodexRefInterface.imodCalculationLog
Imports pelnodexVarSetup
Imports MySql.Data.MySqlClient

Partial Public Class clsCalculate

    ''' <summary>
    ''' Chooses one code from kSetup4, the visit date, WSREC.HanLocalYn and hinfoSecu, then adds it
    ''' through AddHanbangClaimItem; any Exit Sub before that call leaves adR unchanged.
    ''' </summary>
    Public Sub safeSupervisionAddH(ByRef adR As calculateDateRecord, ByVal itR As ittRecord)

        Dim jyName As String
        Dim tmpJYR As jyRecord

        ' Under kSetup4 Y, nothing is added before the earliest cutoff, nor from the later cutoff
        ' onward when Etc15 is 1; visits between the two cutoffs pass whatever Etc15 holds.
        If (UCase(WorkRecords(adR.jrR.Saup).kSetup4) = "Y" And Trim(adR.jrR.Ymd) < "20191101") Or (UCase(WorkRecords(adR.jrR.Saup).kSetup4) = "Y" And Trim(adR.jrR.Ymd) >= "20200101" And Trim(adR.jrR.Etc15) = "1") Then
            Exit Sub
        End If

        If UCase(UCase(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
            ' bedTime is read with Val, so blank or non-numeric text gives 0 and is rejected; only
            ' 1 to 6 pass, e.g. "3" passes and "7" exits.
            If Trim(adR.jrR.Ymd) >= "20220101" AndAlso (Val(itR.bedTime) < 1 Or Val(itR.bedTime) > 6) Then
                Exit Sub
            End If
            jyName = "16500"
        Else
            ' HanLocalYn visits before this cutoff add nothing, while other visits before the
            ' middle cutoff reach the final Else and get the default code.
            If Trim(adR.jrR.Ymd) < "20210329" And WSREC.HanLocalYn = True Then
                Exit Sub
            ElseIf Trim(adR.jrR.Ymd) >= "20200701" Then
                If WSREC.HanLocalYn = True Then
                    jyName = "16340" '15%
                Else
                    ' hinfoSecu 1 or 2 picks its own code; any other value, blank included, exits
                    ' from the later cutoff on and otherwise falls back to the same default code
                    ' as older visits.
                    Select Case Trim(adR.hinfoR.hinfoSecu)
                        Case "1"
                            jyName = "16332" '25%
                        Case "2"
                            jyName = "16331" '15%
                        Case Else
                            If Trim(adR.jrR.Ymd) >= "20201024" Then '20201024시행분부터 hinfoSecu 체크-필수
                                Exit Sub
                            Else
                                jyName = "16430" 'hinfoSecu 업는경우 적용
                            End If
                    End Select
                End If
            Else
                jyName = "16430"
            End If
        End If
        ' Apart from the code and adR.jrR, every argument is a fixed default; on success tmpJYR
        ' carries the row that is appended below.
        If AddHanbangClaimItem(jyName, adR.jrR, tmpJYR, False, 0, "000", 0, 0, "", "", False, "0", "", "", False, 0, False, False, New kibonRecord, "", "", "", "", "") Then
            ' Growing by one keeps earlier rows; UBound needs adR.jyR to be allocated already,
            ' e.g. with upper bound 3 the new row lands at index 4.
            ReDim Preserve adR.jyR(UBound(adR.jyR) + 1)
            adR.jyR(UBound(adR.jyR)) = tmpJYR
            With adR.jyR(UBound(adR.jyR))
                If UCase(UCase(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
                    .NotLDRG = "1"
                    ' bedGubun takes the bedTime that passed the 1 to 6 check above, since both
                    ' tests use the same cutoff.
                    If Trim(adR.jrR.Ymd) >= "20220101" Then  '2022.01.01부터 건강보험 적용
                        .bedGubun = itR.bedTime
                    End If
                End If
                .Jy9 = adR.jyR(UBound(adR.jyR)).Jkymd
                .Jkymd = .Jy9
            End With
        End If

    End Sub

    ''' <summary>
    ''' Picks one supervision code and adds it through ysAdd. Returns False when a filter exits
    ''' before a code is chosen, and True once the add has been attempted; onGumsaek only lifts the
    ''' Npyn block in the grade-based branch.
    ''' </summary>
    Public Function infectSupervisionAdd(ByRef adR As calculateDateRecord, ByVal itR As ittRecord, Optional onGumsaek As Boolean = False) As Boolean

    Dim sIn As String
    Dim tmpJYR As jyRecord
    Dim pYewe As String
    Dim iRen As Integer
    Dim byGrade As Boolean

        sIn = ""
        infectSupervisionAdd = False
        
        ' 2023.7.1 부터 경과실 재정아닌 경우만 산정
        If UCase(WorkRecords(adR.jrR.Saup).kSetup4) = "Y" And Trim(adR.jrR.Ymd) >= "20230701" Then
            ' Chojae 7, 8, 9 or A, or a reInExIndex starting with 1, adds nothing; UCase lets a
            ' lowercase a match too.
            Select Case UCase(adR.jrR.Chojae)
                Case "7", "8", "9", "A"
                    Exit Function
                Case Else
                    SELECT Case Left(itR.reInExIndex, 1)
                        Case "1"
                            Exit Function
                    End SELECT
            End Select
        Else
            ' Outside that branch, a Gubun 2 record whose Teymd equals the visit date and which
            ' has a Tetime adds nothing.
            If Trim(itR.Gubun) = "2" And Trim(adR.jrR.Ymd) = Trim(itR.Teymd) And Trim(itR.Tetime) <> "" Then Exit Function
        End If
        ' Checked after the branch above, so this opt-out applies under both settings of kSetup4.
        If Trim(adR.jrR.notInfectSupervision) = "1" Then Exit Function

        If UCase(WorkRecords(adR.jrR.Saup).kSetup4) = "Y" Then
            '2023.07.01부터 산정
            If Trim(adR.hinfoR.hinfoInfect) <> "1" Then Exit Function
            If UCase(WSREC.Local) <> "M" Then Exit Function '우선 서울만
            ' From the newest cutoff each grade 1 to 3 maps to its own code and any other grade
            ' exits; earlier visits get a fixed code, with another one in a bounded window when
            ' the grade is 1 or hinfoInfectGasan is 1, and It6 is not 9.
            If Trim(adR.jrR.Ymd) >= "20230701" Then
                Select Case adR.hinfoR.hinfoInfectGrade
                    Case 1
                        sIn = "AH111"
                    Case 2
                        sIn = "AH112"
                    Case 3
                        sIn = "AH113"
                    Case Else
                        Exit Function
                End Select
                '2022.8.1일부터 감염병1급 상병 존재하거나 1급 시행 COVID-19가 산프에 등록되어 있는경우 별도로 10점 예외적용
            ElseIf Trim(adR.jrR.Ymd) >= "20220801" And Trim(adR.jrR.Ymd) < "20221201" And (adR.hinfoR.hinfoInfectGrade = 1 Or Trim(adR.hinfoR.hinfoInfectGasan) = "1") And Trim(itR.It6) <> "9" Then
                sIn = "AH033"
            Else
                sIn = "AH034"
            End If
        Else
            ' byGrade starts True, so any bsYewe other than 6 goes to the grade-based block below;
            ' the bsYewe 6 path clears it where it picks its own code.
            byGrade = True
            Select Case Trim(adR.swR.bsYewe)
                Case "6"
                    If Trim(adR.hinfoR.hinfoInfect) <> "1" Then Exit Function
                    If Trim(adR.jrR.Ymd) < "20200411" Then Exit Function
                    If Trim(adR.jrR.Ymd) >= "20221201" Then Exit Select '포상금 지급대상전이므로..
                    ' In this window a code is set only when hinfoInfectGasan is 1; under Local M,
                    ' grades 1 to 3 leave for the grade block instead, and other grades get a code
                    ' chosen by HanLocalYn.
                    If Trim(adR.jrR.Ymd) >= "20220801" And Trim(adR.jrR.Ymd) < "20221201" Then
                        If Trim(adR.hinfoR.hinfoInfectGasan) <> "1" Then Exit Select '포상금 지급대상전이므로
                        If UCase(WSREC.Local) = "M" Then '우선 서울만
                            If adR.hinfoR.hinfoInfectGrade >= 1 And adR.hinfoR.hinfoInfectGrade <= 3 Then Exit Select
                            If WSREC.HanLocalYn Then
                                sIn = "AH068" '3%
                            Else
                                sIn = "AH067"
                            End If
                        Else
                            sIn = "AH069"
                        End If
                        byGrade = False
                        Exit Select
                    End If
                    ' Visits in this window keep byGrade True and fall through to the grade block.
                    If Trim(adR.jrR.Ymd) >= "20220606" And Trim(adR.jrR.Ymd) < "20220801" Then Exit Select
                    byGrade = False
                    If Trim(adR.jrR.Ymd) > "20220605" Then Exit Select
                    If UCase(WSREC.Local) = "M" Then '우선 서울만
                        If WSREC.HanLocalYn Then
                            sIn = "AH020" '20%
                        Else
                            sIn = "AH010" '50%
                        End If
                    Else
                        sIn = "AH030"
                    End If
            End Select
            ' Needs Local M and a grade of 1 to 3, e.g. grade 2 selects the second code and grade
            ' 0 exits; Npyn Y exits unless onGumsaek is True.
            If byGrade Then
                '감염병외
                If UCase(adR.swR.Npyn) = "Y" And Not onGumsaek Then Exit Function
                If UCase(WSREC.Local) = "M" Then '우선 서울만
                    Select Case adR.hinfoR.hinfoInfectGrade
                        Case 1
                            sIn = "AH021"
                        Case 2
                            sIn = "AH022"
                        Case 3
                            sIn = "AH023"
                        Case Else
                            Exit Function
                    End Select
                Else
                    Exit Function
                End If
            End If
        End If

        ' Unlike the H variants this goes through ysAdd, which takes extra arguments; only sIn and
        ' adR.jrR vary.
        If ysAdd(sIn, adR.jrR, tmpJYR, False, 0, "000", 0, 0, "", "", False, "0", "", "", False, 0, False, False, New kibonRecord, 0, False, "", "", "", "", "", "", "") Then
            iRen = UBound(adR.jyR) + 1
            ReDim Preserve adR.jyR(iRen)
            adR.jyR(iRen) = tmpJYR
            With adR.jyR(iRen)
                .Jy9 = adR.jyR(iRen).Jkymd
                ' notWDrg stays unset only for kSetup4 Y visits inside the window that starts at
                ' the newest cutoff; every other row gets it.
                If Not (UCase(WorkRecords(adR.jrR.Saup).kSetup4) = "Y" And Trim(adR.jrR.Ymd) >= "20230701" And Trim(adR.jrR.Ymd) < "20250601") Then
                    .notWDrg = "1"
                End If
                .NotLDRG = "1"
                ' infectSupervision is set only when kSetup4 is not Y, Npyn is not Y and bsYewe is
                ' 6.
                If UCase(WorkRecords(adR.jrR.Saup).kSetup4) <> "Y" And UCase(adR.swR.Npyn) <> "Y" Then
                    pYewe = Trim(adR.swR.bsYewe)
                    If pYewe = "6" Then  '감염의뢰메세지
                        .infectSupervision = "1"
                    End If
                End If
                .TewonYak = "1"

            End With
        End If
        ' True here means a code was chosen, not that ysAdd added a row.
        infectSupervisionAdd = True

    End Function

    ''' <summary>
    ''' Starts with the same filters as infectSupervisionAdd but uses its own codes and
    ''' AddHanbangClaimItem. Under kSetup4 Y it needs hinfoInfect 1, the newest cutoff and a grade
    ''' of 1 to 3; otherwise Local M and a grade of 1 to 3. Returns True once the add is attempted.
    ''' </summary>
    Public Function infectSupervisionAddH(ByRef adR As calculateDateRecord, ByVal itR As ittRecord) As Boolean

        Dim sIn As String
        Dim tmpJYR As jyRecord
        Dim pYewe As String
        Dim iRen As Integer

        sIn = ""
        infectSupervisionAddH = False

        ' 2023.7.1 부터 경과실 재정아닌 경우만 산정
        If UCase(WorkRecords(adR.jrR.Saup).kSetup4) = "Y" And Trim(adR.jrR.Ymd) >= "20230701" Then
            Select Case UCase(adR.jrR.Chojae)
                Case "7", "8", "9", "A"
                    Exit Function
                Case Else
                    SELECT Case Left(itR.reInExIndex, 1)
                        Case "1"
                            Exit Function
                    End SELECT
            End Select
        Else
            If Trim(itR.Gubun) = "2" And Trim(adR.jrR.Ymd) = Trim(itR.Teymd) And Trim(itR.Tetime) <> "" Then Exit Function
        End If
        If Trim(adR.jrR.notInfectSupervision) = "1" Then Exit Function

        If UCase(WorkRecords(adR.jrR.Saup).kSetup4) = "Y" Then
            '2023.07.01부터 산정
            If Trim(adR.hinfoR.hinfoInfect) = "1" Then
                If Trim(adR.jrR.Ymd) >= "20230701" Then
                    Select Case adR.hinfoR.hinfoInfectGrade
                        Case 1
                            sIn = "11041"
                        Case 2
                            sIn = "11042"
                        Case 3
                            sIn = "11043"
                        Case Else
                            Exit Function
                    End Select
                Else
                    Exit Function
                End If
            Else
                Exit Function
            End If
        Else
            If UCase(WSREC.Local) = "M" Then '우선 서울만
                Select Case adR.hinfoR.hinfoInfectGrade
                    Case 1
                        sIn = "11021"
                    Case 2
                        sIn = "11022"
                    Case 3
                        sIn = "11023"
                    Case Else
                        Exit Function
                End Select
            Else
                Exit Function
            End If
        End If

        If AddHanbangClaimItem(sIn, adR.jrR, tmpJYR, False, 0, "000", 0, 0, "", "", False, "0", "", "", False, 0, False, False, New kibonRecord, "", "", "", "", "") Then
            iRen = UBound(adR.jyR) + 1
            ReDim Preserve adR.jyR(iRen)
            adR.jyR(iRen) = tmpJYR
            With adR.jyR(iRen)
                .Jy9 = adR.jyR(iRen).Jkymd
                ' Unlike infectSupervisionAdd, notWDrg is set on every row here and
                ' infectSupervision depends only on kSetup4.
                .notWDrg = "1"
                .NotLDRG = "1"
                If UCase(WorkRecords(adR.jrR.Saup).kSetup4) <> "Y" Then
                    .infectSupervision = "1"
                End If
                .TewonYak = "1"
            End With
        End If
        infectSupervisionAddH = True

    End Function

    ''' <summary>
    ''' For visits before the cutoff, Chojae 1, 3 or 5 maps to one code and 2, 4 or 6 to another;
    ''' any other value adds nothing.
    ''' </summary>
    Public Sub phoneCounselSupervisionAdd(ByRef adR As calculateDateRecord)

        Dim sIn As String
        Dim tmpJYR As jyRecord
        Dim iRen As Integer

        If Trim(adR.jrR.Ymd) >= "20230601" Then Exit Sub
        Select Case Trim(adR.jrR.Chojae)
            Case "1", "3", "5"
                sIn = "AH114"
            Case "2", "4", "6"
                sIn = "AH214"
            Case Else
                Exit Sub
        End Select

        If ysAdd(sIn, adR.jrR, tmpJYR, False, 0, "000", 0, 0, "", "", False, "0", "", "", False, 0, False, False, New kibonRecord, 0, False, "", "", "", "", "", "", "") Then
            iRen = UBound(adR.jyR) + 1
            ReDim Preserve adR.jyR(iRen)
            adR.jyR(iRen) = tmpJYR
            ' Only Jy9 is set on this row; none of the flags used by the supervision methods are
            ' applied.
            adR.jyR(iRen).Jy9 = adR.jyR(iRen).Jkymd
        End If

    End Sub

    ''' <summary>
    ''' Same selection as phoneCounselSupervisionAdd, with its own codes, added through
    ''' AddHanbangClaimItem.
    ''' </summary>
    Public Sub phoneCounselSupervisionAddH(ByRef adR As calculateDateRecord)

        Dim sIn As String
        Dim tmpJYR As jyRecord
        Dim iRen As Integer

        If Trim(adR.jrR.Ymd) >= "20230601" Then Exit Sub
        Select Case Trim(adR.jrR.Chojae)
            Case "1", "3", "5"
                sIn = "90116"
            Case "2", "4", "6"
                sIn = "90216"
            Case Else
                Exit Sub
        End Select

        If AddHanbangClaimItem(sIn, adR.jrR, tmpJYR, False, 0, "000", 0, 0, "", "", False, "0", "", "", False, 0, False, False, New kibonRecord, "", "", "", "", "") Then
            iRen = UBound(adR.jyR) + 1
            ReDim Preserve adR.jyR(iRen)
            adR.jyR(iRen) = tmpJYR
            adR.jyR(iRen).Jy9 = adR.jyR(iRen).Jkymd
        End If

    End Sub

End Class
