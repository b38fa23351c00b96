' Takes the line items in adR.jyR and decides, through a chain of code, flag and cutoff tests,
' which lines count. Counted lines add their amounts into the adR.hkR grid cell picked by their
' numeric hCode and mCode, and dropped lines are zeroed and passed to keySetting. Grid rows are
' then summed and rounded into adR.totR, bonCalculate runs on those totals, and its results are
' written back into grid row 20. Last, the per-date records are merged into the account record
' acR. naeyorkMerge must run first, totR must be initialized before summing, and row 20 must be
' filled before hkRecordMerge reads the grid.
Option Strict Off
Option Explicit On

Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexVarSetup.VarSetup
Imports pelnodexModCommon.modCommon
Imports pelnodexModels.vModels
Imports pelnodexModels.msModels
Imports ixdeRel.modCalculate
Imports pelnodexRefInterface.RefInterface

Partial Public Class clsCalculate
    ''' <summary>
    ''' Both records are ByRef: adR is rewritten in place (lines, grid, totals), and acR collects
    ''' the merged results.
    ''' </summary>
    Public Sub npBonCalculate(ByRef acR As accountCalculateRecord, ByRef adR As calculateDateRecord)
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim iHangmok As Integer
        Dim jCommon As Integer
        ' Holds drugMargin before rounding, so the exact sum survives both the rounding and the
        ' bonCalculate call.
        Dim wDrugTotalAmount As Double = 0

        Call naeyorkMerge(adR, acR.wjR)

        ' Only the totals are reset here; adR.hkR is not cleared, so the line loop adds onto
        ' whatever the grid already holds.
        adR.totR.Initialize()
        With adR.totR
            ' The msg4R values are copied only for this Weibgu/Yuhyung pair; otherwise those totR
            ' fields keep what Initialize left.
            If Trim(adR.jrR.Weibgu) = "2" And Trim(adR.jrR.Yuhyung) = "05" Then
                .bonGubun = adR.msg4R.bonGubun
                .admbonKumak = adR.msg4R.admbonKumak
                .admdmdKumak = adR.msg4R.admdmdKumak
                .admSpecialCode = Trim(adR.msg4R.admSpecialcode)
                .dmdRest = adR.msg4R.dmdRest
                .pregYn = adR.msg4R.pregYn
                .pregRest = adR.msg4R.pregRest
            End If
        End With

        ' Index 0 of jyR is never visited.
        For i = 1 To UBound(adR.jyR)
            With adR.jyR(i)
                ' Blank codes are skipped because, with Option Strict Off, the next two
                ' assignments convert the strings to Integer, so hCode and mCode must be numeric
                ' and within the grid bounds.
                If Trim(.hCode) = "" Or Trim(.mCode) = "" Then Continue For
                iHangmok = .hCode
                jCommon = .mCode

                ' These are string comparisons: a trimmed Gu of "1" or "2" passes, "3" does not.
                ' Such lines add only Kumak4 (for example Gu "2" with Kumak4 500 adds 500 to that
                ' cell's Kumak4), and their Kumak1–3 are neither summed nor zeroed.
                If Trim(.Gu) >= "1" And Trim(.Gu) < "3" And Trim(.hCode) <> "18" Then
                    adR.hkR(iHangmok, jCommon).Kumak4 = adR.hkR(iHangmok, jCommon).Kumak4 + .Kumak4

                ElseIf UCase(adR.swR.Tusukyn) = "Y" Then
                    ' Tusukyn lines are kept if any one of these conditions holds. The Ymd cutoffs
                    ' are compared as strings, which orders correctly only for fixed-width
                    ' eight-digit values.
                    If (iHangmok = 8 And jCommon = 5) Or
                            (Trim(adR.swR.Sw31) = "Y" And Trim(.Giwang) >= "1") Or
                            (Trim(.Gu) > "0") Or
                            (Trim(adR.jrR.Ymd) >= "20210401" And Trim(.hemoNot) = "1") Or
                            (Trim(adR.jrR.Ymd) >= "20210430" And Trim(.hCode) = "09" And
                            (Trim(.omCode) = "16" Or Trim(.omCode) = "17")) Then
                        ' mCode is rewritten to "02", but jCommon was captured earlier, so the
                        ' amounts still go to cell (8,5) while the line itself now shows "02".
                        If iHangmok = 8 And jCommon = 5 Then
                            .mCode = "02"
                        End If
                        adR.hkR(iHangmok, jCommon).Kumak1 = adR.hkR(iHangmok, jCommon).Kumak1 + .Kumak1
                        adR.hkR(iHangmok, jCommon).Kumak2 = adR.hkR(iHangmok, jCommon).Kumak2 + .Kumak2
                        adR.hkR(iHangmok, jCommon).Kumak3 = adR.hkR(iHangmok, jCommon).Kumak3 + .Kumak3
                        adR.hkR(iHangmok, jCommon).Kumak4 = adR.hkR(iHangmok, jCommon).Kumak4 + .Kumak4
                        If Trim(adR.jrR.Ymd) >= "20210430" And Trim(.hCode) = "09" And Trim(.omCode) = "16" Then
                            adR.totR.coronaKumak = adR.totR.coronaKumak + .Kumak1 + .Kumak2
                        End If
                    Else
                        ' Dropped Tusukyn lines lose their amounts and unit price before
                        ' keySetting sees them.
                        .Kumak1 = 0
                        .Kumak2 = 0
                        .Kumak3 = 0
                        .Kumak4 = 0
                        .Danga = 0
                        Call keySetting(adR.jyR(i))
                    End If
                ElseIf UCase(adR.swR.Npyn) = "Y" Then
                    ' Npyn lines qualify by hCode range, flags or cutoff-dated code pairs; the
                    ' Select below can still reject some of them.
                    If Trim(.hCode) <= "02" Or Trim(.hCode) = "18" Or Trim(.hCode) = "19" Or
                       (Trim(adR.jrR.Ymd) >= "20170313" And Trim(.TewonYak) = "1") Or
                       (Trim(adR.jrR.Ymd) >= "20190601" And
                       (Trim(.hCode) = "03" Or Trim(.hCode) = "04") And
                       (Trim(.Yakgu) = "3") And Trim(.Gasan) = "1") Or
                       (Trim(adR.jrR.Ymd) >= "20210401" And
                       ((Trim(.hCode) = "07" And Trim(.Yakgu) = "1") Or
                        (Trim(.ohCode) = "02" And Left(.omCode, 1) = "9"))) Or
                       (Trim(adR.jrR.Ymd) >= "20210430" And
                       (Trim(.hCode) = "09" And
                       (Trim(.omCode) = "16" Or Trim(.omCode) = "17"))) Then
                        Dim ohCode As String = Trim(.ohCode)
                        Dim omCode As String = Trim(.omCode)
                        ' Even a qualifying line jumps into the Else branch and is zeroed when
                        ' ohCode "01" has omCode "30"/"31" without either flag set, or has omCode
                        ' "81" before its cutoff.
                        Select Case ohCode
                            Case "01"
                                Select Case omCode
                                    Case "30", "31"
                                        If Not (Trim(.safeSupervision) = "1" Or Trim(.TewonYak) = "1") Then
                                            GoTo continueOn4
                                        End If
                                    Case "81"
                                        If Trim(adR.jrR.Ymd) < "20250701" Then
                                            GoTo continueOn4
                                        End If
                                End Select
                            Case Else

                        End Select
                        adR.hkR(iHangmok, jCommon).Kumak1 = adR.hkR(iHangmok, jCommon).Kumak1 + .Kumak1
                        adR.hkR(iHangmok, jCommon).Kumak2 = adR.hkR(iHangmok, jCommon).Kumak2 + .Kumak2
                        adR.hkR(iHangmok, jCommon).Kumak3 = adR.hkR(iHangmok, jCommon).Kumak3 + .Kumak3
                        adR.hkR(iHangmok, jCommon).Kumak4 = adR.hkR(iHangmok, jCommon).Kumak4 + .Kumak4
                        ' Only Kumak1 goes to tejangKumak, and it stays in the grid as well.
                        If (Trim(adR.jrR.Ymd) >= "20200301") And
                           (Trim(.Yakgu) > "2") And Trim(.Gasan) = "1" And
                           (Trim(.Wecode) = "99") Then
                            adR.totR.tejangKumak = adR.totR.tejangKumak + .Kumak1
                        End If
                        If Trim(adR.jrR.Ymd) >= "20210430" And Trim(.hCode) = "09" And Trim(.omCode) = "16" Then
                            adR.totR.coronaKumak = adR.totR.coronaKumak + .Kumak1 + .Kumak2
                        End If
                        ' For these hCode/Jy40 pairs the line is flagged notAmount and its
                        ' Kumak1+Kumak2 is also added to hideTuberKumak; the grid keeps the
                        ' amounts too.
                        Select Case Trim(.hCode)
                            Case "01"
                                Select Case Trim(.Jy40)
                                    Case "77"
                                        .notAmount = "1"
                                        adR.totR.hideTuberKumak = adR.totR.hideTuberKumak + .Kumak1 + .Kumak2
                                End Select
                            Case "02"
                                If Not (Trim(adR.jrR.Ymd) < "20220606") Then
                                    Select Case Trim(.Jy40)
                                        Case "43"
                                            .notAmount = "1"
                                            adR.totR.hideTuberKumak = adR.totR.hideTuberKumak + .Kumak1 + .Kumak2
                                    End Select
                                End If
                            Case "09"
                                Select Case Trim(.Jy40)
                                    Case "17"
                                        .notAmount = "1"
                                        adR.totR.hideTuberKumak = adR.totR.hideTuberKumak + .Kumak1 + .Kumak2
                                End Select
                        End Select
                    Else
