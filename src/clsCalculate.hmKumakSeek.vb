' Splits medical charge amounts into patient-paid and insurer-claimed portions, one charge
' category at a time, and merges two sets of such totals. sntSubRecordSettingH maps a category
' index to one or more hmKumakSeek calls. Each call walks columns 1 to 10 of that category's row
' in hkR, keeps only the columns its code arguments allow, and adds the results into one
' sub-record of sntR. Every write adds to existing values rather than replacing them, so calling a
' routine twice on the same records counts its amounts twice. sntSubRecordMerge folds a second
' snTotalRecord into the first through sntSubRecordJoinII.
Imports pelnodexModCommon

Partial Public Class clsCalculate

    ''' <summary>
    ''' Inx is used both to pick the case and as the first index into hkR, so hkR's first dimension
    ''' must reach whatever Inx is passed, for example 19. Category amounts that hmKumakSeek must
    ''' set aside (hbonKumak and hchungKumak) are sums taken from totR.
    ''' </summary>
    Public Sub sntSubRecordSettingH(ByRef Inx As Integer, ByRef sntR As ixdeRelStructure.clsCalculateStructure.snTotalRecord, ByRef hkR(,) As ixdeRelStructure.clsCalculateStructure.hKumakRecord, ByRef totR As ixdeRelStructure.clsCalculateStructure.totalRecord, ByRef Yuhyung As String, ByRef Sw26 As String)
        ' Where one category feeds several sub-records, the mCode and dmCode arguments divide
        ' columns 1 to 10 between them. In case 15, Kita skips columns 8 and 4, hChupyak takes
        ' only column 8 and Bo takes only column 4, so each column is counted exactly once.
        Select Case Inx
            Case 1 ' 진료 (진찰)
                hmKumakSeek(sntR.bonIndex, hkR, Inx, sntR.Jin, "0", totR.bonPercent, hbonKumak:=totR.jinBon + totR.trafficBon, hchungKumak:=totR.jinChung + totR.trafficChung, dmCode1:=0, dmCode2:=0, Yuhyung:=Yuhyung)
            Case 2 ' 입원실 (병실-보훈제외)
                ' The two room amounts from totR are passed so that they are taken out of
                ' Ib.bigupKumak after it has been accumulated.
                hmKumakSeek(sntR.bonIndex, hkR, Inx, sntR.Ib, "0", totR.bonPercent, hbonKumak:=totR.ibBonKumak, hchungKumak:=totR.ibChungKumak, dmCode2:=0, dmCode1:=0, Yuhyung:=Yuhyung, bigupExKumak1:=totR.ib1Kumak, bigupExKumak2:=totR.ib2Kumak)
                ' These are plain assignments rather than additions, so Ib1 and Ib2 hold only the
                ' current totR values.
                sntR.Ib1.bigupKumak = totR.ib1Kumak
                sntR.Ib2.bigupKumak = totR.ib2Kumak
            Case 3 ' 투약및조제료
                hmKumakSeek(sntR.bonIndex, hkR, Inx, sntR.Toyak1, "1", totR.bonPercent, hbonKumak:=totR.toyakBon, hchungKumak:=totR.toyakChung, dmCode2:=0, dmCode1:=0, Yuhyung:=Yuhyung, Sw26:=Sw26)
                ' Toyak2 gets the same columns as Toyak1 but in the Gasan "2" mode. No set-aside
                ' amounts or Sw26 flag are passed for it, so its split uses only bonPercent.
                hmKumakSeek(sntR.bonIndex, hkR, Inx, sntR.Toyak2, "2", totR.bonPercent, dmCode2:=0, Yuhyung:=Yuhyung)
            Case 4
                ' The positional 8 is mCode, so Jaeryo takes column 8 only. The next call gives
                ' hSisul every other column.
                hmKumakSeek(sntR.bonIndex, hkR, Inx, sntR.Jaeryo, "1", totR.bonPercent, 8, Yuhyung:=Yuhyung)
                hmKumakSeek(sntR.bonIndex, hkR, Inx, sntR.hSisul, "0", totR.bonPercent, dmCode2:=0, hbonKumak:=totR.chunaBonKumak, hchungKumak:=totR.chunaChungKumak, dmCode1:=8, Yuhyung:=Yuhyung)
            Case 5 ' 검사료
                hmKumakSeek(sntR.bonIndex, hkR, Inx, sntR.Lab, "0", totR.bonPercent, dmCode2:=0, Yuhyung:=Yuhyung)
            Case 6
                hmKumakSeek(sntR.bonIndex, hkR, Inx, sntR.hMulri, "0", totR.bonPercent, Yuhyung:=Yuhyung)
            Case 7 '종합병원관리료
                hmKumakSeek(sntR.bonIndex, hkR, Inx, sntR.Jong, "0", totR.bonPercent, dmCode2:=0, Yuhyung:=Yuhyung)
            Case 15 ' 기타 + 보조기 + 보
                hmKumakSeek(sntR.bonIndex, hkR, Inx, sntR.Kita, "0", totR.bonPercent, dmCode1:=8, dmCode2:=4, Yuhyung:=Yuhyung)
                hmKumakSeek(sntR.bonIndex, hkR, Inx, sntR.hChupyak, "0", totR.bonPercent, 8, Yuhyung:=Yuhyung)
                hmKumakSeek(sntR.bonIndex, hkR, Inx, sntR.Bo, "0", totR.bonPercent, 4, Yuhyung:=Yuhyung)
            Case 16 'Diet 식대
                hmKumakSeek(sntR.bonIndex, hkR, Inx, sntR.Diet, "0", totR.bonPercent, hbonKumak:=totR.dietBon, hchungKumak:=totR.dietChung, dmCode2:=0, dmCode1:=0, Yuhyung:=Yuhyung)
            Case 19 ' 약제/보험급여 = 필수약가산
                hmKumakSeek(sntR.bonIndex, hkR, Inx, sntR.gasanKumak, "2", totR.bonPercent, 1, Yuhyung:=Yuhyung)
            Case 20 ' 약제/보험급여 외 = 가산제외
            ' Index 20 has no branch and adds nothing. Any other unlisted index goes into Kita
            ' with no column excluded.
            Case Else
                hmKumakSeek(sntR.bonIndex, hkR, Inx, sntR.Kita, "0", totR.bonPercent, dmCode2:=0, Yuhyung:=Yuhyung)
        End Select
    End Sub


    ''' <summary>
    ''' Results reach the caller through stsR. hbonKumak and hchungKumak are portions of the
    ''' category total that are excluded from the bonPercent split. hbonKumak is then added back
    ''' whole to the patient share.
    ''' </summary>
    Public Sub hmKumakSeek(ByRef bonIndex As String, _
                           ByRef hkR(,) As ixdeRelStructure.clsCalculateStructure.hKumakRecord, _
                           ByRef hCode As Integer, _
                           ByRef stsR As ixdeRelStructure.clsCalculateStructure.snTotalSubRecord, _
                           ByRef Gasan As String, _
                           ByRef bonPercent As Double, _
                           Optional ByRef mCode As Integer = 0, _
                           Optional ByRef hbonKumak As Double = 0, _
                           Optional ByRef hchungKumak As Double = 0, _
                           Optional ByRef dmCode1 As Integer = 0, _
                           Optional ByRef dmCode2 As Integer = 0, _
                           Optional ByRef dmCode3 As Integer = 0, _
                           Optional ByRef Yuhyung As String = "", _
                           Optional ByRef Sw26 As String = "", _
                           Optional ByVal bigupExKumak1 As Double = 0, _
                           Optional ByVal bigupExKumak2 As Double = 0)

        Dim totKumak As Double = 0
        Dim bonKumak As Double = 0
        Dim chungKumak As Double = 0
        Dim baseKumak As Double = 0
        Dim exKumak As Double = 0
        Dim ilbuKumak As Double = 0
        Dim daeKumak As Double = 0
        Dim daeBon As Double = 0
        Dim daeChung As Double = 0
        Dim zeroCount As Double = 0
        Dim su1Zero As Double = 0
        Dim su2Zero As Double = 0
        Dim hugaCount As Double = 0
        Dim su1Gohyu As Double = 0
        Dim su2Gohyu As Double = 0
        Dim daeCount As Double = 0
        Dim su1Mogyoku As Double = 0
        Dim su2Mogyoku As Double = 0

        ' Columns run from 1 to 10, so hkR's second dimension must reach 10.
        For ix = 1 To 10
            ' A positive mCode keeps only that single column. Positive dmCode1 to dmCode3 values
            ' each drop one column. A value of 0 turns that filter off.
            If mCode > 0 Then
                If mCode <> ix Then Continue For
            End If
            If dmCode1 > 0 Then
                If dmCode1 = ix Then Continue For
            End If
            If dmCode2 > 0 Then
                If dmCode2 = ix Then Continue For
            End If
            If dmCode3 > 0 Then
                If dmCode3 = ix Then Continue For
            End If
            ' When NHICLIST is set and bonIndex is numerically 1 to 3, Kumak1 and Kumak2 are left
            ' out here. The same test also zeroes totKumak, exKumak and bonKumak below, so only
            ' the extra counts reach the sub-record.
            If Not NHICLIST Then
                stsR.Kumak1 = stsR.Kumak1 + hkR(hCode, ix).Kumak1
                stsR.Kumak2 = stsR.Kumak2 + hkR(hCode, ix).Kumak2
            Else
                If Val(bonIndex) >= 1 AndAlso Val(bonIndex) <= 3 Then
                Else
                    stsR.Kumak1 = stsR.Kumak1 + hkR(hCode, ix).Kumak1
                    stsR.Kumak2 = stsR.Kumak2 + hkR(hCode, ix).Kumak2
                End If
            End If

            ' Gasan chooses the base amount. "1" uses Kumak1, "2" uses Kumak2, and anything else
            ' uses their sum. Only modes "1" and the default also add Kumak3 and Kumak4 to
            ' allKumak and bigupKumak.
            Select Case Trim(Gasan)
                Case "1" '100%
                    If Trim(Yuhyung) = "07" Then
                        ilbuKumak += hkR(hCode, ix).Kumak5
                    End If

                    If Not NHICLIST Then
                        totKumak += hkR(hCode, ix).Kumak1
                    Else
                        If Val(bonIndex) >= 1 AndAlso Val(bonIndex) <= 3 Then
                        Else
                            totKumak += hkR(hCode, ix).Kumak1
                        End If
                    End If
                    stsR.allKumak = stsR.allKumak + hkR(hCode, ix).Kumak3
                    ' The Sw26 flag, compared without regard to case, adds Kumak5 to allKumak, but
                    ' only in mode "1".
                    If UCase(Sw26) = "Y" Then
                        stsR.allKumak = stsR.allKumak + hkR(hCode, ix).Kumak5
                    End If
                    stsR.bigupKumak = stsR.bigupKumak + hkR(hCode, ix).Kumak4
                    ' For Yuhyung "04" or "05", Kumak7 to Kumak10 are collected as four separate
                    ' pools. Each pool is split later at its own fixed ratio.
                    If Trim(Yuhyung) = "04" Or Trim(Yuhyung) = "05" Then
                        daeKumak += hkR(hCode, ix).Kumak7
                        zeroCount += hkR(hCode, ix).Kumak8
                        hugaCount += hkR(hCode, ix).Kumak9
                        daeCount += hkR(hCode, ix).Kumak10
                    End If
                ' In this mode, allKumak and bigupKumak are never touched.
                Case "2" '50%
                    If Trim(Yuhyung) = "07" Then
                        ilbuKumak += hkR(hCode, ix).Kumak6
                    End If

                    If Not NHICLIST Then
                        totKumak += hkR(hCode, ix).Kumak2
                    Else
                        If Val(bonIndex) >= 1 AndAlso Val(bonIndex) <= 3 Then
                        Else
                            totKumak += hkR(hCode, ix).Kumak2
                        End If
                    End If

                    If Trim(Yuhyung) = "04" Or Trim(Yuhyung) = "05" Then
                        ' For categories 3 and 4 in mode "2", the Kumak7 to Kumak10 pools are
                        ' skipped.
                        If hCode = 3 Or hCode = 4 Then
                        Else
                            daeKumak += hkR(hCode, ix).Kumak7
                            zeroCount += hkR(hCode, ix).Kumak8
                            hugaCount += hkR(hCode, ix).Kumak9
                            daeCount += hkR(hCode, ix).Kumak10
                        End If
                    End If
                ' With Yuhyung "07", both Kumak5 and Kumak6 count toward ilbuKumak. Mode "1" uses
                ' only Kumak5 and mode "2" only Kumak6.
                Case Else
                    If Trim(Yuhyung) = "07" Then
                        ilbuKumak = ilbuKumak + hkR(hCode, ix).Kumak5 + hkR(hCode, ix).Kumak6
                    End If

                    If Not NHICLIST Then
                        totKumak = totKumak + hkR(hCode, ix).Kumak1 + hkR(hCode, ix).Kumak2
                    Else
                        If Val(bonIndex) >= 1 AndAlso Val(bonIndex) <= 3 Then
                        Else
                            totKumak = totKumak + hkR(hCode, ix).Kumak1 + hkR(hCode, ix).Kumak2
                        End If
                    End If
                    stsR.allKumak = stsR.allKumak + hkR(hCode, ix).Kumak3
                    stsR.bigupKumak = stsR.bigupKumak + hkR(hCode, ix).Kumak4
                    If Trim(Yuhyung) = "04" Or Trim(Yuhyung) = "05" Then
                        daeKumak += hkR(hCode, ix).Kumak7
                        zeroCount += hkR(hCode, ix).Kumak8
                        hugaCount += hkR(hCode, ix).Kumak9
                        daeCount += hkR(hCode, ix).Kumak10
                    End If
            End Select
        Next

        ' The summed base is rounded with modCommon.RoundD to zero decimals before any split, so
        ' every later share works from a whole figure.
        totKumak = modCommon.RoundD(totKumak, 0, True, "-")

        If Not NHICLIST Then
            exKumak = hbonKumak + hchungKumak
        Else
            If Val(bonIndex) >= 1 AndAlso Val(bonIndex) <= 3 Then
            Else
                exKumak = hbonKumak + hchungKumak
            End If
        End If
        ' Only the part left after the set-aside amounts is multiplied by bonPercent. For example,
        ' totKumak 10000 with hbonKumak 1000 and hchungKumak 2000 gives baseKumak 7000.
        baseKumak = totKumak - exKumak

        Dim tmpVal As Double
        ' Each pool is split the same way. The first share is the rounded pool times a fixed
        ' ratio, and the second share is the rounded remainder, so the two together rebuild the
        ' pool. For example, daeKumak 1000 gives 500 and 500.
        tmpVal = daeKumak * 0.5
        daeBon = modCommon.RoundD(tmpVal, 0, True, "-")
        tmpVal = daeKumak - daeBon
        daeChung = modCommon.RoundD(tmpVal, 0, True, "-")

        ' For example, zeroCount 100 splits into 80 (su1Zero) and 20 (su2Zero). The hugaCount
        ' split uses 0.3 and the daeCount split uses 0.9.
        tmpVal = zeroCount * 0.8
        su1Zero = modCommon.RoundD(tmpVal, 0, True, "-")
        tmpVal = zeroCount - su1Zero
        su2Zero = modCommon.RoundD(tmpVal, 0, True, "-")

        tmpVal = hugaCount * 0.3
        su1Gohyu = modCommon.RoundD(tmpVal, 0, True, "-")
        tmpVal = hugaCount - su1Gohyu
        su2Gohyu = modCommon.RoundD(tmpVal, 0, True, "-")

        tmpVal = daeCount * 0.9
        su1Mogyoku = modCommon.RoundD(tmpVal, 0, True, "-")
        tmpVal = daeCount - su1Mogyoku
        su2Mogyoku = modCommon.RoundD(tmpVal, 0, True, "-")

        ' Continuing the example with bonPercent 0.3: 7000 × 0.3 = 2100, plus hbonKumak 1000,
        ' gives bonKumak 3100.
        If Not NHICLIST Then
            tmpVal = baseKumak * bonPercent
            bonKumak = modCommon.RoundD(tmpVal, 0, True, "-") + hbonKumak
        Else
            If Val(bonIndex) >= 1 AndAlso Val(bonIndex) <= 3 Then
            Else
                tmpVal = baseKumak * bonPercent
                bonKumak = modCommon.RoundD(tmpVal, 0, True, "-") + hbonKumak
            End If
        End If

        ' The claim is everything not billed to the patient, so hchungKumak lands here implicitly.
        ' In the example, 10000 − 3100 = 6900, which is 4900 + 2000.
        chungKumak = totKumak - bonKumak

        ' The total adds all four pools in full. Patient and claim each receive their own share of
        ' every pool. ilbuKumak goes wholly to the patient and appears in no claim amount.
        stsR.chongKumak = stsR.chongKumak + totKumak + ilbuKumak + daeKumak + zeroCount + hugaCount + daeCount
        stsR.bonKumak = stsR.bonKumak + bonKumak + ilbuKumak + daeBon + su1Zero + su1Gohyu + su1Mogyoku
        stsR.chungKumak = stsR.chungKumak + chungKumak + daeChung + su2Zero + su2Gohyu + su2Mogyoku
        ' These subtractions run once, after the loop. A zero or negative value leaves bigupKumak
        ' unchanged.
        If bigupExKumak1 > 0 Then
            stsR.bigupKumak = stsR.bigupKumak - bigupExKumak1
        End If
        If bigupExKumak2 > 0 Then
            stsR.bigupKumak = stsR.bigupKumak - bigupExKumak2
        End If
    End Sub
    ''' <summary>
    ''' The sub-records are always combined. Only when Weibgu trims to "2" are the Total and
    ''' gasanKumak sub-records, the header sums and the header codes brought over as well.
    ''' </summary>
    Private Sub sntSubRecordMerge(Weibgu As String, ByRef sntR As ixdeRelStructure.clsCalculateStructure.snTotalRecord, osntR As ixdeRelStructure.clsCalculateStructure.snTotalRecord)
        sntSubRecordJoinII(sntR.Jin, osntR.Jin)
        sntSubRecordJoinII(sntR.Ib1, osntR.Ib1)
        sntSubRecordJoinII(sntR.Ib2, osntR.Ib2)
        sntSubRecordJoinII(sntR.Ib, osntR.Ib)
        sntSubRecordJoinII(sntR.Diet, osntR.Diet)
        sntSubRecordJoinII(sntR.Toyak1, osntR.Toyak1)
        sntSubRecordJoinII(sntR.Toyak2, osntR.Toyak2)
        sntSubRecordJoinII(sntR.Jusa1, osntR.Jusa1)
        sntSubRecordJoinII(sntR.Jusa2, osntR.Jusa2)
        sntSubRecordJoinII(sntR.Machi, osntR.Machi)
        sntSubRecordJoinII(sntR.Susul, osntR.Susul)
        sntSubRecordJoinII(sntR.Lab, osntR.Lab)
        sntSubRecordJoinII(sntR.Xray, osntR.Xray)
        sntSubRecordJoinII(sntR.XrayChiryo, osntR.XrayChiryo)
        sntSubRecordJoinII(sntR.Jaeryo, osntR.Jaeryo)
        sntSubRecordJoinII(sntR.Ihak, osntR.Ihak)
        sntSubRecordJoinII(sntR.Jong, osntR.Jong)
        sntSubRecordJoinII(sntR.Blood, osntR.Blood)
        sntSubRecordJoinII(sntR.CT, osntR.CT)
        sntSubRecordJoinII(sntR.MRI, osntR.MRI)
        sntSubRecordJoinII(sntR.PET, osntR.PET)
        sntSubRecordJoinII(sntR.Sono, osntR.Sono)
        sntSubRecordJoinII(sntR.Bo, osntR.Bo)
        sntSubRecordJoinII(sntR.Kita, osntR.Kita)
        sntSubRecordJoinII(sntR.hSisul, osntR.hSisul)
        sntSubRecordJoinII(sntR.hMulri, osntR.hMulri)
        sntSubRecordJoinII(sntR.hChupyak, osntR.hChupyak)
        sntSubRecordJoinII(sntR.ldrgKumak, osntR.ldrgKumak)
        sntSubRecordJoinII(sntR.belowKumak, osntR.belowKumak)
        sntSubRecordJoinII(sntR.certKumak, osntR.certKumak)
        sntSubRecordJoinII(sntR.npKumak, osntR.npKumak)
        sntSubRecordJoinII(sntR.ldrgChongKum, osntR.ldrgChongKum)
        sntSubRecordJoinII(sntR.wdrgKumak, osntR.wdrgKumak)
        sntSubRecordJoinII(sntR.drgKumak, osntR.drgKumak)

        ' In this branch gasanYul and bonIndex are replaced by osntR's values instead of being
        ' added.
        If Trim(Weibgu) = "2" Then
            sntSubRecordJoinII(sntR.Total, osntR.Total)
            sntR.gasanYul = osntR.gasanYul
            sntSubRecordJoinII(sntR.gasanKumak, osntR.gasanKumak)
            sntR.bonIndex = osntR.bonIndex

            sntR.sChong = sntR.sChong + osntR.sChong
            sntR.chongKumak = sntR.chongKumak + osntR.chongKumak
            sntR.bonKumak = sntR.bonKumak + osntR.bonKumak
            sntR.chungKumak = sntR.chungKumak + osntR.chungKumak
            sntR.JangKumak = sntR.JangKumak + osntR.JangKumak
            sntR.jiwonKumak = sntR.jiwonKumak + osntR.jiwonKumak
            sntR.ghJiwonKumak = sntR.ghJiwonKumak + osntR.ghJiwonKumak
            sntR.allKumak = sntR.allKumak + osntR.allKumak
            sntR.bigupKumak = sntR.bigupKumak + osntR.bigupKumak
            sntR.AllChongKumak = sntR.AllChongKumak + osntR.AllChongKumak
            sntR.bhChongKumak = sntR.bhChongKumak + osntR.bhChongKumak
            sntR.AChongKumak = sntR.AChongKumak + osntR.AChongKumak
            sntR.BChongKumak = sntR.BChongKumak + osntR.BChongKumak
            sntR.bChungKumak = sntR.bChungKumak + osntR.bChungKumak
            sntR.pregKumak = sntR.pregKumak + osntR.pregKumak
            sntR.pregBigup = sntR.pregBigup + osntR.pregBigup
            sntR.drugMargin = sntR.drugMargin + osntR.drugMargin
            sntR.DaebulKumak = sntR.DaebulKumak + osntR.DaebulKumak
            sntR.sangKumak = sntR.sangKumak + osntR.sangKumak
            sntR.sBonKumak = sntR.sBonKumak + osntR.sBonKumak
            sntR.bBonKumak = sntR.bBonKumak + osntR.bBonKumak
            sntR.boBonKumak = sntR.boBonKumak + osntR.boBonKumak
            sntR.pChongKumak = sntR.pChongKumak + osntR.pChongKumak
            sntR.pBonKumak = sntR.pBonKumak + osntR.pBonKumak
            sntR.pChungKumak = sntR.pChungKumak + osntR.pChungKumak
            sntR.pBChungKumak = sntR.pBChungKumak + osntR.pBChungKumak
            sntR.addBigup = sntR.addBigup + osntR.addBigup
            ' These header codes are overwritten, not summed, so after a merge they reflect osntR
            ' alone.
            sntR.Gongsang = osntR.Gongsang
            sntR.vCode = osntR.vCode
            sntR.Jongbl = osntR.Jongbl
            sntR.drgCode = osntR.drgCode
            sntR.Duty = osntR.Duty
            sntR.Gonghyu = osntR.Gonghyu
            sntR.Night = osntR.Night
            sntR.yType = osntR.yType
        End If
    End Sub
    ''' <summary>
    ''' Adds the seven amount fields of ostsR into stsR. Since ostsR is passed by value, only stsR
    ''' changes.
    ''' </summary>
    Private Sub sntSubRecordJoinII(ByRef stsR As ixdeRelStructure.clsCalculateStructure.snTotalSubRecord, ostsR As ixdeRelStructure.clsCalculateStructure.snTotalSubRecord)
        stsR.bonKumak = stsR.bonKumak + ostsR.bonKumak
        stsR.chungKumak = stsR.chungKumak + ostsR.chungKumak
        stsR.allKumak = stsR.allKumak + ostsR.allKumak
        stsR.bigupKumak = stsR.bigupKumak + ostsR.bigupKumak
        stsR.selectKumak = stsR.selectKumak + ostsR.selectKumak
        stsR.Kumak1 = stsR.Kumak1 + ostsR.Kumak1
        stsR.Kumak2 = stsR.Kumak2 + ostsR.Kumak2
    End Sub
    ''' <summary>
    ''' Does the same accumulation as sntSubRecordJoinII but takes the seven amounts as separate
    ''' arguments instead of from a second sub-record.
    ''' </summary>
    Private Sub sntSubRecordJoin(ByRef stsR As ixdeRelStructure.clsCalculateStructure.snTotalSubRecord, bonKumak As Double, chungKumak As Double, allKumak As Double, bigupKumak As Double, selectKumak As Double, Kumak1 As Double, Kumak2 As Double)
        stsR.bonKumak = stsR.bonKumak + bonKumak
        stsR.chungKumak = stsR.chungKumak + chungKumak
        stsR.allKumak = stsR.allKumak + allKumak
        stsR.bigupKumak = stsR.bigupKumak + bigupKumak
        stsR.selectKumak = stsR.selectKumak + selectKumak
        stsR.Kumak1 = stsR.Kumak1 + Kumak1
        stsR.Kumak2 = stsR.Kumak2 + Kumak2
    End Sub
End Class
