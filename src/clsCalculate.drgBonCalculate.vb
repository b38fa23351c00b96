' Splits one date record's charges into patient, insurer and other shares, then merges the results
' into the account record acR. The line loop sums each jyR line into the hkR grid cell given by
' hCode and mCode and into totR counters. A package calculation runs on one qualifying date, and
' the grid is then folded into totR. Rates from kbysR.KiYs, chosen by Gongsang, Yuhyung, date and
' swR flags, set bonKumak, chungKumak and their companions. Dates are compared as text against
' eight-digit literals, which orders correctly only when the fields hold the same fixed-width
' digit form.
Imports Microsoft.VisualBasic.Strings
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModels.modelCalculate
Imports pelnodexModCommon.modCommon
Imports System.Math

Partial Public Class clsCalculate
    ''' <summary>
    ''' Both records are changed in place: adR gets its lines, grid and totR filled for this date,
    ''' and acR receives the merged results at the end. Later steps read fields that earlier steps
    ''' wrote, so the order of the blocks matters.
    ''' </summary>
    Public Sub drgBonCalculate(ByRef acR As accountCalculateRecord, ByRef adR As calculateDateRecord)
        Dim I As Integer = 0L
        Dim J As Integer = 0L
        ' Called first with the account's wjR, so the line loop below sees adR as it stands after
        ' this merge.
        naeyorkMerge(adR, acR.wjR)
        ' totR is cleared once per call, and every counter below is built with += from here, so
        ' skipping this would add this date onto stale totals.
        adR.totR.Initialize()
        Dim iH, iM As Integer
        Dim aJ As Double
        ' Index 0 of jyR is never visited. A blank hCode or mCode skips the whole line, including
        ' the bed block further down, and a non-numeric code makes CInt throw.
        For I = 1 To UBound(adR.jyR)
            With adR.jyR(I)
                If Trim(.hCode) = "" Or Trim(.mCode) = "" Then Continue For
                iH = CInt(.hCode)
                iM = CInt(.mCode)
                ' When swR.Sahoiyn is "Y", only lines whose hCode is 1 are accumulated. Other
                ' lines still reach the bed block at the end of the loop, which sits outside this
                ' If.
                If Not (UCase(Trim(adR.swR.Sahoiyn)) = "Y" And iH <> 1) Then
                    ' Reprices the line through drgDangaCalculate2024 before its amounts are read
                    ' below. This happens for an admission year of 2023 with a service year of
                    ' 2024 or later and Yakgu "1". The year tests compare four-character strings.
                    If Left(acR.itR.Ibymd, 4) = "2023" And Left(adR.jrR.Ymd, 4) >= "2024" And Trim(.Yakgu) = "1" Then Call drgDangaCalculate2024(adR.jyR(I), adR.jrR, acR.itR, adR.kbysR, False)
                    ' Gu A and B lines (Yuhyung 04 from 20140401 or 05 from 20140701) go to the
                    ' p50/p80 counters and to hkR columns Kumak7/Kumak8 instead of Kumak1/Kumak2.
                    ' The summation below can then total them separately, and such a line never
                    ' reaches the ordinary path.
                    If ((Trim(adR.jrR.Yuhyung) = "04" And CStr(Trim(adR.jrR.Ymd)) >= "20140401") Or (Trim(adR.jrR.Yuhyung) = "05" And CStr(Trim(adR.jrR.Ymd)) >= "20140701")) And (UCase(.Gu) = "A" Or UCase(.Gu) = "B") Then
                        Select Case UCase(.Gu)
                            Case "A"
                                adR.totR.p50Kumak1 += .Kumak1
                                adR.totR.p50Kumak2 += .Kumak2
                                adR.hkR(iH, iM).Kumak7 = adR.hkR(iH, iM).Kumak7 + .Kumak1 + .Kumak2
                            Case "B"
                                adR.totR.p80Kumak1 += .Kumak1
                                adR.totR.p80Kumak2 += .Kumak2
                                adR.hkR(iH, iM).Kumak8 = adR.hkR(iH, iM).Kumak8 + .Kumak1 + .Kumak2
                        End Select
                    ElseIf ((Trim(adR.jrR.Yuhyung) = "04") Or (Trim(adR.jrR.Yuhyung) = "05")) And (CStr(Trim(adR.jrR.Ymd)) >= "20180401") And (UCase(.Gu) = "D" Or UCase(.Gu) = "E") Then
                        Select Case UCase(.Gu)
                            Case "D"
                                adR.totR.p30Kumak1 += .Kumak1
                                adR.totR.p30Kumak2 += .Kumak2
                                adR.hkR(iH, iM).Kumak5 = adR.hkR(iH, iM).Kumak5 + .Kumak1 + .Kumak2
                            Case "E"
                                adR.totR.p90Kumak1 += .Kumak1
                                adR.totR.p90Kumak2 += .Kumak2
                                adR.hkR(iH, iM).Kumak6 = adR.hkR(iH, iM).Kumak6 + .Kumak1 + .Kumak2
                        End Select
                    Else
                        ' Every other accumulated line adds to the ordinary Kumak1/Kumak2 columns
                        ' of its cell.
                        adR.hkR(iH, iM).Kumak1 = adR.hkR(iH, iM).Kumak1 + .Kumak1
                        adR.hkR(iH, iM).Kumak2 = adR.hkR(iH, iM).Kumak2 + .Kumak2
                    End If
                    ' Kumak3 and Kumak4 are added for every accumulated line, whatever its Gu.
                    adR.hkR(iH, iM).Kumak3 = adR.hkR(iH, iM).Kumak3 + .Kumak3
                    adR.hkR(iH, iM).Kumak4 = adR.hkR(iH, iM).Kumak4 + .Kumak4
                    ' Only hCode 17 lines with Jy27 "1", on a Gongsang 4 or 7 record, carry their
                    ' own Kumak5/Kumak6 into the grid.
                    If iH = 17 And Trim(.Jy27) = "1" And (Trim(adR.jrR.Gongsang) = "4" Or Trim(adR.jrR.Gongsang) = "7") Then
                        adR.hkR(iH, iM).Kumak5 = adR.hkR(iH, iM).Kumak5 + .Kumak5
                        adR.hkR(iH, iM).Kumak6 = adR.hkR(iH, iM).Kumak6 + .Kumak6
                    End If
                    ' Gu values that sort before "1" as strings, such as "0", select this block;
                    ' letters like "A" and the digit "2" sort after "1" and are excluded. Each
                    ' test inside is separate, so a line adds its Kumak to drKumak once for every
                    ' test it meets.
                    If Trim(.Gu) < "1" Then
                        If Trim(adR.jrR.Ymd) >= "20090701" And Trim(.Jy14) = "1" Then
                            adR.totR.drKumak = adR.totR.drKumak + .Kumak
                        End If
                        If Trim(adR.jrR.Ymd) >= "20131213" And Trim(.hCode) = "09" And Trim(.Jy40) = "31" Then
                            adR.totR.drKumak = adR.totR.drKumak + .Kumak
                        End If
                        ' From 20140901 the hCode 02 / mCode 01 line splits by bedGubun. With
                        ' drgAddSuga "1", bedGubun "1" adds only the base amount, and "2" or "3"
                        ' also add drgAddIbwonKumak to a room counter and set bedIndex "1". Any
                        ' other bedGubun adds Kumak to drKumak. Without drgAddSuga "1", only
                        ' bedGubun "1" adds the base amount.
                        If Trim(adR.jrR.Ymd) >= "20140901" And Trim(.hCode) = "02" And Trim(.mCode) = "01" Then
                            If Trim(.drgAddSuga) = "1" Then
                                Select Case Trim(.bedGubun)
                                    Case "1"
                                        adR.totR.drgBaseIbwonKumak = adR.totR.drgBaseIbwonKumak + .drgBaseIbwonKumak '일당1인실 입원료
                                    Case "2"
                                        adR.totR.drgBaseIbwonKumak = adR.totR.drgBaseIbwonKumak + .drgBaseIbwonKumak
                                        adR.totR.ibwon2RoomKumak = adR.totR.ibwon2RoomKumak + .drgAddIbwonKumak
                                        .bedIndex = "1"
                                    Case "3"
                                        adR.totR.drgBaseIbwonKumak = adR.totR.drgBaseIbwonKumak + .drgBaseIbwonKumak
                                        adR.totR.ibwon3RoomKumak = adR.totR.ibwon3RoomKumak + .drgAddIbwonKumak
                                        .bedIndex = "1"
                                    Case Else
                                        adR.totR.drKumak = adR.totR.drKumak + .Kumak
                                End Select
                            Else
                                Select Case Trim(.bedGubun)
                                    Case "1"
                                        adR.totR.drgBaseIbwonKumak = adR.totR.drgBaseIbwonKumak + .drgBaseIbwonKumak
                                End Select
                            End If
                        End If
                        ' From 20210430, an ADD line with hCode 09 and omCode 16 is collected in
                        ' coronaKumak as Kumak1 + Kumak2 instead of drKumak. This keeps it out of
                        ' the rate-based shares, and the fixed 0.2 fraction applied later covers
                        ' it instead.
                        If Trim(adR.jrR.Ymd) >= "20141101" And Trim(.drgGubun) = "ADD" And Trim(.drgAddSuga) = "1" Then
                            If Trim(adR.jrR.Ymd) >= "20210430" And Trim(.hCode) = "09" And Trim(.omCode) = "16" Then
                                adR.totR.coronaKumak = adR.totR.coronaKumak + .Kumak1 + .Kumak2
                            Else
                                adR.totR.drKumak = adR.totR.drKumak + .Kumak
                            End If
                        End If
                        If Trim(adR.jrR.Ymd) >= "20150101" And Trim(.drgGubun) = "ANE" And Trim(.drgAddSuga) = "1" Then
                            adR.totR.drKumak = adR.totR.drKumak + .Kumak
                        End If
                        ' This test and the next compare the admission date Ibymd, not the service
                        ' date. Every date of a stay admitted on or after the cut-off therefore
                        ' qualifies.
                        If Trim(acR.itR.Ibymd) >= "20150130" And Trim(.drgGubun) = "COP" And Trim(.drgAddSuga) = "1" Then
                            adR.totR.drKumak = adR.totR.drKumak + .Kumak
                        End If
                        If Trim(acR.itR.Ibymd) >= "20160701" And Trim(.drgGubun) = "PCA" And Trim(.drgAddSuga) = "1" Then
                            adR.totR.drKumak = adR.totR.drKumak + .Kumak
                        End If
                        ' Lines with drgAddSuga "1" whose drgGubun is in this list add Kumak to
                        ' drKumak. UCase makes the match case-insensitive, but unlike the tests
                        ' above the code is not trimmed.
                        If Trim(.drgAddSuga) = "1" Then '수가적용
                            Select Case UCase(.drgGubun)
                                Case "SAF", "TRS", "NIG", "NNC", "INF", "CHL", "EDU", "EVA", "HIG", "HOS", "NUR", "POL", "RRS", "WON"
                                    adR.totR.drKumak = adR.totR.drKumak + .Kumak
                            End Select
                        End If
                    End If
                    ' Sets a totR flag for any hCode 08 line with Jy40 "24", whatever its Gu;
                    ' nothing in this loop clears it.
                    If Trim(.hCode) = "08" And Trim(.Jy40) = "24" Then adR.totR.drgJaeryoAdd = True
                    Select Case Trim(.hCode)
                        Case "01"
                            ' hCode 01 lines with Jy40 "77" are marked notAmount "1" and summed
                            ' into hideTuberKumak. That total is later taken out of drKumak while
                            ' shares are applied and put back afterwards.
                            Select Case Trim(.Jy40)
                                Case "77"
                                    .notAmount = "1"
                                    adR.totR.hideTuberKumak = adR.totR.hideTuberKumak + .Kumak1 + .Kumak2
                            End Select
                    End Select
                End If
                ' Runs for every line with non-blank codes, even those skipped by the Sahoiyn
                ' test. ib1Kumak and ib2Kumak are assigned, not added, so the last matching line
                ' in jyR wins. A bsGubun other than 1, 2 or 3 only copies bedGubun.
                If Trim(.hCode) = "02" And Left(.Jy40, 1) <> "9" And Trim(.Gu) = "2" Then
                    .bedGubun = adR.swR.bsGubun
                    Select Case Trim(adR.swR.bsGubun)
                        Case "1"
                            adR.totR.ib1Kumak = .Kumak4
                        Case "2", "3"
                            adR.totR.ib2Kumak = .Kumak4
                    End Select
                End If
            End With
        Next I
        ' Gongsang E and F are rewritten to "0" on adR.jrR itself for dates before 20090401. Every
        ' later Gongsang test, and the records merged into acR, see "0".
        If Trim(adR.jrR.Ymd) < "20090401" And (UCase(adR.jrR.Gongsang) = "E" Or UCase(adR.jrR.Gongsang) = "F") Then adR.jrR.Gongsang = "0"
        ' The package calculation runs on a single matching date. For Yuhyung 04 admissions from
        ' 20120701 it is the date equal to Teymd; otherwise it is the date equal to the admission
        ' date Ibymd. All other dates skip it.
        If Trim(acR.itR.Ibymd) >= "20120701" And Trim(adR.jrR.Yuhyung) = "04" Then
            If Trim(acR.itR.Teymd) = Trim(adR.jrR.Ymd) Then
                ' Passes the account-level acR.totR.drgBaseIbwonKumak, not this date's adR.totR
                ' value gathered in the loop.
                Call drgCalculate20120701(adR, acR.wjR, acR.itR, (YONGSUTRUE Or DETAILTRUE), acR.totR.drgBaseIbwonKumak)
            End If
        Else
            If Trim(acR.itR.Ibymd) = Trim(adR.jrR.Ymd) Then
                Call drgCalculate(adR, acR.itR)
            End If
        End If
        With adR.totR
            .bonIndex = "3" 'dRG 계산
            ' Rows 1 to 16 feed Kumak1-4 and the percent-group totals, row 17 feeds AKumak and
            ' uKumak, and row 18 feeds BKumak. Rows 19 and 20 are not summed, since row 19 holds
            ' gasanYul and row 20 receives this method's results. Values are added onto whatever
            ' totR holds after the package call.
            For I = 1 To 20
                For J = 1 To 10
                    If I < 17 Then
                        .Kumak1 += adR.hkR(I, J).Kumak1
                        .Kumak2 += adR.hkR(I, J).Kumak2
                        .Kumak3 += adR.hkR(I, J).Kumak3
                        .Kumak4 += adR.hkR(I, J).Kumak4
                        ' Uses the same Yuhyung/date test as the loop, so the p50/p80 totals match
                        ' the columns the loop filled. p30/p90 are nested inside it, and 20180401
                        ' is later than both 2014 cut-offs.
                        If (Trim(adR.jrR.Yuhyung) = "04" And CStr(Trim(adR.jrR.Ymd)) >= "20140401") Or (Trim(adR.jrR.Yuhyung) = "05" And CStr(Trim(adR.jrR.Ymd)) >= "20140701") Then
                            .p50ChongKumak += adR.hkR(I, J).Kumak7
                            .p80ChongKumak += adR.hkR(I, J).Kumak8
                            If ((Trim(adR.jrR.Yuhyung) = "04") Or (Trim(adR.jrR.Yuhyung) = "05")) And (CStr(Trim(adR.jrR.Ymd)) >= "20180401") Then
                                .p30ChongKumak += adR.hkR(I, J).Kumak5
                                .p90ChongKumak += adR.hkR(I, J).Kumak6
                            End If
                        End If
                    ElseIf I = 17 Then
                        .AKumak1 += adR.hkR(I, J).Kumak1
                        .AKumak2 += adR.hkR(I, J).Kumak2
                        .uKumak1 += adR.hkR(I, J).Kumak5
                        .uKumak2 += adR.hkR(I, J).Kumak6
                    ElseIf I = 18 Then
                        .BKumak1 += adR.hkR(I, J).Kumak1
                        .BKumak2 += adR.hkR(I, J).Kumak2
                    End If
                Next J
            Next I
            ' For Yuhyung 04 from 20080101, Sikdae is row 16 column 1 plus column 2, and
            ' gasanSikdae is column 2 alone: 10000 and 2000 give Sikdae 12000 and gasanSikdae
            ' 2000. Between 20060101 and 20080101 only gasanSikdae is set; other types leave both
            ' untouched.
            If Trim(adR.jrR.Yuhyung) = "04" And CStr(Trim(adR.jrR.Ymd)) >= "20060101" Then
                If CStr(Trim(adR.jrR.Ymd)) >= "20080101" Then
                    .Sikdae = adR.hkR(16, 1).Kumak1 + adR.hkR(16, 2).Kumak1
                    .gasanSikdae = adR.hkR(16, 2).Kumak1
                Else
                    .gasanSikdae = adR.hkR(16, 2).Kumak1
                End If
            End If
            ' Row 19's Kumak2 is cleared and its Kumak1 copied to gasanYul; row 19 plays no other
            ' part in the sums.
            adR.hkR(19, 1).Kumak2 = 0.0#
            .gasanYul = adR.hkR(19, 1).Kumak1
            ' These totals are rounded before the Gongsang 4 and 7 branches below multiply
            ' aChongKumak - uChongKumak + bChongKumak by KiYs(265).
            .aChongKumak = modCommon.RoundD(.aChongKumak, 0, True, "")
            .uChongKumak = modCommon.RoundD(.uChongKumak, 1, True, "")
            .bChongKumak = modCommon.RoundD(.bChongKumak, 0, True, "")
            .hideTuberKumak = modCommon.RoundD(.hideTuberKumak, 1, True, "-")
            ' pBonCalcuate works on totR for the percent groups, under the same Yuhyung/date test
            ' as their summation, before any rate-based share is added below.
            If (Trim(adR.jrR.Yuhyung) = "04" And CStr(Trim(adR.jrR.Ymd)) >= "20140401") Or (Trim(adR.jrR.Yuhyung) = "05" And CStr(Trim(adR.jrR.Ymd)) >= "20140701") Then
                Call pBonCalcuate(adR.totR, adR.jrR.Ymd, adR.jrR.Yuhyung, adR.jrR.Gongsang, adR.kbysR, False, 0)
            End If
            ' MRI amounts come from row 12 column 1 and are forced to zero from 20100701, so the
            ' MRI share block below acts only for earlier dates.
            .MRI1 = adR.hkR(12, 1).Kumak1
            .MRI2 = adR.hkR(12, 1).Kumak2
            If CStr(Trim(adR.jrR.Ymd)) >= "20100701" Then
                .MRI1 = 0
                .MRI2 = 0
            End If
            .MRIKumak = .MRI1 + .MRI2
            ' Room amounts are computed only from 20190701 when WSREC.Local is "M" and the
            ' workplace's kSetup4 is not "Y"; CInt on jrR.Saup throws if it is not numeric. Total
            ' and patient share are kept apart so later branches can add or remove the room part.
            If CStr(Trim(adR.jrR.Ymd)) >= "20190701" And UCase(WSREC.Local) = "M" And UCase(WorkRecords(CInt(adR.jrR.Saup)).kSetup4) <> "Y" Then
                .ibwonRoomChongKumak = .ibwon2RoomKumak + .ibwon3RoomKumak +
                                   .ibwon2RoomKumak1 + .ibwon3RoomKumak1 +
                                   .ibwon2RoomKumak2 + .ibwon3RoomKumak2 +
                                   .ibwon2RoomKumakNP + .ibwon3RoomKumakNP
                ' With roomException, the NP amounts count toward the room total but not the
                ' share. Otherwise, 50000 in ibwon2RoomKumak and 30000 in ibwon3RoomKumak, with
                ' the rest zero, give 50000 × 0.4 + 30000 × 0.3 = 29000.
                If acR.swR.roomException = True Then
                    .ibwonRoomBonKumak = (.ibwon2RoomKumak + .ibwon2RoomKumak1 + .ibwon2RoomKumak2) * 0.4 + (.ibwon3RoomKumak + .ibwon3RoomKumak1 + .ibwon3RoomKumak2) * 0.3
                Else
                    .ibwonRoomBonKumak = (.ibwon2RoomKumak + .ibwon2RoomKumakNP) * 0.4 + (.ibwon3RoomKumak + .ibwon3RoomKumakNP) * 0.3 +
                                   (.ibwon2RoomKumak1) * 0.45 + (.ibwon3RoomKumak1) * 0.35 +
                                   (.ibwon2RoomKumak2) * 0.5 + (.ibwon3RoomKumak2) * 0.4
                End If
            End If
            .Kumak3 = modCommon.RoundD(.Kumak3, 1, True, "-")
            .Kumak4 = modCommon.RoundD(.Kumak4, 1, True, "-")
            ' bigupKumak takes Kumak4 after its RoundD call.
            .bigupKumak = .Kumak4
            ' Applies only to Yuhyung 04 before 20100701 with MRI amounts. MRI2 is raised by
            ' KiYs(1) percent (10000 with KiYs(1) of 20 adds 2000). One rate is then applied to
            ' the whole MRI amount and stored in ctPercent, chosen by the first match in the order
            ' Sw6 S, Sw6 Y, Sw3 S, Gongsang E/F, else KiYs(3).
            If .MRIKumak > 0 And Trim(adR.jrR.Yuhyung) = "04" And CStr(Trim(adR.jrR.Ymd)) < "20100701" Then
                If .MRI2 > 0 Then
                    .MRI2 = .MRI2 + modCommon.RoundD(.MRI2 * (adR.kbysR.KiYs(1) / 100), 0, True, "")
                End If
                .MRIKumak = .MRI1 + .MRI2 : .MRIKumak = modCommon.RoundD(.MRIKumak, 0, True, "-")
                If CStr(Trim(adR.jrR.Ymd)) >= "20091201" And UCase(adR.swR.Sw6) = "S" Then
                    .bonKumak = .bonKumak + (.MRIKumak * (adR.kbysR.KiYs(110) / 100))
                    .ctPercent = adR.kbysR.KiYs(110) / 100
                ElseIf UCase(adR.swR.Sw6) = "Y" Then
                    .bonKumak = .bonKumak + (.MRIKumak * (adR.kbysR.KiYs(197) / 100))
                    .ctPercent = adR.kbysR.KiYs(197) / 100
                ElseIf CStr(Trim(adR.jrR.Ymd)) >= "20090701" And UCase(adR.swR.Sw3) = "S" Then
                    .bonKumak = .bonKumak + (.MRIKumak * (adR.kbysR.KiYs(68) / 100))
                    .ctPercent = adR.kbysR.KiYs(68) / 100
                Else
                    If CStr(Trim(adR.jrR.Yuhyung)) = "04" And CStr(Trim(adR.jrR.Ymd)) >= "20090401" And (UCase(adR.jrR.Gongsang) = "E" Or UCase(adR.jrR.Gongsang) = "F") Then
                        .bonKumak = .bonKumak + (.MRIKumak * (adR.kbysR.KiYs(199) / 100))
                        .ctPercent = adR.kbysR.KiYs(199) / 100
                    Else
                        .bonKumak = .bonKumak + (.MRIKumak * (adR.kbysR.KiYs(3) / 100))
                        .ctPercent = adR.kbysR.KiYs(3) / 100
                    End If
                End If
                .chongKumak = .chongKumak + .MRIKumak
            End If
            ' hideTuberKumak is taken out of drKumak so none of the drKumak rates below apply to
            ' it. It is added back once the shares are set.
            If .hideTuberKumak > 0 Then .drKumak = .drKumak - .hideTuberKumak
            ' Covers Gongsang E/F on Yuhyung 04 from 20090401; each KiYs entry is a percentage
            ' divided by 100, so 20 means 0.2 of the base. The first sub-branch (Sw4, Sw9 or Sw38
            ' "Y", or Sw37 "S") resets bonPercent to 0. It charges drKumak only when Sw9 is "Y"
            ' and Sw8 is neither F005 nor F027.
            If ((Trim(adR.jrR.Yuhyung) = "04" And CStr(Trim(adR.jrR.Ymd)) >= "20090401") And (UCase(adR.jrR.Gongsang) = "E" Or UCase(adR.jrR.Gongsang) = "F")) Then
                If UCase(adR.swR.Sw4) = "Y" Or UCase(adR.swR.Sw9) = "Y" Or UCase(adR.swR.Sw38) = "Y" Or UCase(adR.swR.Sw37) = "S" Then
                    .bonPercent = 0.0#
                    If UCase(adR.swR.Sw9) = "Y" And CStr(Trim(adR.swR.Sw8)) <> "F005" And CStr(Trim(adR.swR.Sw8)) <> "F027" Then
                        .bonKumak = .bonKumak + (.drKumak * (adR.kbysR.KiYs(220) / 100))
                        .bonPercent = adR.kbysR.KiYs(220) / 100
                    End If
                    '일당제에 대해서 입원식대 (전문병원에서 요양기관가산)
                    .bonKumak = .bonKumak + ((.Sikdae - .gasanKumak) * (adR.kbysR.KiYs(8) / 100))
                    ' The corona amount gets the fixed 0.2 fraction, not a KiYs rate: 50000 adds
                    ' 10000.
                    If .coronaKumak > 0 Then
                        .bonKumak += .coronaKumak * 0.2
                    End If
                    ' drgSikdaeBon subtracts gasanKumak while dietBon subtracts gasanSikdae, so
                    ' the two figures differ whenever those fields differ.
                    .drgSikdaeBon = ((.Sikdae - .gasanKumak) * (adR.kbysR.KiYs(8) / 100))
                    .dietBon = modCommon.RoundD(((.Sikdae - .gasanSikdae) * (adR.kbysR.KiYs(8) / 100)), 0, True, "")
                    .dietChung = .Sikdae - .dietBon
                    .ctPercent = .bonPercent
                    .dietPercent = (adR.kbysR.KiYs(8) / 100)
                    .dietGPercent = 0
                ElseIf UCase(adR.jrR.Gongsang) = "E" Then
                    If UCase(adR.swR.Sw9) = "S" Then
                        Select Case UCase(adR.swR.Sw8)
                            Case "F019"
                                .bonPercent = 0
                            Case "F020"
                                .bonKumak = .bonKumak + (.drKumak * 0.03)
                                .bonPercent = 0.03
                        End Select
                        .ctPercent = .bonPercent
                    ElseIf CStr(Trim(adR.jrR.Ymd)) >= "20091201" And UCase(adR.swR.Sw6) = "S" Then
                        .bonKumak = .bonKumak + (.drKumak * (adR.kbysR.KiYs(110) / 100))
                        .bonPercent = adR.kbysR.KiYs(110) / 100
                        .ctPercent = .bonPercent
                    ElseIf UCase(adR.swR.Sw6) = "Y" Then
                        .bonKumak = .bonKumak + (.drKumak * (adR.kbysR.KiYs(197) / 100))
                        .bonPercent = adR.kbysR.KiYs(197) / 100
                        .ctPercent = .bonPercent
                    ElseIf CStr(Trim(adR.jrR.Ymd)) >= "20090701" And UCase(adR.swR.Sw3) = "S" Then
                        .bonKumak = .bonKumak + (.drKumak * (adR.kbysR.KiYs(68) / 100))
                        .bonPercent = adR.kbysR.KiYs(68) / 100
                        .ctPercent = .bonPercent
                    ElseIf UCase(adR.swR.Sw37) = "Y" Then
                        If CStr(Trim(adR.jrR.Ymd)) >= "20250101" Then
                            .bonPercent = 0
                        Else
                            .bonKumak = .bonKumak + (.drKumak * (adR.kbysR.KiYs(275) / 100))
                            .bonPercent = adR.kbysR.KiYs(275) / 100
                        End If
                        .ctPercent = .bonPercent
                    Else
                        .bonKumak = .bonKumak + (.drKumak * (adR.kbysR.KiYs(199) / 100)) '전문병원 0.30
                        .bonPercent = adR.kbysR.KiYs(199) / 100
                        .ctPercent = .bonPercent
                    End If
                    '일당제에 대해서 입원식대
                    .bonKumak = .bonKumak + ((.Sikdae - .gasanSikdae) * (adR.kbysR.KiYs(8) / 100))
                    If .coronaKumak > 0 Then
                        .bonKumak += .coronaKumak * 0.2
                    End If
                    .drgSikdaeBon = ((.Sikdae - .gasanKumak) * (adR.kbysR.KiYs(8) / 100))
                    .dietBon = modCommon.RoundD(((.Sikdae - .gasanSikdae) * (adR.kbysR.KiYs(8) / 100)), 0, True, "")
                    .dietChung = .Sikdae - .dietBon
                    .dietPercent = (adR.kbysR.KiYs(8) / 100)
                    .dietGPercent = 0
                ElseIf UCase(adR.jrR.Gongsang) = "F" Then
                    .jangKumak = .bonKumak
                    If UCase(adR.swR.Sw9) = "S" Then
                        Select Case UCase(adR.swR.Sw8)
                            Case "F019"
                                .bonPercent = 0
                            Case "F020"
                                .jangKumak = .jangKumak + (.drKumak * 0.03)
                                .bonPercent = 0.03
                        End Select
                        .ctPercent = .bonPercent
                    ElseIf CStr(Trim(adR.jrR.Ymd)) >= "20091201" And UCase(adR.swR.Sw6) = "S" Then
                        .jangKumak = .jangKumak + (.drKumak * (adR.kbysR.KiYs(110) / 100))
                        .bonPercent = adR.kbysR.KiYs(110) / 100
                        .ctPercent = .bonPercent
                    ElseIf UCase(adR.swR.Sw6) = "Y" Then
                        .jangKumak = .jangKumak + (.drKumak * (adR.kbysR.KiYs(197) / 100))
                        .bonPercent = adR.kbysR.KiYs(197) / 100
                        .ctPercent = .bonPercent
                    ElseIf CStr(Trim(adR.jrR.Ymd)) >= "20090701" And UCase(adR.swR.Sw3) = "S" Then
                        .jangKumak = .jangKumak + (.drKumak * (adR.kbysR.KiYs(68) / 100))
                        .bonPercent = adR.kbysR.KiYs(68) / 100
                        .ctPercent = .bonPercent
                    ElseIf UCase(adR.swR.Sw37) = "Y" Then
                        If CStr(Trim(adR.jrR.Ymd)) >= "20250101" Then
                            .bonPercent = 0
                        Else
                            .jangKumak = .jangKumak + (.drKumak * (adR.kbysR.KiYs(275) / 100))
                            .bonPercent = adR.kbysR.KiYs(275) / 100
                        End If
                        .ctPercent = .bonPercent
                    Else
                        .jangKumak = .jangKumak + (.drKumak * (adR.kbysR.KiYs(199) / 100)) '전문병원 0.30
                        .bonPercent = adR.kbysR.KiYs(199) / 100
                        .ctPercent = .bonPercent
                    End If
                    '일당제에 대해서 입원식대
                    .bonKumak = ((.Sikdae - .gasanSikdae) * (adR.kbysR.KiYs(8) / 100))
                    If .coronaKumak > 0 Then
                        ' For F the corona fraction also goes to jangKumak rather than bonKumak.
                        .jangKumak += .coronaKumak * 0.2
                    End If
                    .drgSikdaeBon = ((.Sikdae - .gasanKumak) * (adR.kbysR.KiYs(8) / 100))
                    .dietBon = modCommon.RoundD(((.Sikdae - .gasanSikdae) * (adR.kbysR.KiYs(8) / 100)), 0, True, "")
                    .dietChung = .Sikdae - .dietBon
                    .dietPercent = (adR.kbysR.KiYs(8) / 100)
                    .dietGPercent = 0
                End If
            ElseIf UCase(adR.swR.Sw4) = "Y" Or UCase(adR.swR.Sw9) = "Y" Or UCase(adR.swR.Sw38) = "Y" Then
                If CStr(Trim(adR.jrR.Ymd)) >= "20080101" Then
                    If UCase(adR.swR.Sw9) = "Y" And CStr(Trim(adR.swR.Sw8)) <> "F005" _
                    And CStr(Trim(adR.swR.Sw8)) <> "F027" Then
                        .bonKumak = .bonKumak + (.drKumak * (adR.kbysR.KiYs(220) / 100))
                        .bonPercent = adR.kbysR.KiYs(220) / 100
                    End If
                    .bonKumak = .bonKumak + (.Sikdae * (adR.kbysR.KiYs(219) / 100))
                    .drgSikdaeBon = ((.Sikdae) * (adR.kbysR.KiYs(219) / 100))
                    .dietBon = modCommon.RoundD(((.Sikdae) * (adR.kbysR.KiYs(219) / 100)), 0, True, "")
                    .dietChung = .Sikdae - .dietBon
                    .dietPercent = (adR.kbysR.KiYs(219) / 100)
                    .dietGPercent = .dietPercent
                Else
                    .bonKumak = .bonKumak + (.gasanSikdae * (adR.kbysR.KiYs(214) / 100))
                    .drgSikdaeBon = ((.gasanSikdae) * (adR.kbysR.KiYs(214) / 100))
                    .dietBon = modCommon.RoundD(((.gasanSikdae) * (adR.kbysR.KiYs(214) / 100)), 0, True, "")
                    .dietChung = .gasanSikdae - .dietBon
                    .dietPercent = 0
                    .dietGPercent = (adR.kbysR.KiYs(214) / 100)
                End If
                If .coronaKumak > 0 Then
                    .bonKumak += .coronaKumak * 0.2
                End If
                .ctPercent = .bonPercent
            ElseIf UCase(adR.swR.Sw37) = "Y" Then
                If CStr(Trim(adR.jrR.Ymd)) >= "20250101" Then
                    .bonKumak = .bonKumak + ((.Sikdae) * (adR.kbysR.KiYs(219) / 100))
                    If .coronaKumak > 0 Then
                        .bonKumak += .coronaKumak * 0.2
                    End If
                    .bonPercent = 0
                Else
                    .bonKumak = .bonKumak + (.drKumak * (adR.kbysR.KiYs(275) / 100)) +
                            ((.Sikdae) * (adR.kbysR.KiYs(219) / 100))
                    If .coronaKumak > 0 Then
                        .bonKumak += .coronaKumak * 0.2
                    End If
                    .bonPercent = (adR.kbysR.KiYs(275) / 100)
                End If
                .ctPercent = .bonPercent
                .drgSikdaeBon = ((.Sikdae) * (adR.kbysR.KiYs(219) / 100))
                .dietBon = modCommon.RoundD(((.Sikdae) * (adR.kbysR.KiYs(219) / 100)), 0, True, "")
                .dietChung = .Sikdae - .dietBon
                .dietPercent = (adR.kbysR.KiYs(219) / 100)
                .dietGPercent = .dietPercent
            ElseIf UCase(adR.swR.Sw9) = "S" Then
                .bonKumak = .bonKumak + (.drKumak * (0.05)) +
                            ((.Sikdae) * (adR.kbysR.KiYs(219) / 100))
                If .coronaKumak > 0 Then
                    .bonKumak += .coronaKumak * 0.2
                End If
                .drgSikdaeBon = ((.Sikdae) * (adR.kbysR.KiYs(219) / 100))
                .bonPercent = 0.05
                .ctPercent = .bonPercent
                .dietBon = modCommon.RoundD(((.Sikdae) * (adR.kbysR.KiYs(219) / 100)), 0, True, "")
                .dietChung = .Sikdae - .dietBon
                .dietPercent = (adR.kbysR.KiYs(219) / 100)
                .dietGPercent = .dietPercent
            ElseIf CStr(Trim(adR.jrR.Ymd)) >= "20091201" And UCase(adR.swR.Sw6) = "S" Then
                .bonKumak = .bonKumak + (.drKumak * (adR.kbysR.KiYs(110) / 100)) +
                            ((.Sikdae) * (adR.kbysR.KiYs(219) / 100))
                If .coronaKumak > 0 Then
                    .bonKumak += .coronaKumak * 0.2
                End If
                .drgSikdaeBon = ((.Sikdae) * (adR.kbysR.KiYs(219) / 100))
                .bonPercent = adR.kbysR.KiYs(110) / 100
                .ctPercent = .bonPercent
                .dietBon = modCommon.RoundD(((.Sikdae) * (adR.kbysR.KiYs(219) / 100)), 0, True, "")
                .dietChung = .Sikdae - .dietBon
                .dietPercent = (adR.kbysR.KiYs(219) / 100)
                .dietGPercent = .dietPercent
            ElseIf UCase(adR.swR.Sw6) = "Y" Then
                If CStr(Trim(adR.jrR.Ymd)) >= "20080101" Then
                    .bonKumak = .bonKumak + (.drKumak * (adR.kbysR.KiYs(197) / 100)) +
                            ((.Sikdae) * (adR.kbysR.KiYs(219) / 100))
                    .drgSikdaeBon = ((.Sikdae) * (adR.kbysR.KiYs(219) / 100))
                    .dietBon = modCommon.RoundD(((.Sikdae) * (adR.kbysR.KiYs(219) / 100)), 0, True, "")
                    .dietChung = .Sikdae - .dietBon
                    .dietPercent = (adR.kbysR.KiYs(219) / 100)
                    .dietGPercent = .dietPercent
                Else
                    .bonKumak = .bonKumak + ((.Sikdae - .gasanSikdae) * (adR.kbysR.KiYs(197) / 100)) +
                            (.gasanSikdae * (adR.kbysR.KiYs(214) / 100))
                    .drgSikdaeBon = ((.Sikdae - .gasanSikdae) * (adR.kbysR.KiYs(197) / 100))
                    .dietBon = modCommon.RoundD(((.gasanSikdae) * (adR.kbysR.KiYs(214) / 100)), 0, True, "")
                    .dietChung = .gasanSikdae - .dietBon
                    .dietPercent = (adR.kbysR.KiYs(197) / 100)
                    .dietGPercent = (adR.kbysR.KiYs(214) / 100)
                End If
                .bonKumak = .bonKumak
                If .coronaKumak > 0 Then
                    .bonKumak += .coronaKumak * 0.2
                End If
                .bonPercent = (adR.kbysR.KiYs(197) / 100)
                .ctPercent = .bonPercent
            ElseIf CStr(Trim(adR.jrR.Ymd)) >= "20090701" And UCase(adR.swR.Sw3) = "S" Then
                .bonKumak = .bonKumak + (.drKumak * (adR.kbysR.KiYs(68) / 100)) +
                            ((.Sikdae) * (adR.kbysR.KiYs(219) / 100))
                If .coronaKumak > 0 Then
                    .bonKumak += .coronaKumak * 0.2
                End If
                .drgSikdaeBon = ((.Sikdae) * (adR.kbysR.KiYs(219) / 100))
                .bonPercent = adR.kbysR.KiYs(68) / 100
                .ctPercent = .bonPercent
                .dietBon = modCommon.RoundD(((.Sikdae) * (adR.kbysR.KiYs(219) / 100)), 0, True, "")
                .dietChung = .Sikdae - .dietBon
                .dietPercent = (adR.kbysR.KiYs(219) / 100)
                .dietGPercent = .dietPercent
            Else
                ' The default rate is KiYs(8) on drKumak; as with Sw6 Y, dates before 20080101
                ' charge only the meal parts. This path sets bonPercent but leaves ctPercent as it
                ' was.
                If CStr(Trim(adR.jrR.Ymd)) >= "20080101" Then
                    .bonKumak = .bonKumak + (.drKumak * (adR.kbysR.KiYs(8) / 100)) +
                            ((.Sikdae) * (adR.kbysR.KiYs(219) / 100))
                    .drgSikdaeBon = ((.Sikdae) * (adR.kbysR.KiYs(219) / 100))
                    .dietBon = modCommon.RoundD(((.Sikdae) * (adR.kbysR.KiYs(219) / 100)), 0, True, "")
                    .dietChung = .Sikdae - .dietBon
                    .dietPercent = (adR.kbysR.KiYs(219) / 100)
                    .dietGPercent = .dietPercent
                Else
                    .bonKumak = .bonKumak + ((.Sikdae - .gasanSikdae) * (adR.kbysR.KiYs(8) / 100)) +
                            (.gasanSikdae * (adR.kbysR.KiYs(214) / 100))
                    .drgSikdaeBon = ((.gasanSikdae) * (adR.kbysR.KiYs(214) / 100))
                    .dietBon = modCommon.RoundD(((.gasanSikdae) * (adR.kbysR.KiYs(214) / 100)), 0, True, "")
                    .dietChung = .gasanSikdae - .dietBon
                    .dietPercent = (adR.kbysR.KiYs(8) / 100)
                    .dietGPercent = (adR.kbysR.KiYs(214) / 100)
                End If
                .bonKumak = .bonKumak
                If .coronaKumak > 0 Then
                    .bonKumak += .coronaKumak * 0.2
                End If
                .bonPercent = (adR.kbysR.KiYs(8) / 100)
            End If
            ' hideTuberKumak returns to drKumak, so the total below includes it while the share
            ' computed above excludes it.
            If .hideTuberKumak > 0 Then .drKumak = .drKumak + .hideTuberKumak
            ' The room share is added on every path. The room total joins chongKumak with the
            ' meal, day and corona amounts. Both keep whatever value totR had when the room
            ' condition above was false.
            .bonKumak = .bonKumak + .ibwonRoomBonKumak
            .chongKumak = .chongKumak + .Sikdae + .drKumak + .ibwonRoomChongKumak
            If .coronaKumak > 0 Then
                .chongKumak = .chongKumak + .coronaKumak
            End If
            ' Yuhyung 06 and 09 make the patient share equal the full total.
            If Trim(adR.jrR.Yuhyung) = "06" Or Trim(adR.jrR.Yuhyung) = "09" Then
                .bonKumak = .chongKumak
            End If
            .chongKumak = modCommon.RoundD(.chongKumak, 1, True, "-")
            .jangKumak = modCommon.RoundD(.jangKumak, 1, True, "-")
            .bonKumak = modCommon.RoundD(.bonKumak, 1, True, "-")
            ' bhChongKumak adds the A and B totals to chongKumak. The Gongsang 4 and 7 branches
            ' split it across bonKumak, chungKumak, bChungKumak and jangKumak.
            .bhChongKumak = .chongKumak + .aChongKumak + .bChongKumak
            ' For Gongsang 4 with Sw25 Y, chungKumak is fixed from the unscaled share first.
            ' bonKumak is then rescaled by KiYs(265) and joined by bBonKumak and uChongKumak, and
            ' bChungKumak takes the rest. pBonKumak moves to pBChungKumak and is split the same
            ' way: 10000 with KiYs(265) of 30 gives 3000 and 7000.
            If Trim(adR.jrR.Gongsang) = "4" Then
                If UCase(adR.swR.Sw25) = "Y" Then
                    .chungKumak = .chongKumak - .bonKumak
                    .bBonKumak = modCommon.RoundD((.aChongKumak - .uChongKumak + .bChongKumak) * (adR.kbysR.KiYs(265) / 100), 1, True, "-")
                    .bonKumak = modCommon.RoundD(.bonKumak * (adR.kbysR.KiYs(265) / 100), 1, True, "-") + .bBonKumak + .uChongKumak
                    .bChungKumak = .bhChongKumak - .bonKumak - .chungKumak - .jangKumak
                    .pBChungKumak = .pBonKumak
                    .pBonKumak = modCommon.RoundD(.pBChungKumak * (adR.kbysR.KiYs(265) / 100), 1, True, "-")
                    .pBChungKumak = modCommon.RoundD(.pBChungKumak - .pBonKumak, 1, True, "-")
                Else
                    ' Without Sw25 the patient pays nothing and the old share moves to
                    ' bChungKumak: bhChongKumak 100000 and bonKumak 20000 give chungKumak 80000
                    ' and bChungKumak 20000.
                    .chungKumak = .bhChongKumak - .bonKumak
                    .bonKumak = 0
                    .bChungKumak = .bhChongKumak - .bonKumak - .chungKumak
                    .pBChungKumak = .pBonKumak
                    .pBonKumak = 0
                End If
            Else
                ' For Yuhyung 04 Gongsang 7, chungKumak is zero. With Sw25 Y, bonKumak is
                ' chongKumak × KiYs(265) percent plus bBonKumak and uChongKumak. Otherwise
                ' everything goes to bChungKumak, and pChongKumak to pBChungKumak.
                If Trim(adR.jrR.Yuhyung) = "04" And Trim(adR.jrR.Gongsang) = "7" Then
                    If UCase(adR.swR.Sw25) = "Y" Then
                        .chungKumak = 0
                        .bBonKumak = modCommon.RoundD((.aChongKumak - .uChongKumak + .bChongKumak) * (adR.kbysR.KiYs(265) / 100), 1, True, "-")
                        .bonKumak = modCommon.RoundD(.chongKumak * (adR.kbysR.KiYs(265) / 100), 1, True, "-") + .bBonKumak + .uChongKumak
                        .bChungKumak = .bhChongKumak - .bonKumak - .chungKumak
                        .pBonKumak = modCommon.RoundD(.pChongKumak * (adR.kbysR.KiYs(265) / 100), 1, True, "-")
                        .pBChungKumak = modCommon.RoundD(.pChongKumak - .pBonKumak, 1, True, "-")
                        .pChungKumak = 0
                    Else
                        .bonKumak = 0
                        .chungKumak = 0
                        .bChungKumak = .bhChongKumak - .bonKumak - .chungKumak
                        .pBonKumak = 0
                        .pChungKumak = 0
                        .pBChungKumak = .pChongKumak
                    End If
                    .bonPercent = 0
                    .ctPercent = .bonPercent
                Else
                    ' Gongsang C for Yuhyung 04 from 20080401 replaces bonKumak. Weibgu 1 pays the
                    ' KiYs(8) meal share plus the room share under the room condition; any other
                    ' Weibgu pays 0. The room total is removed and re-added under the same
                    ' condition, leaving chongKumak unchanged. Corona is likewise taken out and
                    ' put back with its 0.2 share.
                    If CStr(Trim(adR.jrR.Ymd)) >= "20080401" And UCase(adR.jrR.Gongsang) = "C" And Trim(adR.jrR.Yuhyung) = "04" Then
                        If .coronaKumak > 0 Then
                            .chongKumak -= .coronaKumak
                        End If
                        If Trim(adR.jrR.Weibgu) = "1" Then
                            If CStr(Trim(adR.jrR.Ymd)) >= "20190701" And UCase(WSREC.Local) = "M" And UCase(WorkRecords(CInt(adR.jrR.Saup)).kSetup4) <> "Y" Then
                                .chongKumak = .chongKumak - .ibwonRoomChongKumak
                            End If
                            .bonKumak = .Sikdae * (adR.kbysR.KiYs(8) / 100)
                            If CStr(Trim(adR.jrR.Ymd)) >= "20190701" And UCase(WSREC.Local) = "M" And UCase(WorkRecords(CInt(adR.jrR.Saup)).kSetup4) <> "Y" Then
                                .chongKumak = .chongKumak + .ibwonRoomChongKumak
                                .bonKumak = .bonKumak + .ibwonRoomBonKumak
                            End If
                        Else
                            .bonKumak = 0
                        End If
                        If .coronaKumak > 0 Then
                            .bonKumak += .coronaKumak * 0.2
                        End If
                        If .coronaKumak > 0 Then
                            .chongKumak += .coronaKumak
                        End If
                        .bonKumak = modCommon.RoundD(.bonKumak, 1, True, "-")
                        .chungKumak = .chongKumak - .bonKumak
                        .bChungKumak = 0
                        .bonPercent = 0
                        .ctPercent = .bonPercent
                    ElseIf CStr(Trim(adR.jrR.Ymd)) >= "20080401" And (UCase(adR.jrR.Gongsang) = "H" Or UCase(adR.jrR.Gongsang) = "G") Then
                        If CStr(Trim(adR.jrR.Ymd)) >= "20190701" And UCase(WSREC.Local) = "M" And UCase(WorkRecords(CInt(adR.jrR.Saup)).kSetup4) <> "Y" And UCase(adR.jrR.Gongsang) <> "G" Then
                            .bonKumak = .bonKumak - .ibwonRoomBonKumak
                        End If
                        .chungKumak = .chongKumak - .bonKumak
                        .jiwonKumak = .bonKumak
                        If CStr(Trim(adR.jrR.Ymd)) >= "20190701" And UCase(WSREC.Local) = "M" And UCase(WorkRecords(CInt(adR.jrR.Saup)).kSetup4) <> "Y" And UCase(adR.jrR.Gongsang) <> "G" Then
                            .bonKumak = .ibwonRoomBonKumak
                        Else
                            .bonKumak = 0
                        End If
                        .bChungKumak = 0
                    Else
                        ' Yuhyung 04 with Gongsang 1, 8 or 9 puts the whole total on chungKumak.
                        ' Any other case subtracts both bonKumak and jangKumak.
                        If Trim(adR.jrR.Yuhyung) = "04" And (Trim(adR.jrR.Gongsang) = "1" Or Trim(adR.jrR.Gongsang) = "8" Or Trim(adR.jrR.Gongsang) = "9") Then
                            .bonKumak = 0
                            .chungKumak = .chongKumak
                            .bChungKumak = 0
                            .bonPercent = 0
                            .ctPercent = .bonPercent
                        Else
                            .chungKumak = .chongKumak - .bonKumak - .jangKumak
                            .bChungKumak = 0
                        End If
                    End If
                End If
            End If
            .bChungKumak = modCommon.RoundD(.bChungKumak, 1, True, "-")
            ' sBonKumak is bonKumak alone for Sw25 Y on Gongsang 4 or 7. Otherwise it adds Kumak3,
            ' Kumak4 and uChongKumak and subtracts ghKumak.
            If UCase(adR.swR.Sw25) = "Y" And (Trim(adR.jrR.Gongsang) = "4" Or Trim(adR.jrR.Gongsang) = "7") Then
                .sBonKumak = .bonKumak
            Else
                aJ = (.Kumak3 + .Kumak4 + .uChongKumak)
                .sBonKumak = (.bonKumak + aJ) - .ghKumak
            End If
            ' Sw13 S moves 90 percent of bonKumak to jiwonKumak and Sw13 Y moves 60 percent,
            ' replacing any jiwonKumak set above. For example, 10000 with S gives jiwonKumak 9000
            ' and bonKumak 1000, and exemptKumak records the 9000.
            If UCase(adR.swR.Sw13) = "Y" Or UCase(adR.swR.Sw13) = "S" Then
                If UCase(adR.swR.Sw13) = "S" Then
                    .jiwonKumak = modCommon.RoundD(.bonKumak * (0.9), 1, True, "-")
                Else
                    .jiwonKumak = modCommon.RoundD(.bonKumak * (0.6), 1, True, "-")
                End If
                .bonKumak = .bonKumak - .jiwonKumak
                .bonKumak = modCommon.RoundD(.bonKumak, 1, True, "-")
                .exemptKumak = .jiwonKumak
            End If
            .bonKumak = modCommon.RoundD(.bonKumak, 1, True, "-")
            .chungKumak = modCommon.RoundD(.chungKumak, 1, True, "-")
            .chongKumak = modCommon.RoundD(.chongKumak, 1, True, "-")
            ' boBonKumak is taken before the Sw29 step, so it holds the patient share plus support
            ' without the moved claim amount.
            .boBonKumak = .bonKumak + .jiwonKumak
            ' For Yuhyung 04 from 20140701 with Sw29 Y, the whole claim amount moves onto the
            ' patient and chungKumak becomes 0.
            If CStr(Trim(adR.jrR.Yuhyung)) = "04" And CStr(Trim(adR.jrR.Ymd)) >= "20140701" And UCase(adR.swR.Sw29) = "Y" Then
                .bonKumak = .bonKumak + .chungKumak
                .chungKumak = 0
                .bonKumak = modCommon.RoundD(.bonKumak, 1, True, "-")
            End If
            ' allChongKumak and hkR(20,3).Kumak1 sum the same six totals.
            .allChongKumak = .chongKumak + .Kumak3 + .Kumak4 + .aChongKumak + .bChongKumak + .pChongKumak
            .sChong = .chongKumak
            ' Row 20 carries this date's results in fixed cells for hkRecordMerge. It was left out
            ' of the summation above so these writes do not feed back into the totals.
            adR.hkR(20, 1).Kumak1 = .chongKumak
            adR.hkR(20, 1).Kumak2 = .bonKumak
            adR.hkR(20, 1).Kumak3 = .chungKumak + .pChungKumak
            adR.hkR(20, 1).Kumak4 = .jangKumak
            adR.hkR(20, 2).Kumak1 = .Kumak3
            adR.hkR(20, 2).Kumak2 = .Kumak4
            adR.hkR(20, 2).Kumak3 = .aChongKumak
            adR.hkR(20, 2).Kumak4 = .bChongKumak
            adR.hkR(20, 3).Kumak1 = .chongKumak + .Kumak3 + .Kumak4 + .aChongKumak + .bChongKumak + .pChongKumak
            adR.hkR(20, 3).Kumak2 = .bonKumak + .Kumak3 + .Kumak4 + .pBonKumak
            adR.hkR(20, 3).Kumak3 = .bChungKumak + .pBChungKumak
            adR.hkR(20, 3).Kumak4 = .jiwonKumak
            adR.hkR(20, 4).Kumak4 = .sChong
            adR.hkR(20, 5).Kumak1 = .bBonKumak
            adR.hkR(20, 6).Kumak1 = .pChongKumak
            adR.hkR(20, 6).Kumak2 = .pBonKumak
            adR.hkR(20, 6).Kumak3 = .pChungKumak
            adR.hkR(20, 6).Kumak4 = .pBChungKumak
            adR.hkR(20, 8).Kumak1 = .ib1Kumak
            adR.hkR(20, 8).Kumak2 = .ib2Kumak
        End With
        '전산
        If YONGSUTRUE Or DETAILTRUE Then
            ' sntR is filled from the finished totR only when YONGSUTRUE Or DETAILTRUE is true,
            ' the same flags passed to the package call. The trailing "3" matches the bonIndex set
            ' above.
            Call sntRecordSetting(adR.sntR, adR.totR, adR.swR, adR.jrR.Gongsang, acR.wjR.Jongbl, adR.jrR.Duty, adR.jrR.Chojae, "3")
        End If
        ' The remaining calls run after totR and row 20 are final. The grid and sntR go to the
        ' account first, then codeBonCalculate over the lines, the sntR sub-merge, and treatment
        ' and disease records on both date and account. totalRecordJoin runs last, so nothing
        ' after it changes adR.totR.
        Call hkRecordMerge(acR.hkR, adR.hkR, acR.sntR, adR.totR, adR.jrR.Weibgu, adR.jrR.Yuhyung, adR.jrR.Ymd, adR.swR.Sw26, True)
        Call codeBonCalculate(adR.jyR, adR.kbysR, adR.totR, adR.jrR.Weibgu, adR.jrR.Yuhyung, adR.jrR.Ymd, adR.swR.Nai, adR.swR.voucherTestWork, adR.jrR.Gongsang, acR.wjR.Jongbl, adR.swR.Hanbang, adR.sntR, adR.swR.Sw1, adR.swR.roomException, acR.wjR.SaupKiho, "0", "")
        Call sntSubRecordMerge(acR.clR.Weibgu, acR.sntR, adR.sntR)
        Call treatmentAdd(adR.jrR, adR.swR, adR.trR, adR.jyR, False, "0")
        Call treatmentAdd(adR.jrR, adR.swR, acR.trR, adR.jyR, False, "0")
        Call diseaseAdd(adR.dsR, adR.jsR)
        Call diseaseAdd(acR.dsR, adR.jsR)
        Call totalRecordJoin(acR.totR, adR.totR)
    End Sub

End Class