continueOn4:
                        .Danga = 0
                        .Kumak = 0
                        .Kumak1 = 0
                        .Kumak2 = 0
                        .Kumak3 = 0
                        .Kumak4 = 0
                        Call keySetting(adR.jyR(i))
                    End If
                    ' Jy19 is cleared for every Npyn line, zeroed ones included, so a stale margin
                    ' never carries over.
                    .Jy19 = 0
                    If (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") _
                        And (Trim(.Gu) < "1") And (Trim(.Jy1) < "1") _
                        And (UCase(adR.swR.Sw1) <> "Y") And (UCase(adR.swR.Sahoiyn) <> "Y") _
                        And (UCase(adR.swR.Sw5) <> "Y") And (UCase(adR.swR.Sw18) <> "Y") _
                        And (UCase(adR.swR.Tusukyn) <> "Y") _
                        And Trim(.Yakgu) = "3" And Val(.Jy18) > 0 Then
                        ' The margin is Jy18 × Ilto × Chongto: for example, 10 × 3 × 7 = 210,
                        ' which is passed through RoundD and then added to drugMargin.
                        .Jy19 = RoundD(CDbl(.Jy18) * CDbl(.Ilto) * CDbl(.Chongto), 0, False, "")
                        adR.totR.drugMargin = adR.totR.drugMargin + .Jy19
                    End If
                End If
            End With
        Next

        With adR.totR
            ' Rows 1–16 feed Kumak1–4, row 17 feeds the A and u sums (u from Kumak5/6), and row 18
            ' feeds the B sums. Rows 19 and 20 are not summed, so the row 20 results written later
            ' are never counted back in.
            For iHangmok = 1 To 20
                For jCommon = 1 To 10
                    If iHangmok < 17 Then
                        .Kumak1 = .Kumak1 + adR.hkR(iHangmok, jCommon).Kumak1
                        .Kumak2 = .Kumak2 + adR.hkR(iHangmok, jCommon).Kumak2
                        .Kumak3 = .Kumak3 + adR.hkR(iHangmok, jCommon).Kumak3
                        .Kumak4 = .Kumak4 + adR.hkR(iHangmok, jCommon).Kumak4

                    ElseIf iHangmok = 17 Then
                        .AKumak1 = .AKumak1 + adR.hkR(iHangmok, jCommon).Kumak1
                        .AKumak2 = .AKumak2 + adR.hkR(iHangmok, jCommon).Kumak2
                        .uKumak1 = .uKumak1 + adR.hkR(iHangmok, jCommon).Kumak5
                        .uKumak2 = .uKumak2 + adR.hkR(iHangmok, jCommon).Kumak6

                    ElseIf iHangmok = 18 Then
                        .BKumak1 = .BKumak1 + adR.hkR(iHangmok, jCommon).Kumak1
                        .BKumak2 = .BKumak2 + adR.hkR(iHangmok, jCommon).Kumak2

                    End If
                Next
            Next

            ' Sikdae is read from cell (16,1), which is also already inside the Kumak1 total.
            If Trim(adR.jrR.Ymd) >= "20210401" Then .Sikdae = adR.hkR(16, 1).Kumak1

            ' In row 19, Kumak2 is cleared and Kumak1 is read as the gasan rate rather than being
            ' summed.
            adR.hkR(19, 1).Kumak2 = 0
            .gasanYul = adR.hkR(19, 1).Kumak1

            .aChongKumak = RoundD(.AKumak1 + .AKumak2, 0, True, "")
            .uChongKumak = RoundD(.uKumak1 + .uKumak2, 1, True, "-")
            .bChongKumak = RoundD(.BKumak1 + .BKumak2, 0, True, "")
            ' The unrounded corona sum is kept before the next line rounds it.
            .coronaChongKumak = .coronaKumak
            .coronaKumak = RoundD(.coronaKumak, 1, True, "-")
            .hideTuberKumak = RoundD(.hideTuberKumak, 1, True, "-")
            .chongKumak = .Kumak1 + .Kumak2
            .chongKumak = RoundD(.chongKumak, 1, True, "-")
            .Kumak3 = RoundD(.Kumak3, 1, True, "-")
            .Kumak4 = RoundD(.Kumak4, 1, True, "-")
            ' allChongKumak is built from the rounded parts; pChongKumak is not assigned in this
            ' method before this sum.
            .allChongKumak = .chongKumak + .Kumak3 + .Kumak4 + .aChongKumak + .bChongKumak + .pChongKumak
            .bhChongKumak = .chongKumak + .aChongKumak + .bChongKumak
            .bigupKumak = .Kumak4
            wDrugTotalAmount = .drugMargin
            .drugMargin = RoundD(.drugMargin, 1, True, "-")

            ' Row 20 is filled only after this call, partly from totR fields this method never
            ' sets itself, such as bonKumak, jangKumak and jiwonKumak.
            Call bonCalculate(adR.totR, adR.swR, adR.kbysR, acR.wjR, acR.itR,
                              adR.jrR.Weibgu, adR.jrR.Yuhyung, adR.jrR.Ymd, adR.jrR.Jy, adR.jrR.Gongsang,
                              adR.jrR.Chojae, adR.jrR.SaupKiho, adR.jrR.Saup, "0")
            .drugMargin = wDrugTotalAmount
            .bonIndex = "1"

            ' Row 20 columns 1–7 carry the summary back into the grid so that hkRecordMerge passes
            ' it on with the rest.
            adR.hkR(20, 1).Kumak1 = .chongKumak
            adR.hkR(20, 1).Kumak2 = .bonKumak
            adR.hkR(20, 1).Kumak3 = .chungKumak + .pChungKumak
            adR.hkR(20, 1).Kumak4 = .jangKumak

            adR.hkR(20, 2).Kumak1 = .Kumak3
            adR.hkR(20, 2).Kumak2 = .Kumak4
            adR.hkR(20, 2).Kumak3 = .aChongKumak
            adR.hkR(20, 2).Kumak4 = .bChongKumak
            adR.hkR(20, 2).Kumak5 = .bhChongKumak

            ' This repeats the allChongKumak expression on the same rounded values.
            adR.hkR(20, 3).Kumak1 = .chongKumak + .Kumak3 + .Kumak4 + .aChongKumak + .bChongKumak + .pChongKumak
            adR.hkR(20, 3).Kumak2 = .sBonKumak + .pBonKumak
            adR.hkR(20, 3).Kumak3 = .bChungKumak + .pBChungKumak
            adR.hkR(20, 3).Kumak4 = .jiwonKumak

            adR.hkR(20, 4).Kumak1 = .pregKumak
            adR.hkR(20, 4).Kumak2 = .pregBigup
            ' The exact drug margin is stored here, not the rounded one.
            adR.hkR(20, 4).Kumak3 = wDrugTotalAmount
            adR.hkR(20, 4).Kumak4 = .sChong


            adR.hkR(20, 5).Kumak1 = .bBonKumak
            adR.hkR(20, 5).Kumak2 = .satJinchal

            adR.hkR(20, 6).Kumak1 = .pChongKumak
            adR.hkR(20, 6).Kumak2 = .pBonKumak
            adR.hkR(20, 6).Kumak3 = .pChungKumak
            adR.hkR(20, 6).Kumak4 = .pBChungKumak

            adR.hkR(20, 7).Kumak1 = .ibwonKumak1
            adR.hkR(20, 7).Kumak2 = .ibwonKumak2

            ' adR.sntR is rebuilt only under these flags, with wIndex "2" for Tusukyn; otherwise
            ' adR.sntR is left as it is and only acR.sntR.bonIndex is set.
            If YONGSUTRUE Or (DETAILTRUE And Trim(adR.jrR.Weibgu) = "2") Then
                Dim wIndex As String = "1"
                If UCase(adR.swR.Tusukyn) = "Y" Then wIndex = "2"

                Call sntRecordSetting(adR.sntR, adR.totR, adR.swR, adR.jrR.Gongsang,
                                      acR.wjR.Jongbl, adR.jrR.Duty, adR.jrR.Chojae, wIndex)
            Else
                acR.sntR.bonIndex = "1"
            End If

            ' The merge must follow the row 20 writes, or the account grid would miss this date's
            ' summary.
            Call hkRecordMerge(acR.hkR, adR.hkR, acR.sntR, adR.totR, adR.jrR.Weibgu, adR.jrR.Yuhyung, adR.jrR.Ymd, adR.swR.Sw26, True)

            ' Per-code amounts are worked out only for Weibgu "2", and that happens before
            ' adR.sntR is merged into the account.
            If Trim(adR.jrR.Weibgu) = "2" Then
                Call codeBonCalculate(adR.jyR, adR.kbysR, adR.totR, adR.jrR.Weibgu,
                                      adR.jrR.Yuhyung, adR.jrR.Ymd, adR.swR.Nai, adR.swR.voucherTestWork, adR.jrR.Gongsang, acR.wjR.Jongbl,
                                      adR.swR.Hanbang, adR.sntR, "", acR.swR.roomException, acR.wjR.SaupKiho, "0", "")
            End If

            Call sntSubRecordMerge(acR.clR.Weibgu, acR.sntR, adR.sntR)
        End With

        ' treatmentAdd is called twice with the same lines, once into adR and once into acR, after
        ' the loop, so dropped lines are passed in their zeroed state.
        Call treatmentAdd(adR.jrR, adR.swR, adR.trR, adR.jyR, False, "0")
        Call treatmentAdd(adR.jrR, adR.swR, acR.trR, adR.jyR, False, "0")

        ' The disease entries go into both the per-date and the account lists.
        Call diseaseAdd(adR.dsR, adR.jsR)
        Call diseaseAdd(acR.dsR, adR.jsR)

        ' The totals are joined only after bonCalculate and the restore of drugMargin, so acR
        ' receives the final values.
        Call totalRecordJoin(acR.totR, adR.totR)

        ' The whole per-date record is appended to acR.adsR only for Weibgu "2".
        If Trim(adR.jrR.Weibgu) = "2" Then
            Call adRecordAdd(acR.adsR, adR)
        End If

    End Sub


End Class
