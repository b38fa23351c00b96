' Adds lookup and validation helpers for calculation. Most of them run a parameterized query that
' sorts by a date column descending, take the first row as the newest entry effective on the given
' date, and reduce it to a flag, name, code or rank. A missing row or an exception (logged with
' its stack trace and SQL) returns a fallback value. doctorValidateCheck fills doctor-derived
' fields on a jrRecord, either from the database or, when a non-empty DataSet is passed, from its
' "doctor" table through doctorValidateCheckDS. specialCheck scans a jsRecord array to pick
' special, F-range and S-range codes and a Sanghae value, using specialSeqSeek to rank ordinary
' codes. Dates are yyyyMMdd strings, so string comparison gives chronological order.
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon

Partial Public Class clsCalculate
    ''' <summary>
    '''     종별코드로 medilist 조회
    ''' </summary>
    Public Function mediListSeek(mlIndex As String, yCode As String, Ymd As String, Optional ByRef drgPer As Double = 0,
                                 Optional ByRef drgGubun As String = "") As String
        Dim rtn = ""
        Dim sql = ""
        Try
            sql = " 
        SELECT ml_ycode, ml_ymd, ml_bunryu, ml_sungbun FROM medilist 
        WHERE ml_index = @mlIndex 
        AND ml_ycode = @yCode
        AND ml_ymd <= @Ymd "

            ' For index "7" only, the row must also still be open on Ymd (end date on or after
            ' it). Other indexes accept any row that started by Ymd.
            If Trim(mlIndex) = "7" Then
                sql = sql & vbLf & Space(8) & " AND ml_eymd >= @Ymd "
            End If

            sql = sql & vbLf & Space(8) & " ORDER BY ml_ymd DESC "
            ' Because of ORDER BY ml_ymd DESC, the first row is the latest entry effective on Ymd.
            ' Parameters bind by name from the anonymous object.
            Dim wMLRec = DpQueryFirst(Of pelnodexModels.Cs2002.MediList)(myCon, sql, New With {.mlIndex = mlIndex, .yCode = yCode, .Ymd = Ymd}, "cs2002")

            ' Without a row, drgGubun is cleared but drgPer keeps whatever the caller passed in.
            If wMLRec Is Nothing Then
                drgGubun = ""
                Return "0"
            End If
            Dim mlRec = wMLRec
            drgGubun = Trim(mlRec.Sungbun)
            ' An index "7" row with a blank Sungbun is reported as "ADD".
            If Trim(mlIndex) = "7" Then
                If Trim(drgGubun) = "" Then
                    drgGubun = "ADD"
                End If
            End If
            ' Bunryu goes through Val, so an empty or non-numeric value gives 0 and is replaced by
            ' 1. For example "0.8" gives 0.8 and "" gives 1; drgPer is never 0 on this path.
            If Trim(mlIndex) = "7" And Trim(Ymd) >= "20200101" Then
                drgPer = Val(mlRec.Bunryu)
                If drgPer = 0 Then drgPer = 1
            End If
            rtn = "1"
            Return rtn
        Catch ex As Exception
            ' Errors return "0", the same as "no row", so a caller cannot tell the two apart.
            Ref.PelnodexLogs.LoggingErrorAsync(New Exception("에러내용 : " & ex.StackTrace & vbCrLf & "쿼리 : " & sql))
            Return "0"
        End Try
    End Function

    ''' <summary>
    '''     수술코드 조회
    ''' </summary>
    ''' <param name="skCode">조회 수술코드</param>
    ''' <param name="Ymd">조회 시점</param>
    ''' <param name="tHanbang">insert 문에서 호출된 경우 사용, 일반 계산은 sk 테이블(별칭 ss)를 참조함.</param>
    Public Function skMyungSeek(skCode As String, Ymd As String, Optional tHanbang As Boolean = False) As String
        Dim rtn = ""
        Dim sql = ""
        ' Only the literals "hsk" or "sk" are interpolated into the SQL; the table name cannot be
        ' a bound parameter.
        Dim tableNM = If(tHanbang, "hsk", "sk")

        ' Dots are stripped before lookup, e.g. "A.1" is searched as "A1".
        skCode = Replace(skCode, ".", "")

        Try
            sql = String.Format(
                $" 
        SELECT sk_kormyung, sk_engmyung FROM {tableNM}
        WHERE sk_code = @skCode
        AND sk_ymd <= @Ymd
        ORDER BY sk_ymd DESC ")
            Dim sKrec = DpQueryFirst(Of pelnodexModels.Cs2002.Sk)(myCon, sql, New With {.skCode = skCode, .Ymd = Ymd}, "cs2002")

            If sKrec Is Nothing Then
                Return ""
            End If
            Dim skRecords = sKrec
            ' When Setup84 is "Y" (trimmed, any case), the English name is returned; otherwise the
            ' Korean name. Missing rows and errors both give "".
            rtn = If(UCase(Trim(WSREC.Setup84)) = "Y", skRecords.Engmyung, skRecords.Kormyung)
            Return rtn
        Catch ex As Exception
            Ref.PelnodexLogs.LoggingErrorAsync(New Exception("에러내용 : " & ex.StackTrace & vbCrLf & "쿼리 : " & sql))
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Checks for any index "2" row for yCode, with no date filter. If one exists, the result is
    ''' "1" from 20110901 on and "0" before. If none exists, or on error, the result is "0" from
    ''' 20110901 on; earlier dates pass wDRGNot through. For example, Ymd "20100101", no row and
    ''' wDRGNot "1" gives "1".
    ''' </summary>
    Public Function wDRGNotSeek(Ymd As String, yCode As String, wDRGNot As String) As String
        Dim rtn = ""
        Dim sql = ""
        Try
            sql = " 
        SELECT ml_ycode, ml_ymd FROM medilist
        WHERE ml_index = '2'
        AND ml_ycode = @yCode
        ORDER BY ml_ymd DESC "
            Dim drgRs = DpQueryFirst(Of pelnodexModels.Cs2002.MediList)(myCon, sql, New With {.yCode = yCode}, "cs2002")

            If drgRs Is Nothing Then
                rtn = If(Trim(Ymd) >= "20110901", "0", wDRGNot)
                Return rtn
            End If
            Dim mlIndexD = Trim(drgRs.Ymd)

            rtn = If(Trim(Ymd) >= "20110901", "1", "0")
            Return rtn
        Catch ex As Exception
            Ref.PelnodexLogs.LoggingErrorAsync(New Exception("에러내용 : " & ex.StackTrace & vbCrLf & "쿼리 : " & sql))
            rtn = If(Trim(Ymd) >= "20110901", "0", wDRGNot)
            Return rtn
        End Try
    End Function

    ''' <summary>
    ''' Returns br_mcode for brCode when it is nonblank. A blank value, a missing row or an error
    ''' all return the caller's mCode unchanged.
    ''' </summary>
    Public Function brMCodeSeek(brCode As String, mCode As String) As String
        Dim rtn = ""
        Dim sql = ""

        Try
            sql = " 
        SELECT br_mcode FROM br 
        WHERE br_code = @brCode "
            Dim brRec = DpQueryFirst(Of pelnodexModels.Cs2002.Br)(myCon, sql, New With {.brCode = brCode}, "cs2002")

            If brRec Is Nothing Then
                Return mCode
            End If
            Dim brRecords = brRec

            rtn = If(Trim(brRecords.Mcode) = "", mCode, brRecords.Mcode)
            Return rtn
        Catch ex As Exception
            Ref.PelnodexLogs.LoggingErrorAsync(New Exception("에러내용 : " & ex.StackTrace & vbCrLf & "쿼리 : " & sql))
            Return mCode
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when a doctor row valid on jrR.Ymd exists with a nonblank Kwamok and a
    ''' nonblank Saup. A missing row or a missing Kwamok shows a message box unless checkTrue or
    ''' NONMSGBOX is set. A blank Saup fails without a message.
    ''' </summary>
    Public Function doctorValidateCheck(ByRef jrR As jrRecord, Optional checkTrue As Boolean = False,
                                        Optional baseDS As DataSet = Nothing) As Boolean
        Dim rtn = ""
        Dim sql = ""

        ' A DataSet holding at least one table switches to the in-memory path, which then needs a
        ' table named "doctor".
        If baseDS IsNot Nothing AndAlso baseDS.Tables.Count <> 0 Then
            Return doctorValidateCheckDS(baseDS, jrR, checkTrue)
        End If

        Try
            ' A row qualifies when it started on or before Ymd and either has no stop date or
            ' stops on or after Ymd. For example, start 20200101 and stop 20201231 is excluded for
            ' Ymd 20210105. The newest start date wins.
            sql = " 
        SELECT doctor_jinryogye, doctor_kwamok, doctor_saup, doctor_jinryogye, doctor_myung FROM doctor 
        WHERE doctor_code = @jinchal
        AND ((doctor_jungji = '' AND doctor_ymd <= @Ymd )
        OR ( doctor_jungji <> '' AND doctor_ymd <= @Ymd AND doctor_jungji >= @Ymd ))
        ORDER BY doctor_ymd DESC "
            Dim doctorRec = DpQueryFirst(Of pelnodexModels.Cs2002.Doctor)(myCon, sql, New With {.jinchal = jrR.IJinchal, .Ymd = jrR.Ymd}, "cs2002")

            If doctorRec Is Nothing Then
                If Not checkTrue AndAlso Not NONMSGBOX Then
                    MsgBox("의사등록에 해당 진료실이 없습니다.!!" & vbCrLf & vbCrLf & "차트번호:" & jrR.Chart & "  수진자명:" & jrR.Suname &
                           " 진료일자:" & Format(myVal(jrR.Ymd), "0000년 00월 00일") & "  진료실코드:" & jrR.IJinchal,
                           MsgBoxStyle.Information, "예 시 회 사 (주)")
                End If
                Return False
            End If
            Dim doctorRecords = doctorRec
            ' jrR is updated before the Kwamok and Saup checks, so callers still get these fields
            ' when the result is False.
            jrR.Jinryogye = Val(doctorRecords.Jinryogye)
            ' A Jinryogye of zero or a non-numeric value defaults to 1.
            If Val(jrR.Jinryogye) = 0 Then jrR.Jinryogye = 1
            jrR.IKwamok = Trim(doctorRecords.Kwamok)
            jrR.jinchalName = Trim(doctorRecords.Myung)
            If Trim(jrR.IKwamok) = "" Then
                If Not checkTrue AndAlso Not NONMSGBOX Then
                    MsgBox("의사등록에 해당의사의 진료과목이 없습니다.!!" & vbCrLf & vbCrLf & "차트번호:" & jrR.Chart & "  수진자명:" & jrR.Suname &
                           " 진료일자:" & Format(myVal(jrR.Ymd), "0000년 00월 00일") & "  진료실코드:" & jrR.IJinchal,
                           MsgBoxStyle.Information, "예 시 회 사 (주)")
                End If
                Return False
            End If
            If Trim(Trim(doctorRecords.Saup)) = "" Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Ref.PelnodexLogs.LoggingErrorAsync(New Exception("에러내용 : " & ex.StackTrace & vbCrLf & "쿼리 : " & sql))
            Return False
        End Try
    End Function

    Public Function doctorValidateCheckDS(baseDS As DataSet, ByRef jrR As jrRecord, Optional checkTrue As Boolean = False) _
        As Boolean
        Try
            ' Builds a DataTable.Select filter with the same validity conditions as the SQL
            ' version, with the values quoted inline.
            Dim whStr As String = " doctor_code = '" & jrR.IJinchal & "' "
            whStr &= " AND (( doctor_jungji = '' AND doctor_ymd <= '" & jrR.Ymd & "' ) "
            whStr &= " OR ( doctor_jungji <> '' AND doctor_ymd <= '" & jrR.Ymd & "' AND doctor_jungji >= '" & jrR.Ymd &
                              "' ))"
            Dim rows = baseDS.Tables("doctor").Select(whStr, " doctor_ymd DESC ")
            If rows.Count = 0 Then
                If Not checkTrue AndAlso Not NONMSGBOX Then
                    MsgBox("의사등록에 해당 진료실이 없습니다.!!" & vbCrLf & vbCrLf & "차트번호:" & jrR.Chart & "  수진자명:" & jrR.Suname &
                           " 진료일자:" & Format(myVal(jrR.Ymd), "0000년 00월 00일") & "  진료실코드:" & jrR.IJinchal,
                           MsgBoxStyle.Information, "예 시 회 사 (주)")
                End If
                rows = Nothing
                Return False
            End If
            ' CopyToDataTable keeps the descending doctor_ymd order, so Rows(0) is the newest
            ' valid row. Each return path below disposes this copy.
            Dim doctorRec = rows.CopyToDataTable

            jrR.Jinryogye = myVal(Trim(doctorRec.Rows(0)("doctor_jinryogye") & ""))
            If myVal(jrR.Jinryogye) = 0 Then jrR.Jinryogye = 1
            jrR.IKwamok = Trim(doctorRec.Rows(0)("doctor_kwamok") & "")
            jrR.jinchalName = Trim(doctorRec.Rows(0)("doctor_myung") & "")
            If Trim(jrR.IKwamok) = "" Then
                If Not checkTrue AndAlso Not NONMSGBOX Then
                    MsgBox("의사등록에 해당의사의 진료과목이 없습니다.!!" & vbCrLf & vbCrLf & "차트번호:" & jrR.Chart & "  수진자명:" & jrR.Suname &
                           " 진료일자:" & Format(myVal(jrR.Ymd), "0000년 00월 00일") & "  진료실코드:" & jrR.IJinchal,
                           MsgBoxStyle.Information, "예 시 회 사 (주)")
                End If
                doctorRec.Dispose()
                doctorRec = Nothing

                Return False
            End If
            If Trim(Trim(doctorRec.Rows(0)("doctor_saup") & "")) = "" Then
                doctorRec.Dispose()
                doctorRec = Nothing
                Return False
            End If
            doctorRec.Dispose()
            doctorRec = Nothing
            Return True
        Catch ex As Exception
            ' Unlike the database path, only the exception message is logged, through ErrLog2.
            ErrLog2(ex.Message, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Looks up the br row whose code is "06" plus the trimmed specialCode and returns the first
    ''' character of br_etc2 as a rank. For example, etc2 "2abc" gives "2". A blank value, a missing
    ''' row or an error give "9".
    ''' </summary>
    Public Function specialSeqSeek(ByRef specialCode As String) As String
        Dim rtn = ""
        Dim sql = ""
        Dim wEtc2 = ""
        Dim fDate = "06" & Trim(specialCode)
        Try
            sql = " 
        SELECT br_etc2 FROM br
        WHERE br_code = @brCode "
            Dim brRec = DpQueryFirst(Of pelnodexModels.Cs2002.Br)(myCon, sql, New With {.brCode = fDate}, "cs2002")

            If brRec Is Nothing Then
                Return "9"
            End If
            Dim brRecords = brRec

            wEtc2 = Trim(brRecords.Etc2)


            rtn = Left(wEtc2, 1)
            If Trim(rtn) = "" Then rtn = "9"
            Dim hangmongNum = Trim(Mid(wEtc2, 2))
            Return rtn
        Catch ex As Exception
            Ref.PelnodexLogs.LoggingErrorAsync(New Exception("에러내용 : " & ex.StackTrace & vbCrLf & "쿼리 : " & sql))
            Return "9"
        End Try
    End Function

    ''' <summary>
    ''' Scans jsR and writes its choices into the ByRef arguments. It returns False without scanning
    ''' when the array's upper bound is 0; otherwise it returns True. Only jsKwamok is reset here,
    ''' so specialCode, vCode, vsCode and Sanghae start from the caller's values.
    ''' </summary>
    Private Function specialCheck(
        ByRef jsR() As jsRecord,
        Ymd As String,
        ByRef specialCode As String,
        ByRef jsKwamok As String,
        ByRef Weibgu As String,
        ByRef Kwamok As String,
        ByRef Sanghae As String,
        Optional ByRef Jinchal As String = "",
        Optional ByRef vCode As String = "",
        Optional ByRef vsCode As String = ""
    ) As Boolean
        Dim specialMax As String = ""
        Dim specialSeq As String = ""

        jsKwamok = ""

        Dim specialNum = UBound(jsR, 1)
        If specialNum = 0 Then Return False

        For no = 0 To specialNum
            With jsR(no)
                ' When Weibgu is "1", every record is considered regardless of its Symd.
                If Trim(Weibgu) = "1" Then
                    ' Before 20090701, only V191 to V194 count. The first match is taken and the
                    ' loop ends, and the Sanghae and range handling below never runs.
                    If Trim(Ymd) < "20090701" Then
                        If UCase(Trim(.SpecialCode)) = "V191" Or UCase(Trim(.SpecialCode)) = "V192" Or
                           UCase(Trim(.SpecialCode)) = "V193" Or UCase(Trim(.SpecialCode)) = "V194" Then
                            specialCode = Trim(.SpecialCode)
                            Exit For
                        Else
                            Continue For
                        End If
                    End If
                    ' Sanghae is overwritten for each record, so the last record's value remains.
                    Sanghae = Trim(.Sanghae)
                    If Trim(.SpecialCode) <> "" Then
                        ' The F and S ranges are string comparisons. In this branch a later record
                        ' in the range replaces an earlier one.
                        If UCase(.SpecialCode) >= "F001" And UCase(.SpecialCode) <= "F999" Then
                            vCode = UCase(.SpecialCode)
                        ElseIf UCase(.SpecialCode) >= "S001" And UCase(.SpecialCode) <= "S999" Then
                            vsCode = UCase(.SpecialCode)
                        Else
                            ' An ordinary code is ranked by specialSeqSeek, and the smaller rank
                            ' string wins; on a tie the earlier record stays. For example, A
                            ' ranked "3" followed by B ranked "1" selects B.
                            specialSeq = specialSeqSeek(.SpecialCode)
                            If Trim(specialMax) = "" Then
                                specialMax = specialSeq
                                specialCode = Trim(.SpecialCode)
                            Else
                                If Trim(specialMax) <> "" And Trim(specialMax) > Trim(specialSeq) Then
                                    specialMax = specialSeq
                                    specialCode = Trim(.SpecialCode)
                                End If
                            End If
                        End If
                    End If
                Else
                    ' For any other Weibgu, only records whose Symd equals Ymd are used.
                    If Trim(.Symd) = Trim(Ymd) Then
                        ' When both Setup176 and Setup250 are "Y", the record must also match
                        ' Jinchal; otherwise any record on that date qualifies.
                        If Not (UCase(WSREC.Setup176) = "Y" And Trim(WSREC.Setup250) = "Y") Then
                        ElseIf Trim(Jinchal) = Trim(.Jinchal) Then
                        Else
                            Continue For
                        End If

                        ' jsKwamok becomes "03" only when both the argument and the record have
                        ' Kwamok "03".
                        If Trim(Kwamok) = "03" And Trim(.Kwamok) = "03" Then
                            jsKwamok = Trim(.Kwamok)
                        End If
                        If Trim(.SpecialCode) <> "" Then
                            If UCase(.SpecialCode) >= "F001" And UCase(.SpecialCode) <= "F999" Then
                                ' This branch keeps the first F, first S and first ordinary code,
                                ' filling each only while it is blank. F012 and V231 also take
                                ' Sanghae from their own record.
                                If Trim(vCode) = "" Then
                                    vCode = UCase(.SpecialCode)
                                    Select Case UCase(vCode)
                                        Case "F012"
                                            Sanghae = Trim(.Sanghae)
                                    End Select
                                End If
                            ElseIf UCase(.SpecialCode) >= "S001" And UCase(.SpecialCode) <= "S999" Then
                                If Trim(vsCode) = "" Then
                                    vsCode = UCase(.SpecialCode)
                                End If
                            Else
                                If Trim(specialCode) = "" Then
                                    specialCode = Trim(.SpecialCode)
                                    Select Case UCase(specialCode)
                                        Case "V231"
                                            Sanghae = Trim(.Sanghae)
                                    End Select
                                End If
                                ' Other ordinary codes supply Sanghae only while it is still
                                ' blank.
                                If Trim(Sanghae) = "" Then
                                    Sanghae = Trim(.Sanghae)
                                End If
                            End If
                        ElseIf UCase(.Sanghae) = "E" Or UCase(.Sanghae) = "U" Or UCase(.Sanghae) = "H" Or
                               Trim(.Sanghae) = "3" Or Trim(.Sanghae) = "4" Or Trim(.Sanghae) = "5" Then
                            Sanghae = Trim(.Sanghae)
                        End If
                    End If
                End If
            End With
        Next

        Return True
    End Function

    ''' <summary>
    ''' Tests, case-insensitively, whether oSpecial appears. With Weibgu "1" any record counts;
    ''' otherwise only records dated Ymd count. Like specialCheck, it returns False at once when the
    ''' upper bound is 0.
    ''' </summary>
    Private Function specialExist(ByRef jsR() As jsRecord, Weibgu As String, Ymd As String, oSpecial As String) _
        As Boolean
        Dim no As Integer
        Dim specialNum = UBound(jsR, 1)
        If specialNum = 0 Then Return False

        For no = 0 To specialNum
            With jsR(no)
                If Trim(Weibgu) = "1" Then
                    If UCase(.SpecialCode) <> UCase(oSpecial) Then Continue For
                    Return True
                Else
                    If Trim(.Symd) = Trim(Ymd) Then
                        If UCase(.SpecialCode) = UCase(oSpecial) Then
                            Return True
                        End If
                    End If
                End If
            End With
        Next
        Return False
    End Function
End Class
