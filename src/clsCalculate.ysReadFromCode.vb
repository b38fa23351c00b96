' Looks up one code in the ys table joined to its jk rows, takes the most recent jk row dated on
' or before Ymd whose code is not stopped, and copies that row into a trimmed, normalized
' wysRecord. Yuhyung chooses which jk column set supplies Gu, Gasan and Danga. The Gu read from
' the row, together with the caller's Gu and reRead, can then replace Danga with the jk_ildanga
' price. ReadResult reports the outcome: "" when loaded, "J" when the code is stopped and "E"
' after an exception. An empty code or no matching row returns the record just as Initialize left
' it. The query runs through modCommon.My_SELECT on the shared myCon connection and WSREC.DBDir.
Partial Public Class clsCalculate

    ''' <summary>
    ''' Gu and reRead are only read here, never assigned back, so the caller's values are unchanged
    ''' on return. Ymd is compared as text throughout, so it must be an eight-digit year-month-day
    ''' string for the ordering tests to hold.
    ''' </summary>
    Public Function ysReadFromCode(ByVal ysCode As String, ByVal Ymd As String, ByVal Yuhyung As String, Optional ByRef Gu As String = "", Optional ByRef reRead As Boolean = False) As ixdeRelStructure.clsCalculateStructure.wysRecord
        Dim row As DataTable = Nothing
        Dim qry As String
        Dim result As ixdeRelStructure.clsCalculateStructure.wysRecord
        result = New ixdeRelStructure.clsCalculateStructure.wysRecord
        result.Initialize()

        ' An empty code skips the query and returns the initialized record with no error logged.
        If ysCode = "" Then
            Return result
        End If

        ' The code is passed through NumFormat before matching, so the stored ys_code must have
        ' the same form.
        ysCode = pelnodexModCommon.modCommon.NumFormat(ysCode)

        Try
            qry = " SELECT * FROM ys, jk "
            qry = qry & " WHERE ys_code = jk_code "
            ' Backslashes are doubled and single quotes are doubled before the values are placed
            ' in the SQL text, so a quote inside ysCode or Ymd cannot end the literal early.
            qry = qry & " AND ys_code = '" & Replace(Replace(ysCode, "\", "\\"), "'", "''") & "' "
            qry = qry & " AND jk_ymd <= '" & Replace(Replace(Ymd, "\", "\\"), "'", "''") & "' "
            ' An empty or all-zero ys_jungji means the code is not stopped. Otherwise the stop date
            ' must fall after Ymd.
            qry = qry & " AND ( ys_jungji = '' Or ys_jungji = '00000000' Or ys_jungji > '" & Replace(Replace(Ymd, "\", "\\"), "'", "''") & "' ) "
            ' Newest jk_ymd first, so row 0 is the latest jk entry on or before Ymd; every read
            ' below uses only that row.
            qry = qry & " ORDER BY jk_ymd DESC "
            row = pelnodexModCommon.modCommon.My_SELECT(pelnodexModCommon.modCommon.myCon, qry, pelnodexModCommon.modCommon.WSREC.DBDir)

            ' No match returns the same initialized record as an empty code, so callers cannot
            ' tell the two cases apart.
            If row.Rows.Count = 0 Then
                row.Dispose()
                row = Nothing
                Return result
            End If
            ' A non-empty, non-all-zero stop date earlier than Ymd returns "J" with every other
            ' field still at its Initialize value.
            If Trim(row.Rows(0).Item("ys_jungji") & "") <> "" And Trim(row.Rows(0).Item("ys_jungji") & "") < Ymd And Trim(row.Rows(0).Item("ys_jungji") & "") <> "00000000" Then
                row.Dispose()
                row = Nothing
                result.ReadResult = "J"
                Return result

            End If

            ' An empty ReadResult is the marker that the record was filled from the database.
            result.ReadResult = ""
            result.Code = Trim(row.Rows(0).Item("ys_code") & "")
            ' ys_hmcode is split by position: "1234" gives hCode "12" and mCode "34"; a
            ' two-character value leaves mCode empty.
            result.hCode = Microsoft.VisualBasic.Left(Trim(row.Rows(0).Item("ys_hmcode") & ""), 2)
            result.mCode = Microsoft.VisualBasic.Mid(Trim(row.Rows(0).Item("ys_hmcode") & ""), 3, 2)
            result.Yakgu = Trim(row.Rows(0).Item("ys_yakgu") & "")
            result.Sutakgu = Trim(row.Rows(0).Item("ys_sutakgu") & "")
            result.Yoyangno = Trim(row.Rows(0).Item("ys_yoyangno") & "")
            result.Bunryu = Trim(row.Rows(0).Item("ys_bunryu") & "")
            result.Danwi = Trim(row.Rows(0).Item("ys_danwi") & "")
            result.Dcode = Trim(row.Rows(0).Item("ys_dcode") & "")

            ' Haesu, Ilto and Chongto fall back to 1 when the column is empty or not numeric; CInt
            ' rounds to even, so "2.5" gives 2.
            result.Haesu = 1
            If IsNumeric(Trim(row.Rows(0).Item("ys_haesu") & "")) = True Then
                result.Haesu = CInt(Trim(row.Rows(0).Item("ys_haesu") & ""))
            End If
            result.Ilto = 1
            If IsNumeric(Trim(row.Rows(0).Item("ys_ilto") & "")) = True Then
                result.Ilto = CDec(Trim(row.Rows(0).Item("ys_ilto") & ""))
            End If
            result.Chongto = 1
            If IsNumeric(Trim(row.Rows(0).Item("ys_day") & "")) = True Then
                result.Chongto = CInt(Trim(row.Rows(0).Item("ys_day") & ""))
            End If
            result.buCode = Trim(row.Rows(0).Item("ys_bucode") & "")
            result.bubCode = Trim(row.Rows(0).Item("ys_bubcode") & "")
            result.skCode = Trim(row.Rows(0).Item("ys_skcode") & "")
            result.Jungji = Trim(row.Rows(0).Item("ys_jungji") & "")
            result.Yewe = Trim(row.Rows(0).Item("ys_yewe") & "")
            result.gmCode = Trim(row.Rows(0).Item("ys_gmcode") & "")
            result.Amp = Trim(row.Rows(0).Item("ys_amp") & "")

            ' Any Amp other than "1" or "2", including empty, is replaced by 0.
            If Trim(result.Amp) <> "1" And Trim(result.Amp) <> "2" Then
                result.Amp = 0
            End If

            ' dayChk holds the numeric reading of ys_daycheck, or 0 when it is not numeric, while
            ' dayCheck keeps the raw trimmed text.
            result.dayChk = 0
            If IsNumeric(Trim(row.Rows(0).Item("ys_daycheck") & "")) = True Then
                result.dayChk = CInt(Trim(row.Rows(0).Item("ys_daycheck") & ""))
            End If
            result.dayCheck = Trim(row.Rows(0).Item("ys_daycheck") & "")

            result.haesuChk = 0
            If IsNumeric(Trim(row.Rows(0).Item("ys_haesucheck") & "")) = True Then
                result.haesuChk = CInt(Trim(row.Rows(0).Item("ys_haesucheck") & ""))
            End If
            result.Yongbup = Trim(row.Rows(0).Item("ys_yongbup") & "")
            result.Jobang = Trim(row.Rows(0).Item("ys_jobang") & "")
            result.Sungbun = Trim(row.Rows(0).Item("ys_sungbun") & "")
            result.Chamgo = Trim(row.Rows(0).Item("ys_chamgo") & "")
            result.Ymd = Trim(row.Rows(0).Item("jk_ymd") & "")
            result.yCode = Trim(row.Rows(0).Item("jk_ycode") & "")
            result.korMyung = Trim(row.Rows(0).Item("jk_kormyung") & "")
            result.engMyung = Trim(row.Rows(0).Item("jk_engmyung") & "")
            ' "07" and "08" read their own Gu and Gasan columns; every other Yuhyung, including
            ' empty, reads the jk_bo columns.
            Select Case Trim(Yuhyung)
                Case "07"
                    result.Gu = Trim(row.Rows(0).Item("jk_jbgu") & "")
                    result.Gasan = Trim(row.Rows(0).Item("jk_jbgasan") & "")
                Case "08"
                    result.Gu = Trim(row.Rows(0).Item("jk_sjgu") & "")
                    result.Gasan = Trim(row.Rows(0).Item("jk_sjgasan") & "")
                Case Else
                    result.Gu = Trim(row.Rows(0).Item("jk_bogu") & "")
                    result.Gasan = Trim(row.Rows(0).Item("jk_bogasan") & "")
            End Select

            ' The match ignores case, so "a" is accepted like "A" but stored as "a". "A" and "B"
            ' survive only for Yuhyung "04" or "05" from their cutoff dates on, "D" and "E" only
            ' for "04" or "05" from a later cutoff, and everything else not listed becomes "0".
            ' Example: Gu "A" with Yuhyung "06" becomes "0".
            Select Case UCase(result.Gu)
                Case "1", "3", "4", "5", "6", "8", "9"
                    result.Gu = Trim(result.Gu)
                Case "A", "B"
                    If (Trim(Yuhyung) = "04" And Trim(Ymd) >= "20140401") Or (Trim(Yuhyung) = "05" And Trim(Ymd) >= "20140701") Then
                        result.Gu = Trim(result.Gu)
                    Else
                        result.Gu = "0"
                    End If
                Case "D", "E"
                    If (Trim(Yuhyung) = "04" Or Trim(Yuhyung) = "05") And Trim(Ymd) >= "20180401" Then
                        result.Gu = Trim(result.Gu)
                    Else
                        result.Gu = "0"
                    End If
                Case Else
                    result.Gu = "0"
            End Select


            result.Tejang = 0
            If IsNumeric(Trim(row.Rows(0).Item("jk_tejang") & "")) = True Then
                result.Tejang = CDec(Trim(row.Rows(0).Item("jk_tejang") & ""))
            End If

            ' These four flags are inverted: a stored "Y" yields "N" and anything else, including
            ' empty, yields "Y". Only jk_noincheck is compared without regard to case.
            result.ghChk = "Y"
            If Trim(row.Rows(0).Item("jk_ghcheck") & "") = "Y" Then
                result.ghChk = "N"
            End If
            result.smChk = "Y"
            If Trim(row.Rows(0).Item("jk_smcheck") & "") = "Y" Then
                result.smChk = "N"
            End If
            result.noinChk = "Y"
            If UCase(Trim(row.Rows(0).Item("jk_noincheck") & "")) = "Y" Then
                result.noinChk = "N"
            End If
            result.naiChk = "Y"
            If Trim(row.Rows(0).Item("jk_naicheck") & "") = "Y" Then
                result.naiChk = "N"
            End If
            ' These three flags copy the column directly: only an exact "Y" gives "Y", anything
            ' else gives "N".
            result.xrayChk = "N"
            If Trim(row.Rows(0).Item("jk_xraycheck") & "") = "Y" Then
                result.xrayChk = "Y"
            End If
            result.maChk = "N"
            If Trim(row.Rows(0).Item("jk_macheck") & "") = "Y" Then
                result.maChk = "Y"
            End If
            result.ycodeChk = "N"
            If Trim(row.Rows(0).Item("jk_ycodecheck") & "") = "Y" Then
                result.ycodeChk = "Y"
            End If
            ' The Danga column is chosen separately from Gu: "08" reads jk_sjgu for Gu but
            ' jk_bodanga for Danga, because only "06" and "07" have their own price columns here.
            Select Case Trim(Yuhyung)
                Case "06"
                    result.Danga = 0
                    If IsNumeric(Trim(row.Rows(0).Item("jk_ildanga") & "")) = True Then
                        result.Danga = CDec(Trim(row.Rows(0).Item("jk_ildanga") & ""))
                    End If
                Case "07"
                    result.Danga = 0
                    If IsNumeric(Trim(row.Rows(0).Item("jk_jbdanga") & "")) = True Then
                        result.Danga = CDec(Trim(row.Rows(0).Item("jk_jbdanga") & ""))
                    End If
                Case Else
                    result.Danga = 0
                    If IsNumeric(Trim(row.Rows(0).Item("jk_bodanga") & "")) = True Then
                        result.Danga = CDec(Trim(row.Rows(0).Item("jk_bodanga") & ""))
                    End If
            End Select

            ' kDanga defaults to 0 when jk_bokdanga is empty or not numeric.
            result.kDanga = 0
            If IsNumeric(Trim(row.Rows(0).Item("jk_bokdanga") & "")) = True Then
                result.kDanga = CDec(Trim(row.Rows(0).Item("jk_bokdanga") & ""))
            End If

            '2011:Etc1값:1인 경우 단가콤보에서 선택한 값이 복재단가로 사용-요양원
            If Trim(Ymd) >= "20110228" And Trim(row.Rows(0).Item("jk_etc1") & "") = "1" Then
                result.kDanga = 0
            End If
            ' With reRead the caller's Gu alone decides: "2" switches Danga to jk_ildanga, "8" or
            ' "9" clears it, and other values keep the Yuhyung price. Without reRead, either Gu
            ' read above equal to "3" or caller Gu "2" switches to jk_ildanga. Example: reRead
            ' False, result.Gu "3" and caller Gu "" gives the jk_ildanga price.
            If reRead = True Then
                Select Case Trim(Gu)
                    Case "2"
                        result.Danga = 0
                        If IsNumeric(Trim(row.Rows(0).Item("jk_ildanga") & "")) = True Then
                            result.Danga = CDec(Trim(row.Rows(0).Item("jk_ildanga") & ""))
                        End If
                    Case "8", "9"
                        result.Danga = 0
                End Select
            Else
                If Trim(result.Gu) = "3" Or Trim(Gu) = "2" Then
                    result.Danga = 0
                    If IsNumeric(Trim(row.Rows(0).Item("jk_ildanga") & "")) = True Then
                        result.Danga = CDec(Trim(row.Rows(0).Item("jk_ildanga") & ""))
                    End If
                End If
            End If

            result.extendCode = Trim(row.Rows(0).Item("jk_extend") & "")

            result.Wys3 = Trim(row.Rows(0).Item("jk_daeche") & "")

            ' Each weight and daily-amount limit becomes 0 when its column is empty or not
            ' numeric.
            result.minWg = 0
            If IsNumeric(Trim(row.Rows(0).Item("ys_minwg") & "")) = True Then
                result.minWg = CDec(Trim(row.Rows(0).Item("ys_minwg") & ""))
            End If
            result.maxWg = 0
            If IsNumeric(Trim(row.Rows(0).Item("ys_maxwg") & "")) = True Then
                result.maxWg = CDec(Trim(row.Rows(0).Item("ys_maxwg") & ""))
            End If
            result.addWg = 0
            If IsNumeric(Trim(row.Rows(0).Item("ys_addwg") & "")) = True Then
                result.addWg = CDec(Trim(row.Rows(0).Item("ys_addwg") & ""))
            End If
            result.minIlto = 0
            If IsNumeric(Trim(row.Rows(0).Item("ys_minilto") & "")) = True Then
                result.minIlto = CDec(Trim(row.Rows(0).Item("ys_minilto") & ""))
            End If
            result.addIlto = 0
            If IsNumeric(Trim(row.Rows(0).Item("ys_addilto") & "")) = True Then
                result.addIlto = CDec(Trim(row.Rows(0).Item("ys_addilto") & ""))
            End If
            ' weChk is "Y" only for a stored "1".
            result.weChk = "N"
            If Trim(row.Rows(0).Item("ys_wechk") & "") = "1" Then
                result.weChk = "Y"
            End If

            ' CInt rounds fractional percentages to even, and a non-numeric value gives 0.
            result.addPct = 0
            If IsNumeric(Trim(row.Rows(0).Item("jk_addpct") & "")) = True Then
                result.addPct = CInt(Trim(row.Rows(0).Item("jk_addpct") & ""))
            End If
            result.minusPct = 0
            If IsNumeric(Trim(row.Rows(0).Item("jk_minuspct") & "")) = True Then
                result.minusPct = CInt(Trim(row.Rows(0).Item("jk_minuspct") & ""))
            End If
            result.Dur = Trim(row.Rows(0).Item("jk_dur") & "")
            result.Age = Trim(row.Rows(0).Item("jk_age") & "")
            result.ageDanwi = Trim(row.Rows(0).Item("jk_agedanwi") & "")
            result.spCode = Trim(row.Rows(0).Item("ys_etc1") & "")
            result.spMyung = Trim(row.Rows(0).Item("ys_etc8") & "")
            ' ys_etc3 is a positional flag string read one character at a time. Mid past the end
            ' returns "", so with ys_etc3 "1" notLDRG is "1", Bigup through Wys11 are empty, and
            ' the flags normalized below become "0".
            result.notLDRG = Trim(Microsoft.VisualBasic.Left(row.Rows(0).Item("ys_etc3") & "", 1))
            result.Bigup = Trim(Microsoft.VisualBasic.Mid(row.Rows(0).Item("ys_etc3") & "", 2, 1))
            result.Bohoon = Trim(Microsoft.VisualBasic.Mid(row.Rows(0).Item("ys_etc3") & "", 3, 1))
            result.Wys4 = Trim(Microsoft.VisualBasic.Mid(row.Rows(0).Item("ys_etc3") & "", 4, 1))
            result.Wys5 = Trim(Microsoft.VisualBasic.Mid(row.Rows(0).Item("ys_etc3") & "", 5, 1))
            result.Wys10 = Trim(Microsoft.VisualBasic.Mid(row.Rows(0).Item("ys_etc3") & "", 10, 1))
            result.Wys11 = Trim(Microsoft.VisualBasic.Mid(row.Rows(0).Item("ys_etc3") & "", 11, 1))
            result.Gongsang = Trim(Microsoft.VisualBasic.Mid(row.Rows(0).Item("ys_etc3") & "", 12, 1))
            ' Gongsang, npNot, hemoNot, overNot and onlyMedicalJumsu are forced to "1" or "0"; any
            ' other character, including empty, becomes "0".
            If Trim(result.Gongsang) <> "1" Then
                result.Gongsang = "0"
            End If
            result.npNot = Trim(Microsoft.VisualBasic.Mid(row.Rows(0).Item("ys_etc3") & "", 13, 1))
            If Trim(result.npNot) <> "1" Then
                result.npNot = "0"
            End If
            result.hemoNot = Trim(Microsoft.VisualBasic.Mid(row.Rows(0).Item("ys_etc3") & "", 14, 1))
            If Trim(result.hemoNot) <> "1" Then
                result.hemoNot = "0"
            End If
            result.overNot = Trim(Microsoft.VisualBasic.Mid(row.Rows(0).Item("ys_etc3") & "", 15, 1))
            If Trim(result.overNot) <> "1" Then
                result.overNot = "0"
            End If

            result.onlyMedicalJumsu = Trim(Microsoft.VisualBasic.Mid(row.Rows(0).Item("ys_etc3") & "", 18, 1))
            If Trim(result.onlyMedicalJumsu) <> "1" Then
                result.onlyMedicalJumsu = "0"
            End If

            result.Jinchal = Trim(row.Rows(0).Item("ys_jinchal") & "")
            result.notJumsu = Trim(row.Rows(0).Item("ys_etc4") & "")
            result.Wys1 = Trim(row.Rows(0).Item("ys_maxilto") & "")
            '2013 급여관리 거동상태
            result.Wys2 = Trim(row.Rows(0).Item("ys_etc6") & "")
            ' The test is a text comparison, so empty, "0" and "00" are cleared while "01" and
            ' above are kept.
            If Trim(result.Wys2) < "01" Then
                result.Wys2 = ""
            End If
            ' Wys7 takes position 6 of ys_etc3, which the earlier positional reads skip.
            result.Wys7 = Trim(Microsoft.VisualBasic.Mid(row.Rows(0).Item("ys_etc3") & "", 6, 1))
            result.Wys8 = Trim(row.Rows(0).Item("jk_etc2") & "")
            result.Wys9 = Trim(row.Rows(0).Item("jk_etc3") & "")
            result.Wys12 = Trim(row.Rows(0).Item("ys_etc2") & "")
            result.Junyong = ""
            ' Junyong copies Jobang only when Yakgu is "2"; otherwise it stays empty.
            If Trim(result.Yakgu) = "2" Then
                result.Junyong = result.Jobang
            End If

            '2013 제품 구분
            result.productCode = Trim(row.Rows(0).Item("ys_productcode") & "")
            '2013 금액 부과 방식
            result.Special = Trim(row.Rows(0).Item("ys_special") & "")
            '2013 배치 조정지시 
            result.notBatch = Trim(row.Rows(0).Item("ys_notbatch") & "")
            '2013 요양원 가산 꼬리 변경
            result.Multiple = Trim(row.Rows(0).Item("jk_multiple") & "")
            ' Wys13 is set to the same text as Multiple.
            result.Wys13 = result.Multiple

            result.satChk = Trim(row.Rows(0).Item("jk_etc4") & "")
            result.Neuro = Trim(row.Rows(0).Item("jk_etc5") & "")

            result.Etc9 = Trim(row.Rows(0).Item("ys_etc9") & "")

            ' notSelect and Etc11 are both filled from ys_etc11.
            result.notSelect = Trim(row.Rows(0).Item("ys_etc11") & "")

            result.notPayAdd = Trim(row.Rows(0).Item("ys_etc16") & "")
            ' Any value other than "1", including empty, ends as "0".
            If Trim(result.notPayAdd) <> "1" Then
                result.notPayAdd = "0"
            End If
            ' A numeric ys_etc22 such as "1.5" gives maxSoato 1.5; empty or non-numeric text gives
            ' 0.
            Dim dblSoato As String = Trim(row.Rows(0).Item("ys_etc22") & "")
            dblSoato = If(IsNumeric(dblSoato) = True, CDbl(dblSoato), 0)
            result.maxSoato = CDbl(dblSoato)

            result.notActing = Trim(row.Rows(0).Item("ys_notacting") & "")
            result.Wys27 = Trim(row.Rows(0).Item("ys_etc27") & "")
            result.Etc11 = Trim(row.Rows(0).Item("ys_etc11") & "")
            ' The table is disposed only on the success and early-return paths; the record is
            ' returned separately.
            row.Dispose()
            row = Nothing


            Return result
        Catch ex As Exception

            ' Fields already assigned before the failure keep their values in the returned record,
            ' which is marked "E" so that callers do not take it as read.
            Call pelnodexModCommon.modCommon.ErrLog2(ex.Message, True)
            result.ReadResult = "E"
            Return result
        End Try
    End Function

End Class
