' Works out patient co-payment amounts for a date record and folds each date's results into the
' account-level record. bhBonCalculate drives the flow: it prepares amounts, may apply the M099
' special code, and calls bonCalculate. It then copies the totals into row 20 of the date's hkR
' grid and, depending on the STATTRUE, YONGSUTRUE and DETAILTRUE flags, feeds them to
' sntRecordSetting and hkRecordMerge. Finally it joins treatment, disease and total records into
' acR. pBonCalcuate separately splits the p-prefixed amounts into 50/80/30/90 percent bands,
' adding a surcharge rate chosen by gasanPercentSeek.
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon
Imports pelnodexModels.modHanjaView
Imports pelnodexModels.modSmsValue

Partial Public Class clsCalculate
    ''' <summary>
    ''' Picks which kibonRecord.KiYs slot holds the surcharge rate. VB's And binds tighter than Or,
    ''' so the first test reads "06" or "07" or "09" or ("04" with Gongsang not 1/8/9) and gives
    ''' KiYs(1). "05" gives KiYs(7). "08", or "04" with Gongsang 1/8/9, gives KiYs(14). Anything
    ''' else falls back to KiYs(1).
    ''' </summary>
    Private Function gasanPercentSeek(ByVal Yuhyung As String,
                                      ByVal Gongsang As String,
                                      ByVal tkbysR As kibonRecord) As Double
        '2016-07-04 94세 이상 50% 가산
        If Trim(Yuhyung) = "06" Or Trim(Yuhyung) = "07" Or Trim(Yuhyung) = "09" Or Trim(Yuhyung) = "04" And _
                   (Trim(Gongsang) <> "1" And Trim(Gongsang) <> "8" And Trim(Gongsang) <> "9") Then
            gasanPercentSeek = tkbysR.KiYs(1)
        ElseIf Trim(Yuhyung) = "05" Then
            gasanPercentSeek = tkbysR.KiYs(7)
        ElseIf Trim(Yuhyung) = "08" Or Trim(Yuhyung) = "04" And (Trim(Gongsang) = "1" Or Trim(Gongsang) = "8" Or Trim(Gongsang) = "9") Then
            gasanPercentSeek = tkbysR.KiYs(14)
        Else
            gasanPercentSeek = tkbysR.KiYs(1)
        End If
    End Function
    ''' <summary>
    ''' Fills the p-prefixed co-payment fields of totR in place from the Kumak1/Kumak2 amounts of
    ''' four bands billed at 50, 80, 30 and 90 percent. The surcharge applies only to each band's
    ''' Kumak2 part. The bands get their surcharge before the band shares are taken, while
    ''' pChongKumak is rounded from the unsurcharged sums plus the rounded surcharge total.
    ''' </summary>
    Public Sub pBonCalcuate(ByRef totR As totalRecord,
                            ByVal Ymd As String,
                            ByVal Yuhyung As String,
                            ByVal Gongsang As String,
                            ByVal kbysR As kibonRecord,
                            Optional ByVal checkTrue As Boolean = False,
                            Optional ByVal gasanPer As Double = 0)

        '------------------------------------------------------------------
        '보훈간호 본인부담금계산
        '------------------------------------------------------------------

        '본인부담금 금액계산
        '[환자종별 가산처리]-------------------------------------------------
        '대형병원,보훈요양병원 가산율, 2007-01-01 입원기본일당 >> 종합병원(상급) 일반간호 2등급 이상 기준 추가(60%) '2014-09-24 추가사항
        If checkTrue Or STATTRUE Then
            ' A caller-supplied positive gasanPer overrides the table lookup. Zero or a negative
            ' value falls through to gasanPercentSeek. When neither checkTrue nor STATTRUE is set,
            ' this block is skipped and the GasanKumak fields keep whatever totR already held.
            totR.pGasanPer = If(gasanPer > 0, gasanPer, gasanPercentSeek(Yuhyung, Gongsang, kbysR))  ' 94세 이상 50% 가산
            ' Example: pGasanPer 20 and p50Kumak2 10000 give p50GasanKumak 2000. With p50Kumak1
            ' 5000, p50ChongKumak is 15000, becomes 17000 after the surcharge is added below, and
            ' p50BonKumak is then 8500.
            totR.p50GasanKumak = totR.p50Kumak2 * (totR.pGasanPer / 100)
            totR.p80GasanKumak = totR.p80Kumak2 * (totR.pGasanPer / 100)
            totR.p30GasanKumak = totR.p30Kumak2 * (totR.pGasanPer / 100)
            totR.p90GasanKumak = totR.p90Kumak2 * (totR.pGasanPer / 100)
        End If
        totR.p50ChongKumak = totR.p50Kumak1 + totR.p50Kumak2
        totR.p80ChongKumak = totR.p80Kumak1 + totR.p80Kumak2
        totR.p30ChongKumak = totR.p30Kumak1 + totR.p30Kumak2
        totR.p90ChongKumak = totR.p90Kumak1 + totR.p90Kumak2
        ' The surcharge total is rounded on its own before it enters pChongKumak, so pChongKumak
        ' equals the band sums plus this rounded value, not plus the raw surcharges.
        totR.pGasanKumak = RoundD(totR.p50GasanKumak + totR.p80GasanKumak + totR.p30GasanKumak + totR.p90GasanKumak, 0, True, "")
        totR.pChongKumak = RoundD(totR.p50ChongKumak + totR.p80ChongKumak + totR.p30ChongKumak + totR.p90ChongKumak + totR.pGasanKumak, 1, True, "-")
        ' The surcharge is added into each band only after pChongKumak is computed, so the band
        ' totals used for the share calculations include it.
        totR.p50ChongKumak += totR.p50GasanKumak
        totR.p80ChongKumak += totR.p80GasanKumak
        totR.p30ChongKumak += totR.p30GasanKumak
        totR.p90ChongKumak += totR.p90GasanKumak
        'Add 2016-06-17 Start
        totR.p50BonKumak = totR.p50ChongKumak * 0.5
        totR.p80BonKumak = totR.p80ChongKumak * 0.8

        ' Ymd is compared as a string, which orders correctly only for yyyymmdd text. Outside
        ' types 04/05 or before that date, p30BonKumak and p90BonKumak are not assigned here and
        ' keep their prior values in the sum below.
        If (Trim(Yuhyung) = "04" Or Trim(Yuhyung) = "05") And Trim(Ymd) >= "20180401" Then
            totR.p30BonKumak = totR.p30ChongKumak * 0.3
            totR.p90BonKumak = totR.p90ChongKumak * 0.9
        End If

        ' pChungKumak is then taken as the rounded total minus this rounded patient share, so the
        ' two always add back up to pChongKumak.
        totR.pBonKumak = RoundD(totR.p50BonKumak + totR.p80BonKumak + totR.p30BonKumak + totR.p90BonKumak, 1, True, "-")
        'Add 2016-06-17 End
        totR.pChungKumak = RoundD(totR.pChongKumak - totR.pBonKumak, 1, True, "-")

        '코로나19 지원금
        If totR.p50CoronaKumak + totR.p80CoronaKumak + totR.p30CoronaKumak + totR.p90CoronaKumak > 0 Then
            ' The COVID-19 support amount applies the same 50/80/30/90 percent shares to the band
            ' amounts. It is set only when their sum is positive, otherwise the field keeps its
            ' earlier value.
            totR.pCoronaJiwonKumak = totR.p50CoronaKumak * 0.5 + totR.p80CoronaKumak * 0.8 + totR.p30CoronaKumak * 0.3 + totR.p90CoronaKumak * 0.9
            totR.pCoronaJiwonKumak = RoundD(totR.pCoronaJiwonKumak, 1, True, "-")
        End If

        ' pDiffBonCalculate runs last, after every p-field above is set, and only when a positive
        ' difference total exists.
        If totR.pDiffChongKumak > 0 Then
            pDiffBonCalculate(totR)
        End If

    End Sub
    ''' <summary>
    ''' Per-date driver. It works on adR.totR throughout and writes results into both the date
    ''' record adR and the account record acR. The call order matters: bonCalculateReady must run
    ''' before bonCalculate, row 20 of adR.hkR must be filled before hkRecordMerge reads it, and
    ''' sntRecordSetting must run before the snTotalRecord merges.
    ''' </summary>
    Public Sub bhBonCalculate(ByRef acR As accountCalculateRecord,
                            ByRef adR As calculateDateRecord)

        '------------------------------------------------------------------
        '보훈간호 본인부담금계산
        '------------------------------------------------------------------

        Dim drugMargin As Double = 0
        Dim yongsuOk As Boolean = False

        With adR.totR
            '본인부담금 계산사전준비(금액처리)
            bonCalculateReady(adR, acR.wjR, False, acR.clR.coronaIndex)

            ' The unrounded drug margin is kept aside so bonCalculate sees a rounded value. The
            ' raw value is put back afterwards and is also what goes into hkR(20, 4).Kumak3.
            drugMargin = .drugMargin
            .drugMargin = RoundD(.drugMargin, 1, True, "-")

            '정신보건법에 의한 환자(행정구분 2,진료과목 05)  '2014-01-21 수정
            If Trim(adR.jrR.Weibgu) = "2" And Trim(adR.jrR.Yuhyung) = "05" Then
                ' Only for administrative type 2 with Yuhyung 05, a COVID-19 test flag of "Y"
                ' forces special code M099 into careR and msg4R. This happens only if no
                ' m2Specialcode exists and the exclusion flag is not "Y". Etc11 is set to M099
                ' whenever the test flag is "Y".
                If UCase(adR.swR.코로나19진단검사여부) = "Y" Then
                    If Trim(adR.careR.m2Specialcode) = "" AndAlso UCase(adR.swR.코로나19진단검사여부제외) <> "Y" Then
                        adR.careR.bonGubun = "1"
                        adR.careR.Specialcode = "M099"
                        adR.careR.admSpecialcode = "M099"

                        adR.msg4R.bonGubun = adR.careR.bonGubun
                        adR.msg4R.Specialcode = adR.careR.Specialcode
                        adR.msg4R.admSpecialcode = adR.careR.admSpecialcode
                    End If

                    adR.careR.Etc11 = "M099"
                    adR.msg4R.Etc11 = adR.careR.Etc11

                End If

                ' The msg4R values, possibly just updated above, are copied into totR so
                ' bonCalculate uses them.
                .bonGubun = adR.msg4R.bonGubun
                .admbonKumak = adR.msg4R.admbonKumak
                .admdmdKumak = adR.msg4R.admdmdKumak
                .admSpecialCode = Trim(adR.msg4R.admSpecialcode)
                .dmdRest = adR.msg4R.dmdRest
                .pregYn = adR.msg4R.pregYn
                .pregRest = adR.msg4R.pregRest
            End If

            '본인부담금액 계산
            bonCalculate(adR.totR,
                         adR.swR,
                         adR.kbysR,
                         acR.wjR,
                         acR.itR,
                         adR.jrR.Weibgu,
                         adR.jrR.Yuhyung,
                         adR.jrR.Ymd,
                         adR.jrR.Jy,
                         adR.jrR.Gongsang,
                         adR.jrR.Chojae,
                         acR.wjR.SaupKiho,
                         adR.jrR.Saup,
                         adR.hinfoR.hinfoResClinic)
            .drugMargin = drugMargin

            ' Row 20 of the date grid collects the summary amounts. hkRecordMerge later adds it
            ' into the account grid like every other row.
            adR.hkR(20, 1).Kumak1 = .chongKumak
            adR.hkR(20, 1).Kumak2 = .bonKumak
            adR.hkR(20, 1).Kumak3 = .chungKumak + .pChungKumak '(국가유공자)본부100%환자
            adR.hkR(20, 1).Kumak4 = .jangKumak

            adR.hkR(20, 2).Kumak1 = .Kumak3
            adR.hkR(20, 2).Kumak2 = .Kumak4
            adR.hkR(20, 2).Kumak3 = .aChongKumak
            adR.hkR(20, 2).Kumak4 = .bChongKumak
            adR.hkR(20, 2).Kumak5 = .bhChongKumak

            adR.hkR(20, 3).Kumak1 = .chongKumak + .Kumak3 + .Kumak4 + .aChongKumak + .bChongKumak + .pChongKumak '총합계
            ' The COVID-19 support amount is moved out of the patient share here and into the
            ' support column on the next line, so the row total is unchanged.
            adR.hkR(20, 3).Kumak2 = (.sBonKumak + .pBonKumak) - .pCoronaJiwonKumak
            adR.hkR(20, 3).Kumak3 = .bChungKumak + .pBChungKumak
            adR.hkR(20, 3).Kumak4 = .jiwonKumak + .pCoronaJiwonKumak

            adR.hkR(20, 4).Kumak1 = .pregKumak
            adR.hkR(20, 4).Kumak2 = .pregBigup
            adR.hkR(20, 4).Kumak3 = drugMargin
            adR.hkR(20, 4).Kumak4 = .sChong

            adR.hkR(20, 5).Kumak1 = .bBonKumak  '임의이송
            adR.hkR(20, 5).Kumak2 = .satJinchal
            adR.hkR(20, 6).Kumak1 = .pChongKumak
            adR.hkR(20, 6).Kumak2 = .pBonKumak
            adR.hkR(20, 6).Kumak3 = .pChungKumak
            adR.hkR(20, 6).Kumak4 = .pBChungKumak
            adR.hkR(20, 7).Kumak1 = .ibwonKumak1
            adR.hkR(20, 7).Kumak2 = .ibwonKumak2
            adR.hkR(20, 7).Kumak3 = .isolationRoomKumak   '1인 격리실

            adR.hkR(20, 8).Kumak1 = .ib1Kumak
            adR.hkR(20, 8).Kumak2 = .ib2Kumak

            adR.hkR(20, 9).Kumak1 = .chunaKumak5
            adR.hkR(20, 9).Kumak2 = .chunaKumak8

            ' When none of these flags apply, only the account record's bonIndex is reset to "0".
            ' The date record's snTotalRecord is not filled.
            If YONGSUTRUE Or (DETAILTRUE And Trim(adR.jrR.Weibgu) = "2") Or STATTRUE Then
                sntRecordSetting(adR.sntR,
                           adR.totR,
                           adR.swR,
                           adR.jrR.Gongsang,
                           acR.wjR.Jongbl,
                           adR.jrR.Duty,
                           adR.jrR.Chojae,
                           "0")
            Else
                acR.sntR.bonIndex = "0"
            End If

            '해당병동 산출금액 및 본인부담금액에 대한 합산
            '--------------------------------------------------------
            yongsuOk = False


            ' Precedence makes this (YONGSUTRUE And type 2) Or STATTRUE, so STATTRUE alone enables
            ' the per-row snTotalRecord merge.
            If YONGSUTRUE And Trim(adR.jrR.Weibgu) = "2" Or STATTRUE Then
                yongsuOk = True
            End If


            '해당병동 산출금액 및 본인부담금액에 대한 합산
            hkRecordMerge(acR.hkR,
                            adR.hkR,
                            acR.sntR,
                            adR.totR,
                            adR.jrR.Weibgu,
                            adR.jrR.Yuhyung,
                            adR.jrR.Ymd,
                            adR.swR.Sw26,
                            yongsuOk)

            ' Code-level co-payment detail is computed only for administrative type 2, after the
            ' grid merge and before the date's snTotalRecord is merged into the account one.
            If Trim(adR.jrR.Weibgu) = "2" Then
                codeBonCalculate(adR.jyR,
                                adR.kbysR,
                                  adR.totR,
                                  adR.jrR.Weibgu,
                                  adR.jrR.Yuhyung,
                                  adR.jrR.Ymd,
                                  adR.swR.Nai,
                                  adR.swR.voucherTestWork,
                                  adR.jrR.Gongsang,
                                  acR.wjR.Jongbl,
                                  adR.swR.Hanbang,
                                  adR.sntR,
                                  "",
                                  acR.swR.roomException,
                                  acR.wjR.SaupKiho,
                                  adR.hinfoR.hinfoResClinic,
                                  adR.swR.coronaTherapyCenter)

            End If

            '경과별 소집단결과합산(상황코드,질병군, 기관, 의사인덱스순)
            sntSubRecordMerge(acR.clR.Weibgu, acR.sntR, adR.sntR)

            '치료율 정보에 대한 처리
            treatmentAdd(adR.jrR, adR.swR, adR.trR, adR.jyR, False, acR.clR.coronaIndex)
            '질병코드 add
            treatmentRecordJoin(acR.trR, adR.trR)

            ' The same disease source adR.jsR is added to both the date's and the account's
            ' disease records.
            diseaseAdd(adR.dsR, adR.jsR)

            diseaseAdd(acR.dsR, adR.jsR)

            totalRecordJoin(acR.totR, adR.totR)

            ' Only type 2 date records are kept in the account's list of date records.
            If Trim(adR.jrR.Weibgu) = "2" Then
                adRecordAdd(acR.adsR, adR)
            End If
        End With

    End Sub
    ''' <summary>
    ''' Appends one element to the caller's array by growing it with ReDim Preserve. The array must
    ''' already be allocated, because UBound fails on Nothing. Example: UBound 3 becomes 4 and adR
    ''' lands at index 4.
    ''' </summary>
    Private Sub adRecordAdd(ByRef adsR() As calculateDateRecord,
                            ByVal adR As calculateDateRecord)
        Dim k As Integer = 0

        k = UBound(adsR) + 1
        ReDim Preserve adsR(k)
        adsR(k) = adR
    End Sub
    ''' <summary>
    ''' Appends oadsR(1) through its upper bound to adsR, skipping oadsR(0). Example: adsR UBound 2
    ''' and oadsR UBound 3 give adsR UBound 5, with entries 3 to 5 taken from oadsR(1..3). An oadsR
    ''' holding only index 0 adds nothing.
    ''' </summary>
    Public Sub adRecordJoin(ByRef adsR() As calculateDateRecord,
                            ByVal oadsR() As calculateDateRecord)
        Dim k As Integer = 0
        Dim j As Integer = 0

        k = UBound(adsR)

        For j = 1 To UBound(oadsR)
            k += 1
            ReDim Preserve adsR(k)
            adsR(k) = oadsR(j)
        Next j
    End Sub
    ''' <summary>
    ''' Adds one totalRecord into an snTotalRecord running total. The amount fields accumulate
    ''' across calls, while bonIndex, gasanYul, vCode, Gongsang, Jongbl, Duty, Gonghyu, Night and
    ''' yType are overwritten, so the last call's values remain.
    ''' </summary>
    Public Sub sntRecordSetting(ByRef sntR As snTotalRecord,
                          ByRef totR As totalRecord,
                          ByRef swR As swRecord,
                          ByRef Gongsang As String,
                          ByRef Jongbl As String,
                          ByRef Duty As String,
                          Optional ByRef Chojae As String = "",
                          Optional ByRef yType As String = "0")
        'MONEY MERGE-경과별 소집단에 대한 합산
        'Fn_Damdange4

        Dim strConv As String

        sntR.bonIndex = Trim(totR.bonIndex)

        sntR.gasanYul = totR.gasanYul

        '전체 채연금액 합산
        sntR.Total.Kumak1 += totR.Kumak1
        sntR.Total.Kumak2 += totR.Kumak2
        sntR.Total.chongKumak += totR.chongKumak + totR.pChongKumak
        ' jiwonKumak is added and then subtracted again, so the net is bonKumak + jangKumak +
        ' pBonKumak - coronaBigupKumak + exemptKumak. Example: 1000 + 200 + 500 - 100 + 400 =
        ' 2000.
        sntR.Total.bonKumak += totR.bonKumak + totR.jangKumak + totR.jiwonKumak + totR.pBonKumak - totR.coronaBigupKumak + (totR.exemptKumak - totR.jiwonKumak)
        sntR.Total.chungKumak += totR.chungKumak + totR.pChungKumak
        sntR.Total.allKumak += totR.Kumak3
        sntR.Total.bigupKumak += totR.Kumak4
        sntR.Total.selectKumak += 0

        ' Bucket by institution index. Buckets 1 and 2 include the p-prefixed amounts, buckets 3
        ' and 4 take only the base amounts, and any other bonIndex updates no bucket.
        Select Case Trim(sntR.bonIndex)
            Case "1" '->의원급
                'NP금액합산
                sntR.npKumak.Kumak1 += totR.Kumak1
                sntR.npKumak.Kumak2 += totR.Kumak2
                sntR.npKumak.chongKumak += totR.chongKumak + totR.pChongKumak
                sntR.npKumak.bonKumak += totR.bonKumak + totR.jangKumak + totR.jiwonKumak + totR.pBonKumak
                sntR.npKumak.chungKumak += totR.chungKumak + totR.pChungKumak
                sntR.npKumak.allKumak += totR.Kumak3
                sntR.npKumak.bigupKumak += totR.Kumak4
                sntR.npKumak.selectKumak += 0

            Case "2" '->종합전문가급
                'ldrg금액합산
                sntR.ldrgChongKum.Kumak1 += totR.Kumak1
                sntR.ldrgChongKum.Kumak2 += totR.Kumak2
                sntR.ldrgChongKum.chongKumak += totR.chongKumak + totR.pChongKumak
                sntR.ldrgChongKum.bonKumak += totR.bonKumak + totR.jangKumak + totR.jiwonKumak + totR.pBonKumak
                sntR.ldrgChongKum.chungKumak += totR.chungKumak + totR.pChungKumak
                sntR.ldrgChongKum.allKumak += totR.Kumak3
                sntR.ldrgChongKum.bigupKumak += totR.Kumak4
                sntR.ldrgChongKum.selectKumak += 0

            Case "3" '->종합전문기관 외과금액합산
                'drg금액합산
                sntR.drgKumak.Kumak1 += totR.Kumak1
                sntR.drgKumak.Kumak2 += totR.Kumak2
                sntR.drgKumak.chongKumak += totR.chongKumak
                sntR.drgKumak.bonKumak += totR.bonKumak + totR.jangKumak + totR.jiwonKumak

                sntR.drgKumak.chungKumak += totR.chungKumak
                sntR.drgKumak.allKumak += totR.Kumak3
                sntR.drgKumak.bigupKumak += totR.Kumak4
                sntR.drgKumak.selectKumak += 0


            Case "4"
                'wdrg금액합산
                sntR.wdrgKumak.Kumak1 += totR.Kumak1
                sntR.wdrgKumak.Kumak2 += totR.Kumak2
                sntR.wdrgKumak.chongKumak += totR.chongKumak
                sntR.wdrgKumak.bonKumak += totR.bonKumak + totR.jangKumak + totR.jiwonKumak

                sntR.wdrgKumak.chungKumak += totR.chungKumak
                sntR.wdrgKumak.allKumak += totR.Kumak3
                sntR.wdrgKumak.bigupKumak += totR.Kumak4
                sntR.wdrgKumak.selectKumak += 0


        End Select

        '본인부담금에 대한 합산 경과별
        sntR.drugMargin += totR.drugMargin
        sntR.sChong += totR.sChong
        sntR.chongKumak += totR.chongKumak + totR.pChongKumak ' 코로나19 지원금 관련 본인부담금 추가
        ' As in hkR(20, 3), the COVID-19 support is taken out of the patient share here and added
        ' to jiwonKumak below.
        sntR.bonKumak += (totR.bonKumak + totR.pBonKumak) - totR.pCoronaJiwonKumak '코로나19 본인부담금 조정금액 추가
        sntR.chungKumak += totR.chungKumak + totR.pChungKumak ' 코로나19 지원금 관련 본인부담금 추가
        sntR.JangKumak += totR.jangKumak

        sntR.jiwonKumak += totR.jiwonKumak + totR.pCoronaJiwonKumak  '코로나19 지원금 추가
        sntR.allKumak += totR.Kumak3
        sntR.bigupKumak += totR.Kumak4
        sntR.AllChongKumak += totR.allChongKumak
        sntR.bhChongKumak += totR.bhChongKumak
        sntR.AChongKumak += totR.aChongKumak
        sntR.BChongKumak += totR.bChongKumak
        sntR.bChungKumak += totR.bChungKumak + totR.pBChungKumak

        sntR.pregKumak += totR.pregKumak
        sntR.pregBigup += totR.pregBigup
        sntR.DaebulKumak += 0
        sntR.sangKumak += 0
        sntR.bBonKumak += totR.bBonKumak
        sntR.boBonKumak += totR.boBonKumak

        '------------------------------------------
        'pemp018.mdb 관련 코드
        sntR.pChongKumak += totR.pChongKumak '입원관련본인부담총액
        sntR.pChungKumak += totR.pChungKumak '입원관련충당금
        sntR.pBonKumak += totR.pBonKumak '입원관련본인부담금
        sntR.pBChungKumak += totR.pBChungKumak '입원관련본인충당금
        '------------------------------------------

        'Add 2017-06-01
        sntR.vCode = (swR.Sw8)

        sntR.Gongsang = Gongsang
        sntR.Jongbl = Jongbl
        sntR.Duty = Duty

        '경과별/의사별 등록
        sntR.Gonghyu = "0"
        If UCase(swR.Ghyn) = "Y" Then sntR.Gonghyu = "1"

        strConv = Chojae
        ' Chojae is matched exactly, without Trim or case folding. Only "3", "4", "5", "6", "C"
        ' and "G" mark the record as night.
        Select Case strConv
            Case "3", "4", "5", "6", "C", "G"
                sntR.Night = "1"
            Case Else
                sntR.Night = "0"
        End Select

        sntR.yType = yType
        sntR.addBigup += totR.addBigup

    End Sub
    ''' <summary>
    ''' Runs the sub-record merge for each of the 20 grid rows, using the sntSubRecordSettingH
    ''' variant for every row when HANBANG is set.
    ''' </summary>
    Public Sub snSubRecordMerge(ByRef hkR(,) As hKumakRecord,
                                ByRef sntR As snTotalRecord,
                                ByRef totR As totalRecord,
                                ByRef Yuhyung As String,
                                ByRef Sw26 As String)

        Dim i As Integer

        For i = 1 To 20  '경과별

            If HANBANG Then
                sntSubRecordSettingH(i, sntR, hkR, totR, Yuhyung, Sw26)
            Else
                sntSubRecordSetting(i, sntR, hkR, totR, Yuhyung, Sw26)  ''(경과별)
            End If

        Next i

    End Sub
    ''' <summary>
    ''' Adds the date grid hkR into the accumulating grid thkR over rows 1 to 20 and columns 1 to
    ''' 10; index 0 is never touched. Kumak2 to Kumak4 always accumulate. Kumak5 to Kumak10
    ''' accumulate only under the Yuhyung, Sw26 and date rules below.
    ''' </summary>
    Public Sub hkRecordMerge(ByRef thkR(,) As hKumakRecord,
                            ByRef hkR(,) As hKumakRecord,
                            ByRef sntR As snTotalRecord,
                            ByRef totR As totalRecord,
                            ByRef Weibgu As String,
                            ByRef Yuhyung As String,
                            ByRef Ymd As String,
                            ByRef Sw26 As String,
                            Optional ByVal snTatalAdd As Boolean = False)

        Dim i As Integer
        Dim j As Integer

        For i = 1 To 20
            For j = 1 To 10
                ' Row 19 column Kumak1 is overwritten rather than summed, so thkR keeps the last
                ' merged date's value there.
                If i = 19 Then
                    thkR(i, j).Kumak1 = hkR(i, j).Kumak1
                Else
                    thkR(i, j).Kumak1 += hkR(i, j).Kumak1
                End If
                thkR(i, j).Kumak2 += hkR(i, j).Kumak2
                thkR(i, j).Kumak3 += hkR(i, j).Kumak3
                thkR(i, j).Kumak4 += hkR(i, j).Kumak4

                ' Type 07 merges Kumak5/6. Otherwise Sw26 "Y" merges only Kumak5, and in that case
                ' Kumak7 to Kumak10 are not merged even for types 04/05.
                If Trim(Yuhyung) = "07" Then
                    thkR(i, j).Kumak5 += hkR(i, j).Kumak5
                    thkR(i, j).Kumak6 += hkR(i, j).Kumak6
                Else
                    If UCase(Sw26) = "Y" Then
                        thkR(i, j).Kumak5 += hkR(i, j).Kumak5
                    ElseIf (Trim(Yuhyung) = "04" And Trim(Ymd) >= "20140401") Or (Trim(Yuhyung) = "05" And Trim(Ymd) >= "20140701") Then '정신과 합계 추가(2014년 4월 1일 이후 추가)
                        thkR(i, j).Kumak7 += hkR(i, j).Kumak7
                        thkR(i, j).Kumak8 += hkR(i, j).Kumak8
                        ' Kumak9 and Kumak10 carry the 30 and 90 percent bands, matching the same
                        ' type and date rule that pBonCalcuate uses.
                        If (Trim(Yuhyung) = "04" Or Trim(Yuhyung) = "05") And Trim(Ymd) >= "20180401" Then
                            thkR(i, j).Kumak9 += hkR(i, j).Kumak9
                            thkR(i, j).Kumak10 += hkR(i, j).Kumak10
                        End If
                    End If
                End If
            Next j
        Next i

        ' The snTotalRecord sub-merge reads the per-date grid hkR, not the accumulated thkR.
        If snTatalAdd Then
            snSubRecordMerge(hkR, sntR, totR, Yuhyung, Sw26)
        End If
    End Sub

End Class
