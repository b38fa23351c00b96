' Works out admission-day counts for one stay record by reading the earlier stay segments held in
' in-memory tables and adding the results into the ByRef itR record. ibwonIlsuCalculateDS picks
' the segments and fixes each one's end date, then passes each segment to ibwonTermCalculateDS.
' That method counts treatment dates through jinryoTermCalculateDS and matches the total to the
' calendar span. For type "07" segments, bedGradeIlsuSeekDS adds bed-grade days. The itR counters
' are only added to here, so they must be zeroed before the first call.
Imports System.Data.OleDb
Imports System.Math
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon
Imports pelnodexModCommon.clsCalcModule
Imports pelnodexModels.clsModels

Partial Public Class clsCalculate

#Region "입원일수(origin : ibwonDR.vb)"
    '----------------------------------------------------------------------------
    ' Procedure  : ibwonIlsuCalculateDS
    ' Description: 입원기간에 대한 입원일수 SELECT
    '              새로운 입원일수 계산시점은 100805 보건복지부 개정일 이전과 이후로 분리됨.
    '----------------------------------------------------------------------------
    Public Function ibwonIlsuCalculateDS(cdsR As calculateDataSetRecord, ByRef itR As ittRecord,
                                         Symd As String, Eymd As String, Saup As String, Optional Sw18 As String = "N",
                                         Optional chungTrue As Boolean = False, Optional tHanbang As Boolean = False) As Boolean
        ' This is the "itt" table object held by cdsR, not a copy, and it is disposed on each
        ' normal exit path.
        Dim oJub As DataTable = cdsR.ibwonDS.Tables("itt")
        Dim Ss, Ssymd, Seymd, SYuhyung, SEtc4 As String
        Dim SwNewSilType As Boolean = False
        Try
            '----- 100801 & 100805 입원일수 계산방식 변경에 따른 조건문....
            If Trim(itR.It10) >= "20080301" Or (Trim(itR.It10) < "20080301" And
                                  Trim(itR.Yuhyung) = "05" And Trim(itR.Kwamok) = "03") Then
                Ss = String.Format(" it_fymd = '{0}' AND ch_startymd < '{1}' AND ch_jabo < '1' ",
                    itR.It10,
                    Symd)
            Else
                Ss = String.Format(" it_ibymd = '{0}' AND ch_startymd < '{1}' AND ch_jabo < '1' ",
                    itR.Ibymd,
                    Symd)
            End If

            ' Only segments that start before Symd are selected, and they are visited latest
            ' first.
            Dim FoundRows = oJub.Select(Ss, " ch_startymd DESC ")
            ' If there is no earlier segment, the result is False and itR is left unchanged.
            If FoundRows.Count = 0 Then
                ibwonIlsuCalculateDS = False
            Else
                For Each dr As DataRow In FoundRows
                    Ssymd = Trim(dr.Item("ch_startymd") & "")
                    Seymd = Trim(dr.Item("ch_endymd") & "")
                    SYuhyung = Trim(dr.Item("ch_yuhyung") & "")
                    SEtc4 = Trim(dr.Item("ch_etc4") & "")

                    ' An unreadable start date stops the whole run with False. Totals already
                    ' added to itR by earlier rows stay in place.
                    If Not IsDate(Format(myVal(Ssymd), "0000-00-00")) Then
                        oJub.Dispose()
                        oJub = Nothing

                        ibwonIlsuCalculateDS = False

                        Exit Function
                    End If
                    ' Symd is converted into a Date so that the day before it can be computed
                    ' below.
                    Dim Sd As Date = Format(myVal(Symd), "0000-00-00")
                    ' An open-ended segment is closed on the day before Symd. For example, Symd
                    ' 20150710 gives Seymd 20150709.
                    If Trim(Seymd) = "" Then
                        Seymd = Format(DateAdd(DateInterval.Day, -1, Sd), "yyyyMMdd")
                    End If

                    If Not IsDate(Format(myVal(Seymd), "0000-00-00")) Then
                        oJub.Dispose()
                        oJub = Nothing

                        ibwonIlsuCalculateDS = False
                        Exit Function
                    End If
                    ' An end date on or after Symd is clamped to the day before Symd.
                    If Trim(Seymd) >= Trim(Symd) Then
                        '----- 150701 종료일이 계산종료일보다 큰 경우가 많아 조건절 추가함....
                        Seymd = Format(DateAdd(DateInterval.Day, -1, Sd), "yyyyMMdd")
                    End If

                    ' The flag is reset for each segment, so it is only set when Sw18 is "Y".
                    SwNewSilType = False
                    If UCase(Sw18) = "Y" Then
                        '150401 - 2015. 4월 DRG제도 적용후 정액의 경우 첫일로부터 90일 경과여부에 따라 환자구분을
                        '               변경하므로 첫일로 부터 90일 경과여부를 따져야함.
                        SwNewSilType = wDRGTermSeek(itR.Ibymd, Ssymd, SEtc4, itR.wdrgFirstDate)
                    End If

                    ' Adds this segment's days straight into itR.
                    ibwonTermCalculateDS(cdsR, itR, Saup, Ssymd, Seymd, SYuhyung, SwNewSilType, chungTrue, tHanbang)

                    ' Bed-grade days are counted only for type "07" segments, and only when the
                    ' site's kSetup4 setting is not "Y".
                    If Trim(SYuhyung) = "07" And UCase(WorkRecords(Saup).kSetup4) <> "Y" Then
                        itR.bedGradeIlsu = bedGradeIlsuSeekDS(cdsR, itR.Chart, itR.Ibymd, Ssymd, Seymd, itR.bedGradeIlsu)
                    End If
                Next

                ibwonIlsuCalculateDS = True
            End If

            oJub.Dispose()
            oJub = Nothing
        Catch ex As Exception
            ' Any exception is logged and gives False. Additions made before the failure remain in
            ' itR.
            ErrLog2(ex.Message, True)
            ibwonIlsuCalculateDS = False
        End Try
    End Function

    '----------------------------------------------------------------------------
    ' Procedure  : ibwonTermCalculate
    ' Description: 입원기간에 대한 입원일수 계산총괄 Routine
    '----------------------------------------------------------------------------
    Public Sub ibwonTermCalculateDS(cdsR As calculateDataSetRecord, ByRef itR As ittRecord,
                                    Saup As String, Symd As String, Eymd As String, Yuhyung As String,
                                    Optional nwDrg As Boolean = False,
                                    Optional chungTrue As Boolean = False, Optional tHanbang As Boolean = False)
        Dim Total As Integer = 0
        Dim icuIlsu As Integer = 0
        Dim SoIlsu As Integer = 0
        Dim wDrgIlsu As Integer = 0
        Try
            ' This is the inclusive calendar span. For example, 20150701 to 20150709 gives 8 + 1 =
            ' 9.
            Dim fymdIlsu As Integer = DateDiff("d", Format(Val(Symd), "0000-00-00"), Format(Val(Eymd), "0000-00-00")) + 1
            ' Counts inpatient ("1") treatment dates. The ICU and isolation counts come back
            ' through the ByRef arguments.
            Total = jinryoTermCalculateDS(cdsR, Saup, "1", itR.Chart, Yuhyung, Symd, Eymd, "", icuIlsu, SoIlsu)

            ' Both branches add the same amount, so the DRG days grow only for segments starting
            ' on or after 20110901.
            If nwDrg = True Then
                If Trim(Symd) >= "20150715" Then
                    wDrgIlsu = wDrgIlsu + Total
                ElseIf Trim(Symd) >= "20110901" Then
                    wDrgIlsu = wDrgIlsu + Total
                End If
            End If

            ' Either branch leaves Total equal to fymdIlsu. For example, a count of 7 or 11
            ' against a span of 9 both become 9. So admission days follow the calendar, while the
            ' treatment count only feeds the DRG, ICU and isolation figures.
            If Total < fymdIlsu Then
                Total += fymdIlsu - Total
            ElseIf Total > fymdIlsu Then
                Total -= (Total - fymdIlsu)
            End If

            ' All four additions happen after every step has succeeded, so an exception adds
            ' nothing.
            itR.Ibwonilsu += Total
            itR.Icuilsu += icuIlsu
            itR.Isoilsu += SoIlsu
            itR.wDrgIlsu += wDrgIlsu
        Catch ex As Exception
            ErrLog2(ex.Message, True)
        End Try
    End Sub

    Private Function jinryoTermCalculateDS(cdsR As calculateDataSetRecord,
                                           Saup As String, Weibgu As String, Chart As String, Yuhyung As String, Fymd As String, Lymd As String,
                                           whereStr As String, ByRef icuIlsu As Integer, ByRef isoIlsu As Integer) As Integer
        Dim oJub As DataTable
        Dim Scojae As String = ""
        Dim Total As Integer = 0
        Dim icntInCal As Integer = 0

        oJub = cdsR.jinryoDS.Tables("jr")
        ' An empty treatment table returns 0 and leaves the ICU and isolation counts untouched.
        If oJub.Rows.Count = 0 Then
            jinryoTermCalculateDS = 0
            Exit Function
        End If

        Dim oDs As DataTable = Nothing
        Try
            '160101 - 요양기관 소재지 변경 심평원 자료와 불일치 사항 정비로 코드 replace함...
            Dim Results = From Jr In oJub.AsEnumerable
                          Where Trim(Jr.Item("jr_saup")) = Saup And Trim(Jr.Item("jr_weibgu")) = Weibgu And Trim(Jr.Item("jr_chart")) = Chart And
                                Trim(Jr.Item("jr_yuhyung")) = Yuhyung And
                                Trim(Jr.Item("jr_ymd")) >= Fymd And Trim(Jr.Item("jr_ymd")) <= Lymd
                          Group By Chojae = Jr.Item("jr_chojae"), Ymd = Jr.Item("jr_ymd") Into Group
                          Select jr_chojae = Chojae,
                                 cnt = (From t In Group Select t.Field(Of String)("jr_ymd") Distinct).Count()

            ' The query above keeps rows for this site, chart and type within Fymd..Lymd, grouped
            ' by chojae code and date. Each cnt is therefore 1, and a date recorded under two
            ' chojae codes counts twice.
            Dim FoundRows = From Jr In Results
                            Order By Jr.jr_chojae

            ' Turns the query result into a DataTable so it can be read row by row below.
            oDs = LINQToDataTable(FoundRows)

            If oDs.Rows.Count = 0 Then
                jinryoTermCalculateDS = 0
                Exit Function
            End If

            For Each dr As DataRow In oDs.Rows
                Scojae = Trim(dr.Item("jr_chojae") & "")
                icntInCal = dr.Item("cnt")  'DRG 계산시 본인부담금총액에 대한 당해년월의 합은 제외를 위한 count....
                ' Codes "3" and "4" count as ICU days and "5" and "6" as isolation days. Every
                ' code, including these, also adds to Total.
                Select Case UCase(Scojae)

                    Case "3", "4"
                        icuIlsu = icuIlsu + icntInCal

                    Case "5", "6"
                        isoIlsu = isoIlsu + icntInCal
                End Select

                Total = Total + icntInCal
            Next

            jinryoTermCalculateDS = Total
        Catch ex As Exception
            ErrLog2(ex.Message, True)
            ' On an exception the result is 0, but ICU and isolation days added before the failure
            ' stay in the caller's variables.
            jinryoTermCalculateDS = 0
        End Try
    End Function

    Private Function bedGradeIlsuSeekDS(cdsR As calculateDataSetRecord, Chart As String, Ibymd As String,
                                        Symd As String, Eymd As String, bedGradeIlsu As Integer) As Integer
        Dim Sfymd, Seymd, Slymd As String, iIlsu As Integer
        Dim oDs As DataTable

        ' Matches each bed-history row to a base bed entry by the first 7 characters of the bed
        ' code against ward plus room. Only rows for this admission date, with a history date in
        ' Symd..Eymd and a base month before 20080301, are kept. Several base matches give
        ' duplicate rows.
        Dim bd = From bsh In cdsR.ibwonDS.Tables("bsh")
                 Join bs In cdsR.baseDS.Tables("bs")
                 On Left(CStr(bsh("bsh_bscode")), 7) Equals Left(CStr(bs("bs_dong") & bs("bs_sil")), 7)
                 Where bsh("bsh_saup") IsNot Nothing AndAlso
                       bsh("bsh_chart") IsNot Nothing AndAlso bsh("bsh_ibymd") IsNot Nothing AndAlso
                        bsh("bsh_ibymd") = Ibymd AndAlso
                        bsh("bsh_ymd") >= Symd AndAlso    ' 입원일자 ~ 종료일자
                       bsh("bsh_ymd") <= Eymd AndAlso bs("bs_kijunym") < "20080301"

        ' Latest dates come first so that the intervals can be built backward from Eymd.
        Dim FoundRows = From row In bd
                        Select bsh_ymd = row.bsh("bsh_ymd"),
                               bsh_time = row.bsh("bsh_time"),
                               bsh_bscode = row.bsh("bsh_bscode"),
                               bsh_etc1 = row.bsh("bsh_etc1"),
                               bsh_etc2 = row.bsh("bsh_etc2")
                        Order By bsh_ymd Descending
        oDs = LINQToDataTable(FoundRows)

        ' With no matching history, the incoming count is returned unchanged.
        If oDs.Rows.Count < 1 Then
            oDs.Dispose()
            oDs = Nothing

            Return bedGradeIlsu
        End If

        ' Slymd is the end of the interval currently open and moves backward as "E" rows are
        ' found.
        Slymd = Eymd

        For Each dr As DataRow In oDs.Rows
            Sfymd = Trim(dr.Item("bsh_ymd") & "")
            Dim Setc1 As String = Trim(dr.Item("bsh_etc1") & "")

            Seymd = Sfymd
            ' A change date before Symd is clamped to Symd, so the count never goes past the
            ' segment start.
            If Trim(Seymd) < Trim(Symd) Then Seymd = Symd

            '-- 증회정신치료일 경우
            If UCase(Setc1) = "E" Then
                If IsDate(Format(Val(Seymd), "0000-00-00")) And
                            IsDate(Format(Val(Slymd), "0000-00-00")) Then
                    iIlsu = DateDiff("d", Format(Val(Seymd), "0000-00-00"),
                                     Format(Val(Slymd), "0000-00-00")) + 1

                    bedGradeIlsu = bedGradeIlsu + iIlsu
                    Slymd = Format(DateAdd("d", -1, Format(Val(Seymd), "0000-00-00")), "yyyyMMdd")
                End If
            End If
        Next

        oDs.Dispose()
        oDs = Nothing

        Return bedGradeIlsu
    End Function
#End Region

#Region "외부 자문함수......"

    '----------------------------------------------------------------------------
    ' Procedure:  ysFormulaCalculation
    ' Description : 각종수식산출....
    '----------------------------------------------------------------------------
    Public Function ysFormulaCalculation(ByRef Ilto As Double, ByRef Haesu As Double,
                                         ByRef ysFormula As String, ByRef Fixed As Double,
                                         ByRef baseDose As Double,
                                         Optional ByRef yTime As String = "0",
                                         Optional ByRef addDose As Double = 0) As Double
        ' When yTime is "1", the value is first passed through timeIltoCalculation. The formula
        ' text and the values are then combined by valueFromFormula, and the result of
        ' formulaCalcFromSql is returned. None of the ByRef arguments is changed here.
        Dim ysValue As Double = Ilto
        If Trim(yTime) = "1" Then ysValue = timeIltoCalculation(Ilto)

        ysFormulaCalculation = formulaCalcFromSql(valueFromFormula(ysFormula, ysValue, Haesu, Fixed, baseDose, addDose))
    End Function
#End Region
End Class
