' Computes treatment charges for one subject over a start-to-end period and passes the results on
' for review. jinryoCalculateStart loads patient and, for inpatients, admission data through a
' clsCalculate instance, then walks the period one month at a time, reading that month's treatment
' rows in date order. Rows are collected into a per-day record, and changeDayCheck decides when a
' day is complete. A complete day is then priced, added to the totals and handed to
' simsaStructureSetting. The shared rvCalculateStructure carries state across all months, and
' reviewTableInsert runs once at the end only if any month had rows.
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon
Imports pelnodexModCommon.modCommon
Imports MySql.Data.MySqlClient

''' <summary>
''' Stateless apart from the clsCalculate instance that jinryoCalculateStart creates; all per-run
''' state lives in that call's locals.
''' </summary>
Public Class clsCalculateDetail

    '진료계산 시작
    Public Function jinryoCalculateStart(ByRef rvslS As rvSubjectListStructure) As Boolean

        ' Accumulates everything for this run: patient, admission, flag and dataset records, plus
        ' the day counters that the monthly loop increments.
        Dim rvcS As New rvCalculateStructure
        Dim nowDate As String
        Dim nowY As Integer
        Dim nowM As Integer
        Dim nowYM As String, nowBunhoTable As String
        Dim rYmd As String
        Dim tusukYymm As String
        Dim ocsushinYymm As String
        Dim chuljeTable As String
        Dim bunryu As String
        Dim qSql As String
        Dim jdRs As DataTable, oneRs As DataRow
        Dim cdRs As calculateDateRecord
        ' sw_1 holds changeDayCheck's result for the previous row, so the next row knows whether
        ' it starts a fresh day record.
        Dim sw_1 As Boolean = False
        Dim swIlsu As Boolean = False
        Dim swKibon As Boolean = False
        Dim swBubwi As Boolean = False
        Dim swChehum As Boolean = False
        Dim calc As New clsCalculate
        Dim jsR() As jsRecord
        Dim readIndex As Integer
        Dim inx As Integer = 0
        Dim syymm As String = ""
        Dim eyymm As String = ""
        ' Set once any month returns rows; it gates reviewTableInsert at the end.
        Dim jdS As Boolean = False
        Dim saveS As Boolean = False
        Dim baby As Integer

        rvcS.Initialize()

        rvcS.rvslS = rvslS

        ' Hands the shared connection and settings records to the calculator before any other calc
        ' method is used.
        calc.dllSetting(myCon, WSREC, WorkRecords, rvcS.rvslS.Hanbang, False, False, False, False, False, False)

        '------------------------------------------------------------------------------
        '환자정보 읽어옴
        '------------------------------------------------------------------------------
        If calc.injukReadFromChart(rvcS.wjR, rvcS.rvslS.Chart, rvcS.rvslS.Yuhyung, rvcS.rvslS.Symd, False, "", False, "", "", "") = False Then Return False

        '------------------------------------------------------------------------------
        '입원정보 찾기
        '------------------------------------------------------------------------------
        If (Trim(rvcS.rvslS.Weibgu) = "1") Then
            If calc.ibwonReadFromChart(rvcS.itR, rvcS.rvslS.itAuto, rvcS.rvslS.chAuto, rvcS.rvslS.Chart, rvcS.rvslS.Ibymd, rvcS.rvslS.Yuhyung, rvcS.wjR.Jumin, rvcS.wjR.Suname, rvcS.rvslS.Kwamok, rvcS.rvslS.hyGubun, rvcS.rvslS.vCode, rvcS.rvslS.itSanghae) = False Then Return False


            ' The period end is compared as an eight-digit yyyymmdd string, so plain string
            ' comparison orders dates correctly.
            If Trim(rvcS.rvslS.Weibgu) = "1" And Trim(rvcS.rvslS.Eymd) >= "20171001" Then


                Dim ys As String


                '15세 이하 청구 분리
                '------------------------------------------------------------------------------------------------------------
                ys = Trim(rvcS.itR.Yuhyung)
                If ys = "04" Or ys = "05" Then


                    ' VB's And binds tighter than Or, so this reads as (type 04 and Gongsang not
                    ' C) or (type 05 and Jongbl 2 or 7).
                    If Trim(rvcS.rvslS.Yuhyung) = "04" And UCase(rvcS.itR.Gongsang) <> "C" Or Trim(rvcS.rvslS.Yuhyung) = "05" And (Trim(rvcS.itR.Jongbl) = "2" Or Trim(rvcS.itR.Jongbl) = "7") Then
                        ' baby is handed to this check; whatever value it holds afterwards is
                        ' compared below, and it is 0 if nothing set it.
                        If calc.childNotSeparateCheck(rvcS.wjR.Jumin, rvcS.rvslS.Yuhyung, rvcS.itR.Gongsang, rvcS.itR.Jongbl, rvcS.rvslS.Symd, rvcS.rvslS.Eymd, baby) Then
                            ' DefaultButton2 makes No the default, so pressing Enter stops the
                            ' calculation.
                            If MsgBox("15세이하 소아입원환자는 아래와 같은경우 청구분리하셔야 합니다.!!" & vbCrLf & "    1. 생후28일이전 이후" & vbCrLf & "    2. 만6세이전 이후" & vbCrLf & "    3. 만16세이전 이후" & vbCrLf & vbCrLf & " 그래도, 계속하시겠습니까?", MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "예 시 상 사 (주)") = MsgBoxResult.No Then
                                Return False
                            End If
                        End If
                        ' This runs whether or not the previous check warned, and flags a period
                        ' that crosses the fixed month boundary in the condition.
                        If baby <= 15 And Microsoft.VisualBasic.Left(rvcS.rvslS.Symd, 6) < "201710" And Microsoft.VisualBasic.Left(rvcS.rvslS.Eymd, 6) >= "201710" Then
                            If MsgBox("15세이하 소아입원환자는 2017년 9월 30일로 청구분리하셔야 합니다.!!" & " 그래도, 계속하시겠습니까?", MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "예 시 상 사 (주)") = MsgBoxResult.No Then
                                Return False
                            End If
                        End If
                    End If
                End If
                '------------------------------------------------------------------------------------------------------------



            End If


        End If

        ' Builds the dataset record that the calculator calls below read from, through rvcS.cdsR
        ' and cdRs.cdsR.
        rvcS.cdsR = calc.calculateDataSetSetting(rvcS.rvslS.Saup, rvcS.rvslS.Weibgu, rvcS.rvslS.Chart, rvcS.itR.Ibymd, rvcS.rvslS.Symd, rvcS.rvslS.Eymd, rvcS.rvslS.Hanbang)

        '------------------------------------------------------------------------------
        '입원이면 기간별 상병내역 찾는다.
        '------------------------------------------------------------------------------
        ReDim jsR(0)
        ' Diseases are read once for the whole period here, except for outpatients when Setup176
        ' is Y or the period starts on or after the cutoff; those are read per row inside the loop
        ' instead.
        If Not (Trim(rvcS.rvslS.Weibgu) = "2" And (UCase(WSREC.Setup176) = "Y" Or Trim(rvcS.rvslS.Symd) >= "20130701")) Then
            calc.skReadFromTerm(jsR, rvcS.rvslS.Saup, rvcS.rvslS.Weibgu, rvcS.rvslS.Chart, rvcS.rvslS.Yuhyung, rvcS.rvslS.Symd, rvcS.rvslS.Eymd, rvcS.itR, rvcS.swR, False, "", "", False, "", "", "", "0")
        End If

        '2013/07/09 추가 진단요양개시 기능
        If Trim(rvcS.rvslS.Weibgu) = "1" And (Trim(rvcS.rvslS.Yuhyung) = "04" Or Trim(rvcS.rvslS.Yuhyung) = "05" Or Trim(rvcS.rvslS.Yuhyung) = "07" Or Trim(rvcS.rvslS.Yuhyung) = "08") And (UCase(WSREC.Setup104) = "Y" And Trim(rvcS.itR.It5) = "1" And (rvcS.itR.It6 = "1" Or rvcS.itR.It6 = "2" Or (Trim(rvcS.itR.Jaboyn) = "4" And rvcS.rvslS.Hanbang)) And IsDate(Format(myVal(rvcS.itR.Chungymd), "0000-00-00")) And IsDate(Format(myVal(rvcS.itR.Ibymd), "0000-00-00")) And Trim(rvcS.itR.Chungymd) >= "20050701") Then

            ' The admission end date is used when present, otherwise the period end.
            Dim mtYmd As String
            mtYmd = Trim(rvcS.itR.Teymd)
            If Trim(mtYmd) = "" Then mtYmd = Trim(rvcS.rvslS.Eymd)

            With rvcS.rvslS
                .ldrgCode = calc.LTCDRGSeek(WorkRecords(rvcS.rvslS.Saup).Yoyangno, rvcS.rvslS.Saup, rvcS.rvslS.Chart, rvcS.rvslS.Yuhyung, rvcS.wjR.Jumin, rvcS.itR.Ibymd, rvcS.itR.Chungymd, mtYmd, jsR, "", "", "", rvcS.rvslS.Hanbang)
                ' A non-blank code from LTCDRGSeek switches Sw5 on for the later calculation
                ' steps.
                If Not (Trim(.ldrgCode) = "") Then rvcS.swR.Sw5 = ("Y")
            End With

        End If

        '------------------------------------------------------------------------------
        ' 2011/09/01 이후 입원의 경우는 영유아 본인일부부담금 안함.
        '------------------------------------------------------------------------------
        If Trim(rvcS.rvslS.Weibgu) = "1" And UCase(WSREC.Setup238) = "Y" And Trim(rvcS.itR.Chungymd) >= Trim(WSREC.Setup239) And (Trim(rvcS.rvslS.Yuhyung) = "04" Or Trim(rvcS.rvslS.Yuhyung) = "05") And Trim(rvcS.itR.It5) = "1" Then
            '2011/09/01 이전
            If Trim(rvcS.itR.Chungymd) < "20110901" Then
                ' Sw18 is later passed into ibwonIlsuCalculate, so it must be set before the day
                ' count below.
                rvcS.swR.Sw18 = "Y"
            Else
                ' With And binding tighter than Or, this means (Setup104 not Y and It6 = 1) or
                ' (Setup104 Y, It6 = 9 and Chungymd on or after the later cutoff).
                If UCase(WSREC.Setup104) <> "Y" And Trim(rvcS.itR.It6) = "1" Or UCase(WSREC.Setup104) = "Y" And Trim(rvcS.itR.It6) = "9" And Trim(rvcS.itR.Chungymd) >= "20160901" Then
                    rvcS.swR.Sw18 = "Y"
                End If
            End If
        End If

        '------------------------------------------------------------------------------
        '입원의 경우 총입원일수, 당월입원일수 계산
        '------------------------------------------------------------------------------
        If Trim(rvcS.itR.Ibymd) <> "" Then
            ' Inside the outer parentheses, the type 05 and Kwamok 03 tests attach only to the
            ' third alternative. In practice the day count runs when the period start differs from
            ' It10 or Ibymd, as each branch specifies.
            If Trim(rvcS.rvslS.Weibgu) = "1" And ((Trim(rvcS.itR.It10) >= "20080301" And (Trim(rvcS.itR.It10) <> Trim(rvcS.rvslS.Symd))) Or (Trim(rvcS.itR.It10) < "20080301" And (Trim(rvcS.itR.Ibymd) <> rvcS.rvslS.Symd)) Or (Trim(rvcS.itR.It10) < "20080301" And (Trim(rvcS.itR.It10) <> Trim(rvcS.rvslS.Symd))) And Trim(rvcS.rvslS.Yuhyung) = "05" And Trim(rvcS.itR.Kwamok) = "03") Then
                ' Jaboyn values below "1", including blank, allow the count.
                If Trim(rvcS.itR.Jaboyn) < "1" Then
                    Call calc.ibwonIlsuCalculate(rvcS.itR, rvcS.rvslS.Symd, rvcS.rvslS.Eymd, rvcS.rvslS.Saup, rvcS.swR.Sw18, False, rvcS.rvslS.Hanbang, rvcS.cdsR)
                End If
            End If
        End If
        '------------------------------------------------------------------------------
        '수탁기관 지정부호 찾기
        '------------------------------------------------------------------------------
        rvcS.suJungji = calc.sutakJungjiSeek(rvcS.rvslS.Saup)
        ' The flags record carries the Hanbang choice into the per-day records copied from it.
        rvcS.swR.Hanbang = rvcS.rvslS.Hanbang

        '------------------------------------------------------------------------------
        'set 당월 From ~ To
        '------------------------------------------------------------------------------
        nowDate = rvcS.rvslS.Symd
        ' Year and month are kept as integers so the month can be advanced arithmetically at the
        ' bottom of the loop.
        nowY = CInt(Val(Left(nowDate, 4)))
        nowM = CInt(Val(Mid(nowDate, 5, 2)))

        ' Fixed six-digit yyyymm strings compare correctly as text, so the loop covers every month
        ' from start to end inclusive.
        Do While Left(nowDate, 6) <= Left(rvcS.rvslS.Eymd, 6)

            ' Each month has its own tables: jr plus yyyymm for rows, jy or ji plus yyyymm passed
            ' to jyReadDate, and kb plus yyyymm passed to kbReadDate.
            nowBunhoTable = "jr" & Left(nowDate, 6)
            tusukYymm = "jy" & Left(nowDate, 6)
            If Trim(rvcS.rvslS.Weibgu) = "1" And UCase(WSREC.Setup204) = "Y" Then
                tusukYymm = "ji" & Left(nowDate, 6)
            End If

            '2012.08.24    수정
            ocsushinYymm = "kb" & Left(nowDate, 6)

            ' The schema name is the directory setting followed by Saup; Hanbang uses MisDir
            ' instead of JinryoDir.
            chuljeTable = WSREC.JinryoDir & rvcS.rvslS.Saup
            If rvcS.rvslS.Hanbang Then chuljeTable = WSREC.MisDir & rvcS.rvslS.Saup

            '2013.07.17    수정
            If rvcS.rvslS.Hanbang Then
                bunryu = "hjinryo"
            Else
                bunryu = "jinryo"
            End If

            ' A month is processed only when TableExist returns True for both the row table and
            ' the tusukYymm table; otherwise the loop moves on to the next month.
            If TableExist(myCon, bunryu, chuljeTable, nowBunhoTable, False) Then
                If TableExist(myCon, bunryu, chuljeTable, tusukYymm, False) Then
                    Call TableCreate(myCon, bunryu, chuljeTable, nowBunhoTable)
                    Call TableCreate(myCon, bunryu, chuljeTable, tusukYymm)

                    '해당월의 from ~ to 일자 찾기
                    Call clsCalcModule.monthTermSeek(Left(nowDate, 6), rvcS.rvslS.Symd, rvcS.rvslS.Eymd, syymm, eyymm)

                    '진료테이블에서 해당월의 자료를 날짜순으로 찾는다.
                    sw_1 = False

                    ' Cleared for each month, so the first row of every month counts as a new
                    ' treatment day.
                    rYmd = ""
                    ' Every value placed in the SQL text goes through sqlEscape; the table names
                    ' are built from settings and the month.
                    qSql = " SELECT * FROM " & chuljeTable & "." & nowBunhoTable & " "
                    qSql = qSql & " WHERE jr_saup = '" & sqlEscape(rvcS.rvslS.Saup) & "' "
                    qSql = qSql & " AND jr_weibgu = '" & sqlEscape(rvcS.rvslS.Weibgu) & "' "
                    qSql = qSql & " AND jr_chart = '" & sqlEscape(rvcS.rvslS.Chart) & "' "
                    qSql = qSql & " AND jr_yuhyung = '" & sqlEscape(rvcS.rvslS.Yuhyung) & "' "
                    '외래인 경우에는 진찰을 선택한 경우에는 진찰만 계산, 그외에는 진찰만 제외
                    If Trim(rvcS.rvslS.Weibgu) = "2" Then
                        ' For outpatients, a chosen Jinchal filters rows only in merge mode,
                        ' meaning Local is M or kSetup28 is Y.
                        If (UCase(Trim(WSREC.Local)) = "M" Or UCase(Trim(WorkRecords(rvcS.rvslS.Saup).kSetup28)) = "Y") And Trim(rvcS.rvslS.Jinchal) <> "" Then
                            qSql = qSql & " AND jr_jinchal = '" & sqlEscape(rvcS.rvslS.Jinchal) & "' "
                        End If
                    Else
                        ' For type 05 inpatients, Kwamok 03 without Jaboyn 2 keeps only Kwamok 03
                        ' rows, and the reverse combination excludes them.
                        If Trim(rvcS.itR.Kwamok) = "03" And Trim(rvcS.rvslS.Yuhyung) = "05" And Trim(rvcS.itR.Jaboyn) <> "2" Then
                            qSql = qSql & " AND jr_kwamok = '03' "
                        ElseIf Trim(rvcS.itR.Kwamok) <> "03" And Trim(rvcS.rvslS.Yuhyung) = "05" And Trim(rvcS.itR.Jaboyn) = "2" Then
                            qSql = qSql & " AND jr_kwamok <> '03' "
                        End If
                    End If
                    qSql = qSql & " AND jr_ymd >= '" & sqlEscape(syymm) & "' "
                    qSql = qSql & " AND jr_ymd <= '" & sqlEscape(eyymm) & "' "

                    '------------------------------------------------------------------------------------------------------------------
                    '2015년 4월부터 외래 본인부담율 다르므로 수정
                    '------------------------------------------------------------------------------------------------------------------
                    If Trim(rvcS.rvslS.Weibgu) = "2" And UCase(WSREC.Setup122) = "Y" And UCase(WSREC.Setup189) = "Y" And _
                       (Trim(rvcS.rvslS.Yuhyung) = "04" Or Trim(rvcS.rvslS.Yuhyung) = "05") Then
                        ' A bohunGubun of 00 applies no filter.
                        If Trim(rvcS.rvslS.bohunGubun) <> "00" Then
                            qSql = qSql & " AND jr_bohungubun = '" & sqlEscape(rvcS.rvslS.bohunGubun) & "' "
                        End If
                    End If
                    '------------------------------------------------------------------------------------------------------------------

                    'DC 처리
                    qSql = qSql & " AND jr_dc <> '1' "

                    ' Ascending date order is required: the rYmd comparisons and changeDayCheck's
                    ' look-ahead both assume rows of the same date sit next to each other.
                    qSql = qSql & " ORDER BY jr_ymd ASC "

                    jdRs = My_SELECT(myCon, qSql, WSREC.DBDir)

                    If jdRs.Rows.Count < 1 Then
                        jdRs = Nothing
                    Else
                        jdS = True
                        inx = 0
                        For readIndex = 0 To jdRs.Rows.Count - 1
                            ' Lets the UI process messages between rows of a long month.
                            System.Windows.Forms.Application.DoEvents()

                            oneRs = jdRs.Rows(readIndex)

                            inx = inx + 1

                            nowYM = Trim(oneRs("jr_ymd") & "")

                            ' In merge mode, rows that share a date build up in one cdRs and keep
                            ' the switch values. A reset happens when the date changes, when merge
                            ' mode is off, or when the previous row closed a day (sw_1).
                            If Not (Trim(rYmd) = Trim(nowYM) And (UCase(Trim(WSREC.Local)) = "M" Or UCase(Trim(WorkRecords(rvcS.rvslS.Saup).kSetup28)) = "Y")) Or sw_1 = True Then
                                cdRs.Initialize()
                                swIlsu = False
                                swKibon = False
                                swBubwi = False
                                swChehum = False
                                saveS = False
                            End If

                            ' Counts distinct dates. For example, rows dated 03, 03, 05 add 2,
                            ' because the second 03 row matches rYmd.
                            If Trim(rYmd) <> Trim(nowYM) And Trim(rvcS.itR.Jaboyn) < "1" Then rvcS.jinryoIlsu = rvcS.jinryoIlsu + 1

                            ' *** 해당월의 계산일자 변수 설정 ***
                            cdRs.suJungji = rvcS.suJungji

                            ' *** 진료내역 읽음 ***
                            cdRs.jrR = calc.jrReadFromRs(oneRs, rvcS.wjR.Jumin, rvcS.itR, False, chuljeTable, nowBunhoTable, rvcS.cdsR)

                            ' *** 1인 2과 체크 ***
                            If calc.doctorValidateCheck(cdRs.jrR, False, rvcS.cdsR.baseDS) = False Then
                                jdRs = Nothing
                                Return False
                            End If

                            ' *** 건강보험 세팅 ***
                            cdRs.kbysR = calc.kibonRead(cdRs.jrR.Saup, cdRs.jrR.Ymd, cdRs.jrR.Yuhyung, rvcS.rvslS.Hanbang, False, rvcS.cdsR.baseDS)

                            ' *** 기관 기본 정보 세팅 ***
                            cdRs.hinfoR = calc.hospitalInfoRead(cdRs.jrR.Saup, cdRs.jrR.Ymd, rvcS.cdsR.baseDS)

                            '----------------------------------------------------------------------
                            '해당월의 상병 내역을 읽어오고
                            '해당월의 계산일자가 말일자를 지났으면 skCheck 프로시저로 간다.
                            '----------------------------------------------------------------------
                            '- 외래 조건 -
                            If Trim(cdRs.jrR.Weibgu) = "2" And (UCase(WSREC.Setup176) = "Y" Or Trim(cdRs.jrR.Ymd) >= "20130701") Then
                                ' This is the per-row disease read that the period-wide read
                                ' skips: it resets jsR and reads only this row's date and Jinchal.
                                ReDim jsR(0)
                                calc.skReadFromTerm(jsR, rvcS.rvslS.Saup, rvcS.rvslS.Weibgu, rvcS.rvslS.Chart, rvcS.rvslS.Yuhyung, cdRs.jrR.Ymd, cdRs.jrR.Ymd, rvcS.itR, rvcS.swR, False, "", "", False, cdRs.jrR.Jinchal, "", "", "0")
                            End If

                            '2013/08/05 추가
                            If Trim(cdRs.jrR.Weibgu) = "1" And Trim(cdRs.jrR.trustJinryo) = "1" Then
                                calc.trustDiseaseRead(jsR, cdRs.jrR.Saup, cdRs.jrR.Weibgu, cdRs.jrR.Chart, cdRs.jrR.Yuhyung, cdRs.jrR.Jinchal, cdRs.jrR.Ymd, rvcS.itR, rvcS.swR, cdRs.jrR.Sex, False, "", False, "")
                            End If

                            'call calculate_total_con.asp 소스의 양방인 경우 save 처리 소스

                            ' *** 해당월의 계산일자 변수 설정 ***
                            cdRs.cdsR = rvcS.cdsR
                            cdRs.ldrgCode = rvcS.rvslS.ldrgCode
                            cdRs.jsR = jsR

                            calc.patientConditionCheck(cdRs, rvcS.swR, rvcS.wjR, rvcS.itR, False, False)
                            cdRs.swR.Hanbang = rvcS.rvslS.Hanbang

                            ' Takes the Gongsang value from the flags record after
                            ' patientConditionCheck, the last call in this loop that receives
                            ' rvcS.swR.
                            rvcS.rvslS.Gongsang = rvcS.swR.Gongsang

                            ' Filled only while empty, so the first row decides the Jinchal for
                            ' the rest of the run.
                            If Trim(rvcS.rvslS.Jinchal) = "" Then
                                If Trim(rvcS.rvslS.Weibgu) = "1" Then
                                    rvcS.rvslS.Jinchal = rvcS.itR.Jinchal
                                Else
                                    rvcS.rvslS.Jinchal = cdRs.jrR.Jinchal
                                End If
                            End If

                            ' The order matters: automatic items are inserted first, then the
                            ' date's detail rows are read into the same day record.
                            If rvcS.rvslS.Hanbang Then
                                Call calc.autoSugaInsertH(cdRs, rvcS.wjR, rvcS.itR, swKibon, swBubwi, swChehum, False, saveS, False)
                                Call calc.jyReadDateH(cdRs, chuljeTable, tusukYymm, rvcS.itR, swIlsu, False, "", False, "", "0")
                            Else
                                Call calc.autoSugaInsert(cdRs, rvcS.wjR, rvcS.itR, swKibon, swBubwi, swChehum, False, saveS, False, False, False)
                                Call calc.jyReadDate(cdRs, chuljeTable, tusukYymm, rvcS.itR, swIlsu, False, "", False, "", "0")

                                '2016.02.26    추가
                                If Trim(cdRs.jrR.Weibgu) = "1" And Trim(cdRs.jrR.trustJinryo) = "1" Then
                                    Call calc.trustTreatmentRead(cdRs, rvcS.itR, False, "", False, "")
                                End If
                                '종료....

                                If UCase(cdRs.swR.Cherbang) = "Y" Then

                                    ' Runs only when the flags for this day mark Cherbang as Y.
                                    Call calc.kbReadDate(cdRs, chuljeTable, ocsushinYymm)
                                End If
                            End If

                            ' The look-ahead needs readIndex and the whole table, because whether
                            ' a day ends depends on the next row.
                            sw_1 = changeDayCheck(jdRs, readIndex, cdRs.jrR.Saup, cdRs.jrR.Weibgu, cdRs.jrR.Yuhyung, cdRs.jrR.Ymd, cdRs.jrR.Kwamok)
                            If sw_1 Then
                                '-----------------------------------------------------------------------
                                '일자변경 자동수가 실행 및 저장
                                '-----------------------------------------------------------------------
                                If rvcS.rvslS.Hanbang Then
                                    If UCase(Trim(cdRs.swR.Sahoiyn)) <> "Y" Then
                                        Call calc.actionSugaAddH(cdRs, rvcS.itR, rvcS.mediIlsu)
                                    End If

                                    Call calc.calculateReadyH(cdRs, rvcS.wjR, rvcS.itR, False)
                                Else
                                    ' Action items are skipped when Sw1 is Y, or when Tusukyn is Y
                                    ' while Setup35 is not Y.
                                    If UCase(Trim(cdRs.swR.Sw1)) <> "Y" And Not (UCase(Trim(cdRs.swR.Tusukyn)) = "Y" And UCase(Trim(WSREC.Setup35)) <> "Y") Then
                                        If UCase(Trim(cdRs.swR.Npyn)) = "Y" Then
                                            Call calc.npActionSugaAdd(cdRs, rvcS.wjR, rvcS.itR, False)
                                        Else
                                            If UCase(Trim(cdRs.swR.Sahoiyn)) <> "Y" Then Call calc.actionSugaAdd(cdRs, rvcS.itR, rvcS.mediIlsu, False)
                                        End If
                                    End If

                                    ' calculateReady runs before treatmentAdd and diseaseAdd,
                                    ' which take parts of cdRs.
                                    Call calc.calculateReady(cdRs, rvcS.wjR, rvcS.itR, False, "0")
                                End If


                                Call calc.treatmentAdd(cdRs.jrR, cdRs.swR, cdRs.trR, cdRs.jyR, False, "0")
                                Call calc.diseaseAdd(cdRs.dsR, cdRs.jsR)
                                Call simsaStructureSetting(rvcS, cdRs, calc)
                            End If

                            ' Remembers this row's date for the new-day tests on the next row.
                            rYmd = nowYM
                        Next

                        jdRs = Nothing
                    End If
                End If
            End If
            ' Advances to the first day of the next month; month 12 rolls to month 1 of the
            ' following year, giving year followed by 0101.
            nowM = nowM + 1
            If nowM > 12 Then
                nowY = nowY + 1
                nowM = 1
            End If

            nowDate = Format(nowY, "0000") & Format(nowM, "00") & "01"
        Loop

        '2010/11/10 추가
        If Trim(rvcS.rvslS.Weibgu) = "1" And Trim(rvcS.rvslS.Yuhyung) = "05" Then
            ' For inpatient type 05, the count that actionSugaAdd accumulated is also stored as
            ' toyakIlsu.
            rvcS.toyakIlsu = rvcS.mediIlsu
        End If

        ' Released after the loop; the calls below do not go through calc.
        calc = Nothing

        '2015.10.22 추가
        If jdS Then
            reviewTableInsert(rvcS)
        End If

        Return True

    End Function

    Private Shared Function sqlEscape(ByVal value As String) As String
        ' Appending an empty string turns Nothing into an empty string before
        ' MySqlHelper.EscapeString escapes the quote and backslash characters.
        Return MySqlHelper.EscapeString(value & "")
    End Function

    '일자변경이 되었는지 확인한다.
    Private Function changeDayCheck(ByVal dT As DataTable, ByVal Inx As Integer, ByVal Saup As String, ByVal Weibgu As String, ByVal Yuhyung As String, ByVal Ymd As String, ByVal Kwamok As String) As Boolean

        ' Starts as False, which is the result when an inpatient row is followed by a row with the
        ' same date.
        Dim sw As Boolean

        If UCase(Trim(WSREC.Local)) = "M" Or UCase(Trim(WorkRecords(Saup).kSetup28)) = "Y" Then
            ' The last row of the month always closes its day.
            If dT.Rows.Count - 1 = Inx Then
                sw = True
            Else
                Dim oneR As DataRow = dT.Rows(Inx + 1)

                '2016.12.30    수정    일자와 화병코드 순서데로 읽을 때
                If Trim(Ymd) <> Trim(oneR("jr_ymd") & "") Then
                    ' A change of date in the next row closes the day; this needs the rows in date
                    ' order.
                    sw = True
                ElseIf Trim(Weibgu) = "2" And Trim(Yuhyung) = "05" And Trim(Kwamok) = "03" And Trim(oneR("jr_kwamok") & "") <> "03" Then
                    sw = True
                ElseIf Trim(Weibgu) = "2" And Trim(Yuhyung) = "05" And Trim(Kwamok) <> "03" And Trim(oneR("jr_kwamok") & "") = "03" Then
                    sw = True
                ElseIf Trim(Weibgu) = "2" Then
                    sw = True
                End If
            End If
        Else
            sw = True
        End If

        Return sw

    End Function

End Class
