' Looks up ward and room classifications in the bs table, checks selective-benefit flags in jk or
' hjk, tests ich rows, and counts treatment days that carry qualifying equipment charges.
' mediIlsuAdd walks month by month from a start date to the day before a claim date. For each
' month it queries that month's jy-style table and adds up the distinct charge dates it finds.
' LDRGMediIlsuAdd and wDRGMediIlsuAdd first pick the start date, either from a setup cutoff or by
' walking ich history through TermStartSeek or wDRGTermStartSeek, and then call mediIlsuAdd.
' bsGubunSeek and ichOtherSeek search a caller-supplied DataSet in memory when it has tables, and
' query the database through myCon otherwise.
Option Explicit On

Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon
Imports ixdeRel.modCalculate
Imports pelnodexModCommon
Imports pelnodexModels.Cs2002
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb

Partial Public Class clsCalculate

#Region "병실 구분자 찾기 clsCalculate.bsGubunSeek(Ward,Room,Ymd,bsYewe)"


    ''' <summary>
    ''' Returns the room class code for a ward and room on a date, and passes back the bs Yewe, Etc3
    ''' and Type fields through ByRef outputs. Codes "1" to "14" pass through unchanged, "S" becomes
    ''' "1", and any other value becomes "0". For example, "S" gives "1" and "15" gives "0". When no
    ''' row is found or an error occurs, the Integer 0 converts to the String "0".
    ''' </summary>
    Private Function bsGubunSeek(Ward As String, Room As String, Ymd As String, Optional ByRef bsYewe As String = "0", Optional ByRef deferBed As String = "0", Optional notDeferBed As String = "0", Optional baseDS As DataSet = Nothing, Optional ByRef bsType As String = "") As String
        Dim sSql As String = ""

        ' The ByRef outputs are reset before any return, so a caller that reuses variables never
        ' keeps values from an earlier lookup.
        bsYewe = "0"
        deferBed = "0"
        bsType = ""

        ' A DataSet with at least one table sends the lookup to bsGubunSeekDS, and the database is
        ' never queried.
        If baseDS IsNot Nothing AndAlso baseDS.Tables.Count <> 0 Then
            Return bsGubunSeekDS(baseDS, Ward, Room, Ymd, bsYewe, deferBed, notDeferBed, bsType)
        End If

        Try
            ' The yyyyMMdd strings compare correctly as text, and the descending sort makes the
            ' first row the period that started latest among those covering Ymd.
            sSql = " SELECT * FROM bs
        WHERE bs_dong = @Ward
        AND bs_sil = @Room
        AND bs_symd <= @Ymd
        AND bs_eymd >= @Ymd
        ORDER BY bs_symd DESC "

            ' The anonymous object's property names Ward, Room and Ymd must match the @ parameters
            ' in the SQL.
            Dim vBs As Bs = DpQueryFirst(Of Bs)(myCon, sSql, New With {Ward, Room, Ymd}, "cs2002")
            If vBs Is Nothing Then Return 0

            bsYewe = Trim(vBs.Yewe)
            Dim gubun As String = Trim(vBs.Gubun)

            ' UCase is used only for matching, so a lowercase "s" also becomes "1". The matched
            ' codes keep their trimmed original text.
            Select Case UCase(Trim(gubun))
                Case "1" '전실 특실
                Case "2" '1인 특실
                Case "3" '1인 일반
                Case "4" '2인 특실
                Case "5" '2인 일반
                Case "6" '2인 일반
                Case "7" '3인 특실
                Case "8" '3인 일반
                Case "9" '4인 일반
                Case "10" '1인 특실
                Case "11" '1인 일반
                Case "12" '2인 특실
                Case "13" '2인 일반
                Case "14" '5인 일반
                Case "S" '1~4인실 특실(2인실 보험), 2020-06-11(목)
                    gubun = "1"

                Case Else
                    gubun = "0"
            End Select

            deferBed = Trim(vBs.Etc3)
            ' notDeferBed "1" forces deferBed to "0", whatever is stored in Etc3.
            If Trim(notDeferBed) = "1" Then deferBed = "0"

            bsType = Trim(CStr(vBs.Type))

            Return gubun

        Catch ex As Exception
            ' The logged exception's message carries the stack trace and the SQL text.
            ex = New Exception("에러내용 : " & ex.StackTrace & vbCrLf & "쿼리 : " & sSql)

            Ref.PelnodexLogs.LoggingErrorAsync(ex)

            Return 0

        End Try
    End Function
