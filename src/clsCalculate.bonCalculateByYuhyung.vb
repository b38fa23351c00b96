' Computes the patient's own share for one claim record by branching on the Yuhyung code. For
' codes "04" and "05" it first takes carve-out amounts out of totR.chongKumak, then calls one rate
' routine chosen by Weibgu, WSREC.Local, Gongsang, the date and switches. It then adds each
' carve-out back with its own share in bonKumak, set ackGubun and oJy, and hands totR to a final
' Gongsang- or Jongbl-based routine. The records are passed ByRef and changed in place, so every
' subtraction must run before its routine and be undone after it. The "07", "08" and other codes
' each go straight to one routine.
Option Strict Off
Option Explicit On

Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon

Partial Public Class clsCalculate

    ''' <summary>
    ''' Results come back through the ByRef records and strings, chiefly totR.chongKumak,
    ''' totR.bonKumak, totR.ackGubun and oJy, which later branches and called routines may
    ''' overwrite. Saup indexes WorkRecords in the inpatient room checks.
    ''' </summary>
    Public Sub bonCalculateByYuhyung(ByRef totR As totalRecord, ByRef swR As swRecord, ByRef kbysR As kibonRecord,
                                     ByRef wjR As wjtRecord, ByRef itR As ittRecord,
                                     ByRef Weibgu As String, ByRef Yuhyung As String, ByRef Ymd As String,
                                     ByRef oJy As String, ByRef Gongsang As String,
                                     Optional ByRef Chojae As String = "", Optional ByRef saupKiho As String = "",
                                     Optional Saup As String = "", Optional ByVal resClinic As String = "0")
        ' Trimming makes " 04" and "04 " take the same branch; any code other than the four listed
        ' falls to bonCalculateIlban.
        Select Case Trim(Yuhyung)
            Case "04"   '건강보험
                ' hideTuberKumak is held out of chongKumak for the whole branch and added back at
                ' bonCalculate04Exception, so the called routines never see it.
                If totR.hideTuberKumak > 0 Then totR.chongKumak = totR.chongKumak - totR.hideTuberKumak
                ' The eight special amounts are removed together and restored together at
                ' bonCalculate04Exception; the same eight-term sum is the guard at both places, so
                ' adding a term to one list means adding it to the other two.
                If totR.exceptionKumak + totR.opChongKumak + totR.msChongKumak + totR.laChongKumak + totR.chunaChongKumak + totR.shChongKumak + totR.counselKumak + totR.tejangKumak > 0 Then _
                    totR.chongKumak = totR.chongKumak - totR.exceptionKumak - totR.opChongKumak - totR.msChongKumak - totR.laChongKumak - totR.chunaChongKumak - totR.shChongKumak - totR.counselKumak - totR.tejangKumak
                ' When the special amounts make up all of chongKumak, nothing is left for a rate
                ' routine, so control jumps straight to the code that restores them and prices
                ' them on their own.
                If totR.exceptionKumak + totR.opChongKumak + totR.msChongKumak + totR.laChongKumak + totR.chunaChongKumak + totR.shChongKumak + totR.counselKumak + totR.tejangKumak > 0 Then
                    If totR.chongKumak <= 0 Then
                        GoTo bonCalculate04Exception
                    End If
                End If

                ' tejangKumak is also taken out of the covid and hy totals, so those sub-totals do
                ' not count it twice after it has been set aside with the special amounts.
                If totR.covidChongKumak > 0 Then
                    totR.covidChongKumak = totR.covidChongKumak - totR.tejangKumak
                End If
                If totR.hyChongKumak > 0 Then
                    totR.hyChongKumak = totR.hyChongKumak - totR.tejangKumak
                End If
                ' coronaKumak and covidInjKumak are both removed here and restored after the
                ' exception label, where covidInjKumak also gets a fixed 10 percent share.
                If totR.coronaKumak > 0 Then
                    totR.chongKumak = totR.chongKumak - totR.coronaKumak
                End If

                If totR.covidInjKumak > 0 Then
                    totR.chongKumak = totR.chongKumak - totR.covidInjKumak
                End If
                If totR.covMedChongKumak > 0 Then
                    totR.chongKumak = totR.chongKumak - totR.covMedChongKumak
                End If

                ' For Weibgu "1" the room amount is set aside around the inpatient routine only
                ' from 20190701, when WSREC.Local is "M" and kSetup4 is not "Y". Ymd is compared
                ' as an eight-digit yyyyMMdd string, so text order matches date order.
                If Trim(Weibgu) = "1" Then  '입원
                    If Trim(Ymd) >= "20190701" And UCase(WSREC.Local) = "M" And UCase(WorkRecords(Saup).kSetup4) <> "Y" Then
                        totR.chongKumak = totR.chongKumak - totR.ibwonRoomChongKumak
                    End If

                    ' From 20090401, Gongsang "E" or "F" uses the Diff routine, which also
                    ' receives itR.It9; every other case passes itR.FIbymd instead.
                    If Trim(Ymd) >= "20090401" And (UCase(Gongsang) = "E" Or UCase(Gongsang) = "F") Then
                        bonCalculateIbwon04Diff(totR, swR, kbysR, Ymd, oJy, Gongsang, itR.It9)
                    Else
                        bonCalculateIbwon04(totR, swR, kbysR, Ymd, oJy, itR.FIbymd)
                    End If

                    ' This test must match the one above exactly: the room amount goes back into
                    ' chongKumak, and its own share ibwonRoomBonKumak is added to bonKumak instead
                    ' of being priced by the inpatient routine.
                    If Trim(Ymd) >= "20190701" And UCase(WSREC.Local) = "M" And UCase(WorkRecords(Saup).kSetup4) <> "Y" Then
                        totR.chongKumak = totR.chongKumak + totR.ibwonRoomChongKumak
                        totR.bonKumak = totR.bonKumak + totR.ibwonRoomBonKumak
                    End If
                Else    '외래
                    ' Each outpatient carve-out is subtracted here and added back after
                    ' bonCalculateHouse. If an early subtraction leaves chongKumak at zero or
                    ' below, the rate routine is skipped, because nothing would be left for it to
                    ' price.
                    If totR.inspectKumak > 0 Then
                        totR.chongKumak = totR.chongKumak - totR.inspectKumak
                        ' For inspect and herbs amounts, the jump also sets oJy to "2". The diff
                        ' jump below leaves oJy unchanged.
                        If totR.chongKumak <= 0 Then
                            oJy = "2"
                            GoTo bonCalculateHouse
                        End If
                    End If
                    If totR.herbsChongKumak > 0 Then
                        totR.chongKumak = totR.chongKumak - totR.herbsChongKumak
                        If totR.chongKumak <= 0 Then
                            oJy = "2"
                            GoTo bonCalculateHouse
                        End If
                    End If
                    If totR.diffChongKumak > 0 Then
                        totR.chongKumak = totR.chongKumak - totR.diffChongKumak
                        If totR.chongKumak <= 0 Then
                            GoTo bonCalculateHouse
                        End If

                    End If
                    ' The hp, hpv, house and out amounts are removed without any jump, so the rate
                    ' routine still runs even if chongKumak drops to zero or below.
                    If totR.hpChongKumak > 0 Then _
                        totR.chongKumak = totR.chongKumak - totR.hpChongKumak
                    If totR.hpvChongKumak > 0 Then _
                        totR.chongKumak = totR.chongKumak - totR.hpvChongKumak
                    '2) 약제비 전액 본인 부담 환자(가정폭력 피해자, 강제입원자 등): 약제비는 제외하고, 처방료, 진찰료만 환자 부담금 계산함. (단, 은혜로운사람들 특례자 제외)
                    If totR.houseChongKumak > 0 Then _
                        totR.chongKumak = totR.chongKumak - totR.houseChongKumak
                    If totR.outChongKumak > 0 Then _
                        totR.chongKumak = totR.chongKumak - totR.outChongKumak

                    ' Local "L" has its own pair of routines. Every other value goes through the
                    ' Diff, City or Country routines, chosen by the same Gongsang E/F date rule
                    ' and then by WSREC.CityYn.
                    Select Case WSREC.Local
                        Case "L"    '지역
                            If Trim(Ymd) >= "20090401" And (UCase(Gongsang) = "E" Or UCase(Gongsang) = "F") Then
                                bonCalculateWere04DiffLocal(totR, swR, kbysR, Ymd, oJy, Chojae, Gongsang)
                            Else
                                bonCalculateWere04Local(totR, swR, kbysR, Ymd, oJy, Chojae)
                            End If
                        Case Else   '직장/의료급여
                            If Trim(Ymd) >= "20090401" And (UCase(Gongsang) = "E" Or UCase(Gongsang) = "F") Then
                                bonCalculateWere04DiffMedical(totR, swR, kbysR, Ymd, oJy, Chojae, Gongsang)
                            ElseIf WSREC.CityYn = True Then
                                bonCalculateWere04City(totR, swR, kbysR, Ymd, oJy, Chojae)

                            Else
                                bonCalculateWere04Country(totR, swR, kbysR, Ymd, oJy, Chojae)
                            End If
                    End Select

' Reached either after the rate routine or by an early jump. Each outpatient carve-out that was
' removed above is added back to chongKumak here, with its own share added to bonKumak.
bonCalculateHouse:

                    If totR.inspectKumak > 0 Then
                        totR.chongKumak = totR.chongKumak + totR.inspectKumak
                        ' The inspection share uses the percentage in kbysR.KiYs(3); for example,
                        ' 10000 at KiYs(3)=30 adds 10000*30/100 = 3000 to bonKumak.
                        totR.bonKumak = totR.bonKumak + (totR.inspectKumak * (kbysR.KiYs(3) / 100))
                    End If

                    If totR.herbsChongKumak > 0 Then
                        totR.chongKumak = totR.chongKumak + totR.herbsChongKumak
                        ' herbsBonPercent is a fraction, so ackGubun becomes the percentage as
                        ' three digits: 0.3 gives 3000 on 10000 and ackGubun "030".
                        totR.bonKumak = totR.bonKumak + (totR.herbsChongKumak * totR.herbsBonPercent)
                        totR.ackGubun = Format(totR.herbsBonPercent * 100, "000")
                    End If

                    If totR.diffChongKumak > 0 Then
                        totR.chongKumak = totR.chongKumak + totR.diffChongKumak
                        totR.bonKumak = totR.bonKumak + totR.diffBonKumak
                    End If

                    ' The hp and hpv shares are always stored at 10 percent, for example 20000
                    ' gives hpBonKumak 2000. They are added to bonKumak only when Gongsang is not
                    ' C, E or F, and in that case ackGubun is reset to "000".
                    If totR.hpChongKumak > 0 Then
                        totR.chongKumak = totR.chongKumak + totR.hpChongKumak
                        totR.hpBonKumak = totR.hpChongKumak * 0.1
                        totR.ackGubun = "010"
                        If UCase(Gongsang) <> "C" And UCase(Gongsang) <> "E" And UCase(Gongsang) <> "F" Then
                            totR.bonKumak = totR.bonKumak + totR.hpBonKumak
                        Else
                            totR.ackGubun = "000"
                        End If
                    End If

                    If totR.hpvChongKumak > 0 Then
                        totR.chongKumak = totR.chongKumak + totR.hpvChongKumak
                        totR.hpvBonKumak = totR.hpvChongKumak * 0.1
                        totR.ackGubun = "010"
                        If UCase(Gongsang) <> "C" And UCase(Gongsang) <> "E" And UCase(Gongsang) <> "F" Then
                            totR.bonKumak = totR.bonKumak + totR.hpvBonKumak
                        Else
                            totR.ackGubun = "000"
                        End If
                    End If

                    ' From 20241129, Gongsang C, E and F pay 5 percent, and only "F" also adds the
                    ' share to jangKumak. Other Gongsang codes pay 15 percent when the
                    ' visiting-care flag is "Y" and 30 percent otherwise; for example 50000 gives
                    ' 2500, 7500 or 15000.
                    If totR.houseChongKumak > 0 Then
                        totR.chongKumak = totR.chongKumak + totR.houseChongKumak
                        If Trim(Ymd) >= "20241129" Then
                            Select Case UCase(Gongsang)
                                Case "C", "E", "F"
                                    totR.houseBonKumak = totR.houseChongKumak * 0.05
                                    totR.bonKumak = totR.bonKumak + totR.houseBonKumak

                                    If UCase(Gongsang) = "F" Then
                                        totR.jangKumak = totR.jangKumak + totR.houseBonKumak
                                    End If
                                    totR.ackGubun = "005"
                                Case Else
                                    If UCase(swR.일차의료방문진료특정대상자) = "Y" Then
                                        totR.houseBonKumak = totR.houseChongKumak * 0.15
                                        totR.ackGubun = "015"
                                    Else
                                        totR.houseBonKumak = totR.houseChongKumak * 0.3
                                        totR.ackGubun = "030"
                                    End If

                                    totR.bonKumak = totR.bonKumak + totR.houseBonKumak
                            End Select

                        Else
                            ' Before 20241129, "C" pays 5 percent. "E" and "F" pay 5 percent when
                            ' Sw3 or Sw6 is "S" and 10 percent otherwise, so 40000 gives 2000 or
                            ' 4000. Every other code pays 30 percent.
                            Select Case UCase(Gongsang)
                                Case "C"
                                    totR.houseBonKumak = totR.houseChongKumak * 0.05
                                    totR.bonKumak = totR.bonKumak + totR.houseBonKumak
                                    totR.ackGubun = "005"
                                Case "E", "F"
                                    If UCase(swR.Sw3) = "S" Or UCase(swR.Sw6) = "S" Then
                                        totR.houseBonKumak = totR.houseChongKumak * 0.05
                                        totR.ackGubun = "005"
                                    Else
                                        totR.houseBonKumak = totR.houseChongKumak * 0.1
                                        totR.ackGubun = "010"
                                    End If
                                    totR.bonKumak = totR.bonKumak + totR.houseBonKumak
                                    If UCase(Gongsang) = "F" Then
                                        totR.jangKumak = totR.jangKumak + totR.houseBonKumak
                                    End If
                                Case Else
                                    totR.houseBonKumak = totR.houseChongKumak * 0.3
                                    totR.bonKumak = totR.bonKumak + totR.houseBonKumak
                                    totR.ackGubun = "030"
                            End Select

                        End If
                    End If

                    '_2013/02/05_청구내역으로 넘어가는것도 추가 시작_____________
                    If totR.bohunExChongKumak > 0 And totR.bonPercent > 0 Then
                        ' The bohun share is bonPercent times bohunExChongKumak. The unrounded
                        ' share is subtracted from bonKumak, the share is rounded by RoundD, and
                        ' the rounded share is added back, so bonKumak ends up holding the rounded
                        ' figure.
                        totR.bohunExBonKumak = totR.bohunExChongKumak * totR.bonPercent
                        If Trim(Yuhyung) = "04" Then
                            totR.bonKumak = RoundD(totR.bonKumak - totR.bohunExBonKumak, "2", True, "-")
                            totR.bohunExBonKumak = RoundD(totR.bohunExBonKumak, "2", True, "-")
                            totR.bonKumak = totR.bonKumak + totR.bohunExBonKumak
                        Else
                            totR.bohunExBonKumak = RoundD(totR.bohunExBonKumak, 1, True, "-")
                        End If
                    End If
                    '_2013/02/05_청구내역으로 넘어가는것도 추가 끝_______________

                    If totR.outChongKumak > 0 Then
                        ' outChongKumak goes back into chongKumak with no share of its own, so it
                        ' adds nothing to bonKumak.
                        totR.chongKumak = totR.chongKumak + totR.outChongKumak
                    End If


                End If
' Reached both after normal outpatient or inpatient processing and by the early jump when only
' special amounts remained. Everything from here to the Gongsang dispatch runs for every "04"
' record.
bonCalculate04Exception:
                If totR.coronaKumak > 0 Then
                    totR.chongKumak = totR.chongKumak + totR.coronaKumak
                End If
                If totR.hideTuberKumak > 0 Then
                    totR.chongKumak = totR.chongKumak + totR.hideTuberKumak
                End If
                ' Assignments to ackGubun below overwrite one another, so their order decides the
                ' final code. Later checks such as the Sw52, la, sh and Sw38 ones force "000",
                ' while the tejang and chuna checks only fill an empty ackGubun.
                If totR.exceptionKumak + totR.opChongKumak + totR.msChongKumak + totR.laChongKumak + totR.chunaChongKumak + totR.shChongKumak + totR.counselKumak + totR.tejangKumak > 0 Then
                    totR.chongKumak = totR.chongKumak + totR.exceptionKumak + totR.opChongKumak + totR.msChongKumak + totR.laChongKumak + totR.chunaChongKumak + totR.shChongKumak + totR.counselKumak + totR.tejangKumak
                    ' opChongKumak carries a flat 20 percent share; for example 15000 adds 3000
                    ' and sets ackGubun "020".
                    If totR.opChongKumak > 0 Then
                        totR.bonKumak = totR.bonKumak + (totR.opChongKumak * 0.2)
                        totR.ackGubun = "020"
                    End If
                    ' Gongsang is compared as a string, so only codes that sort before "1"
                    ' qualify. The share is 10 percent of msChongKumak beyond msChongKumakEx:
                    ' 40000 and 10000 add 3000. If nothing is left beyond msChongKumakEx, no share
                    ' is added and ackGubun becomes "000".
                    If UCase(swR.chronicTestWork) = "Y" And (Trim(Gongsang) < "1") Then
                        If totR.msChongKumak - totR.msChongKumakEx > 0 Then
                            totR.bonKumak = totR.bonKumak + (totR.msChongKumak - totR.msChongKumakEx) * 0.1
                            totR.ackGubun = "010"
                        Else
                            If totR.msChongKumak > 0 Then
                                totR.ackGubun = "000"
                            End If
                        End If
                    End If
                    ' With Sw52 "Y", oJy becomes "1" unless resClinic is "1"; ackGubun is set to
                    ' "000" either way.
                    If totR.exceptionKumak > 0 And UCase(swR.Sw52) = "Y" Then
                        totR.ackGubun = "000"
                        If Trim(resClinic) <> "1" Then
                            oJy = "1"
                        End If
                    End If
                    If totR.laChongKumak > 0 Then
                        totR.ackGubun = "000"
                        oJy = "1"
                    End If
                    If totR.shChongKumak > 0 Then
                        totR.ackGubun = "000"
                        oJy = "1"
                    End If
                    ' tejang sets oJy "2" and ackGubun "020" only when no earlier check has given
                    ' ackGubun a value.
                    If totR.tejangKumak > 0 Then
                        If Trim(totR.ackGubun) = "" Then
                            oJy = "2"
                            totR.ackGubun = "020"
                        End If
                    End If
                    If totR.exceptionKumak > 0 AndAlso Trim(swR.Sw38) = "Y" Then
                        totR.ackGubun = "000"
                        oJy = "1"
                    End If
                    ' Chuna runs last and only when ackGubun is still blank. It then sets oJy "1"
                    ' and ackGubun "000" for Weibgu "1", or "999" otherwise.
                    If totR.chunaChongKumak > 0 And Trim(totR.ackGubun) = "" Then
                        oJy = "1"
                        If Trim(Weibgu) = "1" Then
                            totR.ackGubun = "000"
                        Else
                            totR.ackGubun = "999"
                        End If
                    End If
                End If
                ' The covid injection amount is added back with a 10 percent share that goes to
                ' both covidBonKumak and bonKumak; for example 8000 adds 800 to each.
                If totR.covidInjKumak > 0 Then
                    totR.chongKumak = totR.chongKumak + totR.covidInjKumak
                    totR.covidBonKumak = totR.covidBonKumak + (totR.covidInjKumak * 0.1)
                    totR.bonKumak = totR.bonKumak + (totR.covidInjKumak * 0.1)
                End If
                ' covMedBonKumak is not computed here; its value as it stands on totR is added to
                ' bonKumak.
                If totR.covMedChongKumak > 0 Then
                    totR.chongKumak = totR.chongKumak + totR.covMedChongKumak
                    totR.bonKumak = totR.bonKumak + totR.covMedBonKumak
                End If

                ' The final routine is picked by Gongsang after every amount has been restored, so
                ' it sees the full chongKumak and the bonKumak built so far.
                Select Case UCase(Gongsang)
                    Case "1", "8", "9"
                        CalculateGongsang189(totR, swR, kbysR, Weibgu, Yuhyung, Ymd, oJy, Gongsang)
                    Case "4"   '도립
                        bonCalculateBohoon4(totR, swR, kbysR, Weibgu, Yuhyung, Ymd, oJy, Gongsang)
                    Case "7"    '시립경보
                        bonCalculateBohoon7(totR, swR, kbysR, Weibgu, Yuhyung, Ymd, oJy, Gongsang)
                    Case "C"
                        If Trim(Ymd) >= "20080401" Then
                            If Trim(Weibgu) = "1" Then
                                ' Same room-amount set-aside as in the inpatient step above. When
                                ' it applies, chungKumak is recomputed as chongKumak minus
                                ' bonKumak after the room share is added back.
                                If Trim(Ymd) >= "20190701" And UCase(WSREC.Local) = "M" And UCase(WorkRecords(Saup).kSetup4) <> "Y" Then
                                    totR.chongKumak = totR.chongKumak - totR.ibwonRoomChongKumak
                                End If
                                bonCalculateIbwonDiffC(totR, swR, kbysR, Weibgu, Yuhyung, Ymd, oJy, Gongsang)
                                If Trim(Ymd) >= "20190701" And UCase(WSREC.Local) = "M" And UCase(WorkRecords(Saup).kSetup4) <> "Y" Then
                                    totR.chongKumak = totR.chongKumak + totR.ibwonRoomChongKumak
                                    totR.bonKumak = totR.bonKumak + totR.ibwonRoomBonKumak
                                    totR.chungKumak = totR.chongKumak - totR.bonKumak
                                End If
                            Else
                                bonCalculateWereDiffC(totR, swR, kbysR, Weibgu, Yuhyung, Ymd, oJy, Gongsang)
                            End If
                        Else
                            bonCalculateSetting(totR, swR, kbysR, Weibgu, Yuhyung, Ymd, oJy, Gongsang)
                        End If
                    Case "H", "G"
                        ' The case already limits Gongsang to "H" or "G", so from 20080401 the HG
                        ' routine handles "H", and "G" when Sw20 is not "Y". Sw32 "Y" sends either
                        ' code there as well. For example, "G" with Sw20 "Y" and Sw32 "N" goes to
                        ' bonCalculateSetting.
                        If Trim(Ymd) >= "20080401" And (UCase(Gongsang) = "H" Or (UCase(Gongsang) = "G" And UCase(swR.Sw20) <> "Y") Or UCase(swR.Sw32) = "Y") Then
                            bonCalculateGongsang_HG(totR, swR, kbysR, Weibgu, Yuhyung, Ymd, oJy, Gongsang, Saup)
                        Else
                            bonCalculateSetting(totR, swR, kbysR, Weibgu, Yuhyung, Ymd, oJy, Gongsang)
                        End If
                    Case Else
                        ' Sw32 "Y" sends any remaining Gongsang code to the HG routine with no
                        ' date check.
                        If UCase(swR.Sw32) = "Y" Then
                            bonCalculateGongsang_HG(totR, swR, kbysR, Weibgu, Yuhyung, Ymd, oJy, Gongsang, Saup)
                        Else
                            bonCalculateSetting(totR, swR, kbysR, Weibgu, Yuhyung, Ymd, oJy, Gongsang)
                        End If
                End Select
            Case "05"   '보훈청구
                ' The same subtract, price and restore pattern as "04", but with six special
                ' amounts: counselKumak and shChongKumak are not in these sums.
                If totR.hideTuberKumak > 0 Then totR.chongKumak = totR.chongKumak - totR.hideTuberKumak
                If totR.exceptionKumak + totR.opChongKumak + totR.msChongKumak + totR.laChongKumak + totR.chunaChongKumak + totR.tejangKumak > 0 Then
                    '_2005/02/05 begin-
                    totR.chongKumak = totR.chongKumak - totR.exceptionKumak - totR.opChongKumak - totR.msChongKumak - totR.laChongKumak - totR.chunaChongKumak - totR.tejangKumak
                    ' The early jump happens only for Weibgu "2". An inpatient record whose
                    ' chongKumak has fallen to zero or below still goes to the inpatient routine.
                    If totR.chongKumak <= 0 And Trim(Weibgu) = "2" Then
                        GoTo bonCalculate05House
                    End If
                    '_2005/02/05 end-
                End If

                If totR.covidChongKumak > 0 Then
                    totR.covidChongKumak = totR.covidChongKumak - totR.tejangKumak
                End If
                If totR.hyChongKumak > 0 Then
                    totR.hyChongKumak = totR.hyChongKumak - totR.tejangKumak
                End If
                If totR.coronaKumak > 0 Then
                    totR.chongKumak = totR.chongKumak - totR.coronaKumak
                End If

                If totR.covMedChongKumak > 0 Then
                    totR.chongKumak = totR.chongKumak - totR.covMedChongKumak
                End If

                If Trim(Weibgu) = "1" Then  '입원
                    If Trim(Ymd) >= "20190701" And UCase(WSREC.Local) = "M" And UCase(WorkRecords(Saup).kSetup4) <> "Y" Then
                        totR.chongKumak = totR.chongKumak - totR.ibwonRoomChongKumak
                    End If
                    ' With notAddIlsu True, the "Not" routine variants are used for both inpatient
                    ' and outpatient records; in the outpatient case they replace the Local-based
                    ' choice entirely. wjR.Jongbl goes to every one of them.
                    If swR.notAddIlsu = True Then
                        bonCalculateIbwon05Not(totR, swR, kbysR, Ymd, wjR.Jongbl, oJy)
                    Else
                        bonCalculateIbwon05(totR, swR, kbysR, Ymd, wjR.Jongbl, oJy)
                    End If
                    If Trim(Ymd) >= "20190701" And UCase(WSREC.Local) = "M" And UCase(WorkRecords(Saup).kSetup4) <> "Y" Then
                        totR.chongKumak = totR.chongKumak + totR.ibwonRoomChongKumak
                        totR.bonKumak = totR.bonKumak + totR.ibwonRoomBonKumak
                    End If
                Else    '외래
                    ' Only hp, hpv, house and out are carved out for outpatient "05"; they are
                    ' restored below.
                    If totR.hpChongKumak > 0 Then
                        totR.chongKumak = totR.chongKumak - totR.hpChongKumak
                    End If
                    If totR.hpvChongKumak > 0 Then
                        totR.chongKumak = totR.chongKumak - totR.hpvChongKumak
                    End If
                    '2) 약제비 전액 본인 부담 환자(가정폭력 피해자, 강제입원자 등): 약제비는 제외하고, 처방료, 진찰료만 환자 부담금 계산함. (단, 은혜로운사람들 특례자 제외)
                    If totR.houseChongKumak > 0 Then
                        totR.chongKumak = totR.chongKumak - totR.houseChongKumak
                    End If
                    If totR.outChongKumak > 0 Then
                        totR.chongKumak = totR.chongKumak - totR.outChongKumak
                    End If

                    If swR.notAddIlsu = True Then
                        bonCalculateWere05Not(totR, swR, kbysR, Ymd, wjR.Jongbl, oJy)
                    Else
                        Select Case WSREC.Local
                            Case "L"    '지역
                                bonCalculateWere05Local(totR, swR, kbysR, Ymd, oJy, Chojae, wjR.Jongbl, totR.bonGubun)
                            Case Else   '직장/의료급여
                                bonCalculateWere05Medical(totR, swR, kbysR, Ymd, oJy, Chojae, wjR.Jongbl, totR.bonGubun)
                        End Select
                    End If


                    ' In this branch hp and hpv come back into chongKumak with no share, and
                    ' ackGubun is set to "000".
                    If totR.hpChongKumak > 0 Then
                        totR.chongKumak = totR.chongKumak + totR.hpChongKumak
                        totR.ackGubun = "000"
                    End If
                    If totR.hpvChongKumak > 0 Then
                        totR.chongKumak = totR.chongKumak + totR.hpvChongKumak
                        totR.ackGubun = "000"
                    End If
                    If totR.houseChongKumak > 0 Then
                        totR.chongKumak = totR.chongKumak + totR.houseChongKumak
                        ' From 20241129, only Jongbl 1, 2 and 7 get a 5 percent share; any other
                        ' Jongbl gets the amount back with no share. Jongbl "7" also adds the
                        ' share to jangKumak.
                        If Trim(Ymd) >= "20241129" Then
                            Select Case Trim(wjR.Jongbl)
                                Case "1", "2", "7"
                                    totR.houseBonKumak = totR.houseChongKumak * 0.05
                                    totR.bonKumak = totR.bonKumak + totR.houseBonKumak
                                    If Trim(wjR.Jongbl) = "7" Then
                                        totR.jangKumak = totR.jangKumak + totR.houseBonKumak
                                    End If
                                    totR.ackGubun = "005"
                            End Select
                        Else

                            ' Before 20241129, Jongbl "1" pays 5 percent and "2" or "7" pay 10
                            ' percent, so 30000 gives 1500 or 3000.
                            Select Case Trim(wjR.Jongbl)
                                Case "1"
                                    totR.houseBonKumak = totR.houseChongKumak * 0.05
                                    totR.bonKumak = totR.bonKumak + totR.houseBonKumak
                                    totR.ackGubun = "005"
                                Case "2", "7"
                                    totR.houseBonKumak = totR.houseChongKumak * 0.1
                                    totR.bonKumak = totR.bonKumak + totR.houseBonKumak
                                    If Trim(wjR.Jongbl) = "7" Then
                                        totR.jangKumak = totR.jangKumak + totR.houseBonKumak
                                    End If
                                    totR.ackGubun = "010"
                            End Select
                        End If
                    End If

                    If totR.outChongKumak > 0 Then
                        totR.chongKumak = totR.chongKumak + totR.outChongKumak
                    End If
                End If
' Reached normally or by the early outpatient jump. Here the special amounts, corona and hideTuber
' are restored before the final routine is chosen.
bonCalculate05House:


                If totR.coronaKumak > 0 Then
                    totR.chongKumak = totR.chongKumak + totR.coronaKumak
                End If
                If totR.exceptionKumak + totR.opChongKumak + totR.msChongKumak + totR.laChongKumak + totR.chunaChongKumak + totR.tejangKumak > 0 Then _
                    totR.chongKumak = totR.chongKumak + totR.exceptionKumak + totR.opChongKumak + totR.msChongKumak + totR.laChongKumak + totR.chunaChongKumak + totR.tejangKumak

                If totR.hideTuberKumak > 0 Then
                    totR.chongKumak = totR.chongKumak + totR.hideTuberKumak
                End If
                If totR.covMedChongKumak > 0 Then
                    totR.chongKumak = totR.chongKumak + totR.covMedChongKumak
                    ' As in "04", covMedBonKumak is added as already stored.
                    totR.bonKumak = totR.bonKumak + totR.covMedBonKumak
                End If
                ' Apart from Gongsang "4", the final routine is chosen by wjR.Jongbl: "9" gets
                ' bonCalculateForeigner, and everything else gets bonCalculateSetting.
                Select Case UCase(Gongsang)
                    Case "4"   '도립
                        bonCalculateBohoon4(totR, swR, kbysR, Weibgu, Yuhyung, Ymd, oJy, Gongsang)
                    Case Else
                        If Trim(wjR.Jongbl) = "9" Then    '이주민
                            bonCalculateForeigner(totR, swR, kbysR, Weibgu, Yuhyung, Ymd, oJy, Gongsang)
                        Else
                            bonCalculateSetting(totR, swR, kbysR, Weibgu, Yuhyung, Ymd, oJy, Gongsang)
                        End If
                End Select
            ' These branches skip all the carve-out work and pass saupKiho, not Gongsang, to a
            ' single routine.
            Case "07"   '자보
                bonCalculateJabo(totR, swR, kbysR, Weibgu, Yuhyung, Ymd, oJy, saupKiho)
            Case "08"   '산재
                bonCalculateSanjae(totR, swR, kbysR, Weibgu, Yuhyung, Ymd, oJy, saupKiho)
            Case Else   '일반
                bonCalculateIlban(totR, swR, kbysR, Weibgu, Yuhyung, Ymd, oJy, saupKiho)
        End Select

    End Sub
End Class
