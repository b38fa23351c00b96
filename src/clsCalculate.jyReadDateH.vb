Imports MySql.Data.MySqlClient
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon

Partial Public Class clsCalculate

    ''' <summary>
    ''' The Oriental-medicine twin of jyReadDate. Reads one visit's orders from the per-site
    ''' Oriental jy (or ji) month table joined to hys and to the hjk price row in effect on the
    ''' visit date, maps each row with jyReadFromRsH and appends it to adR.jyR. It returns False
    ''' when no row matches or an exception occurs, and True otherwise. checkTrue, reGaesan,
    ''' dbGubun and dataIndex are taken for the same call shape as jyReadDate; the Oriental
    ''' read has none of the checks they switch.
    ''' </summary>
    Public Function jyReadDateH(ByRef adR As calculateDateRecord, ByRef dbName As String, ByRef jyTbl As String, ByRef itR As ittRecord,
                                Optional ByRef onChiryo As Boolean = False, Optional checkTrue As Boolean = False, Optional ByRef errorCodes As String = "",
                                Optional reGaesan As Boolean = False, Optional dbGubun As String = "", Optional dataIndex As String = "0") As Boolean
        Dim rs1 As New DataTable
        Dim strSQL = ""
        Dim rsCnt As Integer

        Try
            errorCodes = ""

            strSQL = " SELECT * FROM " & dbName & "." & jyTbl & " AS j, " & WSREC.DBDir & ".hys AS y, " & WSREC.DBDir & ".hjk AS k "
            strSQL += " WHERE jy_yscode = ys_code "
            strSQL += " AND ys_code = jk_code "
            strSQL += " AND jy_saup = @Saup AND jy_weibgu = @Weibgu AND jy_chart = @Chart "
            strSQL += " AND jy_yuhyung = @Yuhyung AND jy_jinchal = @Jinchal AND jy_ymd = @Ymd "
            ' Orders price at the hjk row in force on the visit date.
            strSQL += " AND jk_ymd = ( SELECT jk_ymd FROM " & WSREC.DBDir & ".hjk WHERE jk_code = jy_yscode AND jk_ymd <= jy_ymd ORDER BY jk_ymd DESC LIMIT 1 ) "
            strSQL += " AND jy_yscode <> '' "
            strSQL += " AND NOT ( jy_gu = 'M' OR ( jy_gu = '8' AND jy_extendcode = 'M')) "

            Dim cmd As New MySqlCommand("", myCon)

            ' Inpatient rows are split by jy_giwang as jyReadDate splits them without checkTrue:
            ' Jaboyn 3 takes giwang It7 (or '1'), Jaboyn 5 every giwang from '1', others below '1'.
            If Trim(adR.jrR.Weibgu) = "1" Then
                If Trim(itR.Jaboyn) = "3" Then
                    strSQL += " AND jy_giwang = @Giwang "
                    cmd.Parameters.AddWithValue("@Giwang", If(Trim(itR.It7) >= "1", Trim(itR.It7), "1"))
                ElseIf Trim(itR.Jaboyn) = "5" Then
                    strSQL += " AND jy_giwang >= '1' "
                Else
                    strSQL += " AND jy_giwang < '1' "
                End If
            End If

            ' The same jr-record limit as jyReadDate for outpatient Yuhyung 04/05 split by bohunGubun.
            If Trim(adR.jrR.Weibgu) = "2" And UCase(WSREC.Setup122) = "Y" And UCase(WSREC.Setup189) = "Y" And
                (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") Then
                strSQL += " AND jy_jrauto = @jrAuto "
                cmd.Parameters.AddWithValue("@jrAuto", adR.jrR.Auto)
            End If

            strSQL += " AND jy_dc <> '1' "
            strSQL += " ORDER BY jy_dup ASC, jy_yscode ASC "

            cmd.CommandText = strSQL
            cmd.Parameters.AddWithValue("@Saup", Trim(adR.jrR.Saup))
            cmd.Parameters.AddWithValue("@Weibgu", Trim(adR.jrR.Weibgu))
            cmd.Parameters.AddWithValue("@Chart", Trim(adR.jrR.Chart))
            cmd.Parameters.AddWithValue("@Yuhyung", Trim(adR.jrR.Yuhyung))
            cmd.Parameters.AddWithValue("@Jinchal", Trim(adR.jrR.Jinchal))
            cmd.Parameters.AddWithValue("@Ymd", Trim(adR.jrR.Ymd))
            Dim da As New MySqlDataAdapter(cmd)
            da.Fill(rs1)

            If rs1.Rows.Count = 0 Then
                rs1.Dispose()
                rs1 = Nothing
                jyReadDateH = False
                Exit Function
            End If

            For Each rs1DtRow As DataRow In rs1.Rows
                Application.DoEvents()
                ' Codes stopped on or before the visit date are passed over.
                If Not Trim(rs1DtRow("ys_jungji") & "") = "" And Trim(rs1DtRow("ys_jungji") & "") <= Trim(adR.jrR.Ymd) Then Continue For

                rsCnt = UBound(adR.jyR) + 1 : ReDim Preserve adR.jyR(rsCnt)
                adR.jyR(rsCnt) = jyReadFromRsH(rs1DtRow)

                With adR.jyR(rsCnt)
                    .Kwamok = Trim(adR.jrR.Kwamok)
                    .oJinchal = .Jinchal
                    .yCode = Trim(rs1DtRow("jk_ycode") & "")
                    .Yakgu = Trim(rs1DtRow("ys_yakgu") & "")

                    ' The price and the coverage columns follow Yuhyung, as in jyReadDate.
                    Select Case Trim(adR.jrR.Yuhyung)
                        Case "06"
                            .Danga = myVal(rs1DtRow("jk_ildanga") & "")
                        Case "07"
                            .Danga = myVal(rs1DtRow("jk_jbdanga") & "")
                        Case Else
                            .Danga = myVal(rs1DtRow("jk_bodanga") & "")
                    End Select
                    Select Case UCase(.Gu)
                        Case "2"
                            .Danga = myVal(rs1DtRow("jk_ildanga") & "")
                        Case "8", "9"
                            .Danga = 0
                    End Select

                    Select Case Trim(adR.jrR.Yuhyung)
                        Case "07"
                            .Jy1 = Trim(rs1DtRow("jk_jbgu") & "")
                            .Gasan = Trim(rs1DtRow("jk_jbgasan") & "")
                        Case "08"
                            .Jy1 = Trim(rs1DtRow("jk_sjgu") & "")
                            .Gasan = Trim(rs1DtRow("jk_sjgasan") & "")
                        Case Else
                            .Jy1 = Trim(rs1DtRow("jk_bogu") & "")
                            .Gasan = Trim(rs1DtRow("jk_bogasan") & "")
                    End Select
                    .ysGu = .Jy1
                    Select Case UCase(.Jy1)
                        Case "1", "3", "4", "5", "6", "A", "B", "D", "E"
                        Case Else
                            .Jy1 = "0"
                    End Select

                    ' hys keeps these flags in their own columns, as ysReadFromCodeH reads them.
                    .NotJumsu = Trim(rs1DtRow("ys_notjumsu") & "")
                    .NotLDRG = Trim(rs1DtRow("ys_notldrg") & "")
                    .Bigup = Trim(rs1DtRow("ys_bigup") & "")
                    .Bohoon = Trim(rs1DtRow("ys_bohoon") & "")
                    .maxIlto = myVal(rs1DtRow("ys_maxilto") & "")
                    .onlyMedicalJumsu = Trim(Mid(rs1DtRow("ys_etc3") & "", 8, 1))
                    If Trim(.onlyMedicalJumsu) <> "1" Then .onlyMedicalJumsu = "0"

                    .Jy29 = Trim(rs1DtRow("jk_ymd") & "")
                    .Jkymd = .Jy29
                    .inJinchal = .Etc8
                    If Trim(.inJinchal) = "" Then .inJinchal = .Jinchal
                    .docKind = .Etc9
                    .docMeonheo = .Etc10
                    .Hanbang = "Y"
                    .Symd = .Ymd
                    .Eymd = .Ymd

                    ' A herbal preparation line (03/11) of the herbs programme carries its
                    ' prescription, stored in herbsrx under this row's jy_auto, and is priced from
                    ' it. Without a stored prescription it stays an ordinary line.
                    If UCase(adR.swR.herbsTestWork) = "Y" And Trim(.hCode) = "03" And Trim(.mCode) = "11" Then
                        Dim rxKey = New With {.jyAuto = adR.jyR(rsCnt).Auto, .Ymd = adR.jyR(rsCnt).Ymd}
                        Dim rx = DpQueryFirst(Of HerbsRxModel)(myCon,
                            " SELECT rx_code AS Code, rx_gu AS Gu, rx_gubun AS Gubun, rx_sim AS Sim, rx_chongto AS Chongto, rx_etc1 AS Etc1, " &
                            " rx_pub_code AS Pub_code, rx_pub_yoyangkiho AS Pub_yoyangkiho, rx_pr_doctype AS Pr_doctype, rx_pr_meonheo AS Pr_meonheo " &
                            " FROM herbsrx WHERE rx_jyauto = @jyAuto AND rx_ymd = @Ymd ",
                            rxKey, dbName)
                        If rx IsNot Nothing Then
                            rx.Rxls = DpQuery(Of HerbsRxlModel)(myCon,
                                " SELECT rxl_amount AS Amount, rxl_danga AS Danga, rxl_gagam AS Gagam FROM herbsrx, herbsrxl " &
                                " WHERE rxl_rxauto = rx_auto AND rx_jyauto = @jyAuto AND rx_ymd = @Ymd ORDER BY rxl_auto ",
                                rxKey, dbName)
                            .Kind = "1"
                            .obj = rx
                            .Danga = herbsDangaCalculate(rx, .Ymd)
                        End If
                    End If

                    timesCalculateCheckH(adR, adR.jyR(rsCnt))
                End With
            Next

            rs1.Dispose()
            rs1 = Nothing

            jyReadDateH = True

        Catch ex As Exception
            ' Rows appended before the exception stay in adR.jyR.
            errLog2(ex.Message, True) : jyReadDateH = False
        End Try
    End Function

End Class
