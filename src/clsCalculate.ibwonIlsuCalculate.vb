' Computes day counts for an ittRecord and adds them into its fields. ibwonIlsuCalculate reads the
' record's earlier periods from ich, clamps each to end before Symd, and passes each one to
' ibwonTermCalculate. ibwonTermCalculate walks the period month by month and uses
' monthTermCalculate on each monthly jr (or cjr) table to total the day-code counts. Bed-grade
' days and isolation days are counted by separate searches that walk the data backward by date.
' All queries run on the shared myCon, with database names taken from WSREC, and setup flags are
' read from WSREC and WorkRecords(Saup).
Imports ixdeRelStructure.clsCalculateStructure
Imports MySql.Data.MySqlClient
Imports System.Windows.Forms
Imports pelnodexModCommon
Imports pelnodexModels.Cs2002
Imports pelnodexModels.Jinryo

Partial Public Class clsCalculate

    ''' <summary>
    ''' Returns the trimmed ch_etc4 of the earliest qualifying ich row that starts after itR.Teymd
    ''' and no earlier than 20110901. If no row qualifies, or the query throws, it returns itR.It6
    ''' instead; a throw is also logged.
    ''' </summary>
    Public Function nextWDRGIndexSeek(ByVal itR As ittRecord) As String
        Try
            Dim sqlQ As String = " SELECT ch_etc4 FROM ich "
            sqlQ &= " WHERE ch_chart = @Chart "
            sqlQ &= " AND ch_ibymd = @Ibymd "
            sqlQ &= " AND ch_yuhyung = @Yuhyung "
            sqlQ &= " AND ch_saup = @Saup "
            sqlQ &= " AND ch_jabo < '1' "
            sqlQ &= " AND ch_startymd > @Teymd "
            sqlQ &= " AND ch_startymd >= '20110901' "
            sqlQ &= " ORDER BY ch_startymd ASC "
            Dim firstRec = DpQueryFirst(Of Ich)(myCon, sqlQ, New With {
                        .Chart = itR.Chart, .Ibymd = itR.Ibymd, .Yuhyung = itR.Yuhyung,
                        .Saup = itR.Saup, .Teymd = itR.Teymd}, WSREC.DBDir)
            If firstRec Is Nothing Then
                nextWDRGIndexSeek = itR.It6
            Else
                nextWDRGIndexSeek = Trim(firstRec.Etc4 & "")
            End If
        Catch ex As Exception
            ErrLog2(ex.Message, True)
            nextWDRGIndexSeek = itR.It6
        End Try
    End Function

    ''' <summary>
    ''' All dates are yyyyMMdd strings, so plain string comparison orders them correctly. Example:
    ''' Startymd 20160101 with wdrgFirstDate 20151201 gives True through the first branch. Startymd
    ''' 20120101 with drgIndex "1" and Ibymd 20111201 gives True through the second branch. A blank
    ''' wdrgFirstDate can only give True through the second branch.
    ''' </summary>
    Public Function wDRGTermSeek(ByVal Ibymd As String, ByVal Startymd As String, ByVal drgIndex As String, ByVal wdrgFirstDate As String) As Boolean
        wDRGTermSeek = False
        If Trim(Startymd) >= "20150715" And Trim(wdrgFirstDate) <> "" And Trim(Startymd) >= Trim(wdrgFirstDate) Then
            wDRGTermSeek = True
        ElseIf Trim(Startymd) >= "20110901" And Trim(drgIndex) = "1" AndAlso Trim(Ibymd) < "20150715" Then
            wDRGTermSeek = True
        End If
    End Function

    ''' <summary>
    ''' True only when the monthly table for Ymd has a visit row on exactly that date with jr_chojae
    ''' 5 or 6. The table name comes from the first six characters of Ymd, so Ymd must be a yyyyMMdd
    ''' string. A missing table makes the query throw, and the catch then returns False.
    ''' </summary>
    Private Function ISODaySeek(ByVal Saup As String, ByVal Chart As String, ByVal Yuhyung As String, ByVal Ymd As String, Optional tHanbang As Boolean = False) As Boolean
        Dim sqlQ As String = ""
        Dim dbDir As String = If(tHanbang, WSREC.MisDir, WSREC.JinryoDir) & Saup
        Dim tbl As String = "jr" & Left(Ymd, 6)
        Try
            sqlQ = $" 
        SELECT jr_ymd FROM {tbl} 
        WHERE jr_saup = @Saup
        AND jr_weibgu = '1'
        AND jr_chart = @Chart
        AND jr_yuhyung = @Yuhyung
        AND jr_ymd = @Ymd
        AND jr_chojae IN ( '5', '6' )
        AND jr_dc <> '1' "
            Dim firstRec = DpQueryFirst(Of Jr)(myCon, sqlQ, New With {
                        .Saup = Saup, .Chart = Chart, .Yuhyung = Yuhyung, .Ymd = Ymd}, dbDir)
            If firstRec Is Nothing Then
                Return False
            End If
            ISODaySeek = True
        Catch ex As Exception
            ISODaySeek = False
        End Try
    End Function

    ''' <summary>
    ''' Returns True once every period has been added into itR. It returns False when no period is
    ''' found, when any date fails to parse, or when something throws. A bad date stops the loop
    ''' part-way, and the periods already processed stay added to itR.
    ''' </summary>
    Public Function ibwonIlsuCalculate(ByRef itR As ittRecord, ByVal Symd As String, ByVal Eymd As String,
                                       ByVal Saup As String, Optional Sw18 As String = "N",
                                       Optional chungTrue As Boolean = False, Optional tHanbang As Boolean = False,
                                       Optional cdsR As calculateDataSetRecord = Nothing) As Boolean
        Dim sqlQ As String = ""
        Dim tStart As String
        Dim tEnd As String
        Dim tYuhyung As String
        Dim temp18 As String
        Dim nwDrg As Boolean = False

        ' A non-empty dataset in cdsR takes priority, and the whole calculation is handed to
        ' ibwonIlsuCalculateDS. Tables.Count is used as a Boolean here, so any nonzero count
        ' selects that path.
        If Not cdsR.ibwonDS Is Nothing AndAlso cdsR.ibwonDS.Tables.Count Then
            ibwonIlsuCalculate = ibwonIlsuCalculateDS(cdsR, itR, Symd, Eymd, Saup, Sw18, chungTrue, tHanbang)
        Else
            Try
                sqlQ = " 
        SELECT ch_startymd, ch_endymd, ch_yuhyung, ch_etc4 FROM it, ich 
        WHERE it_auto = ch_itauto 
        AND ch_chart = @Chart "

                ' And binds tighter than Or. The periods are matched on it_fymd when It10 is
                ' 20080301 or later, or when it is earlier with Yuhyung 05 and Kwamok 03;
                ' otherwise they are matched on ch_ibymd.
                If Trim(itR.It10) >= "20080301" Or Trim(itR.It10) < "20080301" And Trim(itR.Yuhyung) = "05" And Trim(itR.Kwamok) = "03" Then
                    sqlQ &= " AND it_fymd = @It10 "
                Else
                    sqlQ &= " AND ch_ibymd = @Ibymd "
                End If

                sqlQ &= " AND ch_startymd < @Symd
        AND ch_jabo < '1'
        ORDER BY ch_startymd ASC "

                Dim ichList = DpQuery(Of Ich)(myCon, sqlQ, New With {
                        .Chart = itR.Chart, .It10 = itR.It10, .Ibymd = itR.Ibymd, .Symd = Symd}, "cs2002")
                If ichList Is Nothing OrElse ichList.Count < 1 Then
                    Return False
                End If

                For Each ichRec As Ich In ichList
                    tStart = Trim(ichRec.StartYmd)
                    tEnd = Trim(ichRec.EndYmd)
                    tYuhyung = Trim(ichRec.Yuhyung)
                    temp18 = Trim(ichRec.Etc4)

                    If Not IsDate(Format$(Val(tStart), "0000-00-00")) Then
                        Return False
                    End If
                    ' tSymd is the Symd date. It is used to derive the day before Symd, which caps
                    ' an open or overrunning period end.
                    Dim tSymd As Date = Format$(Val(Symd), "0000-00-00")
                    ' A blank end date means the period is still open, so it is closed at the day
                    ' before Symd. Example: Symd 20240510 gives tEnd 20240509.
                    If Trim(tEnd) = "" Then tEnd = Format(DateAdd(DateInterval.Day, -1, tSymd), "yyyyMMdd")
                    If Not IsDate(Format$(myVal(tEnd), "0000-00-00")) Then
                        Return False
                    End If
                    ' Only an end strictly after Symd is pulled back. An end equal to Symd is kept
                    ' as it is.
                    If Trim(tEnd) > Trim(Symd) Then
                        tEnd = Format(DateAdd(DateInterval.Day, -1, tSymd), "yyyyMMdd")
                    End If

                    nwDrg = False
                    ' The wDRG test runs only when Sw18 is "Y". Otherwise nwDrg stays False, and
                    ' ibwonTermCalculate then adds nothing to wDrgIlsu.
                    If UCase(Sw18) = "Y" Then
                        nwDrg = wDRGTermSeek(itR.Ibymd, tStart, temp18, itR.wdrgFirstDate)
                    End If

                    ibwonTermCalculate(itR, Saup, tStart, tEnd, tYuhyung, nwDrg, chungTrue, tHanbang)
                    ' Bed-grade days are gathered for type 07 periods only, and only when kSetup4
                    ' is not "Y".
                    If Trim(tYuhyung) = "07" And UCase(WorkRecords(Saup).kSetup4) <> "Y" Then
                        itR.bedGradeIlsu = bedGradeIlsuSeek(itR.Chart, itR.Ibymd, tStart, tEnd, itR.bedGradeIlsu)
                    End If
                Next
                ' With kSetup4 "Y" and Symd from 20240501, Isoilsu is rebuilt from scratch. The
                ' counts that ibwonTermCalculate added are discarded. The value becomes a backward
                ' count that runs only when Symd itself is an isolation day, and stays 0
                ' otherwise.
                If UCase(WorkRecords(Saup).kSetup4) = "Y" And Trim(Symd) >= "20240501" Then
                    itR.Isoilsu = 0
                    If ISODaySeek(Saup, itR.Chart, itR.Yuhyung, Symd, tHanbang) Then
                        itR.Isoilsu = ISOIlsuSeek(itR, Symd, Saup, tHanbang)
                    End If
                End If

                Return True
            Catch ex As Exception
                Return False
            End Try
        End If
    End Function

    ''' <summary>
    ''' Counts isolation day codes backward from the day before Ymd, one month at a time. It stops
    ''' at the first month where ISOIlsuSeekFromMonth reports a break, or after the month of the
    ''' chosen start date.
    ''' </summary>
    Private Function ISOIlsuSeek(ItR As ittRecord, Ymd As String, Saup As String, Optional tHanbang As Boolean = False) As Integer
        Dim Ibymd As String = ItR.Ibymd
        ' The start date is chosen with the same precedence rule that ibwonIlsuCalculate uses for
        ' It10, but applied to FIbymd.
        If Trim(ItR.FIbymd) >= "20080301" Or Trim(ItR.FIbymd) < "20080301" And Trim(ItR.Yuhyung) = "05" And Trim(ItR.Kwamok) = "03" Then
            Ibymd = ItR.FIbymd
        End If
        Dim tymd = Format(DateAdd("d", -1, Format(Val(Ymd), "0000-00-00")), "yyyyMMdd")

        Dim isoIlsu As Integer
        Dim isoExit As Boolean = False

        Dim tmpStartRoom As String = ""
        Dim tmpEndRoom As String = ""

        Dim tmpYuhyung As String

        ' sDay holds a month number, not a day. It is decremented together with sYear so that
        ' sTemp steps back through yyyyMM values.
        Dim sTemp As String = Left(tymd, 6)
        Dim sYear As Integer = Val(Left(tymd, 4))
        Dim sDay As Integer = Val(Mid(tymd, 5, 2))
        Do While Trim(sTemp) >= Left(Ibymd, 6)
            clsCalcModule.monthTermSeek(sTemp, Ibymd, tymd, tmpStartRoom, tmpEndRoom)

            isoExit = False
            tmpYuhyung = ItR.Yuhyung
            ' For a record with ibGubun 2, when the search point lies before Ibymd, types 04 and
            ' 05 are swapped for the lookup. tymd does not change inside the loop, so this choice
            ' is the same for every month.
            If Trim(ItR.ibGubun) = "2" AndAlso Trim(tymd) < Trim(ItR.Ibymd) Then
                If Trim(ItR.Yuhyung) = "04" Then
                    tmpYuhyung = "05"
                ElseIf Trim(ItR.Yuhyung) = "05" Then
                    tmpYuhyung = "04"
                Else
                    tmpYuhyung = ItR.Yuhyung
                End If
            End If

            isoIlsu += ISOIlsuSeekFromMonth(Saup, ItR.Chart, tmpYuhyung, tmpStartRoom, tmpEndRoom, isoExit, tHanbang)

            If isoExit Then
                Exit Do
            End If

            sDay -= 1
            ' Stepping back from January wraps to December of the previous year. Example: 202401
            ' becomes 202312.
            If sDay < 1 Then
                sYear -= 1
                sDay = 12
            End If
            sTemp = Format(sYear, "0000") & Format(sDay, "00")
        Loop

        ISOIlsuSeek = isoIlsu
    End Function

    ''' <summary>
    ''' Returns the number of date and chojae rows with code 5 or 6, newest first. isExit is set
    ''' when a date that has rows but no 5 or 6 is reached. Only dates that have rows are tested, so
    ''' a date with no rows at all does not end the run.
    ''' </summary>
    Private Function ISOIlsuSeekFromMonth(Saup As String, Chart As String, Yuhyung As String, Symd As String,
                                          Eymd As String, ByRef isExit As Boolean, Optional tHanbang As Boolean = False) As Integer
        Dim sqlQ As String = ""
        Dim dbDir As String = If(tHanbang, WSREC.MisDir, WSREC.JinryoDir) & Saup
        Dim tbl As String = "jr" & Left(Symd, 6)

        Try
            sqlQ = $" 
        SELECT jr_ymd, jr_chojae FROM {tbl}
        WHERE jr_saup = @Saup
        AND jr_weibgu = '1'
        AND jr_chart = @Chart
        AND jr_yuhyung = @Yuhyung
        AND jr_ymd >= @Symd
        AND jr_ymd <= @Eymd
        AND jr_dc <> '1'
        GROUP BY jr_ymd, jr_chojae
        ORDER BY jr_ymd DESC "

            Dim jrList = DpQuery(Of Jr)(myCon, sqlQ, New With {.Saup = Saup, .Chart = Chart, .Yuhyung = Yuhyung, .Symd = Symd, .Eymd = Eymd}, dbDir)

            ' A null result or a throw returns 0 and leaves isExit unchanged, so the caller moves
            ' on to the previous month.
            If jrList Is Nothing Then
                Return 0
            End If
            Dim tYmd As String
            Dim tChojae As String
            Dim tEymd As String = ""
            Dim t As Integer = 0
            Dim tExit As Boolean = False
            ' Example: rows 0510 (code 5) then 0509 (code 1). 0510 sets tExit and t=1. The change
            ' to 0509 resets tExit, and after the loop isExit is set, so the function returns 1.
            For Each tJr As Jr In jrList
                tYmd = Trim(tJr.Ymd)
                tChojae = Trim(tJr.Chojae)
                ' The break test runs when the date changes, so it sees every row of the previous
                ' date; the oldest date of the month is tested after the loop.
                If Trim(tEymd) <> Trim(tYmd) Then
                    If Trim(tEymd) <> "" AndAlso Not tExit Then
                        isExit = True
                        Exit For
                    Else
                        tExit = False
                        tEymd = Trim(tYmd)
                    End If
                End If

                Select Case UCase(tChojae)
                    Case "5", "6"
                        tExit = True
                        t += 1
                End Select
            Next
            If Trim(tEymd) <> "" AndAlso Not tExit Then isExit = True

            Return t
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Adds bed-grade days for the rooms whose bs entry has gubun 2 or 3 and overlaps Symd to Eymd.
    ''' It walks the bed history newest first and fills each span from its row's date up to the end
    ''' left by the span after it.
    ''' </summary>
    Private Function bedGradeIlsuSeek(Chart As String, Ibymd As String, Symd As String, Eymd As String, bedGradeIlsu As Integer) As Integer
        Dim sqlQ As String = ""
        Try
            sqlQ = " 
        SELECT bsh_ymd, bsh_time, bsh_jinchal, bsh_bscode, bsh_etc1, bsh_etc2 FROM bsh, bs
        WHERE LEFT(bsh_bscode, 7) = CONCAT(bs_dong , bs_sil)
        AND bsh_chart = @Chart
        AND bsh_ibymd = @Ibymd
        AND bsh_ymd <= @Eymd
        AND bs_symd <= @Eymd
        AND bs_eymd >= @Symd
        AND bs_gubun IN ( '2', '3' ) 
        ORDER BY bsh_ymd DESC "

            Dim bshList = DpQuery(Of Bsh)(myCon, sqlQ, New With {.Chart = Chart, .Ibymd = Ibymd, .Eymd = Eymd, .Symd = Symd}, "cs2002")
            If bshList Is Nothing OrElse bshList.Count < 1 Then
                ' When nothing matches, the running total passed in is returned unchanged. A throw
                ' returns 0, and the caller stores that 0 as the new total.
                Return bedGradeIlsu
            End If
            Dim tYmd As String
            Dim tEtc1 As String
            Dim tSymd As String
            Dim tilsu As Integer
            Dim tEymd As String = Eymd
            For Each tBsh As Bsh In bshList
                tYmd = Trim(tBsh.Ymd)
                tEtc1 = Trim(tBsh.Etc1)

                tSymd = tYmd
                ' A row dated before Symd is clamped to Symd, so days outside the period are never
                ' counted.
                If Trim(tSymd) < Trim(Symd) Then tSymd = Symd
                ' Only rows with etc1 "E" add days and move tEymd back. A row with any other etc1
                ' leaves tEymd where it is, so the next "E" row's span reaches up to that same
                ' end.
                If UCase(tEtc1) = "E" AndAlso (IsDate(Format$(Val(tSymd), "0000-00-00")) _
                    And IsDate(Format$(Val(tEymd), "0000-00-00"))) Then
                    ' Example: Symd 20240501, Eymd 20240531, row 20240520 "E" adds 12 days and
                    ' sets tEymd to 20240519. A later row 20240425 "E" is clamped to 0501 and adds
                    ' 19 more days.
                    tilsu = DateDiff("d", Format$(Val(tSymd), "0000-00-00"), Format$(Val(tEymd), "0000-00-00")) + 1
                    bedGradeIlsu += tilsu
                    tEymd = Format(DateAdd("d", -1, Format(Val(tSymd), "0000-00-00")), "yyyyMMdd")
                End If
            Next

            Return bedGradeIlsu
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Returns the number of distinct dates that have a row in jrTbl between Fymd and Lymd.
    ''' icuIlsu, isoIlsu and lastRoomIlsu are ByRef running totals that the caller carries across
    ''' months. Those three counters rise once per date and chojae pair, so one date holding both
    ''' codes 5 and 6 adds 2 to isoIlsu.
    ''' </summary>
    Private Function monthTermCalculate(ByVal dbName As String, ByVal jrTbl As String, ByVal Saup As String,
                                        ByVal Weibgu As String, ByVal Chart As String, ByVal Yuhyung As String,
                                        ByVal Fymd As String, ByVal Lymd As String, ByVal whereStr As String,
                                        ByRef icuIlsu As Integer, ByRef isoIlsu As Integer, ByRef lastRoomIlsu As Integer) As Integer
        Dim sqlQ As String = ""
        Dim tChojae As String = ""
        Dim totalIlsu As Integer = 0
        Dim tilsu As Integer = 0
        Dim tYmd As String
        Dim tEymd As String = ""

        Try
            sqlQ = $" 
        SELECT jr_ymd, jr_chojae, COUNT(*) AS cnt FROM {jrTbl}  
        WHERE jr_saup = @Saup
        AND jr_weibgu = @Weibgu
        AND jr_chart = @Chart  
        AND jr_yuhyung = @Yuhyung
        AND ( jr_chojae < '8' OR jr_chojae = 'E' )
        AND jr_ymd >= @Fymd
        AND jr_ymd <= @Lymd "
            sqlQ = sqlQ & "
        AND jr_dc <> '1'
        GROUP BY jr_ymd, jr_chojae
        ORDER BY jr_ymd ASC, jr_chojae ASC "
            Dim jrList = DpQuery(Of Jr)(myCon, sqlQ, New With {
                        .Saup = Saup, .Weibgu = Weibgu, .Chart = Chart, .Yuhyung = Yuhyung, .Fymd = Fymd, .Lymd = Lymd}, dbName)
            If jrList Is Nothing OrElse jrList.Count < 1 Then
                Return 0
            End If

            For Each tjr As Jr In jrList
                tChojae = Trim(tjr.Chojae)
                tYmd = Trim(tjr.Ymd)

                tilsu = 0
                ' Rows are sorted by date, so a date that differs from the previous row's date
                ' marks a new day. Each day is counted once, no matter how many codes it has.
                If Trim(tEymd) <> Trim(tYmd) Then
                    tilsu = 1
                    tEymd = Trim(tYmd)
                End If

                Select Case UCase(tChojae)
                    Case "3", "4"
                        icuIlsu += 1
                    Case "5", "6"
                        isoIlsu += 1
                    Case "E"
                        lastRoomIlsu += 1
                End Select
                totalIlsu += tilsu
            Next

            Return totalIlsu
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Walks each month from Symd to Eymd and adds the period's totals to itR. The adds happen only
    ''' after the loop completes, so a throw anywhere leaves itR untouched apart from the logged
    ''' message.
    ''' </summary>
    Public Sub ibwonTermCalculate(ByRef itR As ittRecord, ByVal Saup As String, ByVal Symd As String,
                                   ByVal Eymd As String, ByVal Yuhyung As String,
                                   Optional nwDrg As Boolean = False, Optional chungTrue As Boolean = False,
                                   Optional tHanbang As Boolean = False)
        Dim tStartYm As String
        Dim tYear As Integer
        Dim tMonth As Integer
        Dim ilsu As Integer = 0
        Dim icuilsu As Integer = 0
        Dim isoilsu As Integer = 0
        Dim tilsu As Integer
        Dim calIlsu As Integer = 0
        Dim monthStartymd As String = ""
        Dim monthEndymd As String = ""
        Dim naeYear As Integer = 0
        Dim wDrgilsu As Integer = 0
        Dim dbName As String
        Dim lastRoomIlsu As Integer = 0

        Try
            tStartYm = Left(Symd, 6)
            Do While Trim(tStartYm) <= Left(Eymd, 6)
                tYear = Left(tStartYm, 4)
                tMonth = Mid(tStartYm, 5, 2)

                dbName = WSREC.JinryoDir & Saup
                If tHanbang Then dbName = WSREC.MisDir & Saup
                Dim tbl As String = "jr" & tStartYm
                ' When chungTrue is set and Setup4 is "Y", the counts are read from the cjr tables
                ' instead of the jr tables.
                If chungTrue And UCase(Trim(WSREC.Setup4)) = "Y" Then
                    tbl = "cjr" & tStartYm
                End If
                clsCalcModule.monthTermSeek(tStartYm, Symd, Eymd, monthStartymd, monthEndymd)
                calIlsu = 0
                ' calIlsu is the inclusive calendar length of the month slice. Example: a slice
                ' from 20240125 to 20240131 gives 7. naeYear sums these lengths across all months.
                calIlsu = DateDiff(DateInterval.Day,
                                   CDate(Format$(myVal(monthStartymd), "0000-00-00")),
                                   CDate(Format$(myVal(monthEndymd), "0000-00-00")), vbSunday) + 1
                naeYear += calIlsu
                tilsu = monthTermCalculate(dbName, tbl, Saup, "1", itR.Chart, Yuhyung, monthStartymd, monthEndymd, "", icuilsu, isoilsu, lastRoomIlsu)
                ilsu += tilsu
                ' When Symd is 20150715 or later, every month counts toward wDrgilsu. For earlier
                ' periods, only months from 201109 onward count.
                If nwDrg Then
                    If Trim(Symd) >= "20150715" Then
                        wDrgilsu += tilsu
                    ElseIf Trim(tStartYm) >= "201109" Then
                        wDrgilsu += tilsu
                    End If
                End If

                tMonth += 1
                If tMonth > 12 Then
                    tYear += 1
                    tMonth = 1
                End If
                tStartYm = Format$(tYear, "0000") & Format$(tMonth, "00")
            Loop

            ' Both branches leave ilsu equal to naeYear. So Ibwonilsu grows by the calendar length
            ' of the period, while the row-based day counts feed only wDrgilsu.
            If ilsu < naeYear Then
                ilsu += (naeYear - ilsu)
            ElseIf ilsu > naeYear Then
                ilsu -= (ilsu - naeYear)
            End If

            itR.Ibwonilsu += ilsu
            itR.Icuilsu += icuilsu
            itR.Isoilsu += isoilsu
            itR.wDrgIlsu += wDrgilsu
            itR.lastRoomIlsu += lastRoomIlsu
        Catch ex As Exception
            ErrLog2(ex.Message, True)
        End Try
    End Sub

End Class
