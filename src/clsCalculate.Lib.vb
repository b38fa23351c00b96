Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports pelnodexModCommon
Imports ixdeRelStructure.clsCalculateStructure

Partial Public Class clsCalculate

    ''' <summary>
    ''' Builds a bshRecord from one row by reading each bsh_* column into the field of the same
    ''' name. The row must carry every column read here, or the indexer throws.
    ''' </summary>
    Public Function bshReadFromRs(ByVal dR As DataRow) As bshRecord

        Dim rtnRec As bshRecord = Nothing

        ' Initialize runs before any assignment, so whatever defaults it sets are overwritten
        ' below only for the fields this method fills.
        rtnRec.Initialize()

        ' CDbl has no DBNull guard, so a null bsh_auto or bsh_itauto raises a cast exception. The
        ' text columns below do not have this problem.
        rtnRec.Auto = CDbl(dR("bsh_auto"))
        rtnRec.itAuto = CDbl(dR("bsh_itauto"))
        ' Concatenating with "" turns a DBNull value into an empty string before Trim. A null text
        ' column therefore becomes "" instead of throwing.
        rtnRec.Chart = Trim(dR("bsh_chart") & "")
        rtnRec.Ibymd = Trim(dR("bsh_ibymd") & "")
        rtnRec.Ymd = Trim(dR("bsh_ymd") & "")
        rtnRec.bsCode = Trim(dR("bsh_bscode") & "")
        rtnRec.Etc1 = Trim(dR("bsh_etc1") & "")
        rtnRec.Etc2 = Trim(dR("bsh_etc2") & "")
        rtnRec.Etc3 = Trim(dR("bsh_etc3") & "")
        rtnRec.Jinchal = Trim(dR("bsh_jinchal") & "")
        rtnRec.Time = Trim(dR("bsh_time") & "")
        rtnRec.Sayu = Trim(dR("bsh_sayu") & "")
        rtnRec.Dc = Trim(dR("bsh_dc") & "")
        rtnRec.inDate = Trim(dR("bsh_indate") & "")
        rtnRec.upDate = Trim(dR("bsh_update") & "")
        rtnRec.dcDate = Trim(dR("bsh_dcdate") & "")
        rtnRec.inUser = Trim(dR("bsh_inuser") & "")
        rtnRec.upUser = Trim(dR("bsh_upuser") & "")
        rtnRec.dcUser = Trim(dR("bsh_dcuser") & "")

        ' The three sign fields are not read from the row and always come back empty, while the
        ' matching cert fields below are loaded from their columns.
        rtnRec.inSign = ""
        rtnRec.upSign = ""
        rtnRec.dcSign = ""

        rtnRec.inCert = Trim(dR("bsh_incert") & "")
        rtnRec.upCert = Trim(dR("bsh_upcert") & "")
        rtnRec.dcCert = Trim(dR("bsh_dccert") & "")
        rtnRec.Etc4 = Trim(dR("bsh_etc4") & "")
        rtnRec.Etc5 = Trim(dR("bsh_etc5") & "")
        rtnRec.Gubun = Trim(dR("bsh_gubun") & "")
        rtnRec.fromJinchal = Trim(dR("bsh_fromjinchal") & "")
        rtnRec.fromBsCode = Trim(dR("bsh_frombscode") & "")
        rtnRec.Status = Trim(dR("bsh_status") & "")
        rtnRec.Request = Trim(dR("bsh_request") & "")
        rtnRec.Reply = Trim(dR("bsh_reply") & "")
        rtnRec.reqDate = Trim(dR("bsh_reqdate") & "")
        rtnRec.repDate = Trim(dR("bsh_repdate") & "")
        rtnRec.reqUser = Trim(dR("bsh_requser") & "")
        rtnRec.repUser = Trim(dR("bsh_repuser") & "")

        ' As with the in/up/dc signs, the request and reply signs are always blank here, whatever
        ' the table holds.
        rtnRec.reqSign = ""
        rtnRec.repSign = ""

        rtnRec.reqCert = Trim(dR("bsh_reqcert") & "")
        rtnRec.repCert = Trim(dR("bsh_repcert") & "")
        rtnRec.Etc6 = Trim(dR("bsh_etc6") & "")
        rtnRec.Etc7 = Trim(dR("bsh_etc7") & "")
        rtnRec.Etc8 = Trim(dR("bsh_etc8") & "")
        rtnRec.Etc9 = Trim(dR("bsh_etc9") & "")
        rtnRec.Etc10 = Trim(dR("bsh_etc10") & "")

        bshReadFromRs = rtnRec

    End Function

    ''' <summary>
    ''' Chains two lookups. It first finds the doctor's combined kwamok and skwamok text as of Ymd,
    ''' then splits it into two-character parts for the br lookup. For example, "01" and "05"
    ''' combine to "0105", split back to "01" and "05", and look up br_code "100105". The split
    ''' assumes kwamok is exactly two characters. A longer or shorter value shifts both parts.
    ''' </summary>
    Public Function doctorExtendSeekFromJinchal(Jinchal As String, Ymd As String, Optional baseDS As DataSet = Nothing) As String

        Dim sKwamok As String = doctorKwamokDetailSeek(Jinchal, Ymd, baseDS)
        ' When the doctor has no valid row, it returns "" at once and skips the br lookup.
        If Trim(sKwamok) = "" Then
            doctorExtendSeekFromJinchal = ""
            Exit Function
        End If

        doctorExtendSeekFromJinchal = doctorExtendSeek(Left(sKwamok, 2), Mid(sKwamok, 3, 2), baseDS)

    End Function

    ''' <summary>
    ''' Filters the in-memory "doctor" table with the same validity rule as the database query. A
    ''' row qualifies when doctor_ymd is on or before Ymd and doctor_jungji is either empty or on or
    ''' after Ymd. Sorting doctor_ymd descending makes the most recently started qualifying row win.
    ''' The dates compare as text, so Ymd must use the same fixed-width, zero-padded format as the
    ''' stored values.
    ''' </summary>
    Private Function doctorKwamokDetailSeekDS(baseDS As DataSet, Jinchal As String, Ymd As String) As String

        ' Tables("doctor") is the table object held by baseDS. If baseDS has tables but none is
        ' named "doctor", dT is Nothing and the Select call throws.
        Dim dT As DataTable = baseDS.Tables("doctor")
        Dim str As String = " doctor_code = '" & Jinchal & "' "
        str += " AND (( doctor_jungji = '' AND doctor_ymd <= '" & Ymd & "' ) "
        str += " OR ( doctor_jungji <> '' AND doctor_ymd <= '" & Ymd & "' AND doctor_jungji >= '" & Ymd & "' )) "
        Dim dRs As DataRow() = dT.Select(str, " doctor_ymd DESC ")
        If dRs.Count = 0 Then
            doctorKwamokDetailSeekDS = ""
        Else
            ' Returns kwamok and skwamok trimmed and joined with no separator. Callers split this
            ' result by position.
            doctorKwamokDetailSeekDS = Trim(dRs(0)("doctor_kwamok") & "") & Trim(dRs(0)("doctor_skwamok") & "")
        End If

        dRs = Nothing
        dT.Dispose()
        dT = Nothing

    End Function

    ''' <summary>
    ''' Uses the caller's DataSet whenever it is given and holds at least one table. Otherwise it
    ''' queries the doctor table through My_SELECT on myCon and WSREC.DBDir. Both paths return ""
    ''' when nothing matches.
    ''' </summary>
    Private Function doctorKwamokDetailSeek(Jinchal As String, Ymd As String, Optional baseDS As DataSet = Nothing) As String

        If Not baseDS Is Nothing Then
            If baseDS.Tables.Count <> 0 Then
                doctorKwamokDetailSeek = doctorKwamokDetailSeekDS(baseDS, Jinchal, Ymd)
                Exit Function
            End If
        End If

        Dim quStr As String = " SELECT doctor_kwamok, doctor_skwamok FROM doctor "
        quStr += " WHERE doctor_code = '" & Jinchal & "' "
        quStr += " AND (( doctor_jungji = '' AND doctor_ymd <= '" & Ymd & "' ) "
        quStr += " OR ( doctor_jungji <> '' AND doctor_ymd <= '" & Ymd & "' AND doctor_jungji >= '" & Ymd & "' ))"
        quStr += " ORDER BY doctor_ymd DESC "
        Dim readDt As DataTable = My_SELECT(myCon, quStr, WSREC.DBDir)
        If readDt.Rows.Count = 0 Then
            doctorKwamokDetailSeek = ""
        Else
            ' Only the first row is used. Because of the ORDER BY, it is the qualifying row with
            ' the latest doctor_ymd.
            doctorKwamokDetailSeek = Trim(readDt.Rows(0)("doctor_kwamok") & "") & Trim(readDt.Rows(0)("doctor_skwamok") & "")
        End If

        readDt.Dispose()
        readDt = Nothing

    End Function

    ''' <summary>
    ''' Same validity filter as doctorKwamokDetailSeekDS, but it returns only skwamok. The default
    ''' when no row matches is "00", not "".
    ''' </summary>
    Private Function doctorSKwamokSeekDS(baseDS As DataSet, Jinchal As String, Ymd As String) As String

        Dim dT As DataTable = baseDS.Tables("doctor")
        Dim str As String = " doctor_code = '" & Jinchal & "' "
        str += " AND (( doctor_jungji = '' AND doctor_ymd <= '" & Ymd & "' ) "
        str += " OR ( doctor_jungji <> '' AND doctor_ymd <= '" & Ymd & "' AND doctor_jungji >= '" & Ymd & "' )) "
        Dim dRs As DataRow() = dT.Select(str, " doctor_ymd DESC ")
        If dRs.Count = 0 Then
            ' A matching row with an empty doctor_skwamok still returns "". The "00" default
            ' applies only when no row qualifies at all.
            doctorSKwamokSeekDS = "00"
        Else
            doctorSKwamokSeekDS = Trim(dRs(0)("doctor_skwamok") & "")
        End If

        dRs = Nothing
        dT.Dispose()
        dT = Nothing

    End Function

    ''' <summary>
    ''' Dispatches between the DataSet and database paths under the same rule as
    ''' doctorKwamokDetailSeek, with "00" as the no-match result on both.
    ''' </summary>
    Private Function doctorSKwamokSeek(Jinchal As String, Ymd As String, Optional baseDS As DataSet = Nothing) As String

        If Not baseDS Is Nothing Then
            If baseDS.Tables.Count <> 0 Then
                doctorSKwamokSeek = doctorSKwamokSeekDS(baseDS, Jinchal, Ymd)
                Exit Function
            End If
        End If

        Dim quStr As String = " SELECT doctor_skwamok FROM doctor "
        quStr += " WHERE doctor_code = '" & Jinchal & "' "
        quStr += " AND (( doctor_jungji = '' AND doctor_ymd <= '" & Ymd & "' ) "
        quStr += " OR ( doctor_jungji <> '' AND doctor_ymd <= '" & Ymd & "' AND doctor_jungji >= '" & Ymd & "' ))"
        quStr += " ORDER BY doctor_ymd DESC "
        Dim readDt As DataTable = My_SELECT(myCon, quStr, WSREC.DBDir)
        If readDt.Rows.Count = 0 Then
            doctorSKwamokSeek = "00"
        Else
            doctorSKwamokSeek = Trim(readDt.Rows(0)("doctor_skwamok") & "")
        End If

        readDt.Dispose()
        readDt = Nothing

    End Function

    ''' <summary>
    ''' Looks up br_toyak in the in-memory "br" table for the code "10" &amp; Kwamok &amp; sKwamok.
    ''' No sort order is given, so if several rows share the code, the first in table order is used.
    ''' Returns "" when none match.
    ''' </summary>
    Public Function doctorExtendSeekDS(baseDS As DataSet, Kwamok As String, sKwamok As String) As String

        Dim dT As DataTable
        Dim str As String
        dT = baseDS.Tables("br")

        Dim bCode As String = "10" & Kwamok & sKwamok
        str = " br_code = '" & bCode & "' "
        Dim dRs As DataRow() = dT.Select(str, "")
        If dRs.Count = 0 Then
            doctorExtendSeekDS = ""
        Else
            doctorExtendSeekDS = Trim(dRs(0)("br_toyak") & "")
        End If

        dRs = Nothing
        dT.Dispose()

    End Function

    ''' <summary>
    ''' Public entry for the br lookup. It uses baseDS when it is supplied with at least one table,
    ''' else it queries br directly with the same composed code.
    ''' </summary>
    Public Function doctorExtendSeek(Kwamok As String, sKwamok As String, Optional baseDS As DataSet = Nothing) As String

        If Not baseDS Is Nothing Then
            If baseDS.Tables.Count <> 0 Then
                doctorExtendSeek = doctorExtendSeekDS(baseDS, Kwamok, sKwamok)
                Exit Function
            End If
        End If

        Dim dT As DataTable
        Dim str As String

        Dim bCode As String = "10" & Kwamok & sKwamok
        str = " SELECT br_toyak FROM br "
        str = str & " WHERE br_code = '" & bCode & "' "
        dT = My_SELECT(myCon, str, WSREC.DBDir)
        If dT.Rows.Count = 0 Then
            doctorExtendSeek = ""
        Else
            doctorExtendSeek = Trim(dT.Rows(0)("br_toyak") & "")
        End If

        dT.Dispose()
        dT = Nothing

    End Function

    ''' <summary>
    ''' Finds a same-day row for the given saup, weibgu, chart and yuhyung whose jr_etc25 begins
    ''' with "1", and returns the whole trimmed jr_etc25. SUBSTRING in a DataTable filter counts
    ''' from 1, so it tests the first character, as LEFT does in the SQL version. This filter has no
    ''' jr_dc condition, so every row held in jinryoDS's "jr" table is a candidate.
    ''' </summary>
    Private Function ibwonInfectSeekDS(jinryoDS As DataSet, dbName As String, jrTbl As String, Saup As String, Weibgu As String, Chart As String, Yuhyung As String, Ymd As String) As String


        Dim dT As DataTable = jinryoDS.Tables("jr")

        Dim str As String
        str = "  jr_saup = '" & Saup & "' "
        str += " AND jr_weibgu = '" & Weibgu & "' "
        str += " AND jr_chart = '" & Chart & "' "
        str += " AND jr_yuhyung = '" & Yuhyung & "' "
        str += " AND jr_ymd = '" & Ymd & "' "
        str += " AND SUBSTRING(jr_etc25, 1, 1) = '1' "
        Dim dRs As DataRow() = dT.Select(str, "")
        If dRs.Count = 0 Then
            ibwonInfectSeekDS = ""
        Else
            ibwonInfectSeekDS = Trim(dRs(0)("jr_etc25") & "")
        End If

    End Function

    ''' <summary>
    ''' Database variant that reads from the table named by jrTbl in dbName. It excludes rows whose
    ''' jr_dc is "1". It returns "" when nothing matches, so callers can treat a non-empty result as
    ''' a flagged record.
    ''' </summary>
    Private Function ibwonInfectSeek(dbName As String, jrTbl As String, Saup As String, Weibgu As String, Chart As String, Yuhyung As String, Ymd As String, Optional jinryoDS As DataSet = Nothing) As String

        Dim jrDt As DataTable
        Dim quStr As String

        If Not jinryoDS Is Nothing Then
            If jinryoDS.Tables.Count <> 0 Then
                ibwonInfectSeek = ibwonInfectSeekDS(jinryoDS, dbName, jrTbl, Saup, Weibgu, Chart, Yuhyung, Ymd)
                Exit Function
            End If
        End If

        ' jrTbl is inserted directly as the table name, so the caller decides which table is
        ' searched.
        quStr = " SELECT jr_etc25 FROM " & jrTbl & " "
        quStr += " WHERE jr_saup = '" & Saup & "' "
        quStr += " AND jr_weibgu = '" & Weibgu & "' "
        quStr += " AND jr_chart = '" & Chart & "' "
        quStr += " AND jr_yuhyung = '" & Yuhyung & "' "
        quStr += " AND jr_ymd = '" & Ymd & "' "
        quStr += " AND LEFT(jr_etc25, 1) = '1' "
        quStr += " AND jr_dc <> '1' "
        jrDt = My_SELECT(myCon, quStr, dbName)
        If jrDt.Rows.Count = 0 Then
            ibwonInfectSeek = ""
        Else
            ibwonInfectSeek = Trim(jrDt.Rows(0)("jr_etc25") & "")
        End If


    End Function

    ''' <summary>
    ''' Checks for a same-day row whose jr_etc15 begins with "1". It returns that flag and passes
    ''' characters two and three of the trimmed jr_etc15 back through Jr13. For example, "105"
    ''' returns "1" and sets Jr13 to "05". A value of just "1" gives Jr13 "". When no row matches,
    ''' both the result and Jr13 are "".
    ''' </summary>
    Private Function ibwonTrustSeekDS(jinryoDS As DataSet, dbName As String, jrTbl As String, Saup As String, Weibgu As String, Chart As String, Yuhyung As String, Ymd As String, ByRef Jr13 As String) As String

        Dim dT As DataTable = jinryoDS.Tables("jr")

        Dim str As String
        str = " jr_saup = '" & Saup & "' "
        str += " AND jr_weibgu = '" & Weibgu & "' "
        str += " AND jr_chart = '" & Chart & "' "
        str += " AND jr_yuhyung = '" & Yuhyung & "' "
        str += " AND jr_ymd = '" & Ymd & "' "
        str += " AND SUBSTRING(jr_etc15, 1, 1) = '1' "
        Dim dRs As DataRow() = dT.Select(str, "")
        If dRs.Count = 0 Then
            Jr13 = ""
            ibwonTrustSeekDS = ""
        Else
            Dim ibwonTrust As String = Left(Trim(dRs(0)("jr_etc15") & ""), 1)
            ' Any first character other than "1" is mapped to "0", so callers only ever see "1",
            ' "0" or "".
            If Trim(ibwonTrust) <> "1" Then ibwonTrust = "0"
            Jr13 = Mid(Trim(dRs(0)("jr_etc15") & ""), 2, 2)
            ibwonTrustSeekDS = ibwonTrust
        End If


    End Function

    ''' <summary>
    ''' Sends the call to the DataSet path when jinryoDS has tables. Otherwise it runs the same test
    ''' against jrTbl in dbName, skipping rows with jr_dc "1". Jr13 is filled the same way on both
    ''' paths.
    ''' </summary>
    Private Function ibwonTrustSeek(dbName As String, jrTbl As String, Saup As String, Weibgu As String, Chart As String, Yuhyung As String, Ymd As String, ByRef Jr13 As String, Optional jinryoDS As DataSet = Nothing) As String

        Dim jrDt As DataTable
        Dim quStr As String

        If Not jinryoDS Is Nothing Then
            If jinryoDS.Tables.Count <> 0 Then
                ibwonTrustSeek = ibwonTrustSeekDS(jinryoDS, dbName, jrTbl, Saup, Weibgu, Chart, Yuhyung, Ymd, Jr13)
                Exit Function
            End If
        End If

        quStr = " SELECT jr_etc15 FROM " & jrTbl & " "
        quStr += " WHERE jr_saup = '" & Saup & "' "
        quStr += " AND jr_weibgu = '" & Weibgu & "' "
        quStr += " AND jr_chart = '" & Chart & "' "
        quStr += " AND jr_yuhyung = '" & Yuhyung & "' "
        quStr += " AND jr_ymd = '" & Ymd & "' "
        quStr += " AND LEFT(jr_etc15, 1) = '1' "
        quStr += " AND jr_dc <> '1' "
        jrDt = My_SELECT(myCon, quStr, dbName)
        If jrDt.Rows.Count = 0 Then
            Jr13 = ""
            ibwonTrustSeek = ""
        Else
            Dim ibwonTrust As String = Left(Trim(jrDt.Rows(0)("jr_etc15") & ""), 1)
            If Trim(ibwonTrust) <> "1" Then ibwonTrust = "0"
            Jr13 = Mid(Trim(jrDt.Rows(0)("jr_etc15") & ""), 2, 2)
            ibwonTrustSeek = ibwonTrust
        End If

    End Function

    ''' <summary>
    ''' Pure existence test. It returns True if any same-day row for this patient key has jr_etc23
    ''' starting with "1". No column value is returned.
    ''' </summary>
    Private Function ibwonTrustListSeekDS(jinryoDS As DataSet, dbName As String, jrTbl As String, Saup As String, Weibgu As String, Chart As String, Yuhyung As String, Ymd As String, ByRef Jr13 As String) As Boolean

        Dim dT As DataTable = jinryoDS.Tables("jr")

        Dim str As String
        str = "  jr_saup = '" & Saup & "' "
        str += " AND jr_weibgu = '" & Weibgu & "' "
        str += " AND jr_chart = '" & Chart & "' "
        str += " AND jr_yuhyung = '" & Yuhyung & "' "
        str += " AND jr_ymd = '" & Ymd & "' "
        str += " AND SUBSTRING(jr_etc23, 1, 1) = '1' "
        Dim dRs As DataRow() = dT.Select(str, "")
        If dRs.Count = 0 Then
            ibwonTrustListSeekDS = False
        Else
            ibwonTrustListSeekDS = True
        End If

    End Function

    ''' <summary>
    ''' Database variant of the jr_etc23 existence test. Unlike the infect, trust and chojae
    ''' queries, it has no jr_dc condition.
    ''' </summary>
    Private Function ibwonTrustListSeek(dbName As String, jrTbl As String, Saup As String, Weibgu As String, Chart As String, Yuhyung As String, Ymd As String, ByRef Jr13 As String, Optional jinryoDS As DataSet = Nothing) As Boolean

        Dim jrDt As DataTable
        Dim quStr As String

        If Not jinryoDS Is Nothing Then
            If jinryoDS.Tables.Count <> 0 Then
                ibwonTrustListSeek = ibwonTrustListSeekDS(jinryoDS, dbName, jrTbl, Saup, Weibgu, Chart, Yuhyung, Ymd, Jr13)
                Exit Function
            End If
        End If

        quStr = " SELECT jr_etc23 FROM " & jrTbl & " "
        quStr += " WHERE jr_saup = '" & Saup & "' "
        quStr += " AND jr_weibgu = '" & Weibgu & "' "
        quStr += " AND jr_chart = '" & Chart & "' "
        quStr += " AND jr_yuhyung = '" & Yuhyung & "' "
        quStr += " AND jr_ymd = '" & Ymd & "' "
        quStr += " AND LEFT(jr_etc23, 1) = '1' "
        jrDt = My_SELECT(myCon, quStr, dbName)
        If jrDt.Rows.Count = 0 Then
            ibwonTrustListSeek = False
        Else
            ibwonTrustListSeek = True
        End If

    End Function

    ''' <summary>
    ''' A "9" passed in is returned unchanged without searching. Otherwise it looks for same-day
    ''' rows whose jr_chojae is one of the listed codes. Sorting descending picks the highest code:
    ''' digits sort before letters, so "E" beats "B", and "B" beats any digit. For example, rows
    ''' holding "4" and "B" give "B". With no match, the jrChojae passed in is returned as-is.
    ''' </summary>
    Private Function ibwonDateChojaeSeekDS(jinryoDS As DataSet, dbName As String, jrTbl As String, Saup As String, Weibgu As String, Chart As String, Yuhyung As String, Ymd As String, ByVal jrChojae As String) As String


        Dim str As String
        Dim dRs As DataRow()
        Dim dT As DataTable = jinryoDS.Tables("jr")
        Dim ucaseChojae As String = UCase(jrChojae)
        If ucaseChojae = "9" Then
            ibwonDateChojaeSeekDS = jrChojae
            Exit Function
        End If
        str = " jr_saup = '" & Saup & "' "
        str += " AND jr_weibgu = '" & Weibgu & "' "
        str += " AND jr_chart = '" & Chart & "' "
        str += " AND jr_yuhyung = '" & Yuhyung & "' "
        str += " AND jr_ymd = '" & Ymd & "' "
        str += " AND jr_chojae IN ( '3', '4', '5', '6', '7', '8', 'B', 'E' ) "
        dRs = dT.Select(str, " jr_chojae DESC ")
        If dRs.Count = 0 Then
            ibwonDateChojaeSeekDS = jrChojae
        Else
            ibwonDateChojaeSeekDS = Trim(dRs(0)("jr_chojae") & "")
        End If

    End Function

    ''' <summary>
    ''' The "9" short-circuit runs before the DataSet check, so it applies to both paths. The
    ''' database query also drops rows whose jr_dc is "1".
    ''' </summary>
    Private Function ibwonDateChojaeSeek(dbName As String, jrTbl As String, Saup As String, Weibgu As String, Chart As String, Yuhyung As String, Ymd As String, ByVal jrChojae As String, Optional jinryoDS As DataSet = Nothing) As String

        Dim ibwonJrDt As DataTable
        Dim quStr As String
        Dim ucaseChojae As String = UCase(jrChojae)
        If ucaseChojae = "9" Then
            ibwonDateChojaeSeek = jrChojae
            Exit Function
        End If

        If Not jinryoDS Is Nothing Then
            If jinryoDS.Tables.Count <> 0 Then
                ibwonDateChojaeSeek = ibwonDateChojaeSeekDS(jinryoDS, dbName, jrTbl, Saup, Weibgu, Chart, Yuhyung, Ymd, jrChojae)
                Exit Function
            End If
        End If

        quStr = " SELECT jr_chojae FROM " & jrTbl & " "
        quStr += " WHERE jr_saup = '" & Saup & "' "
        quStr += " AND jr_weibgu = '" & Weibgu & "' "
        quStr += " AND jr_chart = '" & Chart & "' "
        quStr += " AND jr_yuhyung = '" & Yuhyung & "' "
        quStr += " AND jr_ymd = '" & Ymd & "' "
        quStr += " AND jr_chojae IN ( '3', '4', '5', '6', '7', '8', 'B', 'E' ) "
        quStr += " AND jr_dc <> '1' "
        ' ORDER BY DESC makes the first row the highest listed code. This matches the in-memory
        ' sort, so both paths choose the same code for the same data.
        quStr += " ORDER BY jr_chojae DESC "
        ibwonJrDt = My_SELECT(myCon, quStr, dbName)
        If ibwonJrDt.Rows.Count = 0 Then
            ibwonDateChojaeSeek = jrChojae
        Else
            ibwonDateChojaeSeek = Trim(ibwonJrDt.Rows(0)("jr_chojae") & "")
        End If

    End Function
End Class
