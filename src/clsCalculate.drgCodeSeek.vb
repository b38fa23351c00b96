' Prices one inpatient stay by DRG code, returning True with the total, patient and claim amounts
' in Chong, Bon and Chung, or False when the sdr table has no row for the code. Dates from
' 20200101 go straight to DRGCodeSeek2020. Otherwise one sdr row is read, effective on Ymd, and
' its scores, stay-day limits and unit prices are picked per WSREC.Local. These are handed to
' drgDanga in one of three date ranges, with the bonus and base amounts worked out here first.
' drgUp, drgDown and sometimes drgDavinch are also passed back to the caller.
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon
Imports MySql.Data.MySqlClient


Partial Public Class clsCalculate

    '    있는 그대로의 DRG 코드, 원내 정상여부 => DRG 코드로 단가계산  (2014.07.01 이후)
    Public Function drgCodeSeek(ByRef kbysR As kibonRecord, ByRef Sw6 As String, ByRef yCode As String, ByRef Ibsu As Integer,
                                ByRef Ymd As String, ByRef Chong As Double, ByRef Bon As Double, ByRef Chung As Double,
                                Optional ByRef SpecialCode As String = "", Optional ByRef Gongsang As String = "",
                                Optional ByRef Sw3 As String = "", Optional ByRef drgGonghyu As String = "", Optional ByRef drgNight As String = "",
                                Optional ByRef drgUp As Double = 0, Optional ByRef drgDown As Double = 0,
                                Optional ByRef drgGasan1 As String = "", Optional ByRef drgGasan3 As String = "", Optional ByRef drgDavinch As String = "",
                                Optional ByRef Sw37 As String = "", Optional ByRef Sw38 As String = "", Optional ByRef Sw42 As String = "", Optional ByRef exceptionIndex As String = "",
                                Optional ByVal drgGasan2 As String = "", Optional ByVal ynTrue As Boolean = False, Optional ByVal drgBaseIbwonKumak As Double = 0,
                                Optional ByRef drgBaseIbwonBonKumak As Double = 0, Optional ByRef drgExChongKumak As Double = 0, Optional ByRef drgExBonKumak As Double = 0,
                                Optional ByVal is요양정신병원 As Boolean = False) As Boolean
        Dim M1 As Double, M2 As Double, M3 As Double, M4 As Double, M5 As Double, M6 As Double
        Dim vbReturn As Boolean
        Dim sWhere As String, Errmsg As String
        Dim drgDataTable As DataTable, drg_sjumsu3 As Double, drg_yul As Long, drg_avg As Double,
            drg_down As Double, drg_up As Double, drg_pcent As Double, drg_jjumsu3 As Double, drg_ojumsu3 As Double, drg_ajumsu3 As Double,
            drg_jdanga3 As Double, drg_jumdanga As Double, drg_ojumdanga As Double,
            drg_oavg As Double, drg_odown As Double, drg_oup As Double, drg_opcent As Double, drg_oyul As Long
        Dim drg_gasanKumak As Double

        ' Dates are compared as trimmed yyyymmdd strings, so text order matches date order; for
        ' example "20200315" >= "20200101". Everything below this block handles only earlier
        ' dates.
        If Trim(Ymd) >= "20200101" Then

            Return DRGCodeSeek2020(kbysR, Sw6, yCode, Ibsu, Ymd, Chong, Bon, Chung, SpecialCode, Gongsang,
                                    Sw3, drgGonghyu, drgNight, drgUp, drgDown, drgGasan1, drgGasan3, Sw37,
                                    Sw38, Sw42, exceptionIndex, ynTrue, drgBaseIbwonKumak, drgBaseIbwonBonKumak, drgExChongKumak, drgExBonKumak, is요양정신병원)
        End If

        Dim drg_baseIbwonKumak As Double = 0


        ' The base amount stays 0 unless drgGasan2 is "1", the date is 20130701 or later, and the
        ' code's first four letters, in upper case, are one of the listed seven. Only the call for
        ' 20120701 and later passes it on.
        If Trim(Ymd) >= "20130701" And Trim(drgGasan2) = "1" Then
            Select Case UCase(Left(yCode, 4))
                Case "G081", "G082", "G096", "G098", "N042", "N047", "N048"
                    drg_baseIbwonKumak = 239000
            End Select
        End If

        '    1. DRG 코드 할증 및 기본료 단가 산정
        sWhere = " SELECT * FROM sdr "
        ' If() turns a Nothing code or date into an empty string, and each value is escaped before
        ' it goes into the SQL.
        sWhere += " WHERE sdr_ycode = '" & MySqlHelper.EscapeString(If(yCode, "")) & "' "
        sWhere += " AND sdr_ymd <= '" & MySqlHelper.EscapeString(If(Ymd, "")) & "' "
        ' Descending order with LIMIT 1 keeps the newest row dated on or before Ymd, which is the
        ' row in force on the stay date.
        sWhere += " ORDER BY sdr_ymd DESC "
        sWhere += " LIMIT 1 "
        drgDataTable = My_SELECT(myCon, sWhere, WSREC.DBDir)

        ' With no row the method returns False before any ByRef output, drgUp and drgDown
        ' included, has been set.
        If drgDataTable.Rows.Count = 0 Then
            drgDataTable.Dispose()
            drgDataTable = Nothing

            Return False
        Else
            vbReturn = True
        End If

        '    질병군 상대가치 지불제(2000.7.1.부터 적용)
        '    drg_yul     : 본인부담율 수치
        '    drg_avg     : 해당분류 평균재원일수
        '    drg_down    : 해당분류 하한재원일수
        '    drg_up      : 해당분류 상한재원일수
        '    drg_pcent   : 해당분류 상한재원일수 초과 가산율

        If Trim(WSREC.Local) = "M" Then
            ' WSREC.Local "M" reads the columns ending in 3; any other value reads the matching
            ' columns ending in 4.
            drg_sjumsu3 = drgDataTable.Rows(0)("sdr_sjumsu3")      '   총점수
            drg_jjumsu3 = drgDataTable.Rows(0)("sdr_jjumsu3")
            drg_ojumsu3 = drgDataTable.Rows(0)("sdr_ojumsu3")      '   본인부담점수
            drg_ajumsu3 = drgDataTable.Rows(0)("sdr_ajumsu3")
            drg_jdanga3 = drgDataTable.Rows(0)("sdr_jdanga3")      '   당해의료급여비용 (요양급여제도 변경 안내 2019.12.)
        Else
            drg_sjumsu3 = drgDataTable.Rows(0)("sdr_sjumsu4")      '   산재-총점수
            drg_jjumsu3 = drgDataTable.Rows(0)("sdr_jjumsu4")      '   산재-자부
            drg_ojumsu3 = drgDataTable.Rows(0)("sdr_ojumsu4")      '   산재-본인부담
            drg_ajumsu3 = drgDataTable.Rows(0)("sdr_ajumsu4")
            drg_jdanga3 = drgDataTable.Rows(0)("sdr_jdanga4")      '   산재-당해의료급여비용 (요양급여제도 변경 안내 2019.12.)
        End If

        ' From 20130701, with drgGasan1 "1", four code prefixes use the gjumsu column as the total
        ' score in place of sjumsu.
        If Trim(Ymd) >= "20130701" And Trim(drgGasan1) = "1" Then
            Select Case UCase(Left(yCode, 4))
                Case "N045", "N046", "N047", "N048"
                    If Trim(WSREC.Local) = "M" Then
                        drg_sjumsu3 = drgDataTable.Rows(0)("sdr_gjumsu3")      '   갑점수
                    Else
                        drg_sjumsu3 = drgDataTable.Rows(0)("sdr_gjumsu4")      '   산재-갑점수
                    End If
            End Select
        End If

        drg_avg = drgDataTable.Rows(0)("sdr_avg")      '   평균재원일수
        drg_down = drgDataTable.Rows(0)("sdr_down")      '   하한재원일수
        drg_up = drgDataTable.Rows(0)("sdr_up")      '   상한재원일수
        ' The upper and lower stay-day limits go back to the caller whatever branch runs below.
        drgUp = drg_up
        drgDown = drg_down
        drg_pcent = drgDataTable.Rows(0)("sdr_pcent")      '   상한할증률
        ' drg_yul and drg_oyul are used below as percentages, divided by 100.
        drg_yul = drgDataTable.Rows(0)("sdr_yul")      '   분류등급 % (해당분류 상대가치, 요율)

        If Trim(WSREC.Local) = "M" Then
            drg_jumdanga = drgDataTable.Rows(0)("sdr_jumdanga")     '   급여점당단가
            drg_ojumdanga = drgDataTable.Rows(0)("sdr_ojumdanga")    '   비급여점당단가
        Else
            drg_jumdanga = drgDataTable.Rows(0)("sdr_ljumdanga")
            drg_ojumdanga = drgDataTable.Rows(0)("sdr_oljumdanga")
        End If

        ' The o-prefixed values are only used in the 20100701 to 20120630 branch.
        drg_oavg = drgDataTable.Rows(0)("sdr_oavg")     '   평균재원일수
        drg_odown = drgDataTable.Rows(0)("sdr_odown")     '   하한재원일수
        drg_oup = drgDataTable.Rows(0)("sdr_oup")     '   상한재원일수
        drg_opcent = drgDataTable.Rows(0)("sdr_opcent")     '   상한할증률
        drg_oyul = drgDataTable.Rows(0)("sdr_oyul")     '   분류등급 % (해당분류 상대가치, 요율)

        drgDataTable.Dispose()
        drgDataTable = Nothing

        ' Errmsg serves as a flag. It stays empty unless set to "Y" below, and it reaches drgDanga
        ' only in the 20120701 and later call.
        Errmsg = ""

        '    DRG 코드 단가계산
        With kbysR
            If Trim(Ymd) >= "20120701" Then

                ' drgDavinch is only written when the flag is set. Otherwise it keeps whatever the
                ' caller passed in.
                If Trim(Ymd) >= "20131001" And Trim(drgGasan3) = "1" Then
                    Select Case UCase(Left(yCode, 4))
                        Case "N041", "N045", "N046"
                            Errmsg = "Y"
                            drgDavinch = Errmsg
                    End Select
                End If

                ' From 20161101, codes O016 and O017 get multiples of drg_ajumsu3 by drgNight and
                ' Sw42. For example, drgNight "2" with Sw42 "1" and drg_ajumsu3 = 1000 gives 6000.
                If Trim(Ymd) >= "20161101" Then
                    drg_gasanKumak = 0
                    Select Case UCase(Left(yCode, 4))
                        Case "O016", "O017"
                            ' For these two codes drgGonghyu counts only when drgNight is neither
                            ' "1" nor "2". Sw42 "1" with drgGonghyu "y" gives 4 + 1 = 5 times
                            ' drg_ajumsu3, because UCase accepts lower case.
                            Select Case Trim(drgNight)
                                Case "1"
                                    If Trim(Sw42) = "1" Then
                                        drg_gasanKumak = drg_ajumsu3 * 5
                                    Else
                                        drg_gasanKumak = drg_ajumsu3
                                    End If
                                Case "2"
                                    If Trim(Sw42) = "1" Then
                                        drg_gasanKumak = drg_ajumsu3 * 6
                                    Else
                                        drg_gasanKumak = drg_ajumsu3 * 2
                                    End If
                                Case Else
                                    If Trim(Sw42) = "1" Then
                                        drg_gasanKumak = drg_ajumsu3 * 4
                                    End If
                                    If UCase(drgGonghyu) = "Y" Then
                                        drg_gasanKumak = drg_gasanKumak + drg_ajumsu3
                                    End If
                            End Select
                        ' Every other code gets at most one drg_ajumsu3, and only on drgGonghyu
                        ' "Y" or drgNight "1"; both together still give one.
                        Case Else
                            drg_gasanKumak = 0
                            If UCase(drgGonghyu) = "Y" Or Trim(drgNight) = "1" Then
                                drg_gasanKumak = drg_ajumsu3
                            End If
                    End Select
                Else
                    ' Before 20161101 all codes follow that same single-amount rule.
                    drg_gasanKumak = 0
                    If UCase(drgGonghyu) = "Y" Or Trim(drgNight) = "1" Then
                        drg_gasanKumak = drg_ajumsu3
                    End If
                End If

                ' Only this call passes the bonus amount, the flag, drg_jdanga3, Sw37, Sw38, Sw42
                ' and the base amount. The results go straight into Chong, Bon and Chung.
                drgDanga(.KiYs(8), .KiYs(197), Sw6, drg_sjumsu3, 0, Ibsu, drg_avg, drg_down, drg_up, drg_pcent, drg_jumdanga, Chong, Bon, Chung, SpecialCode, .KiYs(220), Gongsang, .KiYs(199), Ymd, Sw3, .KiYs(68), .KiYs(110), True, "", drg_gasanKumak, Errmsg, drg_jdanga3, Sw37, .KiYs(275), Sw38, Sw42, drg_baseIbwonKumak)

            ElseIf Trim(Ymd) >= "20100701" Then

                ' The first of two runs uses the o-prefixed scores, limits and unit price, and
                ' returns its amounts in M4 to M6.
                drgDanga(.KiYs(8), .KiYs(197), Sw6, drg_ojumsu3, 0, Ibsu, drg_oavg, drg_odown, drg_oup, drg_opcent, drg_ojumdanga, M4, M5, M6, SpecialCode, .KiYs(220), Gongsang, .KiYs(199), Ymd, Sw3, .KiYs(68), .KiYs(110), False, Left(yCode, 4), 0, "", 0, "", 0, "", "", 0)

                ' The second run adds drg_jjumsu3 and returns in M1 to M3. M1 and M4 are not read
                ' afterwards.
                drgDanga(.KiYs(8), .KiYs(197), Sw6, drg_sjumsu3, drg_jjumsu3, Ibsu, drg_avg, drg_down, drg_up, drg_pcent, drg_jumdanga, M1, M2, M3, SpecialCode, .KiYs(220), Gongsang, .KiYs(199), Ymd, Sw3, .KiYs(68), .KiYs(110), True, "", 0, "", 0, "", 0, "", "", 0)

                ' Each run is weighted by its own rate. For example M5 = 100000 at 30% and M2 =
                ' 200000 at 70% give Bon = 30000 + 140000 = 170000.
                Bon = M5 * (drg_oyul / 100) + M2 * (drg_yul / 100)
                Chung = M6 * (drg_oyul / 100) + M3 * (drg_yul / 100)
                Chong = Bon + Chung
                Chong = RoundD(Chong, 2)
                Bon = RoundD(Bon, 2)
                ' Chung is taken from the rounded Chong minus the rounded Bon, so the three
                ' amounts always add up exactly.
                Chung = Chong - Bon

            Else

                ' Before 20100701 a single drgDanga call on the main scores writes straight into
                ' Chong, Bon and Chung.
                drgDanga(.KiYs(8), .KiYs(197), Sw6, drg_sjumsu3, 0, Ibsu, drg_avg, drg_down, drg_up, drg_pcent, drg_jumdanga, Chong, Bon, Chung, SpecialCode, .KiYs(220), Gongsang, .KiYs(199), Ymd, Sw3, .KiYs(68), .KiYs(110), False, "", 0, "", 0, "", 0, "", "", 0)

            End If
        End With

        ' Reaching this line means a row was found, so the result is True.
        Return vbReturn

    End Function


End Class
