' Shared calculation helpers of the pricing code, reached as clsCalcModule.X, or as plain X where
' a file imports pelnodexModCommon.clsCalcModule. Dates are yyyyMMdd text throughout, so text
' comparison orders them by date.
Public Class clsCalcModule

    ' The part of the period Symd..Eymd that lies in the month yyyymm. For example 202404 with
    ' 20240315..20240510 gives 20240401..20240430, and with 20240410..20240420 gives the period
    ' itself.
    Public Shared Sub monthTermSeek(yyyymm As String, Symd As String, Eymd As String, ByRef fromYmd As String, ByRef toYmd As String)
        fromYmd = Left(yyyymm, 6) & "01"
        toYmd = Left(yyyymm, 6) & Format(Date.DaysInMonth(CInt(Left(yyyymm, 4)), CInt(Mid(yyyymm, 5, 2))), "00")
        If Trim(Symd) > fromYmd Then fromYmd = Trim(Symd)
        If Trim(Eymd) < toYmd Then toYmd = Trim(Eymd)
    End Sub

    ' The highest room class (bs_gubun, compared as a number) among the rooms in force on Ymd; ""
    ' when no room is.
    Public Shared Function getMaxBsGubun(Ymd As String) As String
        Return DpQueryFirst(Of String)(myCon, " SELECT MAX(CAST(bs_gubun AS UNSIGNED)) FROM bs WHERE bs_symd <= @Ymd AND bs_eymd >= @Ymd ",
                                       New With {Ymd}, "cs2002") & ""
    End Function

    ' Whether the site is a long-term-care or psychiatric hospital: its institution number has the
    ' class "28" or "29" in its third and fourth characters, the pair baseJumsuSeek tests too.
    Public Shared Function get요양정신병원(Saup As String) As Boolean
        Select Case Mid(Trim(WorkRecords(Saup).Yoyangno), 3, 2)
            Case "28", "29"
                Return True
        End Select
        Return False
    End Function

    ' The point value in force on Ymd, read as kibonRead reads price slot 114: code ZZZ91114
    ' (ZZZ92114 for a city and ZZZ93114 otherwise when WSREC.Local is "M"), the jk row (hjk for
    ' tHanbang) with the latest jk_ymd on or before Ymd, jk_ildanga for type 06, jk_jbdanga for 07
    ' and jk_bodanga for the rest. From 20250101 a long-term-care or psychiatric site uses slot 282
    ' instead, as kibonRead does. KiYs114 (the visit's own value) is returned when none is stored.
    Public Shared Function getJumdanga(Saup As String, Ymd As String, Yuhyung As String, KiYs114 As Double, Optional tHanbang As Boolean = False) As Double
        Dim Code As String = "ZZZ91"
        If UCase(WSREC.Local) = "M" Then Code = If(WSREC.CityYn, "ZZZ92", "ZZZ93")
        Code &= If(Trim(Ymd) >= "20250101" AndAlso get요양정신병원(Saup), "282", "114")
        Dim col As String = "jk_bodanga"
        Select Case Trim(Yuhyung)
            Case "06"
                col = "jk_ildanga"
            Case "07"
                col = "jk_jbdanga"
        End Select
        Dim jumDanga As Double = Val(DpQueryFirst(Of String)(myCon, " SELECT " & col & " FROM " & If(tHanbang, "hjk", "jk") &
                                                            " WHERE jk_code = @Code AND jk_ymd <= @Ymd ORDER BY jk_ymd DESC LIMIT 1 ",
                                                            New With {Code, Ymd}, "cs2002") & "")
        Return If(jumDanga = 0, KiYs114, jumDanga)
    End Function

    Friend Class YsFormulaRow
        Public Property Formula As String
        Public Property Fixed As Double
        Public Property BaseDose As Double
        Public Property YTime As String
        Public Property AddDose As Double
    End Class

    ' The dose formula of fee code ysCode in force on Ymd: the ysformula row of that kind with the
    ' latest yf_ymd on or before Ymd. Its fixed value, base dose, time flag and added dose go into
    ' the ByRef arguments, which ysFormulaCalculation takes in the same order. "" when the code has
    ' no formula; the arguments are then left as they are.
    Public Shared Function getYsFormula(kind As String, ysCode As String, Ymd As String, ByRef Fixed As Double, ByRef baseDose As Double,
                                        ByRef yTime As String, ByRef addDose As Double) As String
        Dim yf = DpQueryFirst(Of YsFormulaRow)(myCon, " SELECT yf_formula AS Formula, yf_fixed AS Fixed, yf_basedose AS BaseDose, yf_time AS YTime, yf_adddose AS AddDose " &
                                                     " FROM ysformula WHERE yf_kind = @kind AND yf_code = @ysCode AND yf_ymd <= @Ymd ORDER BY yf_ymd DESC LIMIT 1 ",
                                               New With {kind, ysCode, Ymd}, "cs2002")
        If yf Is Nothing Then Return ""
        Fixed = yf.Fixed
        baseDose = yf.BaseDose
        yTime = yf.YTime & ""
        addDose = yf.AddDose
        Return yf.Formula & ""
    End Function

    ' The patient's share of the COVID-19 medicines (covMedType "1" oral, "2" injection, types 04
    ' and 05). Codes whose own calculation leaves the patient no share pay none of them either:
    ' type 04 with Gongsang 1, 8 or 9 (all on the claim), 4 or 7 (veterans' agency), C, G or H;
    ' type 05 with Gongsang 4. Otherwise injections carry the 10 percent the type 04 calculation
    ' charges on covidInjKumak and oral medicines the 20 percent it charges on coronaKumak.
    Public Shared Function getCovBonPercent(Yuhyung As String, Gongsang As String, isInjection As Boolean) As Double
        Select Case Trim(Yuhyung)
            Case "04"
                Select Case UCase(Trim(Gongsang))
                    Case "1", "8", "9", "4", "7", "C", "G", "H"
                        Return 0
                End Select
            Case "05"
                If Trim(Gongsang) = "4" Then Return 0
        End Select
        Return If(isInjection, 0.1, 0.2)
    End Function

    ' Totals of the COVID-19 medicines for bonCalculateByYuhyung, which takes covMedChongKumak out
    ' of the visit total and adds it back with covMedBonKumak as the patient share.
    Public Shared Sub covKumakCalculate(ByRef totR As ixdeRelStructure.clsCalculateStructure.totalRecord, Yuhyung As String, Gongsang As String)
        totR.covMedKumak = RoundD(totR.covMedKumak, 1, True, "-")
        totR.covInjKumak = RoundD(totR.covInjKumak, 1, True, "-")
        totR.covMedChongKumak = totR.covMedKumak + totR.covInjKumak
        totR.covMedBonKumak = RoundD(totR.covMedKumak * getCovBonPercent(Yuhyung, Gongsang, False) +
                                     totR.covInjKumak * getCovBonPercent(Yuhyung, Gongsang, True), 1, True, "-")
    End Sub

    ' The claim statement item (ehCode) and sub-item (emCode) of a Western treatment line for the
    ' pre-check ("C" lines), from the line's own item and sub-item (ohCode, omCode) by the rules
    ' hmCodeReset applies to the claim grid: doctor-fee lines of item 02 with a sub-item 9x go to
    ' item 16, medicine (08), material (09) and chemotherapy (10, 11) sub-items are grouped,
    ' radiotherapy (12) splits on the first digit, item 13 goes to 04/07, and any other sub-item
    ' becomes its first digit ("35" gives "03"). The amounts and the other arguments are what the
    ' caller passes along with the line; they do not change the item.
    Public Shared Sub hmCodeSeek(Gubun As String, Ymd As String, Yuhyung As String, Gongsang As String,
                                 ByRef ohCode As String, ByRef omCode As String, ByRef ehCode As String, ByRef emCode As String,
                                 ByRef Kumak1 As Double, ByRef Kumak2 As Double, ByRef Kumak3 As Double, ByRef Kumak4 As Double,
                                 U100 As String, Yakgu As String, Gu As String, Gasan As String, sutakGu As String, yCode As String,
                                 LTCDRG As String, notWDRG As String, tewonYak As String,
                                 Sw23 As String, Sw5 As String, Sw18 As String, Npyn As String, Tusukyn As String,
                                 Optional npAddSuga As String = "", Optional infectSupervision As String = "", Optional safeSupervision As String = "",
                                 Optional npNot As String = "", Optional hemoNot As String = "", Optional flag1 As String = "N",
                                 Optional flag2 As Boolean = False, Optional flag3 As String = "0", Optional flag4 As String = "")
        Dim h As String = Trim(ohCode)
        Dim m As String = Trim(omCode)
        ehCode = h
        emCode = Format(Val(Left(m, 1)), "00")
        Select Case h
            Case "02"
                If Left(m, 1) = "9" Then
                    ehCode = "16"
                    emCode = If(m = "95", "02", "01")
                End If
            Case "08"
                If Trim(Yakgu) = "8" Then
                    emCode = "08"
                Else
                    Select Case m
                        Case "10", "11"
                            emCode = "01"
                        Case "20", "21", "51", "23"
                            emCode = "02"
                        Case "30", "31", "32"
                            emCode = "03"
                        Case "40", "41"
                            emCode = "04"
                        Case "29"
                            emCode = "05"
                    End Select
                End If
            Case "09"
                Select Case m
                    Case "10", "11", "12"
                        emCode = "01"
                    Case "20", "21", "22", "23", "24"
                        emCode = "02"
                    Case "30"
                        emCode = "03"
                End Select
            Case "10", "11"
                Select Case m
                    Case "10", "11", "12", "13", "14"
                        emCode = "01"
                    Case "20", "21", "22"
                        emCode = "02"
                End Select
            Case "12"
                emCode = If(Left(m, 1) = "2", "02", "01")
            Case "13"
                ehCode = "04"
                emCode = "07"
        End Select
    End Sub

    ' The Oriental-medicine twin of hmCodeSeek, by the rules of hmCodeResetH: item 02 with a
    ' sub-item 9x goes to item 16, item 03 sub-item 40 to 15/08, item 04 with Yakgu 8 to sub-item
    ' 08, and any other sub-item becomes its first digit.
    Public Shared Sub hmCodeSeekH(Gubun As String, Ymd As String, Yuhyung As String, Gongsang As String,
                                  ByRef ohCode As String, ByRef omCode As String, ByRef ehCode As String, ByRef emCode As String,
                                  ByRef Kumak1 As Double, ByRef Kumak2 As Double, ByRef Kumak3 As Double, ByRef Kumak4 As Double,
                                  U100 As String, Yakgu As String, Gu As String, Gasan As String, sutakGu As String, yCode As String,
                                  LTCDRG As String, notWDRG As String, tewonYak As String,
                                  Sw23 As String, Sw5 As String, Sw18 As String, Npyn As String, Tusukyn As String)
        Dim h As String = Trim(ohCode)
        Dim m As String = Trim(omCode)
        ehCode = h
        emCode = Format(Val(Left(m, 1)), "00")
        If h = "02" And Left(m, 1) = "9" Then
            ehCode = "16"
            emCode = If(m = "95", "02", "01")
        ElseIf h = "03" And m = "40" Then
            ehCode = "15"
            emCode = "08"
        ElseIf h = "04" And Trim(Yakgu) = "8" Then
            emCode = "08"
        End If
    End Sub

    Friend Class StayRow
        Public Property Ibymd As String
        Public Property Teymd As String
        Public Property Yuhyung As String
    End Class

    ' The same-day readmission index of a stay within the claim period Chungymd..Teymd, two
    ' flags: the first is "1" when another stay of the chart was discharged on this stay's
    ' admission day Ibymd, the second when another stay was admitted on its discharge day itTeymd.
    ' On such a day the rows of the two stays are told apart by their readmission mark (jr_rein,
    ' jy_etc28). Only stays with periods of the same Yuhyung count; when the day is shared only
    ' with a stay of another type, the index stays "00" and reInExIndex is "1" (not a readmission
    ' case), otherwise reInExIndex is "0".
    Public Shared Function reIbwonIndexSeek(Chart As String, Ibymd As String, itTeymd As String, Chungymd As String, Teymd As String,
                                            Yuhyung As String, ByRef reInExIndex As String) As String
        Dim inFlag As String = "0"
        Dim outFlag As String = "0"
        Dim otherType As Boolean = False
        reInExIndex = "0"
        Dim stays = DpQuery(Of StayRow)(myCon, " SELECT it_ibymd AS Ibymd, it_teymd AS Teymd, ch_yuhyung AS Yuhyung FROM it, ich " &
                                               " WHERE it_auto = ch_itauto AND it_chart = @Chart AND it_ibymd <> @Ibymd AND ch_dc <> '1' " &
                                               " AND ( it_teymd = @Ibymd OR it_ibymd = @itTeymd ) ",
                                        New With {Chart, Ibymd, itTeymd}, "cs2002")
        For Each st In stays
            Dim onIn As Boolean = Trim(st.Teymd) = Trim(Ibymd) AndAlso Trim(Ibymd) >= Trim(Chungymd)
            Dim onOut As Boolean = Trim(itTeymd) <> "" AndAlso Trim(st.Ibymd) = Trim(itTeymd) AndAlso (Trim(Teymd) = "" OrElse Trim(itTeymd) <= Trim(Teymd))
            If onIn Or onOut Then
                If Trim(st.Yuhyung) = Trim(Yuhyung) Then
                    If onIn Then inFlag = "1"
                    If onOut Then outFlag = "1"
                Else
                    otherType = True
                End If
            End If
        Next
        If inFlag & outFlag = "00" And otherType Then reInExIndex = "1"
        Return inFlag & outFlag
    End Function

    ' Veterans' reduction (Sw13 "Y" or "S", set from the patient's Wj12 grade): 60 percent ("Y")
    ' or 90 percent ("S") of the patient share is taken off and moved to jiwonKumak, which
    ' exemptKumak records, as the DRG calculation does inline. hyBonKumak and covidBonKumak are
    ' parts of bonKumak and keep the same proportion, since later steps move them out of bonKumak.
    ' The insurer claim, the agency claim and the p share are not changed.
    Public Shared Sub 보훈감면환자계산(Sw13 As String, 보훈감면환자 As String, ByRef bonKumak As Double, ByRef hyBonKumak As Double,
                                ByRef covidBonKumak As Double, ByRef jiwonKumak As Double, ByRef bChungKumak As Double,
                                ByRef pBonKumak As Double, ByRef pBChungKumak As Double, ByRef exemptKumak As Double,
                                Optional pTrue As Boolean = False)
        Dim rate As Double = If(UCase(Sw13) = "S", 0.9, 0.6)
        jiwonKumak = RoundD(bonKumak * rate, 1, True, "-")
        bonKumak = RoundD(bonKumak - jiwonKumak, 1, True, "-")
        hyBonKumak = hyBonKumak - RoundD(hyBonKumak * rate, 1, True, "-")
        covidBonKumak = covidBonKumak - RoundD(covidBonKumak * rate, 1, True, "-")
        exemptKumak = jiwonKumak
    End Sub

    ' Whether an exception entry for errorCode is stored for the patient (see modCommon.eelExist).
    Public Shared Function eelExist(Chart As String, Yuhyung As String, errorCode As String, Optional Jy As String = "", Optional ysCode As String = "") As Boolean
        Return modCommon.eelExist(Chart, Yuhyung, errorCode, Jy, ysCode)
    End Function

End Class
