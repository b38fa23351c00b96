' Collects the treatment records that fall in a date range for one Saup, Weibgu, Chart and Yuhyung
' and merges them into the caller's jsR array. It reads month by month from tables named "js" or
' "cjs" plus yyyymm in a schema chosen by Saup and HANBANG. Each record is joined to the sk row in
' force on its date. Each row is then filtered and, when checkTrue is set and notSkCheck is not,
' validated, with failures added to errorCodes. Rows that survive are merged into jsR by key,
' keeping the earliest date, and swR.Sw4 may be set along the way.
Option Strict Off
Option Explicit On

Imports MySql.Data.MySqlClient
Imports VB = Microsoft.VisualBasic
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon

Partial Public Class clsCalculate

    ''' <summary>
    ''' jsR is filled from index 1 upward and entries already in it join the duplicate check. The
    ''' result is True when rows were found and no validation error was recorded, and also True for
    ''' an empty result when notSkCheck is set. Otherwise it is False, and any exception also gives
    ''' False.
    ''' </summary>
    Public Function skReadFromTerm(ByRef jsR() As jsRecord,
                                   ByRef Saup As String, ByRef Weibgu As String, ByRef Chart As String, ByRef Yuhyung As String,
                                   ByVal Symd As String, ByVal Eymd As String,
                                   ByRef itR As ittRecord, ByRef swR As swRecord,
                                    Optional ByVal checkTrue As Boolean = False,
                                    Optional ByRef errorCodes As String = "",
                                   Optional ByVal Sex As String = "",
                                   Optional ByVal notSkCheck As Boolean = False,
                                   Optional ByVal sJinchal As String = "",
                                    Optional ByVal dbGubun As String = "", Optional ByVal jrNp As String = "", Optional ByVal jrOther As String = "0") As Boolean

        '   checktrue 는 type 1인 경우  always true로 하여 실행함.

        '기간내의 진료기록을 return    True -> no error        False -> error
        Dim Ssymd As String, Seymd As String, Logic As String
        ' Symd2 and Seymd2 hold the bounds of the current one-month slice of the overall range.
        Dim Symd2 As String
        Dim Seymd2 As String

        ' errorCodes is cleared first, so the caller receives only the errors from this call.
        errorCodes = ""

        ' Dates are handled as yyyymmdd strings: year and month are cut from fixed positions and
        ' ranges are compared as text.
        Ssymd = Symd
        Seymd = Eymd

        ' For Weibgu "1" the range follows the stay in itR. The start becomes Chungymd when
        ' Setup42 starts with Y, and Ibymd otherwise. The start is not compared with Symd, so it
        ' can fall before or after the requested start.
        If Trim(Weibgu) = "1" Then
            If VB.UCase(VB.Left(Trim(WSREC.Setup42), 1)) = "Y" Then
                '경계처리만...경계안에 존속기간이 포함되면 시술
                If Trim(itR.Chungymd) <> "" Then Ssymd = itR.Chungymd
            Else
                '2023.03.08 : 외래구분에서 낮병동,입원,자보입원,영수입원,건강입원,건강확진대기은 시술로 잡는다.
                If Trim(itR.Ibymd) <> "" Then Ssymd = itR.Ibymd
            End If

            If Trim(itR.Teymd) <> "" Then Seymd = itR.Teymd
            ' The end is clipped to Eymd. For example, Teymd 20240415 with Eymd 20240331 leaves
            ' Seymd at 20240331.
            If Trim(Seymd) > Trim(Eymd) Then Seymd = Eymd
        End If

        Dim si As String, iyy As Integer, imm As Integer
        Dim mytable As DataTable, rowAffected As Long
        Dim insj As Integer
        Dim dFound As Boolean, tyymm As String
        ' WorkDir is the schema name: the base directory setting followed by Saup, with MisDir
        ' used instead of JinryoDir when HANBANG is set.
        Dim WorkDir As String = WSREC.JinryoDir & Saup
        If HANBANG Then WorkDir = WSREC.MisDir & Saup

        ' tTable is the name passed to TableExist. It is chung or hchung when MOVINGDATA is set
        ' and JungmyungPrt is Y, and jinryo or hjinryo otherwise.
        Dim tTable As String = "jinryo"
        If MOVINGDATA And UCase(WSREC.JungmyungPrt) = "Y" Then
            If HANBANG Then
                tTable = "hchung"
            Else
                tTable = "chung"
            End If
        Else
            If HANBANG Then tTable = "hjinryo"
        End If


        Try

            ' The loop compares yyyymm prefixes, so it runs once per calendar month from the start
            ' month to the end month inclusive.
            si = Ssymd
            Do While VB.Left(si, 6) <= VB.Left(Seymd, 6)
                iyy = CInt(Microsoft.VisualBasic.Left(si, 4))
                imm = CInt(Microsoft.VisualBasic.Mid(si, 5, 2))

                If MOVINGDATA And UCase(WSREC.JungmyungPrt) = "Y" Then
                    tyymm = "cjs" & Microsoft.VisualBasic.Left(si, 6)
                Else
                    tyymm = "js" & Microsoft.VisualBasic.Left(si, 6)
                End If
                ' Slice example for 20240215 to 20240410. February runs from 20240215, March
                ' starts at 20240301, and April runs from 20240401 to 20240410. A slice that does
                ' not end the range ends at its yyyymm followed by the day part NalsuGaesan2
                ' returns for that year and month.
                If VB.Left(si, 6) = VB.Left(Ssymd, 6) Then
                    Symd2 = Ssymd
                    If VB.Left(si, 6) = VB.Left(Seymd, 6) Then
                        Seymd2 = Seymd
                    Else
                        Seymd2 = VB.Left(si, 6) & NalsuGaesan2(iyy, imm)
                    End If
                Else

                    If VB.Left(si, 6) = VB.Left(Seymd, 6) Then
                        Symd2 = VB.Left(si, 6) & "01"
                        Seymd2 = Seymd
                    Else
                        Symd2 = VB.Left(si, 6) & "01"
                        Seymd2 = VB.Left(si, 6) & NalsuGaesan2(iyy, imm)
                    End If
                End If

                ' A month whose table does not exist is skipped without error.
                If TableExist(myCon, tTable, WorkDir, tyymm, False) = True Then
                    If HANBANG Then
                        ' The correlated subquery picks the sk row with the latest sk_ymd not
                        ' after js_ymd, which is the code definition valid on the record date.
                        ' Records with no such sk row drop out of the join.
                        Logic = " SELECT * FROM " & WorkDir & "." & tyymm & ", hsk "
                        Logic = Logic & " WHERE js_skcode = sk_code AND sk_ymd = ( SELECT sk_ymd FROM hsk WHERE sk_code = js_skcode AND sk_ymd <= js_ymd ORDER BY sk_ymd DESC LIMIT 1 ) "
                    Else
                        Logic = " SELECT * FROM " & WorkDir & "." & tyymm & ", sk "
                        Logic = Logic & " WHERE js_skcode = sk_code AND sk_ymd = ( SELECT sk_ymd FROM sk WHERE sk_code = js_skcode AND sk_ymd <= js_ymd ORDER BY sk_ymd DESC LIMIT 1 ) "
                    End If

                    ' Each value is escaped with MySqlHelper.EscapeString, and the & "" turns
                    ' Nothing into an empty string.
                    Logic = Logic & " AND js_saup = '" & MySqlHelper.EscapeString(Saup & "") & "' "
                    Logic = Logic & " AND js_weibgu = '" & MySqlHelper.EscapeString(Weibgu & "") & "' "
                    Logic = Logic & " AND js_chart = '" & MySqlHelper.EscapeString(Chart & "") & "' "
                    Logic = Logic & " AND js_yuhyung = '" & MySqlHelper.EscapeString(Yuhyung & "") & "' "
                    Logic = Logic & " AND js_ymd >= '" & MySqlHelper.EscapeString(Symd2 & "") & "' "
                    Logic = Logic & " AND js_ymd <= '" & MySqlHelper.EscapeString(Seymd2 & "") & "' "
                    ' VB's And does not short-circuit, so WorkRecords(CInt(Saup)) is evaluated
                    ' whatever Weibgu is. A non-numeric Saup or an out-of-range index throws, and
                    ' the Catch turns that into a False result.
                    If Trim(Weibgu) = "2" And (UCase(Trim(WorkRecords(CInt(Saup)).kSetup10)) = "M" Or UCase(Trim(WorkRecords(CInt(Saup)).kSetup28)) = "Y") And Trim(WSREC.Setup250) = "Y" Then
                        Logic = Logic & " AND js_jinchal = '" & MySqlHelper.EscapeString(sJinchal & "") & "' "
                    End If

                    '2018.03.30 예약(진료예약) 기록은 제외
                    Logic = Logic & " AND js_etc1 <> '9' "

                    ' Rows come out date-ordered within each month, although the merge below keeps
                    ' the earliest Ymd whatever the order.
                    Logic = Logic & " ORDER BY js_ymd ASC, js_dup ASC "
                    mytable = My_SELECT(myCon, Logic, WSREC.DBDir)
                    ' An empty result only disposes the table, and the loop moves on to the next
                    ' month.
                    If mytable.Rows.Count = 0 Then
                        mytable.Dispose()
                        mytable = Nothing
                    Else

                        ' The count starts at the current upper bound of jsR, so rows from earlier
                        ' months or from the caller are merged with, not duplicated.
                        rowAffected = UBound(jsR)

                        Dim jsDR As DataRow
                        '레코드 정리                
                        For Each jsDR In mytable.Rows
                            ' Every value other than "3" becomes "2", so skGubun ends up only "2"
                            ' or "3".
                            Dim js2R As jsRecord = jsReadFromRs(jsDR)
                            '그리고 진료기록에 위에서 조사한 내역을 보충기재한다.
                            ' 기록구분
                            js2R.skGubun = Trim(jsDR.Item("js_etc1") & "")
                            If Trim(js2R.skGubun) <> "3" Then js2R.skGubun = "2"
                            ' drg 처방구분
                            js2R.drgGubun = Trim(jsDR.Item("js_etc2") & "")
                            ' 성별
                            js2R.skSex = Trim(jsDR.Item("sk_sex") & "")

                            '2024.06.27 : DRG 구분 보정
                            Select Case UCase(js2R.drgGubun)
                                ' Any drgGubun outside Y, N, U and W becomes Y, including an empty
                                ' value.
                                Case "Y", "N", "U", "W"
                                    '기존 변수 제외하고는 Y로 변환
                                Case Else
                                    js2R.drgGubun = "Y"
                            End Select

                            ' 불완전
                            js2R.Imperfect = Trim(jsDR.Item("sk_imperfect") & "")
                            ' 중지일자
                            js2R.Jungji = Trim(jsDR.Item("sk_etc1") & "")
                            '2011.03.09 / 과목을 읽을때 조제구분도 읽는다.
                            '2023.03.22 / DRG계산을 위해서....
                            js2R.skDRG = Trim(jsDR.Item("sk_etc2") & "")
                            '2023.07.12 / 조제제외 구분
                            js2R.notMain = Trim(jsDR.Item("sk_notmain") & "")


                            '2011.04.28 과목명칭 공백이면 기록일자 기준하여 시코드에서 찾는다.
                            If Trim(js2R.skMyung) = "" Then js2R.skMyung = Trim(jsDR.Item("sk_kormyung") & "")
                            ' Names are taken from the sk row only when the record's own name is
                            ' blank.
                            If Trim(js2R.engMyung) = "" Then js2R.engMyung = Trim(jsDR.Item("sk_engmyung") & "")

                            ' 입원기간 중 시술 구분...
                            If Trim(Weibgu) = "1" Then
                                ' Unless reInExIndex is "1", two kinds of record are dropped. A
                                ' non-Rein record dated on Ibymd is dropped when the first
                                ' character of reInIndex is "1". A Rein "1" record dated on itEtc1
                                ' is dropped when the second character is "1".
                                If Trim(itR.reInExIndex) <> "1" Then
                                    If (VB.Left(itR.reInIndex, 1) = "1" AndAlso Trim(itR.Ibymd) = Trim(js2R.Ymd) AndAlso Trim(js2R.Rein) <> "1") OrElse
                                            (Microsoft.VisualBasic.Mid(itR.reInIndex, 2, 1) = "1" AndAlso Trim(itR.itEtc1) = Trim(js2R.Ymd) AndAlso Trim(js2R.Rein) = "1") Then
                                        GoTo SkipToNext
                                    End If
                                End If
                                ' For inpatients a record's Symd is never earlier than Chungymd.
                                If Trim(js2R.Symd) < Trim(itR.Chungymd) Then
                                    js2R.Symd = itR.Chungymd
                                End If
                            End If
                            ' With checkTrue, skCode is replaced by sk_chcode and the path fields
                            ' are copied from itR. Each failed check below adds one code through
                            ' errorCodeMerge and skips the row, so a row records at most one
                            ' error.
                            If checkTrue = True Then
                                Dim sCh As String = Trim(jsDR.Item("sk_chcode") & "")
                                js2R.skCode = sCh
                                js2R.Chakgyungro = itR.Doload
                                js2R.Ibgyungro = itR.Ibload
                                If notSkCheck = False Then

                                    ' 관항목 체크, 전체 항목에 대하여 체크, 필수 항목이므로 관항목을 못찾는 경우 오류 메세지도 주어야 한다.
                                    If Val(js2R.Kwamok) < 0 Or IsNumeric(js2R.Kwamok) = False Then
                                        errorCodes = errorCodeMerge(errorCodes, "24", "", js2R.skCode, sCh, js2R.skMyung)
                                        GoTo SkipToNext
                                    Else
                                        Dim myMyung As String = ktMyungSeek("16" & js2R.Kwamok)
                                        If myMyung = "" Then
                                            errorCodes = errorCodeMerge(errorCodes, "24", "", js2R.skCode, sCh, js2R.skMyung)
                                            GoTo SkipToNext
                                        End If
                                    End If
                                    '2018.11.06
                                    '시코드에 중지일이 있는 경우...
                                    If Trim(js2R.Jungji) <> "" And Trim(js2R.Jungji) <= Trim(js2R.Ymd) Then
                                        errorCodes = errorCodeMerge(errorCodes, "56", "", js2R.skCode, sCh, js2R.skMyung)
                                        GoTo SkipToNext
                                    End If

                                    '2019.04.29 시 코드 성별값
                                    If (UCase(Sex) = "M" And UCase(js2R.skSex) = "F") Or (UCase(Sex) = "F" And UCase(js2R.skSex) = "M") Then
                                        errorCodes = errorCodeMerge(errorCodes, "45", "", js2R.skCode, sCh, js2R.skMyung)
                                        GoTo SkipToNext
                                    End If
                                    '2019.04.29 시 코드 불완전명칭
                                    If Trim(js2R.Imperfect) = "1" Then
                                        errorCodes = errorCodeMerge(errorCodes, "48", "", js2R.skCode, sCh, js2R.skMyung)
                                        GoTo SkipToNext
                                    End If
                                    '2019.04.29 시 코드 외래/입원 구분
                                    If Trim(Weibgu) = "2" Then
                                        If UCase(dbGubun) = "T" Then
                                            '통합차트에서 사용...입원/외래
                                            If Trim(js2R.Sanghae) = "M" Then GoTo SkipToNext
                                        Else
                                            ' With jrNp "2" and jrOther "1", only Sanghae M, 4 or
                                            ' 5 is kept.
                                            If Trim(jrNp) = "2" And Trim(jrOther) = "1" Then
                                                ' 입원, 타과소견포함
                                                Select Case UCase(js2R.Sanghae)
                                                    Case "M", "4", "5"
                                                    Case Else
                                                        GoTo SkipToNext
                                                End Select
                                            End If
                                        End If
                                    End If

                                    ' Code 115 applies to an inpatient whose Jaboyn sorts below
                                    ' "1", for a record with a SpecialCode but no Sanghae dated
                                    ' after Chungymd.
                                    If Trim(Weibgu) = "1" And Trim(itR.Jaboyn) < "1" And Trim(js2R.SpecialCode) <> "" And Trim(js2R.Sanghae) = "" And Trim(js2R.Ymd) > Trim(itR.Chungymd) Then
                                        errorCodes = errorCodeMerge(errorCodes, "115", "", js2R.skCode, sCh, js2R.skMyung)
                                        GoTo SkipToNext
                                    End If
                                End If
                            End If

                            ' Sw4 is set whether or not checkTrue is on and before the Jaboyn
                            ' filtering below, so it can be Y even for a row that is later
                            ' skipped. It is never reset here.
                            If Trim(Weibgu) = "1" And (UCase(Trim(js2R.SpecialCode)) = "F001" Or UCase(Trim(js2R.SpecialCode)) = "F002") And Trim(itR.Jaboyn) < "1" _
                                    And Trim(js2R.Ymd) >= Trim(itR.Chungymd) And ((Trim(itR.Teymd) <> "" And Trim(js2R.Ymd) <= Trim(itR.Teymd)) Or (Trim(itR.Teymd) = "")) Then
                                swR.Sw4 = "Y"
                            End If

                            '2018.11.29
                            ' 음식/조제제외 구분에 따라 포함/제외
                            If Trim(Weibgu) = "1" Then
                                ' Jaboyn chooses which Sanghae values an inpatient keeps. "2"
                                ' keeps only E, "5" keeps only 2, and "3" keeps the listed set
                                ' narrowed by vCode or It7. Any other value drops the listed
                                ' categories and keeps the rest.
                                Select Case Trim(itR.Jaboyn)
                                    Case "2"
                                        Select Case UCase(js2R.Sanghae)
                                            Case "E"
                                                '포함만
                                            Case Else
                                                GoTo SkipToNext
                                        End Select
                                    Case "3"
                                        '3009.01.23
                                        Select Case UCase(js2R.Sanghae)
                                            Case "D", "F", "I", "M", "N", "O", "R", "S", "T", "4"
                                                Select Case UCase(itR.vCode)
                                                    Case "Z000", "Z001"
                                                        If UCase(js2R.Sanghae) <> "M" Then GoTo SkipToNext
                                                    Case "Z002", "Z005", "Z007", "Z008", "Z009"
                                                        If UCase(js2R.Sanghae) <> "4" Then GoTo SkipToNext
                                                    Case Else
                                                        ' It7 is compared as text. When it sorts at or above
                                                        ' "1", the Sanghae must equal It7.
                                                        If Trim(itR.It7) >= "1" Then
                                                            If UCase(itR.It7) <> UCase(js2R.Sanghae) Then
                                                                GoTo SkipToNext
                                                            End If
                                                        End If
                                                End Select
                                            Case Else
                                                GoTo SkipToNext
                                        End Select
                                    Case "5"
                                        Select Case UCase(js2R.Sanghae)
                                            Case "2"
                                                '포함만
                                            Case Else
                                                GoTo SkipToNext
                                        End Select
                                    Case Else
                                        Select Case UCase(js2R.Sanghae)
                                            Case "D", "E", "F", "I", "M", "N", "O", "R", "S", "T", "4", "2", "U"
                                                GoTo SkipToNext
                                        End Select
                                End Select
                            End If


                            ' The merge key is skCode, SpecialCode and Sanghae, plus Kwamok when
                            ' Setup72 is Y. Every matching entry takes the earlier Ymd. For
                            ' example, an entry dated 20240310 meeting a row dated 20240305
                            ' becomes 20240305, and no new entry is added.
                            dFound = False
                            For insj = 1 To rowAffected
                                With jsR(insj)
                                    If UCase(Trim(WSREC.Setup72)) = "Y" Then
                                        If Trim(.skCode) = Trim(js2R.skCode) And _
                                           Trim(.SpecialCode) = Trim(js2R.SpecialCode) And _
                                           Trim(.Kwamok) = Trim(js2R.Kwamok) And _
                                           Trim(.Sanghae) = Trim(js2R.Sanghae) Then
                                            If Trim(.Ymd) > js2R.Ymd Then .Ymd = js2R.Ymd
                                            dFound = True
                                        End If
                                    Else
                                        If Trim(.skCode) = Trim(js2R.skCode) And
                                            Trim(.SpecialCode) = Trim(js2R.SpecialCode) And
                                            Trim(.Sanghae) = Trim(js2R.Sanghae) Then
                                            If Trim(.Ymd) > js2R.Ymd Then .Ymd = js2R.Ymd
                                            dFound = True
                                        End If
                                    End If
                                End With

                            Next
                            ' An unmatched row is appended at the next index, growing the array by
                            ' one each time.
                            If dFound = False Then
                                rowAffected = rowAffected + 1
                                ReDim Preserve jsR(rowAffected)
                                jsR(rowAffected) = js2R
                            End If