#End Region

    '/////////////////////////////////////// < 연령 비교하여 선별급여 여부 확인 > -------------------------------------------------------------
#Region "선별급여 여부 clsCalcuate.ysGuSeek"

    ''' <summary>
    ''' Returns True when the jk (or hjk, when tHanbang is set) row effective on or before Ymd has a
    ''' flag that sorts below "1" as a string. The flag is the column chosen by the visit type. For
    ''' example, "0" or "" gives True, while "1" or "2" gives False. No row or an error gives False.
    ''' </summary>
    Private Function ysGuSeek(ysCode As String, Ymd As String, Yuhyung As String, Optional tHanbang As Boolean = False) As Boolean
        Dim strSql As String = ""
        Dim bogu As String
        ' TableSuffix holds the full table name, and String.Format puts it into the FROM clause.
        Dim TableSuffix As String = If(tHanbang = True, "hjk", "jk")

        Try
            strSql = String.Format(" 
        SELECT jk_bogu, jk_jbgu, jk_sjgu FROM {0}
        WHERE jk_code = @ysCode
        AND jk_ymd <= @Ymd
        ORDER BY jk_ymd DESC ", TableSuffix)

            Dim vJk As Jk = DpQueryFirst(Of Jk)(myCon, strSql, New With {ysCode, Ymd}, "cs2002")
            If vJk Is Nothing Then Return False

            ' Visit type "07" reads Jbgu and "08" reads Sjgu. Every other value, blank included,
            ' reads Bogu.
            Select Case Trim(Yuhyung)
                Case "07" '재진
                    bogu = Trim(vJk.Jbgu)
                Case "08" '상진
                    bogu = Trim(vJk.Sjgu)
                Case Else '초진
                    bogu = Trim(vJk.Bogu)
            End Select

            Return Trim(bogu) < "1"

        Catch ex As Exception
            ex = New Exception("에러내용 : " & ex.StackTrace & vbCrLf & "쿼리 : " & strSql)

            Ref.PelnodexLogs.LoggingErrorAsync(ex)
            Return False

        End Try
    End Function

#End Region

'/////////////////////////////////////// < 질병 및 부호와 차월청구 유무 찾기 > -------------------------------------------------------------
#Region "질병부호 차월청구 유무 클래스 : clsCalculate.ByungsilSeek(Byungsil,Ymd)"

    ''' <summary>
    ''' Splits Byungsil into a ward made of the first 3 characters and a room made of the next 4.
    ''' For example, "1010305" gives ward "101" and room "0305". It then copies the bs row's class,
    ''' Yewe, Yscode and Etc1 into the outputs, passing the last two through NumFormat. If no row is
    ''' found or an error occurs, all outputs stay empty.
    ''' </summary>
    Private Sub ByungsilSeek(Byungsil As String, Ymd As String, ByRef byGubun As String, ByRef ibGubun As String, ByRef Chaek As String, Optional ByRef jChaek As String = "")
        Dim strSql As String = ""
        Dim seekDong As String = Microsoft.VisualBasic.Left(Byungsil, 3)
        Dim seekSil As String = Microsoft.VisualBasic.Mid(Byungsil, 4, 4)

        byGubun = ""
        ibGubun = ""
        Chaek = ""
        jChaek = ""

        Try
            strSql = " 
        SELECT bs_gubun, bs_yewe, bs_yscode, bs_etc1 FROM bs
        WHERE bs_dong = @Dong
        AND bs_sil = @Sil
        AND bs_symd <= @Ymd
        AND bs_eymd >= @Ymd
        ORDER BY bs_symd DESC "

            Dim vBs As Bs = DpQueryFirst(Of Bs)(myCon, strSql, New With {.Dong = seekDong, .Sil = seekSil, Ymd}, "cs2002")
            If vBs Is Nothing Then Exit Sub

            byGubun = Trim(vBs.Gubun)
            ibGubun = Trim(vBs.Yewe)
            Chaek = NumFormat(Trim(vBs.Yscode))
            jChaek = NumFormat(Trim(vBs.Etc1))


        Catch ex As Exception
            ex = New Exception("에러내용 : " & ex.StackTrace & vbCrLf & "쿼리 : " & strSql)

            Ref.PelnodexLogs.LoggingErrorAsync(ex)

        End Try
    End Sub

#End Region '------------------------------------------------------------------------------

    '/////////////////////////////////////// < 기타장애시에 상관에 의한 상병명 처리 > ---------------------------------------------------------
    '// 기타장애시에 상관에 의한 상병명 처리
    Private Function ichOtherSeekDS(baseDS As DataSet, Chart As String, Ibymd As String, Ymd As String, Optional vCode As String = "Z009") As String
        ' In-memory form of ichOtherSeek. It matches on admission date, the active period, ch_jabo
        ' '3' and ch_etc7; the filter does not use Chart.
        Dim rejDT As DataTable = baseDS.Tables("ich")

        Try
            ' Single quotes are doubled so the values stay valid literals in DataTable.Select
            ' expression syntax. An empty ch_endymd counts as a period that is still open.
            Dim selstr As String = " ch_ibymd = '" & Replace(Ibymd, "'", "''") & "' "
            selstr &= " AND ch_startymd <= '" & Replace(Ymd, "'", "''") & "' "
            selstr &= " AND ( ch_endymd = '' OR ( ch_endymd <> '' AND ch_endymd >= '" & Replace(Ymd, "'", "''") & "' )) "
            selstr &= " AND ch_jabo = '3' "
            selstr &= " AND ch_etc7 = '" & Replace(vCode, "'", "''") & "' "

            Dim rejRows() As DataRow = rejDT.Select(selstr, "")
            ' Any matching row gives "Y", and no match gives "".
            If rejRows.Count = 0 Then
                ichOtherSeekDS = ""
            Else
                ichOtherSeekDS = "Y"
            End If

            rejDT.Dispose()
            rejDT = Nothing

        Catch ex As Exception
            ErrLog2(ex.Message, False)
            ichOtherSeekDS = ""

        End Try

    End Function
    ''' <summary>
    ''' Returns "Y" when the chart's ich row for this admission has ch_jabo '3' and ch_etc7 equal to
    ''' vCode (default "Z009"), with a period covering Ymd. An empty end date means the period is
    ''' open. Otherwise it returns "". A DataSet with tables sends the check to ichOtherSeekDS.
    ''' </summary>
    Private Function ichOtherSeek(Chart As String, Ibymd As String, Ymd As String, Optional vCode As String = "Z009", Optional baseDS As DataSet = Nothing) As String
        Dim sSql As String = ""

        If baseDS IsNot Nothing AndAlso baseDS.Tables.Count <> 0 Then
            Return ichOtherSeekDS(baseDS, Chart, Ibymd, Ymd, vCode)
        End If

        Try
            sSql = " 
        SELECT * FROM ich
        WHERE ch_chart = @Chart 
        AND ch_ibymd = @Ibymd
        AND ch_startymd <= @Ymd
        AND ( ch_endymd = '' OR ( ch_endymd <> '' AND ch_endymd >= @Ymd ))
        AND ch_jabo = '3'
        AND ch_etc7 = @vCode "

            Dim result As Ich = DpQueryFirst(Of Ich)(myCon, sSql, New With {Chart, Ibymd, Ymd, vCode}, "cs2002")
            If result Is Nothing Then Return ""

            ichOtherSeek = "Y"

        Catch ex As Exception
            ex = New Exception("에러내용 : " & ex.StackTrace & vbCrLf & "쿼리 : " & sSql)

            Ref.PelnodexLogs.LoggingErrorAsync(ex)

            ichOtherSeek = ""
        End Try

    End Function

    '//수면내시경 prompt
    Private Function mediIlsuAdd(Symd As String, Ymd As String, jrR As jrRecord, Optional Npyn As String = "", Optional ByVal mediSymd As String = "") As Integer
        ' Counts the distinct dates from Symd up to the day before Ymd on which the patient had
        ' qualifying charges, and returns that count. Each calendar month is read from its own
        ' table, named with the yyyyMM suffix.
        Dim jyDT As DataTable
        Dim wJyStr As String
        Dim strMediSymd As String = ""
        Dim wYear As Integer
        Dim wMonth As Integer
        Dim wJy As String
        Dim wSymd As String
        Dim mymy As String
        Dim wFromYmd As String
        Dim wToYmd As String

        ' An Ymd that is not a valid date, such as "20100230", makes the result 0.
        If IsDate(Format(modCommon.myVal(Ymd), "0000-00-00")) = False Then
            mediIlsuAdd = 0
            Exit Function
        End If

        ' mymy is the day before Ymd, so the claim day itself is never counted. For example, Ymd
        ' 20100301 gives mymy 20100228.
        mymy = Format(DateAdd("d", -1, Format(myVal(Ymd), "0000-00-00")), "yyyyMMdd")  '2010-07-06

        wSymd = Symd
        Dim cntFixedIlsu As Integer = 0
        ' Months are compared as yyyyMM text. If Symd falls in a later month than mymy, the loop
        ' never runs and the result is 0.
        Do While Left(wSymd, 6) <= Left(mymy, 6)
            wYear = Left(wSymd, 4)
            wMonth = Mid(wSymd, 5, 2)

            ' The table prefix is cjy when Setup4 is Y and MOVINGDATA is set. Otherwise it is jy,
            ' or ji when Setup204 is Y.
            If UCase(Trim(WSREC.Setup4)) = "Y" And MOVINGDATA = True Then
                wJy = "cjy" & Left(wSymd, 6)
            Else
                wJy = "jy" & Left(wSymd, 6)

                If UCase(WSREC.Setup204) = "Y" Then wJy = "ji" & Left(wSymd, 6)  '2012-02
            End If

            ' The schema is JinryoDir or, for HANBANG, MisDir, followed by the record's Saup.
            Dim wJinryoDir As String = WSREC.JinryoDir & jrR.Saup

            If HANBANG = True Then wJinryoDir = WSREC.MisDir & jrR.Saup


            ' The first month starts at Symd and later months start on day 01. The month of mymy
            ' ends at mymy, and other months end on the day NalsuGaesan2 gives. For example, Symd
            ' 20100115 and Ymd 20100310 give windows of Jan 15 to month end, Feb 01 to month end,
            ' and Mar 01 to 09.
            If Left(wSymd, 6) = Left(Symd, 6) Then
                wFromYmd = Symd

                If Left(wSymd, 6) = Left(mymy, 6) Then '2010-07-05
                    wToYmd = mymy
                Else '2010-07-05
                    wToYmd = Left(wSymd, 6) & NalsuGaesan2(wYear, wMonth)
                End If '2010-07-05
            Else
                If Left(wSymd, 6) = Left(mymy, 6) Then '2010-07-05
                    wFromYmd = Left(wSymd, 6) & "01"
                    wToYmd = mymy
                Else
                    wFromYmd = Left(wSymd, 6) & "01"
                    wToYmd = Left(wSymd, 6) & NalsuGaesan2(wYear, wMonth)
                End If '2010-07-05
            End If


            Try
                ' The join to ys keeps only items with ys_yakgu '3' and hcode 03 or 04. DISTINCT
                ' makes each date count once per month.
                wJyStr = " SELECT DISTINCT jy_ymd FROM " & wJinryoDir & "." & wJy & ", ys "
                wJyStr &= " WHERE jy_saup = '" & EscapeSqlLiteral(jrR.Saup) & "' "
                wJyStr &= " AND jy_weibgu = '1' "  '2008-03-14
                wJyStr &= " AND jy_chart = '" & EscapeSqlLiteral(jrR.Chart) & "' "

                wJyStr &= " AND jy_yuhyung = '" & EscapeSqlLiteral(jrR.Yuhyung) & "' "
                wJyStr &= " AND jy_ymd >= '" & EscapeSqlLiteral(wFromYmd) & "' "
                wJyStr &= " AND jy_ymd <= '" & EscapeSqlLiteral(wToYmd) & "' "
                wJyStr &= " AND jy_yscode = ys_code "
                wJyStr &= " AND ys_yakgu = '3' AND ( jy_hcode = '03' OR jy_hcode = '04' ) "

                '2016-02-15 전산팀요청
                wJyStr &= " AND jy_gu < '1' "

                '2016-04-14 내시경장비 사용료
                wJyStr &= " AND jy_wecode <> '' "

                '임플란트 2013년 2월부터 3월 계산으로 인해 2013년보험적용 추가 2013-03-25
                If UCase(WSREC.Setup58) = "Y" And IsDate(Format(myVal(WSREC.Setup128), "0000-00-00")) = True Then
                    ' In the month of the Setup128 date, dates from that day onward also need
                    ' jy_bs '1' and jy_rilto above 0, while earlier dates pass. Every later month
                    ' needs both conditions, and earlier months get no extra filter.
                    If Left(wFromYmd, 6) = Left(WSREC.Setup128, 6) Then
                        wJyStr &= " AND ( ( jy_ymd >= '" & EscapeSqlLiteral(Trim(WSREC.Setup128)) & "' AND jy_bs = '1' AND jy_rilto > 0 ) OR jy_ymd < '" & EscapeSqlLiteral(Trim(WSREC.Setup128)) & "' ) "
                    ElseIf Left(wFromYmd, 6) > Left(WSREC.Setup128, 6) Then
                        wJyStr &= " AND ( jy_ymd >= '" & EscapeSqlLiteral(Trim(WSREC.Setup128)) & "' AND jy_bs = '1' AND jy_rilto > 0 ) "
                    End If
                End If
                '2013-03-18

                '2011-07-14
                wJyStr &= " AND jy_dc <> '1' "

                wJyStr &= " ORDER BY jy_ymd ASC "

                jyDT = My_SELECT(myCon, wJyStr, WSREC.DBDir)

                If jyDT.Rows.Count > 0 Then
                    ' Months are visited in ascending order and rows are sorted by date, so
                    ' strMediSymd ends up holding the earliest qualifying date.
                    If Trim(strMediSymd) = "" Then
                        strMediSymd = Trim(CStr(jyDT.Rows(0).Item("jy_ymd") & ""))
                    End If

                    ' Each row is one distinct date, so the row count adds directly to the day
                    ' total.
                    cntFixedIlsu = cntFixedIlsu + jyDT.Rows.Count
                End If

                jyDT.Dispose()
                jyDT = Nothing

            Catch Ex As Exception
                ' A month whose query fails is logged and contributes nothing, and the loop goes
                ' on to the next month.
                ErrLog2(Ex.Message, False)
            End Try

            ' Steps to the first day of the next month, rolling December over to January of the
            ' next year.
            wMonth += 1
            If wMonth > 12 Then
                wYear += 1
                wMonth = 1
            End If

            wSymd = Format(wYear, "0000") & Format(wMonth, "00") & "01"
        Loop

        ' The earliest date is copied only when Npyn is "Y" and Symd is before 20020101.
        If Trim(strMediSymd) <> "" And UCase(Npyn) = "Y" Then
            If Trim(Symd) < "20020101" Then
                mediSymd = strMediSymd
            End If
        End If

        mediIlsuAdd = cntFixedIlsu

    End Function

