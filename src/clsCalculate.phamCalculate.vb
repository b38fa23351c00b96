' Builds and runs the database reads and array bookkeeping used for the patient-share calculation
' of drug items. jrQueryMaking walks month by month from a start date to an end date and joins one
' SELECT per existing monthly table into a single UNION ALL query. phamCalculate filters and
' copies the qualifying drug lines into a new 1-based array, prices each one, and passes the set
' to phamBonCalculate; the result is read from phamSwR.Bon. chamgoAdd and trustMemoReadFromCode
' grow 1-based chamgoRecord arrays whose slot 0 is left unused.
Option Strict Off
Option Explicit On

Imports pelnodexModCommon.modCommon
Imports ixdeRelStructure.clsCalculateStructure
Imports MySql.Data.MySqlClient

Partial Public Class clsCalculate

    ''' <summary>
    ''' A Nothing value is turned into an empty string before MySqlHelper.EscapeString runs, so
    ''' callers always get a string back.
    ''' </summary>
    Private Shared Function EscapeSqlValue(ByVal value As String) As String
        Return MySqlHelper.EscapeString(If(value, ""))
    End Function

    ''' <summary>
    ''' Returns an empty string when no monthly table exists in the range, so callers must check for
    ''' that before running the query.
    ''' </summary>
    Public Function jrQueryMaking(Saup As String, Weibgu As String, Chart As String, Yuhyung As String, Jinchal As String,
                               Symd As String, Eymd As String, dbName As String, jinryoGu As String, itKwamok As String,
                               jaboYn As String, Optional tMovingData As Boolean = False, Optional tHanbang As Boolean = False,
                               Optional bohunGubun As String = "") As String

        Dim Sql As String = ""
        Dim Sql1 As String = ""
        Dim nextYmd As String = "", nYear As Integer = 0, nMonth As Integer = 0
        Dim qsYmd As String = "", qeYmd As String = ""
        Dim dbTable As String = ""
        nextYmd = Symd
        ' The loop compares yyyyMM prefixes as strings, which orders correctly because the dates
        ' are fixed-width digits.
        Do While Left(nextYmd, 6) <= Left(Eymd, 6)
            nYear = CInt(Left(nextYmd, 4))
            nMonth = CInt(Mid(nextYmd, 5, 2))

            'MovingData Check
            If UCase(Trim(WSREC.Setup4)) = "Y" And tMovingData = True Then
                dbTable = "cjr" & Left(nextYmd, 6)
            Else
                dbTable = "jr" & Left(nextYmd, 6)
            End If

            ' Months whose table is missing are skipped without a SELECT, so gaps in the range are
            ' silently left out.
            If TableExist(myCon, jinryoGu, dbName, dbTable, False) = True Then

                ' The first month starts at Symd, the last month ends at Eymd, and months in
                ' between run from day 01 to the day NalsuGaesan2 returns. For example, Symd
                ' 20240115 and Eymd 20240310 give Jan from 20240115, Feb from 20240201 and Mar
                ' from 20240301 to 20240310.
                If Left(nextYmd, 6) = Left(Symd, 6) Then
                    qsYmd = Symd
                    If Left(nextYmd, 6) = Left(Eymd, 6) Then
                        qeYmd = Eymd
                    Else
                        qeYmd = Left(nextYmd, 6) & NalsuGaesan2(nYear, nMonth)
                    End If
                Else
                    If Left(nextYmd, 6) = Left(Eymd, 6) Then
                        qsYmd = Left(nextYmd, 6) & "01"
                        qeYmd = Eymd
                    Else
                        qsYmd = Left(nextYmd, 6) & "01"
                        qeYmd = Left(nextYmd, 6) & NalsuGaesan2(nYear, nMonth)
                    End If
                End If

                Sql1 = " SELECT * FROM " & dbName & "." & dbTable & " "
                Sql1 &= " WHERE jr_saup = '" & EscapeSqlValue(Saup) & "' "
                Sql1 &= " AND jr_weibgu = '" & EscapeSqlValue(Weibgu) & "' "
                Sql1 &= " AND jr_chart = '" & EscapeSqlValue(Chart) & "' "
                Sql1 &= " AND jr_yuhyung = '" & EscapeSqlValue(Yuhyung) & "' "
                ' Jinchal filters only type-2 requests. Otherwise, for Yuhyung 05, the subject
                ' filter depends on itKwamok and jaboYn: 03 with jaboYn not 2 keeps only subject
                ' 03, and non-03 with jaboYn 2 excludes it. Any other combination adds no subject
                ' filter.
                If Trim(Weibgu) = "2" Then
                    If (UCase(Trim(WSREC.Local)) = "M" Or UCase(Trim(WorkRecords(Saup).kSetup28)) = "Y") And Trim(Jinchal) <> "" Then
                        Sql1 &= " AND jr_jinchal = '" & EscapeSqlValue(Jinchal) & "' "
                    End If
                ElseIf Trim(itKwamok) = "03" And Trim(Yuhyung) = "05" And Trim(jaboYn) <> "2" Then
                    Sql1 &= " AND jr_kwamok = '03' "
                ElseIf Trim(itKwamok) <> "03" And Trim(Yuhyung) = "05" And Trim(jaboYn) = "2" Then
                    Sql1 &= " AND jr_kwamok <> '03' "
                End If
                Sql1 &= " AND jr_ymd >= '" & EscapeSqlValue(qsYmd) & "' "
                Sql1 &= " AND jr_ymd <= '" & EscapeSqlValue(qeYmd) & "' "
                If Trim(Weibgu) = "2" And UCase(WSREC.Setup122) = "Y" And UCase(WSREC.Setup189) = "Y" Then
                    If (Trim(Yuhyung) = "04" Or Trim(Yuhyung) = "05") And Trim(bohunGubun) <> "00" Then
                        Sql1 &= " AND jr_bohungubun = '" & EscapeSqlValue(bohunGubun) & "' "
                    End If
                End If
                Sql1 &= " AND jr_dc <> '1' "

                ' The first month's SELECT starts the query and each later month is chained with
                ' UNION ALL, so duplicate rows across months are kept.
                If Trim(Sql) = "" Then
                    Sql = Sql1
                Else
                    Sql &= " UNION ALL " & Sql1
                End If

            End If

            ' Month 12 rolls over to January of the next year, and nextYmd is rebuilt on day 01 so
            ' the loop condition only sees the month part.
            nMonth = nMonth + 1
            If nMonth > 12 Then
                nYear = nYear + 1
                nMonth = 1
            End If
            nextYmd = Format(nYear, "0000") & Format(nMonth, "00") & "01"

        Loop

        ' ORDER BY is added once at the end, so it sorts the whole union rather than a single
        ' month.
        If Trim(Sql) <> "" Then
            Sql &= " ORDER BY jr_ymd ASC "
        End If

        Return Sql

    End Function

    Public Function phamCalculate(ByVal jrR As jrRecord, ByVal wjR As wjtRecord, ByVal jyR() As jyRecord, ByVal bonGubun As String, Optional ByVal swR As swRecord = Nothing) As Double

        Dim phamSwR As phamSwRecord = Nothing
        Dim kibonR As kibonRecord = Nothing

        ' A blank Chart, Yuhyung or Chojae makes the share 0 without reading any settings.
        If Trim(jrR.Chart) = "" Or Trim(jrR.Yuhyung) = "" Or Trim(jrR.Chojae) = "" Then
            phamCalculate = 0
            Exit Function
        End If

        phamSwR.Initialize()

        kibonR = kibonRead(jrR.Saup, jrR.Ymd, jrR.Yuhyung, False, True, Nothing)

        phamSwR.Ghyn = gonghyuCheck(jrR.Ymd, Nothing)
        phamSwR.Nai = naiCheck(wjR.Jumin, jrR.Ymd, "")

        ' Sw6 "S" gives a 5 percent share, and Sw6 "Y" or Sw3 "S" give 10. In any other case
        ' bonPercent keeps whatever Initialize set.
        If UCase(swR.Sw6) = "S" Then
            phamSwR.bonPercent = 5
        ElseIf UCase(swR.Sw6) = "Y" Or UCase(swR.Sw3) = "S" Then
            phamSwR.bonPercent = 10
        End If

        Dim uyR() As jyRecord = Nothing
        ' uyR is 1-based, and slot 0 is allocated but left empty, matching how jyR is read from
        ' index 1.
        ReDim Preserve uyR(0)
        Dim uc As Integer = 0
        For ic As Integer = 1 To UBound(jyR)
            ' A line qualifies only with hCode 03 or 04, a blank Wecode, a visit date after
            ' 20010630, Gasan 1, 3 or 4, Yakgu above "2" by string comparison, and a non-empty
            ' ysCode.
            If (Trim(jyR(ic).hCode) = "03" Or Trim(jyR(ic).hCode) = "04") And Trim(jyR(ic).Wecode) = "" And Trim(jrR.Ymd) > "20010630" And
               (Trim(jyR(ic).Gasan) = "1" Or Trim(jyR(ic).Gasan) = "3" Or Trim(jyR(ic).Gasan) = "4") And Trim(jyR(ic).Yakgu) > "2" AndAlso jyR(ic).ysCode <> "" Then
                uc = uc + 1
                ReDim Preserve uyR(uc)
                With uyR(uc)
                    .ysCode = jyR(ic).ysCode
                    .Myung = jyR(ic).Myung
                    .yCode = jyR(ic).yCode
                    .Gu = jyR(ic).Gu
                    .Wecode = Trim(jyR(ic).Wecode)
                    .Danga = jyR(ic).Danga
                    .Jumsu = jyR(ic).Jumsu
                    .Ilto = jyR(ic).Ilto
                    .Haesu = jyR(ic).Haesu
                    .Chongto = jyR(ic).Chongto
                    .Simya = jyR(ic).Simya
                    .Extendcode = jyR(ic).Extendcode
                    .hCode = jyR(ic).hCode
                    .mCode = jyR(ic).mCode
                    .Yakgu = jyR(ic).Yakgu
                    .Sutakgu = jyR(ic).Sutakgu
                    .Yoyangno = jyR(ic).Yoyangno
                    .Gasan = jyR(ic).Gasan
                    .Yewe = jyR(ic).Yewe
                    .Tejang = jyR(ic).Tejang
                    .ghChk = jyR(ic).ghChk
                    .naiChk = jyR(ic).naiChk
                    .smChk = jyR(ic).smChk
                    .gsChk = jyR(ic).gsChk
                    .xrayChk = jyR(ic).xrayChk
                    .maChk = jyR(ic).maChk
                    .ycodeChk = jyR(ic).ycodeChk
                    .noinChk = jyR(ic).noinChk
                    .Amp = jyR(ic).Amp
                    .Jy1 = jyR(ic).Jy1
                    .ohCode = jyR(ic).ohCode
                    .omCode = jyR(ic).omCode
                    ' Danga is overwritten with Jumsu after the field copy, so the amount is
                    ' priced from the score value.
                    .Danga = .Jumsu
                    ' Original code 03 maps medication code 10 to 30 and codes 20 or 21 to 31.
                    ' Original code 04 with the listed medication codes is moved under hCode 03
                    ' with mCode 32.
                    Select Case Trim(.ohCode)
                        Case "03"
                            Select Case Trim(.omCode)
                                Case "10"
                                    .mCode = "30"
                                Case "20", "21"
                                    .mCode = "31"
                            End Select
                        Case "04"
                            Select Case Trim(.omCode)
                                Case "10", "20", "30", "31", "32", "40", "42", "50"
                                    .hCode = "03"
                                    .mCode = "32"
                            End Select
                    End Select
                    ' The amount is Danga × Ilto × Chongto rounded by RoundD to zero decimals, for
                    ' example 12.5 × 3 × 2 = 75. It goes to Kumak4 when Gu is "1" or higher by
                    ' string comparison and to Kumak1 otherwise.
                    If Trim(.Gu) >= "1" Then
                        .Kumak4 = .Danga * .Ilto * .Chongto
                        .Kumak4 = RoundD(.Kumak4, 0, False, "-")
                    Else
                        .Kumak1 = .Danga * .Ilto * .Chongto
                        .Kumak1 = RoundD(.Kumak1, 0, False, "-")
                    End If
                End With
            End If
        Next
        ' When no line qualifies, phamBonCalculate is skipped and the return value is whatever Bon
        ' Initialize left.
        If uc > 0 Then
            phamBonCalculate(jrR, wjR, uyR, bonGubun, kibonR, phamSwR, uc)
        End If

        phamCalculate = phamSwR.Bon

    End Function

    Private Sub chamgoAdd(ByRef cgR() As chamgoRecord, ByVal Chamgo As String, ByVal Ymd As String, ByVal spGubun As String, ByVal spCode As String, Optional jKey As String = "", Optional gnDup As Integer = 0, Optional Gyobu As String = "", Optional chamgoDuplicate As Boolean = False, Optional ByVal oSeq As Integer = 0)

        Dim cgC As Integer = 0
        Dim rc As Integer = 0

        ' cgR must already be allocated, because UBound fails on a Nothing array.
        cgC = UBound(cgR)

        ' Only spCode MT001 is deduplicated, by spCode plus Chamgo text ignoring case. Every other
        ' code is appended even when it repeats.
        Select Case UCase(spCode)
            Case "MT001"
                For rc = 1 To cgC
                    If UCase(cgR(rc).spCode) = UCase(spCode) And UCase(cgR(rc).Chamgo) = UCase(Chamgo) Then
                        Exit Sub
                    End If
                Next
        End Select

        cgC = cgC + 1
        ReDim Preserve cgR(cgC)

        With cgR(cgC)
            .Seq = oSeq
            .spGubun = Trim(spGubun)
            .Ymd = Ymd
            .spCode = Trim(spCode)
            .jKey = Trim(jKey)
            .Chamgo = Chamgo
            .GnDup = gnDup
            .Gyobu = Trim(Gyobu)
            .Duplicate = chamgoDuplicate
        End With

    End Sub

    Private Function trustMemoReadFromCode(ByVal tlAuto As Double, ByVal Chart As String, ByVal Ymd As String, ByVal ysCode As String, ByVal Seq As Integer) As chamgoRecord()

        Dim rChamgoR() As chamgoRecord = Nothing
        Dim chamgoR As New chamgoRecord
        Dim ix As Integer = 0
        Dim iSeq As Integer = 0
        Dim Sql As String = ""
        Dim rsCode As DataTable

        ' The result starts as a 1-based array with an empty slot 0, so an empty query returns
        ' upper bound 0 rather than Nothing.
        rChamgoR = Nothing
        ReDim Preserve rChamgoR(0)

        Sql = " SELECT * FROM trustmemo "
        Sql &= " WHERE tm_tlauto = " & tlAuto & " "
        Sql &= " AND tm_chart = '" & EscapeSqlValue(Chart) & "' "
        Sql &= " AND tm_ymd = '" & EscapeSqlValue(Ymd) & "' "
        Sql &= " AND tm_spgubun = '2' "
        Sql &= " AND tm_yscode = '" & EscapeSqlValue(ysCode) & "' "
        Sql &= " AND tm_seq = " & Seq & " "
        Sql &= " AND tm_dc <> '1' "
        Sql &= " ORDER BY tm_dup ASC "

        rsCode = My_SELECT(myCon, Sql, WSREC.DBDir)
        If rsCode.Rows.Count < 1 Then
            rsCode.Dispose()
            rsCode = Nothing
            Return rChamgoR
        End If

        ' Rows arrive ordered by tm_dup. Each record takes its position 1..n as Seq, and GnDup
        ' holds the caller's Seq for every row.
        For Each rw As DataRow In rsCode.Rows
            iSeq = iSeq + 1
            chamgoR.Initialize()
            ' Concatenating with "" turns DBNull column values into empty strings before Trim.
            chamgoR.spGubun = Trim(rw("tm_spgubun") & "")
            chamgoR.Ymd = Ymd
            chamgoR.spCode = Trim(rw("tm_spcode") & "")
            chamgoR.Chamgo = GetStr(Trim(rw("tm_chamgo") & ""), 0)
            chamgoR.GnDup = Seq
            chamgoR.Seq = iSeq

            ix = ix + 1
            ReDim Preserve rChamgoR(ix)

            rChamgoR(ix) = chamgoR

        Next
        rsCode.Dispose()
        rsCode = Nothing

        Return rChamgoR

    End Function


End Class
