' Loads the stored order lines of one visit into adR.jyR for the calculation pass. jyReadDate
' builds one SQL statement that joins the chosen order table with ys and with the jk row in effect
' on the visit date. It then adds filters picked from the visit fields in adR.jrR, the switches in
' adR.swR, itR and several WSREC setup flags. Each returned row is either skipped by a rule or
' appended as a new jyR element whose fields are copied, normalized and adjusted. Some rows also
' set flags back on adR.swR. With checkTrue set, rejected rows add codes to errorCodes, and any
' code makes the result False.
Imports System.Windows.Forms
Imports MySql.Data.MySqlClient
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon

Partial Public Class clsCalculate

    ''' <param name="adR">calculateDateRecord</param>
    ''' <param name="dbName">dbIn 또는 dbOut</param>
    ''' <param name="jyTbl">jy 또는 jyhis또는 jymok</param>
    ''' <param name="itR">진료건별 정보</param>
    ''' <param name="onChiryo">검진처리 여부 및 진료처리 여부</param>
    ''' <param name="checkTrue">참일경우 모호성확인,금지사항 확인</param>
    ''' <param name="reGaesan">재계산 여부</param>
    ''' <param name="dbGubun">dbGubun</param>
    Public Function jyReadDate(ByRef adR As calculateDateRecord, ByRef dbName As String, ByRef jyTbl As String, ByRef itR As ittRecord,
                               Optional ByRef onChiryo As Boolean = False, Optional checkTrue As Boolean = False, Optional ByRef errorCodes As String = "",
                               Optional reGaesan As Boolean = False, Optional dbGubun As String = "", Optional dataIndex As String = "0") As Boolean

        ' Holds the query result for the whole loop. It is disposed both on the empty-result exit
        ' and after the loop.
        Dim rs1 As DataTable
        Dim strSQL = ""
        ' Index of the jyR element being filled. It is recomputed from UBound each time a row is
        ' appended, so the value assigned before the loop is never used as a slot.
        Dim rsCnt As Integer
        ' Per-row copies of the jk class columns that bigupCodeCheck receives. The "0" defaults
        ' are overwritten for every row that reaches the checks.
        Dim uBogu = "0",
            uYbo = "0",
            uSYbo = "0"
        ' Per-row copies of jy_gu, ys_hmcode and jy_bcode. The skip rules below test their first
        ' characters or their exact values.
        Dim uGu = "",
            uGubun = "",
            uBcode = ""

        Try

            ' errorCodes is ByRef, so clearing it first means the caller sees only the codes
            ' raised by this call, not those left over from an earlier record.
            errorCodes = ""
            ' Visit dates are eight-character yyyymmdd strings, so the plain string comparisons
            ' here and below order them like dates. For trusted visits with Jaboyn "3" after the
            ' cutoff, only the four listed vCodes go on to the query. Any other vCode returns
            ' False at once, with errorCodes empty and nothing appended.
            If Trim(adR.jrR.Ymd) >= "20211126" And Trim(adR.jrR.trustJinryo) = "1" And Trim(itR.Jaboyn) = "3" Then
                Select Case Trim(itR.vCode)
                    Case "Z002", "Z007", "Z008", "Z009"
                    Case Else
                        jyReadDate = False
                        Exit Function
                End Select
            End If

            ' MySQL MID is 1-based, so each alias is one flag character taken from ys_etc3. For
            ' example, bigup is the 2nd character, u100 the 6th and onlymedicaljumsu the 18th. The
            ' loop reads these aliases as columns instead of slicing ys_etc3 again.
            strSQL = " SELECT *, LEFT(ys_etc3, 1) AS notltcdrg, MID(ys_etc3, 2, 1) AS bigup, MID(ys_etc3, 3, 1) AS bohoon, MID(ys_etc3, 4, 1) AS notwdrg, MID(ys_etc3, 5, 1) AS formula, "
            strSQL += " MID(ys_etc3, 6, 1) AS u100, MID(ys_etc3, 11, 1) AS drg, MID(ys_etc3, 12, 1) AS gongsang, MID(ys_etc3, 13, 1) AS npnot, MID(ys_etc3, 14, 1) AS hemonot, "
            strSQL += " MID(ys_etc3, 15, 1) AS overnot, MID(ys_etc3, 18, 1) AS onlymedicaljumsu "
            strSQL += " FROM " & dbName & "." & jyTbl & " AS j, " & WSREC.DBDir & ".ys AS y, " & WSREC.DBDir & ".jk AS k "
            ' Joins the three tables on the item code. A row appears only if the code exists in ys
            ' and has at least one jk row.
            strSQL += " WHERE jy_yscode = ys_code "
            strSQL += " And ys_code = jk_code "
            ' Every record value placed inside quotes goes through sqlLiteralText, so quotes or
            ' backslashes in the key fields cannot end the literal early.
            strSQL += " And jy_saup = '" & sqlLiteralText(adR.jrR.Saup) & "' "
            strSQL += " And jy_weibgu = '" & sqlLiteralText(adR.jrR.Weibgu) & "' "
            strSQL += " And jy_chart = '" & sqlLiteralText(adR.jrR.Chart) & "' "
            strSQL += " And jy_yuhyung = '" & sqlLiteralText(adR.jrR.Yuhyung) & "' "
            strSQL += " And jy_jinchal = '" & sqlLiteralText(adR.jrR.Jinchal) & "' "
            strSQL += " And jy_ymd = '" & sqlLiteralText(adR.jrR.Ymd) & "' "
            ' The correlated subquery keeps only the jk row with the latest jk_ymd that is not
            ' after the order date. The joined price and class columns therefore come from the
            ' version in force that day. Codes whose every jk_ymd is later than the order date
            ' drop out entirely.
            strSQL = strSQL + " And jk_ymd = ( SELECT jk_ymd FROM jk WHERE jk_code = jy_yscode AND jk_ymd <= jy_ymd ORDER BY jk_ymd DESC LIMIT 1 )  "
            strSQL += " AND jy_yscode <> '' " ''2003.10.14
            ' Always drops gu 'M' rows, and gu '8' rows whose extendcode is 'M'. This holds even
            ' when checkTrue is False.
            strSQL += " AND NOT ( jy_gu = 'M' OR ( jy_gu = '8' AND jy_extendcode = 'M')) "

            ' checkTrue narrows the set to the rows that the checking pass evaluates. Gu 7
            ' survives only for Yuhyung "07", and gu 8 and 9 are removed outright.
            If checkTrue = True Then
                If Trim(adR.jrR.Yuhyung) <> "07" Then strSQL += " AND jy_gu <> '7' "
                strSQL += " AND jy_gu <> '8' "
                strSQL += " AND jy_gu <> '9' "

                ' Gu 1 and 2 rows are handled by the first matching visit condition. Gongsang 4 or
                ' 7 keeps them only when the bohoon flag (3rd ys_etc3 character) is '1'. Jongbl 9
                ' keeps them only when the bigup flag (2nd character) is '1'. Npyn Y drops them
                ' all. Inpatient visits with Sw1 Y keep gu 2 only for hmcode '0823'. Every other
                ' case drops both.
                If Trim(adR.jrR.Gongsang) = "4" Or Trim(adR.jrR.Gongsang) = "7" Then
                    strSQL += " AND NOT (( jy_gu = '2' OR jy_gu = '1' ) AND MID(ys_etc3, 3, 1) <> '1' ) "
                ElseIf Trim(adR.jrR.Jongbl) = "9" Then
                    strSQL += " AND NOT (( jy_gu = '2' OR jy_gu = '1' ) AND MID(ys_etc3, 2, 1)  <> '1' ) "
                Else
                    If UCase(adR.swR.Npyn) = "Y" Then
                        strSQL += " And jy_gu <> '2' AND jy_gu <> '1' "          '1401168
                    Else
                        If Trim(adR.jrR.Weibgu) = "1" And Trim(adR.swR.Sw1) = "Y" Then
                            strSQL += " And (( jy_gu <> '2' AND jy_gu <> '1') OR ( jy_gu = '2' AND ys_hmcode = '0823' )) "
                        Else
                            strSQL += " And jy_gu <> '2' AND jy_gu <> '1' "              '1401168
                        End If
                    End If

                End If

                ' jy_hcode holds two-digit strings, so '< 16' admits '00' through '15'. Yuhyung
                ' 07/08 and the Gongsang/Jongbl cases above get the widest range. dbGubun L or W
                ' adds only '14' to the normal upper bound.
                Select Case Trim(adR.jrR.Yuhyung)
                    Case "07", "08"
                        strSQL += " AND jy_hcode < '16' "           '113.10.10
                    Case Else
                        If Trim(adR.jrR.Gongsang) = "4" Or Trim(adR.jrR.Gongsang) = "7" Or Trim(adR.jrR.Jongbl) = "9" Then
                            strSQL += " AND jy_hcode < '16' "           '113.10.10
                        Else
                            If UCase(dbGubun) = "L" Or UCase(dbGubun) = "W" Then
                                strSQL += " AND ( jy_hcode < '13' OR jy_hcode = '14' ) "          '13:처방,14:수혈
                            Else
                                strSQL += " AND jy_hcode < '13' "          '13:처방,14:수혈
                            End If
                        End If
                End Select

                ' From here on, only the first true branch of this long ElseIf chain applies. When
                ' several adR.swR switches are set, the order of the branches decides which split
                ' filter the record gets.
                If Trim(adR.jrR.Weibgu) = "1" Then
                    ' For Jaboyn "3", a numeric It7 of at least "1" selects exactly that jy_giwang
                    ' value, and a blank It7 falls back to '1'. Jaboyn "5" takes every jy_giwang
                    ' from '1' up. Any other Jaboyn takes only values below '1', which includes an
                    ' empty jy_giwang.
                    If Trim(itR.Jaboyn) = "3" Then
                        Select Case Trim(itR.vCode)
                            Case "Z002", "Z008", "Z009" ''Z105,Z106,2017.04.26
                            ' Only Z007 narrows the rows further in this branch. Z002, Z008 and
                            ' Z009 add no item filter here, unlike the branch used when checkTrue
                            ' is off.
                            Case "Z007"
                                strSQL += " AND jy_hcode = '09' AND jy_mcode = '16' "
                        End Select

                        If Trim(itR.It7) >= "1" Then
                            strSQL += " AND jy_giwang = '" & sqlLiteralText(itR.It7) & "' "
                        Else
                            strSQL += " AND jy_giwang = '1' "
                        End If
                    ElseIf Trim(itR.Jaboyn) = "5" Then
                        strSQL += " AND jy_giwang >= '1' "
                    Else
                        strSQL += " AND jy_giwang < '1' "
                    End If

                ElseIf UCase(adR.swR.otherTherapy) = "Y" Then
                    ' otherStatus 0 reads the rows below '1'. Any other status reads only the rows
                    ' whose jy_giwang equals otherIndex.
                    If adR.swR.otherStatus = 0 Then
                        strSQL += " AND jy_giwang < '1' "
                    Else
                        strSQL += " AND jy_giwang = '" & sqlLiteralText(adR.swR.otherIndex) & "' "
                    End If

                ElseIf UCase(adR.swR.Sw32) = "Y" Or UCase(adR.swR.Sw32) = "S" Then

                    ' The Sw32 split depends on testWorkStatus: "LAST" reads the jy_giwang '1'
                    ' rows and every other status reads the rest. The two calls together cover all
                    ' rows except those excluded by the other filters.
                    If UCase(adR.swR.testWorkStatus) = "LAST" Then
                        strSQL += " AND jy_giwang = '1' "
                    Else
                        strSQL += " AND jy_giwang <> '1' "
                    End If

                ElseIf UCase(adR.swR.Sw33) = "Y" Then

                    ' Same split as Sw32, but here the '1' rows belong to status "R" instead of
                    ' "LAST".
                    If UCase(adR.swR.testWorkStatus) = "R" Then
                        strSQL += " AND jy_giwang = '1' "
                    Else
                        strSQL += " AND jy_giwang <> '1' "
                    End If

                ElseIf Trim(adR.swR.Sw31) = "Y" Then
                    strSQL += " AND jy_giwang >= '1' "
                ElseIf Trim(adR.swR.Tusukyn) = "Y" Then
                    strSQL += " AND jy_giwang < '1' "
                ElseIf UCase(adR.swR.Sw39) = "Y" Then
                    ' In the Sw39 branches, "Y" excludes a fixed hcode/mcode group and "R" reads
                    ' only that group. Any other testWorkStatus adds no filter at all, so the full
                    ' row set comes back.
                    If UCase(adR.swR.testWorkStatus) = "Y" Then
                        strSQL += " AND NOT ( jy_hcode = '01' AND jy_mcode IN ( '61', '62', '63', '64' ) ) "
                    ElseIf UCase(adR.swR.testWorkStatus) = "R" Then
                        strSQL += " AND jy_hcode = '01' AND jy_mcode IN ( '61', '62', '63', '64' ) "
                    End If
                ElseIf UCase(adR.swR.Sw39) = "S" Then
                    If UCase(adR.swR.testWorkStatus) = "Y" Then
                        ' The "S" variant adds a jk_ycode prefix test, so only 'IA' codes in the
                        ' mcode group move to the "R" pass.
                        strSQL += " AND NOT ( jy_hcode = '01' AND jy_mcode IN ( '40', '43', '46' ) AND LEFT(jk_ycode, 2) = 'IA' ) "
                    ElseIf UCase(adR.swR.testWorkStatus) = "R" Then
                        strSQL += " AND ( jy_hcode = '01' AND jy_mcode IN ( '40', '43', '46' ) AND LEFT(jk_ycode, 2) = 'IA' ) "
                    End If
                ElseIf UCase(adR.swR.opTestWork) = "Y" Then
                    '1908531
                    If UCase(adR.swR.testWorkStatus) = "Y" Then
                        ' opTestWork works the same way, with a single mcode '73' and the same
                        ' 'IA' prefix test.
                        strSQL += " AND NOT ( jy_hcode = '01' AND jy_mcode = '73' AND LEFT(jk_ycode, 2) = 'IA' ) "
                    ElseIf UCase(adR.swR.testWorkStatus) = "R" Then
                        strSQL += " AND ( jy_hcode = '01' AND jy_mcode = '73' AND LEFT(jk_ycode, 2) = 'IA' ) "
                    End If
                    '간염역가
                ElseIf UCase(adR.swR.Sw52) = "Y" Then
                    ' The "Y" status excludes jy_giwang '1' and "R" reads only '1'. This pattern
                    ' repeats for many switches below. A status outside Y/R leaves jy_giwang
                    ' unfiltered.
                    If UCase(adR.swR.testWorkStatus) = "Y" Then
                        strSQL += " AND jy_giwang <> '1' "
                    ElseIf UCase(adR.swR.testWorkStatus) = "R" Then
                        strSQL += " AND jy_giwang = '1' "
                    End If
                ElseIf UCase(adR.swR.chronicTestWork) = "Y" And UCase(adR.swR.voucherTestWork) = "Y" Then
                    ' When both switches are set, the record is read in three passes. "FIRST"
                    ' excludes the 65–67 mcode group and the ycode list, "SECOND" reads only the
                    ' mcode group, and "LAST" reads only the ycode list. Any other status adds no
                    ' filter.
                    Select Case UCase(adR.swR.testWorkStatus)
                        Case "FIRST"
                            strSQL += " AND NOT ( jy_hcode = '01' AND jy_mcode IN ( '65', '66', '67' ) ) "

                            ' Case Is >= takes the first true tier, so the newest cutoff must stay
                            ' first. For example, a visit dated after both cutoffs matches only
                            ' the first Case, even though it also satisfies the second.
                            Select Case Trim(adR.jrR.Ymd)
                                Case Is >= "20210127"
                                    ' In the two newer tiers, the exclusion applies only to rows
                                    ' whose jy_giwang is not '1'. The newest tier also matches two
                                    ' seven-character prefixes.
                                    strSQL += " AND NOT ( ( LEFT(jk_ycode, 5) IN ( 'E6541', 'D2611', 'D2613', 'D2263', 'D2614', 'D3002', 'D3003', 'D2280', 'D3061', 'D3062', 'D3063', 'D3064', 'D3065', 'D2251', 'D2252', 'D2253' ) "
                                    strSQL += "             OR LEFT(jk_ycode, 7) IN ( 'D280002', 'D280006') ) AND jy_giwang <> '1' ) "

                                Case Is >= "20200101"
                                    strSQL += " AND NOT ( LEFT(jk_ycode, 5) IN ( 'E6541', 'D2611', 'D2613', 'D2263', 'D2614', 'D3002', 'D3003', 'D2280', 'D3061', 'D3062', 'D3063', 'D3064', 'D3065' ) AND jy_giwang <> '1' ) "
                                Case Else
                                    ' The oldest tier has no jy_giwang condition, so listed codes
                                    ' are excluded in every jy_giwang group.
                                    strSQL += " AND NOT ( LEFT(jk_ycode, 5) IN ( 'D2800020', 'D2800060', 'E6541', 'D3001', 'D3002', 'D3003', 'D3061', 'D3062', 'D3063', 'D3064', 'D3065', 'E6660', 'E6670' ) ) "
                            End Select
                        Case "SECOND"
                            strSQL += " AND ( jy_hcode = '01' AND jy_mcode IN ( '65', '66', '67' ) ) "
                        Case "LAST"
                            '2013.02.22 만성질환/바우처      ycodeList
                            If Trim(adR.jrR.Ymd) >= "20210127" Then
                                ' These are the exact complements of the FIRST exclusions above,
                                ' tier by tier. A code that FIRST removes is read here, so no row
                                ' is counted in both passes.
                                strSQL += " AND ( ( LEFT(jk_ycode, 5) IN ( 'E6541', 'D2611', 'D2613', 'D2263', 'D2614', 'D3002', 'D3003', 'D2280', 'D3061', 'D3062', 'D3063', 'D3064', 'D3065', 'D2251', 'D2252', 'D2253' ) "
                                strSQL += "         OR LEFT(jk_ycode, 7) IN ( 'D280002', 'D280006') ) AND jy_giwang <> '1' ) "
                            ElseIf Trim(adR.jrR.Ymd) >= "20200101" Then
                                strSQL += " AND ( LEFT(jk_ycode, 5) IN ( 'E6541', 'D2611', 'D2613', 'D2263', 'D2614', 'D3002', 'D3003', 'D2280', 'D3061', 'D3062', 'D3063', 'D3064', 'D3065' )  AND jy_giwang <> '1') "
                            Else
                                strSQL += " AND ( LEFT(jk_ycode, 5) IN ( 'D2800020', 'D2800060', 'E6541', 'D3001', 'D3002', 'D3003', 'D3061', 'D3062', 'D3063', 'D3064', 'D3065', 'E6660', 'E6670' ) ) "
                            End If
                    End Select

                ElseIf UCase(adR.swR.chronicTestWork) = "Y" Then
                    ' Chronic-only records use two passes, split on the same 65–67 mcode group as
                    ' above. "SECOND" is not used here.
                    If UCase(adR.swR.testWorkStatus) = "FIRST" Then
                        strSQL += " AND NOT ( jy_hcode = '01' AND jy_mcode IN ( '65', '66', '67' ) ) "
                    ElseIf UCase(adR.swR.testWorkStatus) = "LAST" Then
                        strSQL += " AND ( jy_hcode = '01' AND jy_mcode IN ( '65', '66', '67' ) ) "
                    End If
                ElseIf UCase(adR.swR.voucherTestWork) = "Y" Then

                    ' Voucher-only records split on the ycode list with the same three date tiers.
                    ' FIRST excludes the list and LAST selects it.
                    If UCase(adR.swR.testWorkStatus) = "FIRST" Then
                        If Trim(adR.jrR.Ymd) >= "20210127" Then
                            strSQL += " AND NOT ( ( LEFT(jk_ycode, 5) IN ( 'E6541', 'D2611', 'D2613', 'D2263', 'D2614', 'D3002', 'D3003', 'D2280', 'D3061', 'D3062', 'D3063', 'D3064', 'D3065', 'D2251', 'D2252', 'D2253' ) "
                            strSQL += "             OR LEFT(jk_ycode, 7) IN ( 'D280002', 'D280006') ) AND jy_giwang <> '1' ) "
                        ElseIf Trim(adR.jrR.Ymd) >= "20200101" Then
                            strSQL += " AND NOT ( LEFT(jk_ycode, 5) IN ( 'E6541', 'D2611', 'D2613', 'D2263', 'D2614', 'D3002', 'D3003', 'D2280', 'D3061', 'D3062', 'D3063', 'D3064', 'D3065' )  AND jy_giwang <> '1' ) "
                        Else
                            strSQL += " AND NOT ( LEFT(jk_ycode, 5) IN ( 'D2800020', 'D2800060', 'E6541', 'D3001', 'D3002', 'D3003', 'D3061', 'D3062', 'D3063', 'D3064', 'D3065', 'E6660', 'E6670' ) ) "
                        End If

                    ElseIf UCase(adR.swR.testWorkStatus) = "LAST" Then
                        If Trim(adR.jrR.Ymd) >= "20210127" Then
                            strSQL += " AND ( ( LEFT(jk_ycode, 5) IN ( 'E6541', 'D2611', 'D2613', 'D2263', 'D2614', 'D3002', 'D3003', 'D2280', 'D3061', 'D3062', 'D3063', 'D3064', 'D3065', 'D2251', 'D2252', 'D2253' ) "
                            strSQL += "         OR LEFT(jk_ycode, 7) IN ( 'D280002', 'D280006') ) AND jy_giwang <> '1' ) "
                        ElseIf Trim(adR.jrR.Ymd) >= "20200101" Then
                            strSQL += " AND ( LEFT(jk_ycode, 5) IN ( 'E6541', 'D2611', 'D2613', 'D2263', 'D2614', 'D3002', 'D3003', 'D2280', 'D3061', 'D3062', 'D3063', 'D3064', 'D3065' ) AND jy_giwang <> '1' ) "
                        Else
                            strSQL += " AND ( LEFT(jk_ycode, 5) IN ( 'D2800020', 'D2800060', 'E6541', 'D3001', 'D3002', 'D3003', 'D3061', 'D3062', 'D3063', 'D3064', 'D3065', 'E6660', 'E6670' ) ) "
                        End If
                    End If

                ElseIf UCase(adR.swR.smartTestWork) = "Y" Then
                    '스마트검진 20201208
                    If UCase(adR.swR.testWorkStatus) = "Y" Then
                        ' The smart-check split follows the Y/R jy_giwang pattern.
                        strSQL += " AND jy_giwang <> '1' "
                    ElseIf UCase(adR.swR.testWorkStatus) = "R" Then
                        strSQL += " AND jy_giwang = '1' "
                    End If
                ElseIf UCase(adR.swR.mediRePrescribe) = "Y" Or UCase(adR.swR.choronaSupport) = "Y" Then
                    ' Either switch selects this branch, and both share one Y/R split.
                    If UCase(adR.swR.testWorkStatus) = "Y" Then
                        strSQL += " AND jy_giwang <> '1' "
                    ElseIf UCase(adR.swR.testWorkStatus) = "R" Then
                        strSQL += " AND jy_giwang = '1' "
                    End If
                ElseIf adR.swR.isInspect Then
                    ' isInspect is a Boolean, unlike the "Y" strings tested around it, and it uses
                    ' the same Y/R split.
                    If UCase(adR.swR.testWorkStatus) = "Y" Then
                        strSQL += " AND jy_giwang <> '1' "
                    ElseIf UCase(adR.swR.testWorkStatus) = "R" Then
                        strSQL += " AND jy_giwang = '1' "
                    End If
                    '코로나확진 재택치료관리료 20211009
                ElseIf UCase(adR.swR.coronaHomeTherapy) = "Y" Then
                    ' Same Y/R jy_giwang split.
                    If UCase(adR.swR.testWorkStatus) = "Y" Then
                        strSQL += " AND jy_giwang <> '1' "
                    ElseIf UCase(adR.swR.testWorkStatus) = "R" Then
                        strSQL += " AND jy_giwang = '1' "
                    End If
                    '코로나확진 재택치료관리료 20220126

                ElseIf UCase(adR.swR.coronaTherapyCenter) = "Y" Then
                    ' Same Y/R jy_giwang split.
                    If UCase(adR.swR.testWorkStatus) = "Y" Then
                        strSQL += " AND jy_giwang <> '1' "
                    ElseIf UCase(adR.swR.testWorkStatus) = "R" Then
                        strSQL += " AND jy_giwang = '1' "
                    End If
                    '코로나19 신속항원검사 20220207

                ElseIf UCase(adR.swR.fastAntigenTest) = "Y" Then
                    If UCase(adR.swR.testWorkStatus) = "Y" Then
                        ' This split is not by jy_giwang. "R" reads only hcode 03/04 items with
                        ' ys_yakgu '3' or higher, and "Y" reads everything else.
                        strSQL += " AND NOT( jy_hcode IN ( '03', '04' ) AND ys_yakgu >= '3' ) "
                    ElseIf UCase(adR.swR.testWorkStatus) = "R" Then
                        strSQL += " AND (jy_hcode IN ( '03', '04' ) AND ys_yakgu >= '3' ) "
                    End If
                    '코로나확진 맞춤형 재택치료관리료
                ElseIf UCase(adR.swR.coronaConfrontationTherapy) = "Y" Then
                    ' Same Y/R jy_giwang split.
                    If UCase(adR.swR.testWorkStatus) = "Y" Then
                        strSQL += " AND jy_giwang <> '1' "
                    ElseIf UCase(adR.swR.testWorkStatus) = "R" Then
                        strSQL += " AND jy_giwang = '1' "
                    End If
                    '코로나 선별진료소검사

                ElseIf UCase(adR.swR.coronaSisulVisit) = "Y" Then
                    ' Same Y/R jy_giwang split.
                    If UCase(adR.swR.testWorkStatus) = "Y" Then
                        strSQL += " AND jy_giwang <> '1' "
                    ElseIf UCase(adR.swR.testWorkStatus) = "R" Then
                        strSQL += " AND jy_giwang = '1' "
                    End If
                    '코로나 감염병전담병원 관리료

                ElseIf UCase(adR.swR.coronaSisulTherapy) = "Y" Then
                    ' Same Y/R jy_giwang split.
                    If UCase(adR.swR.testWorkStatus) = "Y" Then
                        strSQL += " AND jy_giwang <> '1' "
                    ElseIf UCase(adR.swR.testWorkStatus) = "R" Then
                        strSQL += " AND jy_giwang = '1' "
                    End If
                    '상종구조전환진료의뢰 20250908
                ElseIf UCase(adR.swR.상종구조전환진료의뢰) = "Y" Or
                       UCase(adR.swR.상종구조전환회송관리) = "Y" Then
                    ' Here Case Else covers every status other than "FIRST", including blank.
                    ' Every call therefore gets one of two complementary filters.
                    Select Case Trim(adR.swR.testWorkStatus)
                        Case "FIRST"
                            strSQL += " AND jy_giwang < '1' "
                        Case Else
                            strSQL += " AND jy_giwang >= '1' "
                    End Select
                    '상종구조전환회송관리 20220712
                ElseIf UCase(adR.swR.Sw38) = "Y" Then
                    ' This switch reverses the usual direction: "Y" reads the rows below '1' and
                    ' "R" reads '1' and above.
                    If UCase(adR.swR.testWorkStatus) = "Y" Then
                        strSQL += " AND jy_giwang < '1' "
                    ElseIf UCase(adR.swR.testWorkStatus) = "R" Then
                        strSQL += " AND jy_giwang >= '1' "
                    End If

                    '코로나 정신건강 선별진료
                ElseIf UCase(adR.swR.coronaPsySisulVisit) = "Y" Then
                    ' Same Y/R jy_giwang split.
                    If UCase(adR.swR.testWorkStatus) = "Y" Then
                        strSQL += " AND jy_giwang <> '1' "
                    ElseIf UCase(adR.swR.testWorkStatus) = "R" Then
                        strSQL += " AND jy_giwang = '1' "
                    End If

                    '코로나 정신전담전담기관 선별진료
                ElseIf UCase(adR.swR.coronaJangSisulVisit) = "Y" Then
                    ' Same Y/R jy_giwang split.
                    If UCase(adR.swR.testWorkStatus) = "Y" Then
                        strSQL += " AND jy_giwang <> '1' "
                    ElseIf UCase(adR.swR.testWorkStatus) = "R" Then
                        strSQL += " AND jy_giwang = '1' "
                    End If

                ElseIf UCase(adR.swR.sisulOutCheck) = "Y" Then
                    ' Same Y/R jy_giwang split.
                    If UCase(adR.swR.testWorkStatus) = "Y" Then
                        strSQL += " AND jy_giwang <> '1' "
                    ElseIf UCase(adR.swR.testWorkStatus) = "R" Then
                        strSQL += " AND jy_giwang = '1' "
                    End If

                ElseIf UCase(adR.swR.장애인주치의) = "Y" And
                       UCase(adR.swR.장애인주치의검진바우처) = "Y" Then
                    '23.04.10 장애인주치의
                    '23.03.31 바우처 장애인
                    Select Case Trim(adR.swR.testWorkStatus)
                        ' Three passes. "FIRST" takes hmcode '0154' rows below '1', "SECOND" takes
                        ' ycode-list rows below '1', and every other status takes jy_giwang '1'.
                        Case "FIRST"
                            strSQL += " AND ys_hmcode = '0154' AND jy_giwang < '1' "
                        Case "SECOND"
                            strSQL += " AND ( ( LEFT(jk_ycode, 5) IN ( 'E6541', 'D2611', 'D2613', 'D2263', 'D2614', 'D3002', 'D3003', 'D2280', 'D3061', 'D3062', 'D3063', 'D3064', 'D3065', 'D2251', 'D2252', 'D2253' ) "
                            strSQL += "         OR LEFT(jk_ycode, 7) IN ( 'D280002', 'D280006') ) AND jy_giwang < '1' ) "
                        Case Else
                            strSQL += " AND jy_giwang = '1' "
                    End Select

                ElseIf UCase(adR.swR.장애인주치의) = "Y" Then
                    ' With only the first switch, the ycode pass is dropped. Any status other than
                    ' "FIRST" reads the '1' rows.
                    Select Case Trim(adR.swR.testWorkStatus)
                        Case "FIRST"
                            strSQL += " AND ys_hmcode = '0154' AND jy_giwang < '1' "
                        Case Else
                            strSQL += " AND jy_giwang = '1' "
                    End Select

                ElseIf UCase(adR.swR.장애인주치의검진바우처) = "Y" Then
                    ' With only the voucher switch, "FIRST" reads the ycode-list rows below '1'.
                    ' Any other status reads the '1' rows.
                    Select Case Trim(adR.swR.testWorkStatus)
                        Case "FIRST"
                            strSQL += " AND ( ( LEFT(jk_ycode, 5) IN ( 'E6541', 'D2611', 'D2613', 'D2263', 'D2614', 'D3002', 'D3003', 'D2280', 'D3061', 'D3062', 'D3063', 'D3064', 'D3065', 'D2251', 'D2252', 'D2253' ) "
                            strSQL += "         OR LEFT(jk_ycode, 7) IN ( 'D280002', 'D280006') ) AND jy_giwang < '1' ) "
                        Case Else
                            strSQL += " AND jy_giwang = '1' "
                    End Select

                ElseIf UCase(adR.swR.일차의료방문진료시범사업) = "Y" Then
                    '2025.09 일차의료방문진료시범사업
                    Select Case Trim(adR.swR.testWorkStatus)
                        ' Two passes: "FIRST" reads the rows below '1', and any other status reads
                        ' exactly '1'.
                        Case "FIRST"
                            strSQL += " AND jy_giwang < '1' "
                        Case Else
                            strSQL += " AND jy_giwang = '1' "
                    End Select

                ElseIf UCase(adR.swR.outConsult) = "Y" Then           '2014.04.21, 산정특례 외래협진문제로 추가함
                    ' Two passes: "FIRST" reads the rows below '1', and any other status reads '1'
                    ' and above.
                    Select Case Trim(adR.swR.testWorkStatus)
                        Case "FIRST"
                            strSQL += " AND jy_giwang < '1' "
                        Case Else
                            strSQL += " AND jy_giwang >= '1' "
                    End Select

                ElseIf UCase(adR.swR.외래산정특례협진여부) = "Y" Then
                    ' Same FIRST / other split as outConsult.
                    Select Case Trim(adR.swR.testWorkStatus)
                        Case "FIRST"
                            strSQL += " AND jy_giwang < '1' "
                        Case Else
                            strSQL += " AND jy_giwang >= '1' "
                    End Select

                ElseIf UCase(adR.swR.일차의료만성질환) = "Y" Then
                    ' This split is by hmcode, not jy_giwang. "FIRST" excludes '0166' and every
                    ' other status reads only '0166'.
                    Select Case Trim(adR.swR.testWorkStatus)
                        Case "FIRST"
                            strSQL += " AND ys_hmcode <> '0166' "
                        Case Else
                            strSQL += " AND ys_hmcode = '0166' "
                    End Select

                ElseIf UCase(adR.swR.본인부담차등대상) = "Y" Then
                    ' Same FIRST / other split by jy_giwang.
                    Select Case Trim(adR.swR.testWorkStatus)
                        Case "FIRST"
                            strSQL += " AND jy_giwang < '1' "
                        Case Else
                            strSQL += " AND jy_giwang >= '1' "
                    End Select
                End If

            ElseIf Trim(adR.jrR.Weibgu) = "1" Then
                If Trim(itR.Jaboyn) = "3" Then
                    Select Case Trim(itR.vCode)
                        Case "Z002", "Z009"              '2023.03.06 Z105,Z106,Z108
                        Case "Z007", "Z008"
                            strSQL += " AND jy_hcode = '09' AND jy_mcode = '16' "
                    End Select

                    If Trim(itR.It7) >= "1" Then
                        strSQL += " AND jy_giwang = '" & sqlLiteralText(itR.It7) & "' "
                    Else
                        strSQL += " AND jy_giwang = '1' "
                    End If

                ElseIf Trim(itR.Jaboyn) = "5" Then
                    strSQL += " AND jy_giwang >= '1' "
                Else
                    strSQL += " AND jy_giwang < '1' "
                End If

                ' dataIndex "1" and "2" give complementary halves of the same condition, so two
                ' calls together return each row once. The default "0" applies no split.
                Select Case Trim(dataIndex)
                    Case "1"
                        strSQL += " AND jy_dpgubun = '04' AND ys_hmcode <> '0134' AND ys_hmcode <> '0135' "
                    Case "2"
                        strSQL += " AND NOT ( jy_dpgubun = '04' AND ys_hmcode <> '0134' AND ys_hmcode <> '0135' ) "
                End Select
            End If

            ' Limits the read to the lines linked to this visit record's Auto key. The value is
            ' numeric and unquoted, and this applies only when both setup flags are on and Yuhyung
            ' is "04" or "05".
            If Trim(adR.jrR.Weibgu) = "2" And UCase(WSREC.Setup122) = "Y" And UCase(WSREC.Setup189) = "Y" And
                (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") Then
                strSQL += " AND jy_jrauto = " & CStr(adR.jrR.Auto) & " "
            End If

            If Trim(adR.jrR.Weibgu) = "1" Then
                ' reInIndex "1" reads only jy_etc28 '1' rows and "2" reads the rest. Any other
                ' value, including blank, reads both.
                Select Case Trim(adR.swR.reInIndex)
                    Case "1"
                        strSQL += " AND jy_etc28 = '1' "      '재입원등록일경우
                    Case "2"
                        strSQL += " AND jy_etc28 <> '1' "      '재입원등록일경우
                End Select
            End If

            ' Always drops rows whose jy_dc is '1', whatever mode is used.
            strSQL += " AND jy_dc <> '1' "
            ' Rows are appended in jy_dup then code order, so jyR follows this order. Each code
            ' has only one jk row after the subquery, so jk_ymd DESC does not reorder anything
            ' here.
            strSQL += " ORDER BY jy_dup ASC, jy_yscode ASC, jk_ymd DESC "

            ' The statement names its tables itself; WSREC.DBDir is passed to My_SELECT
            ' separately.
            rs1 = My_SELECT(myCon, strSQL, WSREC.DBDir)
            ' No rows returns False with errorCodes still empty. Callers can tell this case from a
            ' validation failure only by errorCodes.
            If rs1.Rows.Count = 0 Then
                rs1.Dispose()
                rs1 = Nothing
                jyReadDate = False
                Exit Function
            End If

            rsCnt = UBound(adR.jyR)

            For Each rs1DtRow As DataRow In rs1.Rows
                ' Lets the form message loop run once per row during long reads.
                Application.DoEvents()
                '2018.08.30 중지약품인 경우 Pass
                If Not Trim(rs1DtRow("ys_jungji") & "") = "" And Trim(rs1DtRow("ys_jungji") & "") <= Trim(adR.jrR.Ymd) Then
                    If checkTrue = True Then
                        If clsCalcModule.eelExist(adR.jrR.Chart, adR.jrR.Yuhyung, "150", 0, Trim(rs1DtRow("jy_yscode") & "")) = False Then
                            errorCodes = errorCodeMerge(errorCodes, "150", "", Trim(rs1DtRow("ys_code") & ""), Trim(rs1DtRow("jk_ycode") & ""), Trim(rs1DtRow("jk_engmyung") & ""))
                        End If
                    End If
                    ' The stopped item is never appended, even when checkTrue is off.
                    Continue For
                End If

                uGubun = Trim(rs1DtRow("jy_gu") & "")
                uGu = Trim(rs1DtRow("ys_hmcode") & "")
                uBcode = Trim(rs1DtRow("jy_bcode") & "")
                ' The jk class columns are used here no matter what Yuhyung the visit has.
                uBogu = Trim(rs1DtRow("jk_bogu") & "")
                uYbo = Trim(rs1DtRow("jk_jbgu") & "")
                uSYbo = Trim(rs1DtRow("jk_sjgu") & "")

                ' The skip rules inside this block run only in checking mode. Without checkTrue,
                ' every row that survives the query and the stop-date test is appended.
                If checkTrue = True Then
                    ' VB And binds tighter than Or, so Gongsang "0" is tested only with gu 6. Gu 5
                    ' is skipped unconditionally, and bigupCodeCheck is consulted only when
                    ' Setup249 is not Y.
                    If (UCase(WSREC.Setup249) <> "Y" AndAlso
                        bigupCodeCheck(adR.jrR.Yuhyung, adR.jrR.Gongsang, adR.jrR.Jongbl, uBogu, uYbo, uSYbo, Trim(rs1DtRow("Bohoon") & ""), Trim(rs1DtRow("Bigup") & ""))) _
                        Or Trim(uGubun) = "5" Or Trim(uGubun) = "6" And adR.jrR.Gongsang = "0" Then
                        Continue For
                    End If

                    ' Setup124 and Setup186 must turn into a valid date after myVal and the
                    ' "0000-00-00" mask (eight digits become a dashed date string). They must also
                    ' not be later than the visit date. The rule then covers hmcode prefixes 06
                    ' and 09–12.
                    If (Trim(adR.jrR.Weibgu) = "1" And UCase(WSREC.Setup123) = "Y" And IsDate(Format(myVal(WSREC.Setup124), "0000-00-00")) And Trim(WSREC.Setup124) <= Trim(adR.jrR.Ymd) _
                        Or Trim(adR.jrR.Weibgu) = "2" And UCase(WSREC.Setup185) = "Y" And IsDate(Format(myVal(WSREC.Setup186), "0000-00-00")) And Trim(WSREC.Setup186) <= Trim(adR.jrR.Ymd)) _
                        And (Left(uGu, 2) = "06" Or Left(uGu, 2) = "09" Or Left(uGu, 2) = "10" Or Left(uGu, 2) = "11" Or Left(uGu, 2) = "12") Then

                        '산정특례코드에 따른 산정기록의 처리유무       2018.09.12
                        Select Case Trim(rs1DtRow("jy_dpgubun") & "")
                            ' dpgubun 04, 05 and 06 rows are always kept. Other rows with bcode
                            ' 03–05 are dropped unless jy_gschk is Y.
                            Case "04", "05", "06" '                     2020.03.10
                            Case Else
                                If (Trim(uBcode) = "03" Or Trim(uBcode) = "04" Or Trim(uBcode) = "05") _
                                    And UCase(Trim(rs1DtRow("jy_gschk") & "")) <> "Y" Then
                                    Continue For
                                End If
                        End Select
                    End If

                    ' Applies only to inpatient Sw5 visits inside a date window whose end depends
                    ' on Yuhyung. Rows not flagged notltcdrg and not dpgubun 04 are kept only if
                    ' they are drug items with a wecode, or gu 3 / gu A, B, D, E once EdiDir
                    ' reaches the listed three-character level.
                    If Trim(adR.jrR.Weibgu) = "1" AndAlso UCase(adR.swR.Sw5) = "Y" AndAlso Trim(adR.jrR.Ymd) >= "20080101" AndAlso
                            (Trim(adR.jrR.Yuhyung) = "08" And Trim(adR.jrR.Ymd) < "20220401" Or
                            Trim(adR.jrR.Yuhyung) <> "08" And Trim(adR.jrR.Ymd) < "20191101") Then
                        '201911월부터 금액배제 변경       2020.09.04

                        If Trim(rs1DtRow("notltcdrg") & "") <> "1" AndAlso Trim(rs1DtRow("jy_dpgubun") & "") <> "04" Then
                            ' EdiDir is compared as a string. Three-character values such as "083"
                            ' and "087" therefore order correctly only while they keep their
                            ' leading zero.
                            If Trim(rs1DtRow("jy_wecode") & "") <> "" And (Left(uGu, 2) = "03" Or Left(uGu, 2) = "04") And Trim(rs1DtRow("ys_yakgu") & "") > "2" Then
                            ElseIf UCase(WSREC.EdiDir) >= "083" And Trim(uGubun) = "3" Or UCase(WSREC.EdiDir) >= "087" And (UCase(uGubun) = "A" Or UCase(uGubun) = "B" Or UCase(uGubun) = "D" Or UCase(uGubun) = "E") Then
                            Else
                                Continue For
                            End If
                        End If
                    End If

                    '2019.11.01 약가배제약품 추가
                    If UCase(adR.swR.Sw5) = "Y" AndAlso Trim(adR.jrR.Ymd) >= "20191101" Then
                        ' uSYbo is reused here as scratch for ys_yakgu. A notltcdrg drug of class
                        ' 3 or 4 on a Yuhyung "08" visit is skipped when mediListSeek returns "1"
                        ' for the first four characters of its ys_sungbun.
                        If Trim(rs1DtRow("notltcdrg") & "") = "1" AndAlso
                                Trim(rs1DtRow("jy_dpgubun") & "") <> "04" AndAlso
                                Trim(adR.jrR.Yuhyung) = "08" Then
                            uSYbo = Trim(rs1DtRow("ys_yakgu") & "")
                            If uSYbo = "3" OrElse uSYbo = "4" Then
                                Dim bsChk = mediListSeek("3", Left(Trim(rs1DtRow("ys_sungbun") & ""), 4), adR.jrR.Ymd, 0, "")
                                If bsChk = "1" Then
                                    '백신 약가 배제 제외   1개월
                                    Continue For
                                End If
                            End If
                        End If
                    End If

                    ' For inpatient visits with Setup58 and a valid Setup128 date reached, hmcode
                    ' 03/04 items with a wecode that are neither tewonyak nor notacting are
                    ' checked further by dpgubun.
                    If Trim(adR.jrR.Weibgu) = "1" AndAlso UCase(WSREC.Setup58) = "Y" AndAlso IsDate(Format(myVal(WSREC.Setup128), "0000-00-00")) AndAlso
                        Trim(WSREC.Setup128) <= Trim(adR.jrR.Ymd) AndAlso (Left(uGu, 2) = "03" Or Left(uGu, 2) = "04") AndAlso
                        Trim(rs1DtRow("jy_tewonyak") & "") <> "1" AndAlso Trim(rs1DtRow("ys_notacting") & "") <> "1" AndAlso
                        (Trim(rs1DtRow("jy_wecode") & "") <> "") Then
                        Dim SanjungYakga As String
                        SanjungYakga = Trim(rs1DtRow("jy_dpgubun") & "")
                        Select Case SanjungYakga
                            Case "01", "04", "05", "06"    ' 2017.08.31
                            Case Else
                                ' Rows outside dpgubun 01/04/05/06 survive only with jy_bs "1" and
                                ' a jy_rilto of at least 1.
                                If (Trim(rs1DtRow("jy_bs") & "") <> "1" Or rs1DtRow("jy_rilto") < 1) AndAlso Trim(rs1DtRow("ys_notacting") & "") <> "1" Then    ' 2017.09.22
                                    Continue For
                                End If
                        End Select
                    End If
                End If

                ' UBound returns the last index, so the new element goes one past it and
                ' Initialize resets it. Because the element is added before the validation further
                ' down, a row rejected there keeps its partly filled element in adR.jyR, and the
                ' call then returns False.
                rsCnt = UBound(adR.jyR) + 1 : ReDim Preserve adR.jyR(rsCnt) : adR.jyR(rsCnt).Initialize()

                With adR.jyR(rsCnt)
                    .isTrust = False ''2021.07.20
                    .Auto = rs1DtRow("jy_auto")
                    .jrAuto = rs1DtRow("jy_jrauto")
                    .Saup = Trim(adR.jrR.Saup)
                    .Weibgu = Trim(adR.jrR.Weibgu)
                    .Chart = Trim(adR.jrR.Chart)
                    .Yuhyung = Trim(adR.jrR.Yuhyung)
                    .Jinchal = Trim(adR.jrR.Jinchal)
                    ' oJinchal keeps the visit's Jinchal as read here, separately from Jinchal.
                    .oJinchal = .Jinchal
                    .Ymd = Trim(adR.jrR.Ymd)
                    .Dd = adR.jrR.Dd
                    .Kwamok = Trim(adR.jrR.Kwamok)
                    .Dup = rs1DtRow("jy_dup")
                    .ysCode = Trim(rs1DtRow("jy_yscode") & "")
                    .yCode = Trim(rs1DtRow("jk_ycode") & "")
                    .Yakgu = Trim(rs1DtRow("ys_yakgu") & "")

                    ' Sanjung gets indexes 0–9, and index 0 is never filled. Only Yakgu "1" items
                    ' split yCode into single characters. For a five-character code such as
                    ' "ABCDE", slots 1–5 get A–E, slots 6–8 get "0" and slot 9 gets "". Other
                    ' Yakgu values leave all slots Nothing.
                    ReDim .Sanjung(9) : If Trim(.Yakgu) = "1" Then
                        .Sanjung(1) = Left(.yCode, 1)               '산정 레벨1             *1
                        .Sanjung(2) = Mid(.yCode, 2, 1)             '산정 레벨2
                        .Sanjung(3) = Mid(.yCode, 3, 1)             '산정 레벨3
                        .Sanjung(4) = Mid(.yCode, 4, 1)             '산정 레벨4
                        .Sanjung(5) = Mid(.yCode, 5, 1)             '산정 레벨5
                        If Len(.yCode) = 5 Then
                            .Sanjung(6) = "0"
                            .Sanjung(7) = "0"
                            .Sanjung(8) = "0"
                            .Sanjung(9) = ""
                        Else                                        '2010.05.27
                            ' For a seven-character code, Mid returns "" for positions 8 and 9.
                            ' Slot 8 becomes "0" through the blank test, while slot 9 stays "".
                            .Sanjung(6) = Mid(.yCode, 6, 1)             '산정 레벨6
                            If Trim(.Sanjung(6)) = "" Then .Sanjung(6) = 0 '            '2011.05.12
                            .Sanjung(7) = Mid(.yCode, 7, 1)             '산정 레벨7
                            If Trim(.Sanjung(7)) = "" Then .Sanjung(7) = 0 '          '20110801
                            .Sanjung(8) = Mid(.yCode, 8, 1)             '산정 레벨8
                            If Trim(.Sanjung(8)) = "" Then .Sanjung(8) = 0 '          '20110801
                            .Sanjung(9) = Mid(.yCode, 9, 1)             '산정 레벨9
                        End If
                    End If

                    .Wecode = Trim(rs1DtRow("jy_wecode") & "")  '                                                                   *2
                    .Gu = Trim(rs1DtRow("jy_gu") & "")
                    ' Any jy_gu outside the listed set, such as "4" or "C", is stored as "". UCase
                    ' is applied only for the test, so a lowercase "a" passes and stays lowercase.
                    Select Case UCase(.Gu)
                        Case "1", "2", "3", "5", "6", "7", "8", "9", "A", "B", "D", "E"
                        Case Else
                            .Gu = ""
                    End Select


                    ' The unit price column follows Yuhyung: 06 uses jk_ildanga, 07 uses
                    ' jk_jbdanga and the others use jk_bodanga. A blank or non-numeric value gives
                    ' 0 instead of an error.
                    Select Case Trim(adR.jrR.Yuhyung)
                        Case "06"
                            .Danga = 0
                            If IsNumeric(Trim(rs1DtRow("jk_ildanga") & "")) Then .Danga = CDec(rs1DtRow("jk_ildanga") & "")
                        Case "07"
                            .Danga = 0
                            If IsNumeric(Trim(rs1DtRow("jk_jbdanga") & "")) Then .Danga = CDec(rs1DtRow("jk_jbdanga") & "")
                        Case Else
                            .Danga = 0
                            If IsNumeric(Trim(rs1DtRow("jk_bodanga") & "")) Then .Danga = CDec(rs1DtRow("jk_bodanga") & "")
                    End Select

                    ' Gu overrides the Yuhyung choice: gu 2 always uses jk_ildanga and gu 8/9 get
                    ' 0. This assignment must stay after the Yuhyung block.
                    Select Case UCase(.Gu)
                        Case "2"
                            .Danga = 0
                            If IsNumeric(Trim(rs1DtRow("jk_ildanga") & "")) Then .Danga = CDec(rs1DtRow("jk_ildanga") & "")
                        Case "8", "9"
                            .Danga = 0
                    End Select

                    .Ilto = rs1DtRow("jy_ilto")             '실제 사용 일투량
                    .Chongto = rs1DtRow("jy_chongto")       '횟수

                    ' The class and add-on columns follow Yuhyung like the price, but Yuhyung 06
                    ' falls to the jk_bo columns here, not to the il column used for Danga.
                    Select Case Trim(adR.jrR.Yuhyung)
                        Case "07"
                            .Jy1 = Trim(rs1DtRow("jk_jbgu") & "")
                            .ysGu = .Jy1
                            .Gasan = Trim(rs1DtRow("jk_jbgasan") & "")
                        Case "08"
                            .Jy1 = Trim(rs1DtRow("jk_sjgu") & "")
                            .ysGu = .Jy1
                            .Gasan = Trim(rs1DtRow("jk_sjgasan") & "")
                        Case Else
                            .Jy1 = Trim(rs1DtRow("jk_bogu") & "")           '1003
                            .ysGu = .Jy1
                            .Gasan = Trim(rs1DtRow("jk_bogasan") & "")
                    End Select

                    ' Jy1 keeps only the listed class values and turns everything else into "0".
                    ' ysGu keeps the raw value read above.
                    Select Case UCase(.Jy1)
                        Case "1", "3", "4", "5", "6", "A", "B"
                            .Jy1 = Trim(.Jy1)
                        Case Else
                            .Jy1 = "0"
                    End Select

                    ' An empty Gu counts as less than "1". With Setup249 on, a Gu-less item
                    ' therefore loses its non-zero Jy1.
                    If UCase(WSREC.Setup249) = "Y" And Trim(.Gu) < "1" And Trim(.Jy1) > "0" Then
                        .Jy1 = "0"
                    End If

                    .Simya = Trim(rs1DtRow("jy_simya") & "")                ''2021.12.30
                    .gsChk = Trim(rs1DtRow("jy_gschk") & "")                ''2021.12.30
                    .Sutakgu = Trim(rs1DtRow("ys_sutakgu") & "")            ''2021.12.30
                    .Yongbup = Trim(rs1DtRow("jy_yongbup") & "")            ''2021.12.30

                    ' The hcode is the first two characters of ys_hmcode and the mcode the last
                    ' two. The copies in jyEtc1/ohCode and Jy40/omCode keep the values read here,
                    ' because mCode can be remapped further down.
                    .hCode = Left(rs1DtRow("ys_hmcode") & "", 2)
                    .mCode = Right(rs1DtRow("ys_hmcode") & "", 2)
                    .jyEtc1 = .hCode                                        ''2022.08.16
                    .ohCode = .hCode                                        ''2022.08.16
                    .Jy40 = .mCode                                      '20170824
                    .omCode = .mCode                                      '20170824

                    .Extendcode = Trim(rs1DtRow("jy_extendcode") & "")

                    ' The gh, sm, nai and noin flags are inverted, so jk "Y" stores "N" and
                    ' anything else stores "Y". The xray, ma, ycode and we flags copy "Y" directly
                    ' and default to "N".
                    .ghChk = "Y"
                    If Trim(rs1DtRow("jk_ghcheck") & "") = "Y" Then .ghChk = "N"    '기본자동 추가산정제외여부
                    .smChk = "Y"
                    If Trim(rs1DtRow("jk_smcheck") & "") = "Y" Then .smChk = "N"    '실손보험 추가산정제외여부
                    .naiChk = "Y"
                    If Trim(rs1DtRow("jk_naicheck") & "") = "Y" Then .naiChk = "N"    '내과통합 제련된 코드
                    .noinChk = "Y"
                    If Trim(rs1DtRow("jk_noincheck") & "") = "Y" Then .noinChk = "N"    '노인 대코드
                    .xrayChk = "N"
                    If Trim(rs1DtRow("jk_xraycheck") & "") = "Y" Then .xrayChk = "Y"    'X-ray 대코드
                    .maChk = "N"    '20150115 추가
                    If Trim(rs1DtRow("jk_macheck") & "") = "Y" Then .maChk = "Y"    '마취료 대코드                 20231212
                    .ycodeChk = "N"
                    If Trim(rs1DtRow("jk_ycodecheck") & "") = "Y" Then .ycodeChk = "Y"    'YCODE 직접입력가능 의약품

                    .weChk = "N"
                    If Trim(rs1DtRow("ys_wechk") & "") = "Y" Then .weChk = "Y"    '예비등록가능 여부
                    .AddPct = 0
                    ' Convert.ToInt32 on a Decimal rounds halves to even, so 2.5 becomes 2 and 3.5
                    ' becomes 4.
                    If IsNumeric(Trim(rs1DtRow("jk_addpct") & "")) Then .AddPct = Convert.ToInt32(CDec(Trim(rs1DtRow("jk_addpct") & "")))
                    .MinusPct = 0
                    If IsNumeric(Trim(rs1DtRow("jk_minuspct") & "")) Then .MinusPct = Trim(rs1DtRow("jk_minuspct") & "")
                    .Tejang = 0
                    If IsNumeric(Trim(rs1DtRow("jk_tejang") & "")) Then .Tejang = CDec(Trim(rs1DtRow("jk_tejang") & ""))         '특장용량
                    .Htoyak = rs1DtRow("jy_htoyak")
                    .Haesu = rs1DtRow("jy_haesu")

                    ' With EdiDir at "082" or later, the per-dose amount is Ilto/Haesu rounded by
                    ' RoundD at 4 digits. For example, Ilto 3 with Haesu 2 gives 1.5. When either
                    ' value is zero, Ilto itself is used.
                    If Trim(WSREC.EdiDir) >= "082" Then
                        If .Haesu > 0 And .Ilto > 0 Then
                            .Htoyak = RoundD(.Ilto / .Haesu, 4, False, "")
                        Else
                            .Htoyak = RoundD(.Ilto, 4, False, "")
                        End If

                        ' Keeps a tiny positive dose from rounding down to zero, so 0.00004
                        ' becomes 0.0001.
                        If .Htoyak > 0 And .Htoyak < 0.0001 Then .Htoyak = 0.0001

                        ' Items other than Yakgu 3/4 always get a per-dose amount of 1 on this
                        ' path.
                        If Trim(.Yakgu) <> "3" And Trim(.Yakgu) <> "4" Then
                            .Htoyak = 1
                        End If
                    Else

                        ' The older EdiDir path rounds at 2 digits and keeps the computed value
                        ' only for hcode 03/04 items with Yakgu above "2".
                        If .Haesu > 0 And .Ilto > 0 Then
                            .Htoyak = RoundD(.Ilto / .Haesu, 2, False, "")
                        Else
                            .Htoyak = RoundD(.Ilto, 2, False, "")
                        End If

                        If (Trim(.hCode) = "03" Or Trim(.hCode) = "04") And Trim(.Yakgu) > "2" Then
                        Else : .Htoyak = 1
                        End If
                    End If

                    .Yoyangno = Trim(rs1DtRow("ys_Yoyangno") & "")

                    .Gumsaymd = Trim(rs1DtRow("jy_gumymd") & "")
                    .Changeymd = Trim(rs1DtRow("jy_changeymd") & "")

                    ' In checking mode the name comes from jk_engmyung, and the error codes below
                    ' carry this name. Otherwise jk_kormyung is used.
                    If checkTrue = True Then .Myung = Trim(rs1DtRow("jk_engmyung") & "") _
                        Else .Myung = Trim(rs1DtRow("jk_kormyung") & "")

                    .Yewe = Trim(rs1DtRow("ys_yewe") & "")
                    .Amp = Trim(rs1DtRow("ys_amp") & "")                                                            '100세대
                    ' Any ys_amp other than "1" or "2" becomes "0". The rounding block near the
                    ' end tests for "1".
                    If Trim(.Amp) <> "1" And Trim(.Amp) <> "2" Then .Amp = "0"
                    .Dur = Trim(rs1DtRow("jk_dur") & "")

                    .Age = Trim(rs1DtRow("jk_age") & "")
                    .AgeDanwi = Trim(rs1DtRow("jk_agedanwi") & "")
                    .Sungbun = Trim(rs1DtRow("ys_sungbun") & "")

                    '2016.09.21
                    .NotLDRG = Trim(rs1DtRow("notltcdrg") & "")
                    .Bigup = Trim(rs1DtRow("bigup") & "")
                    .Bohoon = Trim(rs1DtRow("bohoon") & "")

                    .Jy20 = Trim(rs1DtRow("notwdrg") & "")
                    .notWDrg = .Jy20
                    .Jy2 = Trim(rs1DtRow("drg") & "")
                    .drgPCA = .Jy2

                    .bCode = Trim(rs1DtRow("ys_bucode") & "")           '1210880 2007.10.11
                    .NotJumsu = Trim(rs1DtRow("ys_etc4") & "")              '행위점수 적용제외  2202113
                    .dpGubun = Trim(rs1DtRow("jy_dpgubun") & "")             '2013.03.03 산정특례구분
                    .dpCode = Trim(rs1DtRow("jy_dpcode") & "")                 '2014.02.21

                    .SutakKiho = Trim(rs1DtRow("jy_sutakkiho") & "")
                    ' A blank order-level jy_sutakkiho falls back to the item's ys_yoyangno.
                    If Trim(.SutakKiho) = "" Then .SutakKiho = Trim(rs1DtRow("ys_yoyangno") & "")
                    .Giwang = Trim(rs1DtRow("jy_giwang") & "")              '기왕증대상여부   
                    .Jy6 = Left(Trim(rs1DtRow("jy_etc4") & ""), 1)      '본인부담차등대상여부        '20090.08.20
                    .Jy7 = Mid(Trim(rs1DtRow("jy_etc4") & ""), 2, 1)    '검사수가                    '20090.08.20   질병군DRG
                    .Jy14 = Trim(rs1DtRow("jk_extend") & "")         '110808
                    .Jy15 = Trim(rs1DtRow("jk_daeche") & "")          '140714
                    .Jy16 = rs1DtRow("ys_maxilto")              '20120807                          '111 4,24

                    ' maxIlto is the numeric form of the raw ys_maxilto kept in Jy16.
                    .maxIlto = myVal(.Jy16)

                    .Bs = Trim(rs1DtRow("jy_bs") & "")                  '
                    .bIlto = rs1DtRow("jy_bilto")                       '
                    .rIlto = rs1DtRow("jy_rilto")                       '
                    ' Jy27 is the same 6th ys_etc3 character that the query also returns as u100.
                    .Jy27 = Trim(Mid(rs1DtRow("ys_etc3") & "", 6, 1))        'u100
                    .Jy28 = Trim(rs1DtRow("ys_etc2") & "")                    '금지용법                       '1108181 관절
                    .Jy29 = Trim(rs1DtRow("jk_ymd") & "")                     '수가버전                       '111 4,24
                    .TewonYak = Trim(rs1DtRow("jy_tewonyak") & "")              '특원약품
                    ' TewonYak, Jy34 and Jy37 are forced to "0" or "1", so later code can compare
                    ' them to "1" only.
                    If Trim(.TewonYak) <> "1" Then .TewonYak = "0"
                    .Jy34 = Trim(rs1DtRow("jk_etc2") & "")                    '용법 대코드                     '1108181
                    If Trim(.Jy34) <> "1" Then .Jy34 = "0"              '2011.08.18

                    .Jy36 = Trim(Mid(rs1DtRow("ys_etc3") & "", 10, 1))    '고대가격적용(기본사항)                 '20140320
                    .Jy37 = Trim(rs1DtRow("jk_etc3") & "")                  '202015.02.17
                    If Trim(.Jy37) <> "1" Then .Jy37 = "0"
                    .Gyobu = rs1DtRow("jy_gyobu")              '131030
                    .Chamgo = GetStr(Trim(rs1DtRow("jy_chamgo") & ""), 0)
                    .Jkymd = Trim(rs1DtRow("jk_ymd") & "")                    '131126

                    .bCode = Trim(rs1DtRow("jy_bcode") & "")                                   '131126
                    .jCode = Trim(rs1DtRow("jy_jcode") & "")                '

                    .Junyong = ""                                               '용뷥이 등록되어있는경우
                    ' Junyong is filled only for Yakgu "2" items. The code 44 check below relies
                    ' on this.
                    If Trim(.Yakgu) = "2" Then .Junyong = Trim(rs1DtRow("ys_jobang") & "") '용뷥이 등록되어있는경우

                    .rIlto = rs1DtRow("jy_rilto")                       '2013.10.22
                    .mIlto = rs1DtRow("jy_milto")                       '2013.10.22
                    .lIlto = rs1DtRow("jy_lilto")                       '2013.10.22
                    .dIlto = rs1DtRow("jy_dilto")                       '2013.10.30
                    .bIlto = rs1DtRow("jy_bilto")                       '2013.10.30

                    .Etc8 = Trim(rs1DtRow("jy_etc8") & "")                           '                                          '2015.07.29
                    .Etc9 = Trim(rs1DtRow("jy_etc9") & "")                           '                                          '2015.08.01
                    .Etc10 = Trim(rs1DtRow("jy_etc10") & "")                         '                                          '2016.02.01

                    ' inJinchal falls back to the visit's Jinchal when jy_etc8 is blank.
                    .inJinchal = .Etc8
                    If Trim(.inJinchal) = "" Then .inJinchal = .Jinchal

                    .docKind = .Etc9                                            '문서형태(처방전,의사소견...)   '20151113
                    .docMeonheo = .Etc10                                           '문서규격(소,중,대)             '20151113

                    .Jy25 = Trim(rs1DtRow("ys_bunryu") & "")                        '백신제외항목                   '수両 20160428
                    .satChk = Trim(rs1DtRow("jk_etc4") & "")            '사상체코드            2017.05.15
                    .Neuro = Trim(rs1DtRow("jk_etc5") & "")             '뇌혈관코드            2020.01.20
                    .JunyongMyung = Trim(rs1DtRow("jy_etc23") & "")             '용뷥자리수            2020.01.20               2020.12.08

                    .notPayAdd = Trim(rs1DtRow("ys_etc16") & "")       '가산 배제 처리        2021.04.28

                    ' Each flag read from ys_etc3 is forced to "0" unless it is exactly "1".
                    .npNot = Trim(rs1DtRow("npnot") & "") ''2022.08.16
                    If Trim(.npNot) <> "1" Then .npNot = "0"
                    .hemoNot = Trim(rs1DtRow("hemonot") & "") ''2022.08.16
                    If Trim(.hemoNot) <> "1" Then .hemoNot = "0"
                    .Gongsang = Trim(rs1DtRow("gongsang") & "") ''2022.08.16
                    If Trim(.Gongsang) <> "1" Then .Gongsang = "0"
                    .overNot = Trim(rs1DtRow("overnot") & "") ''2022.08.16
                    If Trim(.overNot) <> "1" Then .overNot = "0"

                    .onlyMedicalJumsu = Trim(rs1DtRow("onlymedicaljumsu") & "") ''2023.04.21
                    If Trim(.onlyMedicalJumsu) <> "1" Then .onlyMedicalJumsu = "0"

                    .notActing = Trim(rs1DtRow("ys_notacting") & "")   '2021.12.30

                    ' Both ends of the item's date span start as the visit date.
                    .Symd = .Ymd                                        '진료일                         '20151106
                    .Eymd = .Ymd


                    ' Validation stops at the first failing test. Each row therefore reports at
                    ' most one code, in this order: a row with both a blank yCode and a bad Gasan
                    ' reports only 19. Every rejection skips the rest of the row's processing.
                    If checkTrue = True Then

                        If Trim(.yCode) = "" Then                                    ''청구( Y-코드 )코드확인
                            errorCodes = errorCodeMerge(errorCodes, "19", "", .ysCode, .yCode, .Myung) : Continue For
                        ElseIf Trim(.Gasan) = "" Or Not IsNumeric(.Gasan) Or Trim(.Gasan) < "1" Or Trim(.Gasan) > "2" Then ''가산구분
                            errorCodes = errorCodeMerge(errorCodes, "37", "", .ysCode, .yCode, .Myung) : Continue For
                        ElseIf Trim(.Yakgu) = "" Or Not IsNumeric(.Yakgu) Or Trim(.Yakgu) < "1" Or Trim(.Yakgu) > "8" Then ''약구분
                            errorCodes = errorCodeMerge(errorCodes, "38", "", .ysCode, .yCode, .Myung) : Continue For
                        ElseIf Trim(.Yakgu) = "7" Then ''약구분
                            errorCodes = errorCodeMerge(errorCodes, "47", "", .ysCode, .yCode, .Myung) : Continue For
                        ElseIf Trim(.hCode) = "" Or Trim(.hCode) = "00" Or Trim(.mCode) = "" Or Trim(.mCode) = "00" Then    ''항목정보
                            errorCodes = errorCodeMerge(errorCodes, "18", "", .ysCode, .yCode, .Myung) : Continue For
                        ElseIf .Ilto = 0 Then                                   ''1회 투약량
                            errorCodes = errorCodeMerge(errorCodes, "16", "", .ysCode, .yCode, .Myung) : Continue For
                        ElseIf .Chongto < 1 Then                               '총 횟수
                            errorCodes = errorCodeMerge(errorCodes, "17", "", .ysCode, .yCode, .Myung) : Continue For
                        ElseIf Trim(.Sutakgu) = "01" And Trim(.hCode) = "09" And Trim(.Yoyangno) = "" Then    ''요양기관번호확인
                            errorCodes = errorCodeMerge(errorCodes, "20", "", .ysCode, .yCode, .Myung) : Continue For
                        ' Code 21 requires a positive unit price for Gasan "2" items.
                        ElseIf .Danga < 1 And Trim(.Gasan) = "2" Then            '점수비율확인                    '2011.10.25
                            errorCodes = errorCodeMerge(errorCodes, "21", "", .ysCode, .yCode, .Myung) : Continue For
                        ElseIf Trim(.Yakgu) = "2" And Trim(.Junyong) = "" Then  '용뷥약구분
                            errorCodes = errorCodeMerge(errorCodes, "44", "", .ysCode, .yCode, .Myung) : Continue For
                        End If
                    End If

                    ' Jy17 is set only for Yakgu 3 items with a wecode and a numeric jk_bokdanga.
                    ' The visit date must fall in the window bounded by the cutoff literals, and
                    ' the Yuhyung must match one of the listed groups. After the later cutoff, the
                    ' jk version in Jy29 must also not be older than that cutoff.
                    .Jy17 = 0                                                   '보훈 단가               2014-02-01
                    If Trim(adR.jrR.Ymd) >= "20101001" And Trim(.Wecode) <> "" And Trim(.Yakgu) = "3" _
                        And IsNumeric(Trim(rs1DtRow("jk_bokdanga") & "")) _
                        AndAlso ((Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") _
                        And Not (Trim(adR.jrR.Ymd) >= "20120201" And Trim(adR.jrR.Ymd) < "20140201") _
                        Or (Trim(adR.jrR.Yuhyung) = "07" Or Trim(adR.jrR.Yuhyung) = "08") _
                        And Trim(adR.jrR.Ymd) >= "20140201") And Trim(adR.jrR.Ymd) < "20140901" _
                        AndAlso Not (Trim(adR.jrR.Ymd) >= "20140201" And Trim(.Jy29) < "20140201") Then
                        .Jy17 = CDec(Trim(rs1DtRow("jk_bokdanga") & ""))
                    End If

                    '2011.02.28                     '2013.07.24
                    If Trim(adR.jrR.Ymd) >= "20110228" And Trim(rs1DtRow("jk_etc1") & "") = "1" Then
                        ' This reset runs after the assignment above, so jk_etc1 "1" always wins
                        ' and leaves Jy17 at 0 past its cutoff.
                        .Jy17 = 0
                    End If

                    .Jy18 = 0                                                     '의료보험공단단가
                    .Jy19 = 0                                                     '의료보험본인일부부담률
                    .Jy21 = Trim(Mid(rs1DtRow("ys_etc3") & "", 5, 1))             '수식유무           '희귀난치성   

                    .Jy22 = ""                                                    '수식내역
                    .Jy23 = 0                                                     '보험수가
                    .Jy24 = 0                                                     '비보험수가
                    .Jy35 = 0                                                     '횟수조건            '대한뇌신
                    .Jy39 = 0                                                     '초과투여량          '대한뇌신

                    ' The formula text is fetched only when the 5th ys_etc3 character is "1".
                    ' Jy23, Jy24, Jy35 and Jy39 are reset to 0 just before and are passed along
                    ' with it.
                    If Trim(.Jy21) = "1" Then .Jy22 = clsCalcModule.getYsFormula("0", .ysCode, adR.jrR.Ymd, .Jy23, .Jy24, .Jy35, .Jy39) '수식내역       

                    If Trim(.Jy21) = "1" And Trim(.Jy22) <> "" Then
                        ' A non-empty formula recomputes Ilto. Htoyak is then re-derived at 4
                        ' digits on either EdiDir path, replacing the forced 1 set earlier.
                        .Ilto = ysFormulaCalculation(.Ilto, .Haesu, .Jy22, .Jy23, .Jy24, .Jy35, .Jy39)
                        .Htoyak = RoundD(.Ilto / .Haesu, 4, False, "")
                    End If

                    If Trim(adR.jrR.Weibgu) = "1" And Trim(adR.jyR(rsCnt).hCode) = "02" And Mid(adR.jyR(rsCnt).mCode, 1, 1) = "9" And
                       Trim(adR.jrR.Ymd) >= "20060601" Then '구강환자 치과환자 구분
                        ' Receives the new element itself, after its fields are filled and before
                        ' the later flag rules run.
                        sikdaeGasanCheck(adR, adR.jyR(rsCnt), itR.Chungymd, onChiryo, False, False, "0", "")
                    End If                        ''2018.09.12

                    If Trim(adR.jrR.Ymd) < "20140901" And Trim(adR.jrR.Weibgu) = "2" And
                        Trim(adR.jrR.Yuhyung) = "05" And Trim(.hCode) = "08" And Trim(.mCode) = "29" Then '02, 08, 29
                        ' The flags set from here on are written onto adR.swR, so they remain on
                        ' the record after this call returns and are seen by any later code that
                        ' reads adR.swR.
                        adR.swR.Tusukyn = "Y"
                    End If

                    If Trim(.hCode) = "01" And Trim(.mCode) = "50" And Trim(adR.jrR.Weibgu) = "2" Then      '02, 01, 50
                        adR.swR.Gajungyn = "Y"
                    End If

                    If Trim(.hCode) = "02" And Trim(.mCode) = "10" And Trim(adR.jrR.Weibgu) = "2" Then      '02, 02, 10
                        adR.swR.Noonyn = "Y"
                    End If

                    If Trim(.hCode) = "05" And Trim(.mCode) = "12" Then
                        ' The three hcode 05 items copy their name into swR fields. The copied
                        ' name follows the jk_engmyung or jk_kormyung choice above.
                        adR.swR.MachiNo = Trim(.Myung)
                    End If

                    If Trim(.hCode) = "05" And Trim(.mCode) = "13" Then
                        adR.swR.MachiName = Trim(.Myung)
                    End If

                    If Trim(.hCode) = "05" And Trim(.mCode) = "14" Then
                        adR.swR.MachiJumin = Trim(.Myung)
                    End If

                    '코로나 재택치료관리 만성질환관리료 확인  21.11.26 시행 8 7 21 일반처방입력
                    If Trim(.hCode) = "08" And Trim(.mCode) = "21" And Trim(.Yakgu) = "1" Then
                        adR.swR.susulChk = "Y"
                    End If

                    ' For inpatient Sw5 visits, mcode 31/32 items under hcode 08 are flagged
                    ' NotLDRG. Drugs of class 3 or 4 then drop that flag again when mediListSeek
                    ' returns "1".
                    If Trim(adR.jrR.Weibgu) = "1" And UCase(adR.swR.Sw5) = "Y" And Trim(adR.jrR.Ymd) >= "20191101" Then
                        If Trim(.hCode) = "08" And (Trim(.mCode) = "31" Or Trim(.mCode) = "32") Then
                            .NotLDRG = "1"
                        End If

                        Select Case Trim(.Yakgu)
                            Case "3", "4"
                                If Trim(.NotLDRG) = "1" Then
                                    If mediListSeek("3", Left(.Sungbun, 4), adR.jrR.Ymd, 0, "") = "1" Then
                                        '백신 약가 배제 제외   1개월
                                        .NotLDRG = "0"
                                    End If
                                End If
                        End Select
                    End If

                    ' The NotLDRG rules run in order. Each can only set the flag to "1", so a
                    ' later rule can restore a flag cleared by the mediListSeek exception above.
                    If (((Trim(adR.jrR.Yuhyung) = "04" And Trim(adR.jrR.Ymd) >= "20140401") Or (Trim(adR.jrR.Yuhyung) = "05" And Trim(adR.jrR.Ymd) >= "20140701")) And                    '20140613
                        UCase(adR.swR.Sw5) = "Y" And (UCase(.Gu) = "A" Or UCase(.Gu) = "B")) Then
                        .NotLDRG = "1"
                    End If                                      '20140313

                    '2015.03.04 마취료 급여제외 처리                                 '20170710
                    If UCase(adR.swR.Sw5) = "Y" And
                        (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And
                        Trim(adR.jrR.Ymd) >= "20180401" And (UCase(.Gu) = "D" Or UCase(.Gu) = "E") Then
                        .NotLDRG = "1"  '2015.12.01
                    End If

                    '2015.11.27
                    If UCase(adR.swR.Sw18) = "Y" And Trim(.dpGubun) = "04" Then
                        ' Sw18 with dpGubun "04" sets both Jy20 and notWDrg, the two copies of the
                        ' 4th ys_etc3 flag.
                        .Jy20 = "1" : .notWDrg = "1"
                    End If

                    If UCase(adR.swR.Sw5) = "Y" And Trim(.dpGubun) = "04" Then
                        .NotLDRG = "1"
                    End If                                      '20150125

                    '2021.04.30
                    If UCase(adR.swR.Sw5) = "Y" AndAlso Trim(adR.jrR.Ymd) >= "20210430" AndAlso (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") AndAlso
                            (UCase(.hCode) = "09" AndAlso UCase(.mCode) = "16") Then
                        .NotLDRG = "1"
                    End If

                    If UCase(adR.swR.Sw18) = "Y" AndAlso Trim(adR.jrR.Ymd) >= "20210430" AndAlso (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") AndAlso
                        (UCase(.hCode) = "09" AndAlso UCase(.mCode) = "16") Then
                        .Jy20 = "1" : .notWDrg = "1"
                    End If

                    If Trim(.hCode) = "04" And Trim(.Yongbup) <> "" Then        '2014.02.01
                        ' Remaps hcode 04 items that have a jy_yongbup through brMCodeSeek with
                        ' "14" plus the yongbup. When the BaseListR setting is off, mcodes
                        ' starting with "3" keep their value. omCode and Jy40 still hold the
                        ' original.
                        If BaseListR.수액항목용법적용.사용 OrElse (Not BaseListR.수액항목용법적용.사용 And Left(.mCode, 1) <> "3") Then
                            .mCode = brMCodeSeek("14" & .Yongbup, .mCode)
                        End If
                    End If

                    ' For Amp "1" items, the per-dose amount is raised to a whole number of at
                    ' least 1, and Ilto is rebuilt from it. For example, Htoyak 1.25 with Haesu 3
                    ' becomes 2, so Ilto goes from 3.75 to 6, with originIlto 3.75 and restIlto
                    ' 2.25.
                    If Trim(.Amp) = "1" And Trim(.hCode) = "04" And Trim(.Yakgu) >= "2" Then    '100%쿠폰관련
                        If .Htoyak <= 1 Then
                            .Htoyak = 1
                        Else
                            If .Htoyak - Int(.Htoyak) > 0 Then .Htoyak = Int(.Htoyak) + 1
                        End If

                        .originIlto = .Ilto

                        .Ilto = .Htoyak * .Haesu
                        .restIlto = .Ilto - .originIlto
                    End If

                    '538216
                    timesCalculateCheck(adR, adR.jyR(rsCnt))
                End With
            Next

            ' Disposed only on the normal path; the Catch block does not dispose it.
            rs1.Dispose()
            rs1 = Nothing

            ' Any accumulated code gives False, including code 150 from stopped items that were
            ' never appended. The rows appended before the failure stay in adR.jyR.
            If Trim(errorCodes) <> "" Then
                jyReadDate = False : Exit Function
            End If

            ' True also covers a query that returned rows which were all skipped without an error
            ' code, so callers cannot assume that jyR grew.
            jyReadDate = True
            Exit Function

        Catch ex As Exception
            ' Any exception is logged through errLog2 and returns False. Elements appended before
            ' the failure remain in adR.jyR.
            errLog2(ex.Message, True) : jyReadDate = False
        End Try
    End Function

    ''' <summary>
    ''' Nothing becomes an empty string. Other values are converted with ToString and escaped by
    ''' MySqlHelper.EscapeString, so they can sit inside the single-quoted literals built above. The
    ''' method is Shared and uses no instance state.
    ''' </summary>
    Private Shared Function sqlLiteralText(value As Object) As String
        If value Is Nothing Then Return ""
        Return MySqlHelper.EscapeString(value.ToString())
    End Function

End Class