#Region "//로타박서 1회 장비사용료 "

    ''' <summary>
    ''' Chooses the start date and returns mediIlsuAdd's count up to Chungymd. Index 2 starts the
    ''' day after Setup106 when admission is on or before it, and at the admission date otherwise.
    ''' For example, Setup106 20100630 with admission 20100601 gives 20100701. Index 3 takes the
    ''' start from TermStartSeek. The result is 0 when the admission date equals Chungymd.
    ''' </summary>
    Public Function LDRGMediIlsuAdd(ByVal mediKeepIndex As Integer, ByVal itR As ittRecord, jrR As jrRecord, ByVal mediSymd As String) As Integer
        Dim wSymd As String = ""

        LDRGMediIlsuAdd = 0
        wSymd = ""

        If mediKeepIndex = 2 Then
            If Trim(itR.Ibymd) <= Trim(WSREC.Setup106) Then
                wSymd = Format(DateAdd("d", 1, Format(myVal(WSREC.Setup106), "0000-00-00")), "yyyyMMdd")
            Else
                wSymd = itR.Ibymd
            End If
        ElseIf mediKeepIndex = 3 Then
            wSymd = TermStartSeek(itR)
        End If

        LDRGMediIlsuAdd = 0
        If Trim(itR.Ibymd) <> Trim(itR.Chungymd) Then
            LDRGMediIlsuAdd = mediIlsuAdd(wSymd, itR.Chungymd, jrR)
        End If


    End Function

    ''' <summary>
    ''' Reads ich rows for the same chart, admission, visit type and Saup where ch_jabo is below '1'
    ''' and the start is before Chungymd, newest first. It moves the start back row by row until the
    ''' first row that breaks the run: type 04 starting on or before Setup106, type 05 starting
    ''' before 20080101, or ch_etc4 differing from It6. It returns the last start accepted, or
    ''' Chungymd when there are no rows, the first row breaks, or an error occurs.
    ''' </summary>
    Private Function TermStartSeek(itR As ittRecord) As String
        Try
            Dim Tmpstr As String = " SELECT ch_startymd, ch_etc4 FROM ich "
            Tmpstr &= " WHERE ch_chart = '" & EscapeSqlLiteral(itR.Chart) & "' "
            Tmpstr &= " AND ch_ibymd = '" & EscapeSqlLiteral(itR.Ibymd) & "' "
            Tmpstr &= " AND ch_yuhyung = '" & EscapeSqlLiteral(itR.Yuhyung) & "' "
            Tmpstr &= " AND ch_saup = '" & EscapeSqlLiteral(itR.Saup) & "' "
            Tmpstr &= " AND ch_startymd < '" & EscapeSqlLiteral(itR.Chungymd) & "' "
            Tmpstr &= " AND ch_jabo < '1' "
            Tmpstr &= " ORDER BY ch_startymd DESC "

            Dim IProwDT As DataTable = My_SELECT(myCon, Tmpstr, WSREC.DBDir)

            ' With no matching rows, the count starts at Chungymd itself.
            If IProwDT.Rows.Count = 0 Then
                TermStartSeek = itR.Chungymd
                IProwDT.Dispose()
                IProwDT = Nothing
                Exit Function
            End If

            Dim wstarymd As String = itR.Chungymd

            Dim rprow As DataRow
            Dim wWckind As String
            Dim wChstartymd As String
            For Each rprow In IProwDT.Rows
                wWckind = Trim(CStr(rprow.Item("ch_etc4") & ""))
                wChstartymd = Trim(CStr(rprow.Item("ch_startymd") & ""))
                If (Trim(itR.Yuhyung) = "04" And Trim(wChstartymd) <= Trim(WSREC.Setup106)) _
            Or (Trim(itR.Yuhyung) = "05" And Trim(wChstartymd) < "20080101") _
            Or (Trim(itR.It6) <> Trim(wWckind)) Then
                    '새요양의경우 입력치 2008-01-01 이후 사용
                    Exit For
                End If

                wstarymd = Trim(CStr(rprow.Item("ch_startymd") & ""))
            Next


            IProwDT.Dispose()
            IProwDT = Nothing

            TermStartSeek = wstarymd

        Catch wEx As Exception
            ErrLog2(wEx.Message, False)
            TermStartSeek = itR.Chungymd
        End Try
    End Function
#End Region '------------------------------------------------------------------------------

#Region " (Wdrg)수면내시경 prompt "

    ''' <summary>
    ''' Index 5 starts the day after Setup239 when admission is on or before it, and at admission
    ''' otherwise. Index 4 takes the start from wDRGTermStartSeek. Counting is skipped when the
    ''' chosen start equals Chungymd.
    ''' </summary>
    Public Function wDRGMediIlsuAdd(ByVal MediKeepIndex As Integer, ByVal itR As ittRecord, jrR As jrRecord, ByVal mediSymd As String) As Integer
        Dim wSymd As String = ""

        wDRGMediIlsuAdd = 0
        wSymd = ""
        If MediKeepIndex = 5 Then
            If Trim(itR.Ibymd) <= Trim(WSREC.Setup239) Then
                wSymd = Format(DateAdd("d", 1, Format(myVal(WSREC.Setup239), "0000-00-00")), "yyyyMMdd")
            Else
                wSymd = itR.Ibymd
            End If
        ElseIf MediKeepIndex = 4 Then
            wSymd = wDRGTermStartSeek(itR)
        End If

        wDRGMediIlsuAdd = 0
        If Trim(wSymd) <> Trim(itR.Chungymd) Then
            wDRGMediIlsuAdd = mediIlsuAdd(wSymd, itR.Chungymd, jrR)
        End If
        mediSymd = Trim(wSymd)
    End Function

    ''' <summary>
    ''' Walks the same kind of ich rows newest first, limited to starts on or after 20110901, and
    ''' stops at the first row whose ch_etc4 is "1". For example, rows 20120301 (etc4 "0") and then
    ''' 20120101 (etc4 "1") give 20120301. No rows or an error gives Chungymd.
    ''' </summary>
    Private Function wDRGTermStartSeek(itR As ittRecord) As String
        Try
            Dim Tmpstr As String = " SELECT ch_startymd, ch_etc4 FROM ich "
            Tmpstr &= " WHERE ch_chart = '" & EscapeSqlLiteral(itR.Chart) & "' "
            Tmpstr &= " AND ch_ibymd = '" & EscapeSqlLiteral(itR.Ibymd) & "' "
            Tmpstr &= " AND ch_yuhyung = '" & EscapeSqlLiteral(itR.Yuhyung) & "' "
            Tmpstr &= " AND ch_saup = '" & EscapeSqlLiteral(itR.Saup) & "' "
            Tmpstr &= " AND ch_jabo < '1' "
            Tmpstr &= " AND ch_startymd < '" & EscapeSqlLiteral(itR.Chungymd) & "' "
            Tmpstr &= " AND ch_startymd >= '20110901' "
            Tmpstr &= " ORDER BY ch_startymd DESC "

            Dim IProwDT As DataTable = My_SELECT(myCon, Tmpstr, WSREC.DBDir)

            If IProwDT.Rows.Count = 0 Then
                wDRGTermStartSeek = itR.Chungymd
                IProwDT.Dispose()
                IProwDT = Nothing
                Exit Function
            End If

            Dim wstarymd As String = itR.Chungymd

            Dim rprow As DataRow
            Dim wWckind As String
            Dim wChstartymd As String
            For Each rprow In IProwDT.Rows
                wWckind = Trim(CStr(rprow.Item("ch_etc4") & ""))
                wChstartymd = Trim(CStr(rprow.Item("ch_startymd") & ""))
                If Trim(wWckind) = "1" Then Exit For

                wstarymd = wChstartymd
            Next

            IProwDT.Dispose()
            IProwDT = Nothing

            wDRGTermStartSeek = wstarymd

        Catch wEx As Exception
            ErrLog2(wEx.Message, True)
            wDRGTermStartSeek = itR.Chungymd
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Nothing becomes "". Other values pass through MySqlHelper.EscapeString before being placed
    ''' inside quoted SQL literals.
    ''' </summary>
    Private Shared Function EscapeSqlLiteral(value As String) As String
        If value Is Nothing Then Return ""
        Return MySqlHelper.EscapeString(value)
    End Function

End Class
