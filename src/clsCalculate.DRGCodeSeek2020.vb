' Builds a DRG base record from the drgbase table and works out its add-on points, then hands it
' to DRGDanga2020 for pricing. DRGCodeSeek2020 takes the newest drgbase row whose db_ymd is not
' after the claim date and maps it through dbReadFromDr. It then copies the caller's switch values
' onto the record and adjusts b_Jumsu and addJumsu by code prefix and date. WSREC.Local chooses
' the active point and unit-price columns in both methods.
Imports MySql.Data.MySqlClient
Imports ixdeRelStructure
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModels.clsModels
Imports pelnodexModCommon.modCommon
Imports pelnodexRefInterface.RefInterface

Partial Public Class clsCalculate

    ''' <summary>
    ''' Copies one drgbase row into a fresh drgBaseRecord and picks the active point set. Text
    ''' columns go through Trim(x &amp; ""), so a DBNull becomes an empty string; numeric columns
    ''' are assigned as they come.
    ''' </summary>
    Function dbReadFromDr(ByVal dR As DataRow, ByVal nLocal As String, Optional ByVal Ymd As String = "", Optional ByVal is요양정신병원 As Boolean = False) As clsCalculateStructure.drgBaseRecord

        dbReadFromDr = New clsCalculateStructure.drgBaseRecord
        With dbReadFromDr
            .Initialize()

            .drgCode = Trim(dR("db_drgcode") & "")
            .Ymd = Trim(dR("db_ymd") & "")
            .drgName = Trim(dR("db_drgname") & "")
            .Avg = dR("db_avg")
            .Down = dR("db_down")
            .Up = dR("db_up")
            .jumDanga = dR("db_jumdanga")
            .ljumDanga = dR("db_ljumdanga")
            .yjumDanga = dR("db_yjumdanga")

            .Jumsu1 = dR("db_jumsu1")
            .Jumsu2 = dR("db_jumsu2")
            .Jumsu3 = dR("db_jumsu3")
            .Jumsu4 = dR("db_jumsu4")

            .b_Jumsu1 = dR("db_b_jumsu1")
            .b_Jumsu2 = dR("db_b_jumsu2")
            .b_Jumsu3 = dR("db_b_jumsu3")
            .b_Jumsu4 = dR("db_b_jumsu4")

            .a_Jumsu1 = dR("db_a_jumsu1")
            .a_Jumsu2 = dR("db_a_jumsu2")
            .a_Jumsu3 = dR("db_a_jumsu3")
            .a_Jumsu4 = dR("db_a_jumsu4")

            .n_Jumsu1 = dR("db_n_jumsu1")
            .n_Jumsu2 = dR("db_n_jumsu2")
            .n_Jumsu3 = dR("db_n_jumsu3")
            .n_Jumsu4 = dR("db_n_jumsu4")

            .exKumak1 = dR("db_exkumak1")
            .exKumak2 = dR("db_exkumak2")

            .ii_Per = dR("db_ii_per")
            .i_Per = dR("db_i_per")

            .Etc1 = Trim(dR("db_etc1") & "")
            .Etc2 = Trim(dR("db_etc2") & "")
            .Etc3 = Trim(dR("db_etc3") & "")
            .Etc4 = Trim(dR("db_etc4") & "")
            .Etc5 = Trim(dR("db_etc5") & "")

            ' When nLocal is M, in any case, the column-3 values become the active Jumsu, b_Jumsu,
            ' a_Jumsu and n_Jumsu. Any other value, including empty, takes the column-4 set and
            ' ljumDanga.
            If UCase(nLocal) = "M" Then
                .Jumsu = .Jumsu3
                .b_Jumsu = .b_Jumsu3
                .a_Jumsu = .a_Jumsu3
                .n_Jumsu = .n_Jumsu3
                ' Ymd is compared as a yyyymmdd string, which orders dates correctly at equal
                ' length. Only from this cutoff, and only with is요양정신병원 set, does jumDanga become
                ' yjumDanga.
                If Trim(Ymd) >= "20250101" Then
                    If is요양정신병원 Then
                        .jumDanga = .yjumDanga
                    End If
                End If

            Else
                .Jumsu = .Jumsu4
                .b_Jumsu = .b_Jumsu4
                .a_Jumsu = .a_Jumsu4
                .n_Jumsu = .n_Jumsu4
                .jumDanga = .ljumDanga
            End If

        End With

    End Function
    Function DRGCodeSeek2020(ByRef kbysR As kibonRecord, ByRef Sw6 As String, ByRef yCode As String, ByRef Ibsu As Integer, ByRef Ymd As String, ByRef Chong As Double, ByRef Bon As Double, ByRef Chung As Double, Optional ByRef specialCode As String = "", Optional ByRef Gongsang As String = "", Optional ByRef Sw3 As String = "", Optional ByRef drgGonghyu As String = "", Optional ByRef drgNight As String = "", Optional ByRef drgUp As Double = 0, Optional ByRef drgDown As Double = 0, Optional ByRef drgGasan1 As String = "", Optional ByRef drgGasan3 As String = "", Optional ByRef Sw37 As String = "", Optional ByRef Sw38 As String = "", Optional ByRef Sw42 As String = "", Optional ByRef exceptionIndex As String = "", Optional ByVal ynTrue As Boolean = False, Optional ByVal drgBaseIbwonKumak As Double = 0, Optional ByRef drgBaseIbwonBonKumak As Double = 0, Optional ByRef drgExChongKumak As Double = 0, Optional ByRef drgExBonKumak As Double = 0, Optional ByVal is요양정신병원 As Boolean = False) As Boolean
        Dim SQL As String

        ' Matches every drgbase version of the code whose db_ymd is on or before Ymd. Sorted
        ' newest first, Rows(0) is the version in force on that date. Nothing inputs become empty
        ' strings before escaping.
        SQL = " SELECT * FROM drgbase "

        SQL = SQL & " WHERE db_drgcode = '" & MySqlHelper.EscapeString(If(yCode, "")) & "' "
        SQL = SQL & " AND db_ymd <= '" & MySqlHelper.EscapeString(If(Ymd, "")) & "' "
        SQL = SQL & " ORDER BY db_ymd DESC "

        Dim DT1 As DataTable = My_SELECT(myCon, SQL, WSREC.DBDir)

        ' With no matching version the function returns False and leaves all ByRef outputs
        ' untouched.
        If DT1.Rows.Count < 1 Then
            DT1.Dispose()
            DT1 = Nothing
            Return False
        End If

        DRGCodeSeek2020 = True

        Dim drgR As clsCalculateStructure.drgBaseRecord = dbReadFromDr(DT1.Rows(0), WSREC.Local, Ymd, is요양정신병원)

        DT1.Dispose()
        DT1 = Nothing

        ' Caller flags are stored on the record because DRGDanga2020 is given drgR rather than
        ' these parameters.
        drgR.Ibsu = Ibsu
        drgR.Sw6 = Sw6
        drgR.specialCode = specialCode
        drgR.Gongsang = Gongsang
        drgR.Sw3 = Sw3
        drgR.drgGonghyu = drgGonghyu   '야간 공휴
        drgR.drgNight = drgNight   '야간 
        drgR.drgGasan1 = drgGasan1
        drgR.drgGasan3 = drgGasan3
        drgR.Sw37 = Sw37
        drgR.Sw38 = Sw38
        drgR.Sw42 = Sw42
        drgR.exeptionIndex = exceptionIndex

        drgUp = drgR.Up
        drgDown = drgR.Down

        ' For N045 to N048 codes with drgGasan1 set to 1, b_Jumsu is replaced by the third or
        ' fourth a_Jumsu column, chosen by WSREC.Local as in dbReadFromDr. This prefix comes from
        ' yCode, while the later checks read drgR.drgCode.
        If Trim(Ymd) >= "20130701" And Trim(drgR.drgGasan1) = "1" Then         '2013년07월01일 변경사항
            Select Case UCase(Left(yCode, 4))
                Case "N045", "N046", "N047", "N048"
                    If UCase(WSREC.Local) = "M" Then
                        drgR.b_Jumsu = drgR.a_Jumsu3
                    Else
                        drgR.b_Jumsu = drgR.a_Jumsu4
                    End If
            End Select
        End If

        ' addJumsu is rebuilt from n_Jumsu. The multiplier depends on the date cutoff, the
        ' O016/O017 prefix, drgNight, Sw42 and drgGonghyu.
        drgR.addJumsu = 0
        If Trim(Ymd) >= "20250101" Then
            Select Case UCase(Left(drgR.drgCode, 4))
                Case "O016", "O017"
                    ' From the cutoff, night values 1 and 2 are treated alike. With n_Jumsu 100,
                    ' Sw42 1 gives 300; otherwise the result is 100.
                    Select Case Trim(drgR.drgNight)
                        Case "1", "2"
                            If Trim(drgR.Sw42) = "1" Then
                                drgR.addJumsu = drgR.n_Jumsu * 3
                            Else
                                drgR.addJumsu = drgR.n_Jumsu
                            End If
                        ' With no night flag, Sw42 1 gives double n_Jumsu and a holiday Y adds one
                        ' more. With n_Jumsu 100 and both set, the result is 300.
                        Case Else
                            If Trim(drgR.Sw42) = "1" Then
                                drgR.addJumsu = drgR.n_Jumsu * 2
                            End If
                            If UCase(drgR.drgGonghyu) = "Y" Then
                                drgR.addJumsu = drgR.addJumsu + drgR.n_Jumsu
                            End If
                    End Select
                ' Other codes get a single n_Jumsu on a holiday or when drgNight is 1; drgNight 2
                ' adds nothing here.
                Case Else
                    drgR.addJumsu = 0
                    If UCase(drgR.drgGonghyu) = "Y" Or Trim(drgR.drgNight) = "1" Then
                        drgR.addJumsu = drgR.n_Jumsu
                    End If
            End Select
        Else
            Select Case UCase(Left(drgR.drgCode, 4))
                Case "O016", "O017"
                    ' Before the cutoff the night values differ. With n_Jumsu 100, value 1 gives
                    ' 500 with Sw42 1 or 100 without, and value 2 gives 600 or 200.
                    Select Case Trim(drgR.drgNight)
                        Case "1"
                            If Trim(drgR.Sw42) = "1" Then
                                drgR.addJumsu = drgR.n_Jumsu * 5
                            Else
                                drgR.addJumsu = drgR.n_Jumsu
                            End If
                        Case "2"
                            If Trim(drgR.Sw42) = "1" Then
                                drgR.addJumsu = drgR.n_Jumsu * 6
                            Else
                                drgR.addJumsu = drgR.n_Jumsu * 2
                            End If
                        ' Sw42 1 alone gives four times n_Jumsu and a holiday Y adds one more, so
                        ' 100 becomes 500 with both set.
                        Case Else
                            If Trim(drgR.Sw42) = "1" Then
                                drgR.addJumsu = drgR.n_Jumsu * 4
                            End If
                            If UCase(drgR.drgGonghyu) = "Y" Then
                                drgR.addJumsu = drgR.addJumsu + drgR.n_Jumsu
                            End If
                    End Select
                Case Else
                    drgR.addJumsu = 0
                    If UCase(drgR.drgGonghyu) = "Y" Or Trim(drgR.drgNight) = "1" Then
                        drgR.addJumsu = drgR.n_Jumsu
                    End If
            End Select
        End If

        ' The finished record goes to DRGDanga2020. Afterwards the ex amounts are read back from
        ' drgR and returned through the ByRef parameters.
        DRGDanga2020(drgR, kbysR, Chong, Bon, Chung, Ymd, ynTrue, drgBaseIbwonKumak, drgBaseIbwonBonKumak)

        drgExChongKumak = drgR.exChongKumak
        drgExBonKumak = drgR.exBonKumak


    End Function
End Class
