' Helpers for the calculation class that read the br, gh and bh tables through the shared myCon
' connection, or filter tables of a DataSet the caller already loaded. They derive
' single-character flags and codes: special-code switches, a gh date match, an age bucket, the
' latest bh_jongbl, an "np" flag driven by WSREC settings, and a bed class from the bs table.
' Exceptions are caught and logged in most of them, and the code falls back to empty, "0" or "N".
' gonghyuCheck filters the DataSet when one with tables is passed and only queries the database
' otherwise.
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon
Imports pelnodexModels.Cs2002

Partial Public Class clsCalculate
    ''' <summary>
    ''' Clears Sw3, Sw6 and Sw7, looks up the br row for the code, then sets at most one of them to
    ''' "S" or "Y" from Yuhyung, the row's br_mcode and br_toyak, the code itself and Ymd
    ''' (yyyymmdd).
    ''' </summary>
    Public Sub SpecialEx(ByRef SpecialCode As String, ByRef Yuhyung As String, Optional ByRef Sw3 As String = "", Optional ByRef Sw6 As String = "", Optional ByRef Sw7 As String = "", Optional ByRef Ymd As String = "")
        Dim Sql As String = ""

        Try
            ' The lookup key is "06" plus the trimmed code, e.g. " V191 " gives "06V191".
            Dim brCode As String = "06" + Trim(SpecialCode)

            Dim aYuhyung As String = ""
            Dim aToyag As String = ""

            ' Cleared first so an early exit or an unmatched code returns all three empty.
            Sw3 = ""
            Sw6 = ""
            Sw7 = ""

            Sql = " 
        SELECT br_mcode, br_toyak FROM br 
          WHERE br_code = @brCode "

            Dim brT As Br = DpQueryFirst(Of Br)(myCon, Sql, New With {.brCode = brCode}, "cs2002")
            If brT Is Nothing Then Exit Sub

            aYuhyung = Trim(brT.Mcode)
            aToyag = Trim(brT.Toyak)


            ' These are string comparisons, not numeric: "03" <= "04" is true, while "10" is
            ' neither <= "04" nor "05", so no flag is set.
            If Trim(Yuhyung) <= "04" Then
                If Trim(aYuhyung) < "02" Then


                    ' And binds tighter than Or here, so V247 to V251 need Ymd on or after
                    ' 20100701, but V305 and V306 set Sw6 at any date.
                    If Trim(Ymd) >= "20100701" And (UCase(SpecialCode) = "V247" Or UCase(SpecialCode) = "V248" Or UCase(SpecialCode) = "V249" Or UCase(SpecialCode) = "V250" Or UCase(SpecialCode) = "V251") Or UCase(SpecialCode) = "V305" Or UCase(SpecialCode) = "V306" Then
                        Sw6 = "S"
                    ElseIf UCase(SpecialCode) = "V191" Or UCase(SpecialCode) = "V192" Or UCase(SpecialCode) = "V193" Or UCase(SpecialCode) = "V194" Or UCase(SpecialCode) = "V302" Or UCase(SpecialCode) = "V268" Or UCase(SpecialCode) = "V275" Or UCase(SpecialCode) = "V273" Then
                        ' An empty Ymd fails every date test, so V191 to V194 and V302 then fall
                        ' to "Y"; V268, V273 and V275 are "S" regardless of date.
                        If Trim(Ymd) >= "20100101" And (UCase(SpecialCode) = "V191" Or UCase(SpecialCode) = "V192") Then
                            Sw6 = "S"
                        ElseIf Trim(Ymd) >= "20091201" And (UCase(SpecialCode) = "V193" Or UCase(SpecialCode) = "V194" Or UCase(SpecialCode) = "V302") Then
                            Sw6 = "S"
                        ElseIf UCase(SpecialCode) = "V268" Or UCase(SpecialCode) = "V275" Or UCase(SpecialCode) = "V273" Then
                            Sw6 = "S"
                        Else
                            Sw6 = "Y"
                        End If
                    ElseIf UCase(SpecialCode) = "F003" Then
                        Sw7 = "Y"
                    ElseIf UCase(Left(SpecialCode, 1)) = "V" Then
                        ' Other V codes set Sw3 instead: "S" only from 20090701 when br_toyak is
                        ' "1", otherwise "Y". Codes not starting with V or F003 set nothing.
                        If Trim(Ymd) >= "20090701" And Trim(aToyag) = "1" Then
                            Sw3 = "S"
                        Else
                            Sw3 = "Y"
                        End If
                    End If
                Else
                    Sw3 = ""
                End If
            ElseIf Trim(Yuhyung) = "05" Then
                ' In this branch V305 and V306 are inside the date-gated group, and V191 to V194,
                ' V302, V268, V273 and V275 share one cutoff of 20100101.
                If Trim(aYuhyung) >= "01" Then
                    If Trim(Ymd) >= "20100701" And (UCase(SpecialCode) = "V247" Or UCase(SpecialCode) = "V248" Or UCase(SpecialCode) = "V249" Or UCase(SpecialCode) = "V250" Or UCase(SpecialCode) = "V251" Or UCase(SpecialCode) = "V305" Or UCase(SpecialCode) = "V306") Then
                        Sw6 = "S"
                    ElseIf UCase(SpecialCode) = "V191" Or UCase(SpecialCode) = "V192" Or UCase(SpecialCode) = "V193" Or UCase(SpecialCode) = "V194" Or UCase(SpecialCode) = "V302" Or UCase(SpecialCode) = "V268" Or UCase(SpecialCode) = "V275" Or UCase(SpecialCode) = "V273" Then
                        If Trim(Ymd) >= "20100101" Then         '보훈/장애
                            Sw6 = "S"
                        Else
                            Sw6 = "Y"
                        End If
                    ElseIf UCase(Left(SpecialCode, 1)) = "V" Then
                        If Trim(Ymd) >= "20090701" And Trim(aToyag) = "1" Then
                            Sw3 = "S"
                        Else
                            Sw3 = "Y"
                        End If
                    End If
                Else
                    Sw3 = ""
                End If
            End If

        Catch ex As Exception
            ' Logs the stack trace with the SQL text; flags already set before the failure are
            ' kept.
            Dim nex As New Exception("에러내용 : " & ex.StackTrace & vbNewLine & "쿼리 : " & Sql)
            Ref.PelnodexLogs.LoggingErrorAsync(nex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns "Y" when the DataSet's gh table has a row for Ymd with gh_saup "00", else "N"; a
    ''' missing gh table throws inside the Try and also yields "N".
    ''' </summary>
    Public Function gonghyuCheckDS(baseDS As DataSet, Ymd As String) As String
        With baseDS
            Dim ghTable As DataTable = baseDS.Tables("gh")
            Dim strGongHu As String
            Dim tmpFilter As String = ""
            Try
                ' Single quotes are doubled so Ymd cannot break the DataTable filter expression.
                tmpFilter = " gh_ymd = '" & Replace(Trim(Ymd), "'", "''") & "' "
                tmpFilter &= " AND gh_saup = '00' "
                If ghTable.Select(tmpFilter, "").Count < 1 Then
                    strGongHu = "N"
                Else
                    strGongHu = "Y"
                End If
                ghTable.Dispose()
                ghTable = Nothing
            Catch ex As Exception
                ErrLog2(ex.Message, True)
                Return "N"
            End Try
            gonghyuCheckDS = strGongHu
        End With
    End Function

    ''' <summary>
    ''' Uses the in-memory DataSet only when it has at least one table; otherwise the same test runs
    ''' against the database. Any error returns "N".
    ''' </summary>
    Public Function gonghyuCheck(Ymd As String, Optional baseDS As DataSet = Nothing) As String
        Dim Sql As String = ""

        If Not baseDS Is Nothing Then
            If baseDS.Tables.Count <> 0 Then
                Return gonghyuCheckDS(baseDS, Ymd)
            End If
        End If

        Try

            Sql = " 
        SELECT gh_ymd FROM gh 
        WHERE gh_saup = '00'
        AND gh_ymd = @Ymd "

            Dim ghT As Gh = DpQueryFirst(Of Gh)(myCon, Sql, New With {.Ymd = Ymd}, "cs2002")
            If ghT Is Nothing Then
                Return "N"
            Else
                Return "Y"
            End If
        Catch ex As Exception
            Dim nex As New Exception("에러내용 : " & ex.StackTrace & vbNewLine & "쿼리 : " & Sql)
            Ref.PelnodexLogs.LoggingErrorAsync(nex)
            Return "N"
        End Try
    End Function

    ''' <summary>
    ''' Returns an age bucket from a 13-digit resident number and Ymd (yyyymmdd), and sets Baby to
    ''' "1" or "0". Ymd is not validated, so a non-numeric start makes CInt throw.
    ''' </summary>
    Public Function naiCheck(Jumin As String, Ymd As String, Optional ByRef Baby As String = "") As Integer
        Dim Year As Integer
        Dim Month As Integer

        Dim Days As Integer
        Dim YmdYear As Integer
        Dim YmdMonth As Integer
        Dim Jaback As Integer

        ' Empty, non-numeric or wrong-length input returns 0 before Baby is touched.
        If Trim(Jumin) = "" Or Not IsNumeric(Jumin) Then
            naiCheck = 0
            Exit Function
        End If

        If Len(Jumin) <> 13 Then
            naiCheck = 0                                                                          '주민번호 자리수가 맞지않을경우는 0으로 리턴하고
            Exit Function                                                                            '자료의 이상유무 체크요!!
        End If

        Year = CInt(Left(Jumin, 2))                                    '주민번호의 생년을 Year변수로
        ' Mid with length 4 takes month and day together as MMDD, so later birthdays compare as
        ' larger numbers.
        Month = CInt(Mid(Jumin, 3, 4))                                       '주민번호의 생월일을 Month변수로
        YmdYear = CInt(Left(Ymd, 4))                                  '진료입력한 년을 YmdYear변수로
        YmdMonth = CInt(Mid(Ymd, 5, 4))                               '진료입력한 월일을 YmdMonth변수로

        ' The seventh digit picks the century: 0 or 9 gives 1800s, 3, 4, 7 or 8 gives 2000s, all
        ' others 1900s.
        Select Case Trim(CStr(CInt(Mid(Jumin, 7, 1))))
            Case 0, 9
                Year += 1800
            Case 3, 4, 7, 8
                Year += 2000
            Case Else
                Year += 1900
        End Select


        ' Example: born 850315 with digit 1, Ymd 20240301: 2024 - 1985 = 39, and 0301 < 0315
        ' lowers it to 38.
        Days = YmdYear - Year
        If YmdMonth < Month Then
            Days -= 1
        End If

        ' Buckets: under 1 gives 1, 1-2 gives 2, 3-5 gives 3, 6-7 gives 4, 65-69 gives 6, 70 and
        ' over gives 7; ages 8 to 64 return 0, and 5 is never returned.
        If Days < 1 Then
            Jaback = 1
        ElseIf Days < 3 Then
            Jaback = 2
        ElseIf Days < 6 Then
            Jaback = 3
        ElseIf Days < 8 Then
            Jaback = 4
        ElseIf Days >= 65 And Days < 70 Then
            Jaback = 6
        ElseIf Days >= 70 Then
            Jaback = 7
        End If

        Baby = "0"

        ' Baby is "1" only in bucket 1 when ChildIlsu returns less than 28.
        If Jaback = 1 And ChildIlsu(Jumin, Ymd) < 28 Then
            Baby = "1"
        End If

        naiCheck = Jaback
    End Function


    Private Function jongblSeek(Chart As String, Yuhyung As String, Ymd As String) As String
        Dim Sql As String = ""
        Try
            Sql = " 
        SELECT bh_jongbl FROM bh
        WHERE bh_chart = @Chart
        AND bh_yuhyung = @Yuhyung
        AND bh_chymd <= @Ymd
        ORDER BY bh_chymd DESC "

            ' Only bh rows dated on or before Ymd qualify, and the descending sort makes the first
            ' row the most recent; no row or an error gives "0".
            Dim bhT As Bh = DpQueryFirst(Of Bh)(myCon, Sql, New With {.Chart = Chart, .Yuhyung = Yuhyung, .Ymd = Ymd}, "cs2002")
            Return If(bhT Is Nothing, "0", bhT.Jongbl)
        Catch ex As Exception
            Dim nex As New Exception("에러내용 : " & ex.StackTrace & vbNewLine & "쿼리 : " & Sql)
            Ref.PelnodexLogs.LoggingErrorAsync(nex)
            Return "0"
        End Try
    End Function


    ''' <summary>
    ''' Returns "Y" or "" for an admission record and item; every path needs Yuhyung "05" and
    ''' IKwamok "03", and WSREC.Setup155 chooses which other kwamok must also be "03".
    ''' </summary>
    Private Function npYesSeek(ByRef adR As calculateDateRecord, itR As ittRecord) As String
        Dim strReturn As String = ""

        Select Case Trim(WSREC.Setup155)
            Case "1"
                ' And binds before Or: Weibgu "2" needs jsKwamok "03", or Weibgu "1" needs the
                ' item's kwamok "03" and Jaboyn below "1" (so "" or "0").
                If Trim(adR.jrR.Yuhyung) = "05" And (Trim(adR.jrR.Weibgu) = "2" And Trim(adR.jrR.IKwamok) = "03" And Trim(adR.jsKwamok) = "03" Or (Trim(adR.jrR.Weibgu) = "1" And Trim(adR.jrR.IKwamok) = "03" And Trim(itR.Kwamok) = "03" And Trim(itR.Jaboyn) < "1")) Then
                    strReturn = "Y"
                End If
            Case "2"
                ' Setup155 "2" checks jsR(1).Kwamok in both groups instead of jsKwamok and the
                ' item's kwamok.
                If Trim(adR.jrR.Yuhyung) = "05" And (Trim(adR.jrR.Weibgu) = "2" And Trim(adR.jrR.IKwamok) = "03" And Trim(adR.jsR(1).Kwamok) = "03" Or (Trim(adR.jrR.Weibgu) = "1" And Trim(adR.jrR.IKwamok) = "03" And Trim(adR.jsR(1).Kwamok) = "03" And Trim(itR.Jaboyn) < "1")) Then
                    strReturn = "Y"
                End If
            Case Else

                If UCase(Trim(WSREC.Setup72)) = "Y" Then
                    If Trim(adR.jrR.Yuhyung) = "05" And (Trim(adR.jrR.Weibgu) = "2" And Trim(adR.jrR.IKwamok) = "03" And Trim(adR.jsKwamok) = "03" Or (Trim(adR.jrR.Weibgu) = "1" And Trim(adR.jrR.IKwamok) = "03" And Trim(itR.Kwamok) = "03" And Trim(itR.Jaboyn) < "1")) Then
                        strReturn = "Y"
                    End If
                Else
                    ' Without Setup72 "Y", Weibgu "2" needs no third kwamok match.
                    If Trim(adR.jrR.Yuhyung) = "05" And (Trim(adR.jrR.Weibgu) = "2" And Trim(adR.jrR.IKwamok) = "03" Or (Trim(adR.jrR.Weibgu) = "1" And Trim(adR.jrR.IKwamok) = "03" And Trim(itR.Kwamok) = "03" And Trim(itR.Jaboyn) < "1")) Then
                        strReturn = "Y"
                    End If
                End If
        End Select

        ' kSetup4 "Y" for the record's Saup clears the result; Saup must be numeric for CInt.
        If UCase(WorkRecords(CInt(adR.jrR.Saup)).kSetup4) = "Y" Then
            strReturn = ""
        End If

        Return strReturn
    End Function


    ''' <summary>
    ''' Finds the bs row for Ward and Room whose bs_symd to bs_eymd range covers Ymd and returns its
    ''' class; output ByRef values are only set when a row matches.
    ''' </summary>
    Private Function bsGubunSeekDS(baseDS As DataSet, Ward As String, Room As String, Ymd As String, Optional ByRef bsYewe As String = "0", Optional ByRef deferBed As String = "0", Optional notDeferBed As String = "0", Optional ByRef bsType As String = "") As String
        bsGubunSeekDS = "0"
        With baseDS
            Dim bs = baseDS.Tables("bs")
            Try
                Dim strFilter As String = " bs_dong = '" & Replace(Ward, "'", "''") & "' "
                strFilter &= " AND bs_sil = '" & Replace(Room, "'", "''") & "' "
                strFilter &= " AND bs_symd <= '" & Replace(Ymd, "'", "''") & "' "
                strFilter &= " AND bs_eymd >= '" & Replace(Ymd, "'", "''") & "' "
                Dim dr As DataRow()
                Dim bsGubun As String
                ' Dates are compared as strings, so bs_symd, bs_eymd and Ymd must share one
                ' format; the latest start date wins.
                dr = bs.Select(strFilter, " bs_symd DESC ")
                If dr.Count = 0 Then
                    bsGubunSeekDS = "0"
                Else
                    bsYewe = Trim(dr(0).Item("bs_yewe") & "")
                    bsGubun = Trim(dr(0).Item("bs_gubun") & "")
                    ' Codes "1" to "14" pass through unchanged, "S" (any case) becomes "1",
                    ' anything else including empty becomes "0".
                    Select Case UCase(Trim(bsGubun))
                    Case "1", "2", "3", "4", "5", "6", "7", "8", "9", "10", "11", "12", "13", "14"
                    Case "S"
                        bsGubun = 1
                    Case Else
                        bsGubun = 0
                    End Select
                    deferBed = Trim(dr(0).Item("bs_etc3") & "")
                    ' notDeferBed "1" forces deferBed to "0" whatever bs_etc3 holds.
                    If Trim(notDeferBed) = "1" Then
                        deferBed = "0"
                    End If
                    bsType = Trim(dr(0).Item("bs_type") & "")
                    bsGubunSeekDS = bsGubun
                End If
                bs.Dispose()
                bs = Nothing
            Catch ex As Exception
                ' Errors return "0", but any ByRef values set before the failure remain.
                ErrLog2(ex.Message, False)
                Return "0"
            End Try

        End With
    End Function

End Class