' Every skipped or merged row continues from here to the next row.
SkipToNext:

                        Next

                        mytable.Dispose()
                        mytable = Nothing
                    End If

                End If
                ' The month advances with year rollover, so 202412 becomes 202501, and the next
                ' slice starts on day 01.
                imm = imm + 1
                If imm > 12 Then
                    iyy = iyy + 1
                    imm = 1
                End If
                si = Format(iyy, "0000") & Format(imm, "00") & "01"
            Loop

            ' With no entries, jsR is grown to hold a blank element at index 1. The result is then
            ' True only when notSkCheck is set.
            If UBound(jsR) < 1 Then
                ReDim Preserve jsR(1)
                If notSkCheck = True Then
                    skReadFromTerm = True
                Else
                    skReadFromTerm = False
                End If
            Else
                ' Errors make the result False only when checkTrue is set and validation ran. jsR
                ' still keeps the merged rows in that case.
                If notSkCheck = False Then
                    If checkTrue = True And Trim(errorCodes) <> "" Then
                        skReadFromTerm = False
                        Exit Function
                    End If
                End If
                skReadFromTerm = True
            End If

        Catch ex As Exception
            ' The error is logged and False returned. jsR may already hold entries merged before
            ' the failure.
            ErrLog2(ex.Message, True)
            skReadFromTerm = False
        End Try


    End Function


End Class
