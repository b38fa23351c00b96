' Works out, for each charge line, the patient's own share (bonKumak) and the claimed remainder
' (chungKumak), then can add both amounts into the category totals held in one snTotalRecord.
' codeBonCalculate walks jyRecord items and codeBonCalculateFromTreatment walks treatmentRecord
' items. Each one takes the line amount from Kumak1 or Kumak2 according to Gasan and tries a fixed
' order of special rules. Lines that no rule catches go to codeBonCalculateOne, or to
' codeBonCalculateOneH when tHanbang is True. The same flag picks sntSubRecordAdd or
' sntSubRecordAddH, which choose one field of the by-reference sntR and pass it with the amounts
' to sntSubRecordJoin. Adding to the totals only happens when the YONGSUTRUE, DETAILTRUE or
' STATTRUE flags tested by each method allow it.
Imports MySql.Data.MySqlClient
Imports pelnodexModCommon.DB
Imports pelnodexModCommon.Utils
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexVarSetup.modVars


Partial Public Class clsCalculate
    ''' <summary>
    ''' Chooses exactly one field of sntR for a charge line from Gu, hCode, mCode, Yakgu, Gasan and
    ''' bedGubun, then hands that field and all five amounts plus Kumak1 and Kumak2 to
    ''' sntSubRecordJoin; codes that match no case end in Kita.
    ''' </summary>
    Private Sub sntSubRecordAdd(ByRef sntR As snTotalRecord, hCode As String, mCode As String, Gu As String, Yakgu As String,
            Gasan As String, bonKumak As Double, chungKumak As Double, allKumak As Double, bigupKumak As Double,
            selectKumak As Double, Optional bedGubun As String = "0", Optional Kumak1 As Double = 0, Optional Kumak2 As Double = 0)
        ' The Gu test runs before hCode, so a line with Gu A, B, D or E goes to belowKumak
        ' whatever its hCode; UCase$ lets lowercase letters match too.
        Select Case UCase$(Gu)
            Case "A", "B", "D", "E"
                '식대 급여금액에 따른 금액 계상이 달라짐.
                sntSubRecordJoin(sntR.belowKumak, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
                ' Leaving here keeps the line from being counted a second time by the hCode switch
                ' below.
                Exit Sub
        End Select

        ' Val reads only the leading digits, so "03" and "3" both match Case 3. An empty or
        ' non-numeric code gives 0 and falls to Case Else (Kita), as does 13, which has no case.
        Select Case Val(hCode)
            Case 1		'입원료
                sntSubRecordJoin(sntR.Jin, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
            Case 2		'이학요법료
                ' bedGubun is trimmed, so " 1" still selects Ib1; the default "0" and any unlisted
                ' value go to Ib.
                Select Case Trim$(bedGubun)
                    Case "1"	'물리치료
                        sntSubRecordJoin(sntR.Ib1, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
                    Case "2", "3"	'작업, 언어
                        sntSubRecordJoin(sntR.Ib2, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
                    Case Else
                        sntSubRecordJoin(sntR.Ib, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
                End Select
            Case 3		'투약료
                ' Only a trimmed Gasan of "1" selects Toyak1; every other value, including empty,
                ' goes to Toyak2.
                If Trim(Gasan) = "1" Then
                    sntSubRecordJoin(sntR.Toyak1, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
                Else
                    sntSubRecordJoin(sntR.Toyak2, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
                End If
            Case 4		'주사료
                ' Same Gasan split as for hCode 3: "1" goes to Jusa1, anything else to Jusa2.
                If Trim(Gasan) = "1" Then
                    sntSubRecordJoin(sntR.Jusa1, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
                Else
                    sntSubRecordJoin(sntR.Jusa2, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
                End If
            Case 5		'마취료
                sntSubRecordJoin(sntR.Machi, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
            Case 6		'이학요법료
                sntSubRecordJoin(sntR.Ihak, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
            Case 7		'처치및수술료
                sntSubRecordJoin(sntR.Jong, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
            Case 8		'검사료
                ' Yakgu "8" is tested first, so such a line goes to Jaeryo even when its mCode is
                ' 3.
                If Trim$(Yakgu) = "8" Then
                    sntSubRecordJoin(sntR.Jaeryo, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
                ElseIf Val(mCode) = 3 Then
                    '혈액은행
                    sntSubRecordJoin(sntR.Blood, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
                Else
                    sntSubRecordJoin(sntR.Susul, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
                End If
            Case 9		'병리진단료
                ' For hCode 9, mCode 3 selects Sono and every other mCode selects Lab.
                If Val(mCode) = 3 Then
                    sntSubRecordJoin(sntR.Sono, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
                Else
                    sntSubRecordJoin(sntR.Lab, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
                End If
            Case 10		'영상진단료
                ' For hCode 10, mCode 2 selects XrayChiryo and any other value selects Xray.
                If Val(mCode) = 2 Then
                    sntSubRecordJoin(sntR.XrayChiryo, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
                Else
                    sntSubRecordJoin(sntR.Xray, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
                End If
            Case 11		'컴퓨터 단층 촬영료
                sntSubRecordJoin(sntR.CT, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
            Case 12		'자기공명 영상진단료   '폐지
                ' For hCode 12, mCode 2 goes to PET and every other mCode to MRI.
                If Val(mCode) = 2 Then '방사선치료 15년 1월1일부터 영상로 통합
                    sntSubRecordJoin(sntR.PET, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
                Else
                    sntSubRecordJoin(sntR.MRI, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
                End If
            Case 14		'진단용방사선동위원소
                sntSubRecordJoin(sntR.ldrgKumak, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
            Case 15
                ' hCode 15 is split by mCode: 4 goes to certKumak, 6 to Bo, and any other value
                ' shares the Kita total with unmatched hCodes.
                Select Case Val(mCode)
                    Case 4
                        '자격은 mCode로 구분 4:진찰료
                        sntSubRecordJoin(sntR.certKumak, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
                    Case 6
                        '약제비 구분(2014년12월31일 이전)
                        sntSubRecordJoin(sntR.Bo, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
                    Case Else
                        sntSubRecordJoin(sntR.Kita, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
                End Select
            Case 16		'식대
                sntSubRecordJoin(sntR.Diet, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
            Case Else
                '기타
                sntSubRecordJoin(sntR.Kita, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
        End Select

    End Sub
    ''' <summary>
    ''' Applies the same Gu rule and the same routing for hCode 1 to 3 as sntSubRecordAdd, but maps
    ''' the other codes differently; both calculation methods call it instead of sntSubRecordAdd
    ''' when tHanbang is True. hCode 8 to 14 have no case here and end in Kita.
    ''' </summary>
    Private Sub sntSubRecordAddH(ByRef sntR As snTotalRecord, hCode As String, mCode As String, Gu As String, Yakgu As String,
            Gasan As String, bonKumak As Double, chungKumak As Double, allKumak As Double, bigupKumak As Double,
            selectKumak As Double, Optional bedGubun As String = "0", Optional Kumak1 As Double = 0, Optional Kumak2 As Double = 0)
        Select Case UCase$(Gu)
            Case "A", "B", "D", "E"
                '식대 급여금액에 따른 금액 계상이 달라짐.
                sntSubRecordJoin(sntR.belowKumak, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
                Exit Sub
        End Select

        Select Case Val(hCode)
            Case 1		'입원료
                sntSubRecordJoin(sntR.Jin, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
            Case 2		'이학요법료
                Select Case Trim$(bedGubun)
                    Case "1"	'물리치료
                        sntSubRecordJoin(sntR.Ib1, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
                    Case "2", "3"	'재활치료(작업, 언어)
                        sntSubRecordJoin(sntR.Ib2, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
                    Case Else
                        sntSubRecordJoin(sntR.Ib, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
                End Select
            Case 3		'투약료
                If Trim(Gasan) = "1" Then '원내조제
                    sntSubRecordJoin(sntR.Toyak1, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
                Else '외래
                    sntSubRecordJoin(sntR.Toyak2, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
                End If
            Case 4		'약품비&치료재료대
                ' For hCode 4, Gasan "1" goes to Jaeryo and any other value to hSisul, whereas
                ' sntSubRecordAdd splits hCode 4 between Jusa1 and Jusa2.
                If Trim(Gasan) = "1" Then
                    sntSubRecordJoin(sntR.Jaeryo, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
                Else
                    sntSubRecordJoin(sntR.hSisul, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
                End If
            Case 5		'검사료
                sntSubRecordJoin(sntR.Lab, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
            Case 6		' 방사선(영상)료
                sntSubRecordJoin(sntR.hMulri, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
            Case 7		'처치및수술료(MRI별도)		
                sntSubRecordJoin(sntR.Jong, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
            Case 15
                ' Here mCode 8 goes to hChupyak, and mCode 6 has no case, so it lands in Kita
                ' rather than Bo.
                Select Case Val(mCode)
                    Case 4 ' 자격은 mCode로 구분 (4:진찰료 )
                        sntSubRecordJoin(sntR.certKumak, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
                    Case 8 ' 한약제탕료
                        sntSubRecordJoin(sntR.hChupyak, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
                    Case Else
                        sntSubRecordJoin(sntR.Kita, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
                End Select
            Case 16		'한방치료식대
                sntSubRecordJoin(sntR.Diet, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
            Case Else
                    '기타
                sntSubRecordJoin(sntR.Kita, bonKumak, chungKumak, allKumak, bigupKumak, selectKumak, Kumak1, Kumak2)
        End Select
    End Sub

    ''' <summary>
    ''' Sets bonKumak and chungKumak on each jyR item in place and, when the flags allow, adds them
    ''' into sntR. For each item the first matching rule wins, in this order: DRG skip, notAmount,
    ''' Yuhyung 07 with Gu 7, isInspect, the 외래산정특례협진구분 rates, the item's own bonPercent, hCode 17
    ''' or 18, and finally codeBonCalculateOne or codeBonCalculateOneH.
    ''' </summary>
    Public Sub codeBonCalculate(ByRef jyR() As jyRecord, ByRef kbysR As kibonRecord, ByRef totR As totalRecord, ByRef Weibgu As String, ByRef Yuhyung As String,
                                ByRef Ymd As String, ByRef swNai As Integer,
                                voucherTestWork As String, Gongsang As String,
                                Optional Jongbl As String = "", Optional tHanbang As Boolean = False, Optional ByRef sntR As snTotalRecord = Nothing,
                                Optional Sw1 As String = "", Optional roomException As Boolean = False, Optional saupKiho As String = "",
                                Optional resClinic As String = "0", Optional coronaTherapyCenter As String = "")

        Dim i As Long
        Dim Kumak As Double = 0
        Dim kumak1 As Double = 0
        Dim kumak2 As Double = 0
        ' The loop starts at 1, so jyR(0) is never processed, and an array holding only element 0
        ' leaves everything unchanged.
        For i = 1 To UBound(jyR)
            With jyR(i)
                ' bonIndex is copied from totR for every item, DRG lines included, before any
                ' other check.
                .bonIndex = Val(totR.bonIndex)
                ' kumak1 and kumak2 are reset on every pass, so only the one chosen by Gasan is
                ' nonzero when passed on. For example, Gasan "2" with Kumak2 10000 gives Kumak
                ' 10000, kumak1 0 and kumak2 10000.
                kumak1 = 0
                kumak2 = 0
                If Trim(.Gasan) = "2" Then
                    Kumak = .Kumak2
                    kumak2 = .Kumak2
                Else
                    Kumak = .Kumak1      'Kumak1=원내조제 약가
                    kumak1 = .Kumak1     '외래관리료는 투약+조제
                End If
                ' A line whose pGu is DRG (in any letter case) skips everything below: its
                ' bonKumak and chungKumak keep their earlier values and nothing is added to sntR.
                If UCase$(.pGu) <> "DRG" Then
                    ' notAmount "1" is checked first, so such a line is fully claimed: bonKumak is
                    ' 0 and chungKumak is the whole amount.
                    If Trim(.notAmount) = "1" Then          '급여구분3 급여가능금액이 없는경우
                        .bonKumak = 0

                    ElseIf Trim(Yuhyung) = "07" And Trim(.Gu) = "7" Then             '가족계획,처치 및 수술료는 전액 본인부담
                        .bonKumak = Kumak

                    ' The rate is KiYs(3) divided by 100, so KiYs(3) holds a whole percentage; for
                    ' example, 30 gives 0.3.
                    ElseIf .isInspect Then
                        .bonKumak = kumakBonCalculate(Kumak, .Gu, kbysR.KiYs(3) / 100, False)

                    ElseIf Trim(.외래산정특례협진구분) = "1" Then
                        ' A negative cbonPercent or cctPercent means no rate applies to the line,
                        ' which then goes to the general rules at SetjyKumak.
                        If totR.cbonPercent >= 0 Then
                            .bonKumak = kumakBonCalculate(Kumak, .Gu, totR.cbonPercent, False)
                        Else
                            GoTo SetjyKumak
                        End If
                    ElseIf Trim(.외래산정특례협진구분) = "2" Then
                        If totR.cctPercent >= 0 Then
                            .bonKumak = kumakBonCalculate(Kumak, .Gu, totR.cctPercent, False)
                        Else
                            GoTo SetjyKumak
                        End If
                    Else
' Reached both through the Else branch and by GoTo from the two 협진 branches above when their rate
' is negative.
SetjyKumak:
                        ' A positive per-item bonPercent wins over every rule below. It is the
                        ' only kumakBonCalculate call here whose final argument is True.
                        If .bonPercent > 0 Then
                            .bonKumak = kumakBonCalculate(Kumak, .Gu, .bonPercent, True)
                        Else
                            '보훈 할증은 미적용
                            Select Case Trim$(.hCode)
                                ' hCode 17 and 18 add the line amount to Kumak3 or Kumak4, on top
                                ' of any amount already there, and zero both shares. They then
                                ' jump past the chungKumak line so that chungKumak stays 0 instead
                                ' of becoming the full amount.
                                Case "17"
                                    .Kumak3 += Kumak
                                    .bonKumak = 0
                                    .chungKumak = 0
                                    GoTo AddSubRecord
                                Case "18"
                                    .Kumak4 += Kumak
                                    .bonKumak = 0
                                    .chungKumak = 0
                                    GoTo AddSubRecord
                                Case Else
                                    ' The H variant gets the same leading arguments, but not Sw1,
                                    ' the DRG inpatient amounts, tejangExist, Ymd, resClinic or
                                    ' coronaTherapyCenter.
                                    If tHanbang Then
                                        .bonKumak = codeBonCalculateOneH(kbysR, Kumak, .Gu, .Gasan, .hCode, .mCode, .ohCode, .omCode, Weibgu, Yuhyung, swNai, .Jy28, .Jy38, .Wecode, totR.bonPercent, totR.ctPercent, totR.dietPercent, totR.dietGPercent, totR.jinBon, totR.ibBonKumak, totR.toyakBon, totR.npInjBon, totR.jaeryoBon, totR.psyBonKumak, totR.psyPercent, voucherTestWork, .yCode, Gongsang, .exCheck, Jongbl, .bedGubun, .bedIndex, .bedReason, .bedDay, roomException, saupKiho, totR.requestBonKumak)
                                    Else
                                        .bonKumak = codeBonCalculateOne(kbysR, Kumak, .Gu, .Gasan, .hCode, .mCode, .ohCode, .omCode, Weibgu, Yuhyung, swNai, .Jy28, .Jy38, .Wecode, totR.bonPercent, totR.ctPercent, totR.dietPercent, totR.dietGPercent, totR.jinBon, totR.ibBonKumak, totR.toyakBon, totR.npInjBon, totR.jaeryoBon, totR.psyBonKumak, totR.psyPercent, voucherTestWork, .yCode, Gongsang, .exCheck, Jongbl, .bedGubun, .bedIndex, .bedReason, .bedDay, Sw1, .drgBaseIbwonKumak, .drgAddIbwonKumak, .tejangExist, roomException, saupKiho, totR.requestBonKumak, Ymd, resClinic, coronaTherapyCenter)
                                    End If
                            End Select
                        End If
                    End If

                    ' chungKumak is the remainder, so the two shares always add up to the line
                    ' amount; for example, 10000 with bonKumak 3000 leaves 7000.
                    .chungKumak = Kumak - .bonKumak
AddSubRecord:
                    ' Kumak3 is passed in the allKumak position and Kumak4 in the bigupKumak
                    ' position, with selectKumak fixed at 0.
                    If YONGSUTRUE Or DETAILTRUE Or STATTRUE Then
                        If tHanbang Then
                            sntSubRecordAddH(sntR, .hCode, .mCode, .Gu, .Yakgu, .Gasan,
                                        .bonKumak, .chungKumak, .Kumak3, .Kumak4, 0, .bedGubun, kumak1, kumak2)
                        Else
                            sntSubRecordAdd(sntR, .hCode, .mCode, .Gu, .Yakgu, .Gasan,
                                        .bonKumak, .chungKumak, .Kumak3, .Kumak4, 0, .bedGubun, kumak1, kumak2)
                        End If
                    End If
                End If
            End With
        Next
    End Sub


    ''' <summary>
    ''' Follows the same order of rules as codeBonCalculate but for treatmentRecord items and with
    ''' fewer branches. It has no DRG skip, no 외래산정특례협진 rates and no hCode 17 or 18 handling. A
    ''' positive bonPercent reaches kumakBonCalculate with False, and medGubun and ibIndex take the
    ''' places that Jy28 and Jy38 fill in codeBonCalculate.
    ''' </summary>
    Public Sub codeBonCalculateFromTreatment(ByRef trR() As treatmentRecord, ByRef kbysR As kibonRecord, ByRef totR As totalRecord, ByRef Weibgu As String, ByRef Yuhyung As String,
                                ByRef Ymd As String, ByRef swNai As Integer,
                                Optional voucherTestWork As String = "", Optional Gongsang As String = "",
                                Optional Jongbl As String = "", Optional tHanbang As Boolean = False, Optional ByRef sntR As snTotalRecord = Nothing,
                                Optional roomException As Boolean = False, Optional saupKiho As String = "")

        Dim i As Long
        Dim kumachamkm As Double
        ' As in codeBonCalculate, element 0 of trR is never visited.
        For i = 1 To UBound(trR)
            With trR(i)
                .bonIndex = Val(totR.bonIndex)
                ' kumachamkm is the line amount: Kumak2 when Gasan is "2", otherwise Kumak1.
                If Trim(.Gasan) = "2" Then
                    kumachamkm = .Kumak2       'Kumak1=원내조제 약가
                Else
                    kumachamkm = .Kumak1
                End If
                If Trim(.notAmount) = "1" Then          '급여구분3 급여가능금액이 없는경우
                    .bonKumak = 0
                ElseIf Trim(Yuhyung) = "07" And Trim(.Gu) = "7" Then             '가족계획,처치 및 수술료는 전액 본인부담
                    .bonKumak = kumachamkm
                ElseIf .isInspect Then
                    .bonKumak = kumakBonCalculate(kumachamkm, .Gu, kbysR.KiYs(3) / 100, False)
                ' The per-item bonPercent is checked only after notAmount, Yuhyung 07 with Gu 7,
                ' and isInspect have failed to match.
                ElseIf .bonPercent > 0 Then
                    .bonKumak = kumakBonCalculate(kumachamkm, .Gu, .bonPercent, False)
                ElseIf tHanbang Then
                    .bonKumak = codeBonCalculateOneH(kbysR, kumachamkm, .Gu, .Gasan, .hCode, .mCode, .ohCode, .omCode, Weibgu, Yuhyung, swNai, .medGubun, .ibIndex, .Wecode, totR.bonPercent, totR.ctPercent, totR.dietPercent, totR.dietGPercent, totR.jinBon, totR.ibBonKumak, totR.toyakBon, totR.npInjBon, totR.jaeryoBon, totR.psyBonKumak, totR.psyPercent, voucherTestWork, .yCode, Gongsang, .exCheck, Jongbl, .bedGubun, .bedIndex, .bedReason, .bedDay, roomException, saupKiho, 0)
                Else
                    ' Sw1 and the DRG amounts are passed as empty or 0, requestBonKumak as 0,
                    ' resClinic as "0" and coronaTherapyCenter as empty, so the rules in
                    ' codeBonCalculateOne that use them see fixed values here.
                    .bonKumak = codeBonCalculateOne(kbysR, kumachamkm, .Gu, .Gasan, .hCode, .mCode, .ohCode, .omCode, Weibgu, Yuhyung, swNai, .medGubun, .ibIndex, .Wecode, totR.bonPercent, totR.ctPercent, totR.dietPercent, totR.dietGPercent, totR.jinBon, totR.ibBonKumak, totR.toyakBon, totR.npInjBon, totR.jaeryoBon, totR.psyBonKumak, totR.psyPercent, voucherTestWork, .yCode, Gongsang, .exCheck, Jongbl, .bedGubun, .bedIndex, .bedReason, .bedDay, "", 0, 0, .tejangExist, roomException, saupKiho, 0, Ymd, "0", "")
                End If

                ' Worked out for every item, so bonKumak plus chungKumak always equals kumachamkm.
                .chungKumak = kumachamkm - .bonKumak
                ' DETAILTRUE is not checked here. The item's own allKumak, bigupKumak and
                ' selectKumak are passed, along with both stored Kumak1 and Kumak2 rather than
                ' only the one chosen by Gasan.
                If YONGSUTRUE Or STATTRUE Then
                    If tHanbang Then
                        sntSubRecordAddH(sntR, .hCode, .mCode, .Gu, .Yakgu, .Gasan, .bonKumak, .chungKumak, .allKumak, .bigupKumak,
                                .selectKumak, .bedGubun, .Kumak1, .Kumak2)
                    Else
                        sntSubRecordAdd(sntR, .hCode, .mCode, .Gu, .Yakgu, .Gasan, .bonKumak, .chungKumak, .allKumak, .bigupKumak,
                                .selectKumak, .bedGubun, .Kumak1, .Kumak2)
                    End If
                End If
            End With
        Next
    End Sub


End Class
