' Works out DRG-bundled unit prices and amounts for one claim line. baseDangaSeek reads the most
' recent jk price on or before a date. drgDangaCalculate2024 uses it to fetch three base prices
' before it recomputes the line's Danga through jkDangaSeek and dangaCalculate. It then multiplies
' Danga by the day and count quantities and the DRG ratio. The resulting Kumak goes into exactly
' one of Kumak1 to Kumak4, or into none, and the choice depends on the Gu/Jy1 class, Gasan and the
' patient-type fields of jrR.
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon

Partial Public Class clsCalculate

    '-----------------------------------------------------------------------------------
    '   진료비 코드로 JK의 단가 찾기.
    '-----------------------------------------------------------------------------------
    Public Function baseDangaSeek(baseCode As String, Ymd As String, Yuhyung As String, Optional ByVal oDanga As Double = 0) As Double

        Dim jkDt As DataTable
        Dim mQuery As String = ""
        Dim mDanga As Double
        Dim mCode As String

        ' The prefix depends on the WSREC settings. For example, with Local "m" or "M", CityYn
        ' True and baseCode "114", the code is "ZZZ92114". With CityYn False it is "ZZZ93114", and
        ' any other Local gives "ZZZ91114".
        If UCase(WSREC.Local) = "M" Then
            If WSREC.CityYn = True Then
                mCode = "ZZZ92" & baseCode
            Else
                mCode = "ZZZ93" & baseCode
            End If
        Else
            mCode = "ZZZ91" & baseCode
        End If

        mQuery = " SELECT jk_code, jk_bodanga, jk_jbdanga, jk_ildanga, jk_ymd "
        mQuery = mQuery & " From jk "
        ' Doubling single quotes lets the date and code sit inside SQL string literals. The dates
        ' compare as text, so Ymd and jk_ymd must share one fixed-width format.
        mQuery = mQuery & " WHERE jk_ymd <= '" & Replace(Ymd, "'", "''") & "' "
        mQuery = mQuery & " And jk_code = '" & Replace(mCode, "'", "''") & "' "
        ' Every row has the same jk_code, so the DESC date order puts the newest price not later
        ' than Ymd in row 0, and only that row is read.
        mQuery = mQuery & " ORDER BY jk_code ASC, jk_ymd DESC "
        jkDt = My_SELECT(myCon, mQuery, WSREC.DBDir)

        ' Yuhyung "06" reads jk_ildanga, "07" reads jk_jbdanga, and anything else reads
        ' jk_bodanga. Appending "" turns a DBNull into an empty string, which fails IsNumeric. A
        ' missing row and a blank or non-numeric column both return oDanga.
        If jkDt.Rows.Count > 0 Then
            Select Case Trim(Yuhyung)
                Case "06"
                    If IsNumeric(Trim(jkDt.Rows(0)!jk_ildanga & "")) Then
                        ' The trimmed text is converted implicitly to Double on assignment.
                        mDanga = Trim(jkDt.Rows(0)!jk_ildanga & "")
                    Else
                        mDanga = oDanga
                    End If
                Case "07"
                    If IsNumeric(Trim(jkDt.Rows(0)!jk_jbdanga & "")) Then
                        mDanga = Trim(jkDt.Rows(0)!jk_jbdanga & "")
                    Else
                        mDanga = oDanga
                    End If
                Case Else
                    If IsNumeric(Trim(jkDt.Rows(0)!jk_bodanga & "")) Then
                        mDanga = Trim(jkDt.Rows(0)!jk_bodanga & "")
                    Else
                        mDanga = oDanga
                    End If
            End Select
        Else
            mDanga = oDanga
        End If

        ' The table is released here because only the single Double result leaves the function.
        jkDt.Dispose()
        jkDt = Nothing

        Return mDanga

    End Function

    '-----------------------------------------------------------------------------------
    '   2024 포괄사용에 따른 DRG 산정특례횟수 제거 수가 단일가산 로직 추가
    '-----------------------------------------------------------------------------------
    Public Sub drgDangaCalculate2024(ByRef ojyR As jyRecord, jrR As jrRecord,
                                      itR As ittRecord, kbysR As kibonRecord,
                                      Optional ByVal onGumsaek As Boolean = False)

        Dim mOldYakchemDanga As Double
        Dim mOldSulgibeokDanga As Double
        Dim mOldMask4593Danga As Double

        ' These are the base prices for codes 114, 251 and 001 as of the admission date. The KiYs
        ' entry of the same number is used when jk has no usable price.
        mOldYakchemDanga = baseDangaSeek("114", itR.Ibymd, jrR.Yuhyung, kbysR.KiYs(114))
        mOldSulgibeokDanga = baseDangaSeek("251", itR.Ibymd, jrR.Yuhyung, kbysR.KiYs(251))
        mOldMask4593Danga = baseDangaSeek("001", itR.Ibymd, jrR.Yuhyung, kbysR.KiYs(1))

        ojyR.Danga = jkDangaSeek(ojyR.ysCode, itR.Ibymd, jrR.Yuhyung, ojyR.Gu, 0, ojyR.NotJumsu,
                                 "", False, "", True, ojyR.yCode, ojyR.Gasan)
        ' An empty drgGubun skips this step. For "PCA" the price from jkDangaSeek is saved in
        ' tKumak1 before dangaCalculate changes Danga.
        If Trim(ojyR.drgGubun) = "" Then
        Else
            Select Case UCase(ojyR.drgGubun)
                Case "PCA"
                    ojyR.tKumak1 = ojyR.Danga
            End Select
        End If

        '2024.03.15 [COU=26933] 포괄사용 수술일경우 30%감경 하지 않음
        ojyR.Danga = dangaCalculate(ojyR.Danga, itR.Ibymd, ojyR.Yakgu, ojyR.NotJumsu,
             ojyR.hCode, ojyR.mCode, ojyR.Gasan,
             mOldYakchemDanga, mOldSulgibeokDanga, ojyR.dpGubun, ojyR.dpCode, ojyR.SutakKiho, mOldYakchemDanga, "Y", 0)

        ' In search mode drgDanga keeps the price as it stands after dangaCalculate, before any
        ' zeroing or Gasan adjustment below.
        If onGumsaek Then ojyR.drgDanga = ojyR.Danga

        ' The four buckets are cleared, so after the routing below at most one of them holds the
        ' new amount.
        ojyR.Kumak1 = 0
        ojyR.Kumak2 = 0
        ojyR.Kumak3 = 0
        ojyR.Kumak4 = 0

        ' Trim returns a string, so this is a text comparison, and an empty or "0" Gu takes this
        ' branch.
        If Trim(ojyR.Gu) < "1" Then '안박사용 처리
            ' Outside search mode, a line without drgAddSuga "1" is zeroed completely, flagged
            ' with Etc15 "1", and the sub exits. In search mode the line keeps its Danga and its
            ' earlier Kumak, and no bucket is filled.
            If Trim(ojyR.drgAddSuga) <> "1" Then
                If Not onGumsaek Then
                    ojyR.Danga = 0 : ojyR.Kumak = 0
                    ojyR.Kumak1 = 0 : ojyR.Kumak2 = 0
                    ojyR.Kumak3 = 0 : ojyR.Kumak4 = 0
                    ojyR.Etc15 = "1"
                    Exit Sub
                End If
            Else
                If Trim(ojyR.Jy1) = "5" Or Trim(ojyR.Jy1) = "6" And Trim(jrR.Gongsang) = "0" Then
                    ojyR.Danga = 0
                End If

                ' With STATTRUE False and not in search mode, a Gasan "2" line with Yakgu "1" or
                ' "2" is repriced through gasanCalculateBase with the code-001 base price.
                If STATTRUE = False Then
                    If Not onGumsaek Then
                        If Trim(ojyR.Gasan) = "2" Then
                            If Trim(ojyR.Yakgu) = "1" Or Trim(ojyR.Yakgu) = "2" Then
                                ojyR.Danga = gasanCalculateBase(ojyR.Danga, mOldMask4593Danga, 0, False)
                            End If
                        End If
                    End If
                End If

                ' The amount is Danga × Ilto × Chongto × drgPer, passed through RoundD. For
                ' example, 1000 × 1 × 3 × 0.5 gives 1500.
                ojyR.Kumak = RoundD(ojyR.Danga * ojyR.Ilto * ojyR.Chongto * ojyR.drgPer, 0, True, "")

                ' Yuhyung "05" with Jongbl "9", or Gongsang "4" or "7", sends Jy1 "1"/"3" and Jy1
                ' "4" to the non-covered route. That route re-derives mCode, forces hCode to "18"
                ' or "17", and fills Kumak2/tKumak2 when mCode is "30", otherwise Kumak1. Other
                ' patients get Kumak4 for "1"/"3" and Kumak3 for "4".
                Select Case Trim(ojyR.Jy1)
                    Case "1", "3"
                        If (Trim(jrR.Yuhyung) = "05" And Trim(jrR.Jongbl) = "9") _
                            Or (Trim(jrR.Gongsang) = "4" Or Trim(jrR.Gongsang) = "7") Then
                            ojyR.mCode = bigupHMCodeSeek(ojyR.ohCode, ojyR.omCode)
                            ojyR.hCode = "18"

                            If Trim(ojyR.mCode) = "30" Then
                                ojyR.Kumak2 = ojyR.Kumak : ojyR.tKumak2 = ojyR.Kumak
                                Exit Sub
                            Else
                                ojyR.Kumak1 = ojyR.Kumak
                                Exit Sub
                            End If
                        Else
                            ojyR.Kumak4 = ojyR.Kumak
                            Exit Sub
                        End If
                    Case "4"
                        If (Trim(jrR.Yuhyung) = "05" And Trim(jrR.Jongbl) = "9") _
                            Or (Trim(jrR.Gongsang) = "4" Or Trim(jrR.Gongsang) = "7") Then
                            ojyR.mCode = bigupHMCodeSeek(ojyR.hCode, ojyR.mCode)
                            ojyR.hCode = "17"

                            If Trim(ojyR.mCode) = "30" Then
                                ojyR.Kumak2 = ojyR.Kumak : ojyR.tKumak2 = ojyR.Kumak
                                Exit Sub
                            Else
                                ojyR.Kumak1 = ojyR.Kumak
                                Exit Sub
                            End If
                        Else
                            ojyR.Kumak3 = ojyR.Kumak
                            Exit Sub
                        End If
                    ' Jy1 "5"/"6" always goes to Kumak4. For other Jy1 values, Gasan "1" fills
                    ' Kumak1, Gasan "2" fills Kumak2, and any other Gasan leaves every bucket at
                    ' zero with Kumak set.
                    Case "5", "6"
                        ojyR.Kumak4 = ojyR.Kumak : Exit Sub
                    Case Else
                        If Trim(ojyR.Gasan) = "1" Then
                            ojyR.Kumak1 = ojyR.Kumak : Exit Sub
                        ElseIf Trim(ojyR.Gasan) = "2" Then
                            ojyR.Kumak2 = ojyR.Kumak : ojyR.tKumak2 = ojyR.Kumak : Exit Sub
                        End If
                End Select
            End If
        ElseIf Trim(ojyR.Gu) <> "" Or Trim(ojyR.Jy1) > "0" Then
            ' After 20000630, an hCode "03" line, or an hCode "04" line with mCode below "60",
            ' gets a zero Danga when Gasan is "1", Yakgu is above "1" and Wecode is blank.
            If Trim(jrR.Ymd) > "20000630" Then
                If Trim(ojyR.hCode) = "03" Or (Trim(ojyR.hCode) = "04" And Trim(ojyR.mCode) < "60") Then
                    If Trim(ojyR.Gasan) = "1" And Trim(ojyR.Yakgu) > "1" Then
                        If Trim(ojyR.Wecode) = "" Then
                            ojyR.Danga = 0
                        End If
                    End If
                End If
            End If

            If Trim(ojyR.Gu) = "5" Or Trim(ojyR.Gu) = "6" And Trim(jrR.Gongsang) = "0" Then
                ojyR.Danga = 0
            End If

            ' Gu "2" and "3" never take the gasanCalculateBase repricing. Every other Gu follows
            ' the same STATTRUE, search-mode, Gasan and Yakgu conditions as the first branch.
            Select Case UCase(ojyR.Gu)
                Case "2", "3"
                Case Else
                    If STATTRUE = False Then
                        If Not onGumsaek Then
                            If Trim(ojyR.Gasan) = "2" Then
                                If Trim(ojyR.Yakgu) = "1" Or Trim(ojyR.Yakgu) = "2" Then
                                    ojyR.Danga = gasanCalculateBase(ojyR.Danga, mOldMask4593Danga, 0, False)
                                End If
                            End If
                        End If
                    End If
            End Select

            ' Unlike the first branch, this product does not go through RoundD.
            ojyR.Kumak = ojyR.Danga * ojyR.Ilto * ojyR.Chongto * ojyR.drgPer

            ' For Gu "1" and "2", the non-covered route also checks the Bigup or Bohoon flag and
            ' sets hCode "18". Gu "3" sets hCode "17" and otherwise falls to Kumak3. Gu "7" and
            ' "A"/"B"/"D"/"E" choose the bucket by Gasan, and any other Gu fills no bucket.
            Select Case UCase(ojyR.Gu)
                Case "1"
                    If (Trim(jrR.Yuhyung) = "05" And Trim(jrR.Jongbl) = "9" And Trim(ojyR.Bigup) = "1") _
                        Or (Trim(jrR.Gongsang) = "4" Or Trim(jrR.Gongsang) = "7") And Trim(ojyR.Bohoon) = "1" Then
                        ojyR.mCode = bigupHMCodeSeek(ojyR.hCode, ojyR.mCode)
                        ojyR.hCode = "18"

                        If Trim(ojyR.mCode) = "30" Then
                            ojyR.Kumak2 = ojyR.Kumak : ojyR.tKumak2 = ojyR.Kumak
                        Else
                            ojyR.Kumak1 = ojyR.Kumak
                        End If
                    Else
                        ojyR.Kumak4 = ojyR.Kumak
                    End If
                Case "2"
                    If (Trim(jrR.Yuhyung) = "05" And Trim(jrR.Jongbl) = "9" And Trim(ojyR.Bigup) = "1") _
                        Or (Trim(jrR.Gongsang) = "4" Or Trim(jrR.Gongsang) = "7") And Trim(ojyR.Bohoon) = "1" Then
                        ojyR.mCode = bigupHMCodeSeek(ojyR.hCode, ojyR.mCode)
                        ojyR.hCode = "18"

                        If Trim(ojyR.mCode) = "30" Then
                            ojyR.Kumak2 = ojyR.Kumak : ojyR.tKumak2 = ojyR.Kumak
                        Else
                            ojyR.Kumak1 = ojyR.Kumak
                        End If
                    Else
                        ojyR.Kumak4 = ojyR.Kumak
                    End If
                Case "3"
                    If (Trim(jrR.Yuhyung) = "05" And Trim(jrR.Jongbl) = "9" And Trim(ojyR.Bigup) = "1") _
                        Or (Trim(jrR.Gongsang) = "4" Or Trim(jrR.Gongsang) = "7") Then
                        ojyR.mCode = bigupHMCodeSeek(ojyR.hCode, ojyR.mCode)
                        ojyR.hCode = "17"

                        If Trim(ojyR.mCode) = "30" Then
                            ojyR.Kumak2 = ojyR.Kumak : ojyR.tKumak2 = ojyR.Kumak
                        Else
                            ojyR.Kumak1 = ojyR.Kumak
                        End If
                    Else
                        ojyR.Kumak3 = ojyR.Kumak
                    End If
                Case "7"
                    If Trim(ojyR.Gasan) = "1" Then
                        ojyR.Kumak1 = ojyR.Kumak
                    Else
                        ojyR.Kumak2 = ojyR.Kumak : ojyR.tKumak2 = ojyR.Kumak
                    End If
                Case "A", "B", "D", "E"
                    If Trim(ojyR.Gasan) = "1" Then
                        ojyR.Kumak1 = ojyR.Kumak
                    ElseIf Trim(ojyR.Gasan) = "2" Then
                        ojyR.Kumak2 = ojyR.Kumak : ojyR.tKumak2 = ojyR.Kumak
                    End If
            End Select
            ' Only this branch stamps Symd with the admission date.
            ojyR.Symd = itR.Ibymd
        End If

    End Sub


End Class
