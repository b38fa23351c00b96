' Computes the patient share for one calculation case into totR, using flags in swR, rate entries
' in kbysR.KiYs and the service date Ymd as a trimmed string. It first adds a share for the CT
' amount, then takes the first matching branch for the main share: zero, a percentage of
' chongKumak, or a fixed KiYs(6) amount. When Gongsang is "F" it also fills jangKumak by the same
' branch order. bonKumak only accumulates, so the caller sets its starting value. The result is
' rounded, and chungKumak is derived last as chongKumak minus bonKumak.
Option Strict Off
Option Explicit On

Imports ixdeRelStructure.clsCalculateStructure
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports ixdeRelStructure
Imports pelnodexModCommon
Imports ixdeRel.clsCalculateMethod
Imports ixdeRel.clsDoCalculate
Imports ixdeRel.clsRecordCT
Imports ixdeRel.clsGetTakeAmt

Partial Public Class clsCalculate

    ''' <summary>
    ''' Every parameter is ByRef, but only oJy is written back. It starts at "3" and becomes "5" in
    ''' most of the special branches.
    ''' </summary>
    Private Sub bonCalculateWere04DiffLocal(ByRef totR As totalRecord, ByRef swR As swRecord, ByRef kbysR As kibonRecord,
                                            ByRef Ymd As String, ByRef oJy As String, ByRef Chojae As String,
                                            ByRef Gongsang As String)
        oJy = "3"
        totR.bonPercent = 0
        '''####################################### 2017년 추가 본인부담금 ###########################################
        If totR.CTkumak > 0 Then
            ' The incoming CTkumak only gates this block. Its value is replaced by CT1 plus CT2.
            totR.CTkumak = totR.CT2 + totR.CT1
            totR.CTkumak = RoundD(totR.CTkumak, 0, True, "-")

            ' The out portion is taken out before the branch rate is applied and put back at the
            ' end of the block with the KiYs(199) rate. For example, with CT1+CT2 = 10000,
            ' outCTKumak = 2000 and a 5% branch, the branch adds 8000*0.05 = 400, and the block
            ' adds 2000*KiYs(199)/100.
            If totR.outCTKumak > 0 Then
                totR.CTkumak = totR.CTkumak - totR.outCTKumak
            End If

            ' Conditions are tested in order and the first match wins. Date tests are string
            ' comparisons, so they hold only when Ymd is an 8-digit yyyymmdd value.
            If Trim$(Ymd) >= "20190101" And swR.Nai = 1 Then
                totR.bonKumak = totR.bonKumak + (totR.CTkumak * 0.05)
                totR.ctPercent = 0.05
                oJy = "5"
            ElseIf Trim$(Ymd) >= "20091201" And UCase$(swR.Sw6) = "S" Then
                totR.bonKumak = totR.bonKumak + (totR.CTkumak * (kbysR.KiYs(110) / 100))
                totR.ctPercent = kbysR.KiYs(110) / 100
                oJy = "5"
            ElseIf UCase$(swR.Sw6) = "Y" Then
                totR.bonKumak = totR.bonKumak + (totR.CTkumak * (kbysR.KiYs(197) / 100))
                totR.ctPercent = kbysR.KiYs(197) / 100
                oJy = "5"
            ElseIf Trim$(Ymd) >= "20090701" And UCase$(swR.Sw3) = "S" Then
                Select Case UCase$(swR.Sw8)
                    ' For these Sw8 codes the charge uses a flat 5%, but ctPercent below still
                    ' records the KiYs(68) rate, so the two can differ.
                    Case "V800", "V801", "V810", "V811"
                        totR.bonKumak = totR.bonKumak + (totR.CTkumak * 0.05)
                    Case Else
                        totR.bonKumak = totR.bonKumak + (totR.CTkumak * (kbysR.KiYs(68) / 100))
                End Select
                totR.ctPercent = kbysR.KiYs(68) / 100
                oJy = "5"
            ElseIf UCase$(swR.Sw45) = "Y" Then
                totR.bonKumak = totR.bonKumak + (totR.CTkumak * 0.05)
                totR.ctPercent = 0.05
                oJy = "5"
            Else
                totR.bonKumak = totR.bonKumak + (totR.CTkumak * (kbysR.KiYs(199) / 100))
                totR.ctPercent = kbysR.KiYs(199) / 100
            End If

            If totR.outCTKumak > 0 Then
                totR.CTkumak = totR.CTkumak + totR.outCTKumak
                totR.cctPercent = kbysR.KiYs(199) / 100
                totR.bonKumak = totR.bonKumak + (totR.outCTKumak * totR.cctPercent)
            End If
        End If
        '''###########################################################################################

        '''########################## 개정된공식 ######################################
        If Trim$(Ymd) >= "20190101" And swR.Nai = 1 Then
            totR.bonPercent = 0
            totR.bonIndex = "0"
            oJy = "5"
            totR.ackGubun = "000"
            ' bonPercent was just set to 0, so covidBonKumak becomes 0.
            If totR.covidChongKumak > 0 Then totR.covidBonKumak = totR.covidChongKumak * totR.bonPercent

        ElseIf UCase$(swR.Gajungyn) = "Y" Then
            If UCase$(swR.Sw9) = "S" Then
                ' For any other Sw8 value nothing is added and bonPercent keeps the 0 set at the
                ' top. That gives an ackGubun of "000".
                Select Case UCase$(swR.Sw8)
                    Case "F019"
                        totR.bonPercent = 0
                        If totR.covidChongKumak > 0 Then totR.covidBonKumak = 0
                    Case "F020"
                        totR.bonKumak = totR.bonKumak + (totR.chongKumak * 0.03)
                        totR.bonPercent = 0.03
                End Select
                totR.ctPercent = totR.bonPercent
                oJy = "5"
                ' ackGubun is "0" followed by the percent as two digits, so a bonPercent of 0.03
                ' gives "003".
                totR.ackGubun = "0" & Format((totR.bonPercent * 100), "00")
            ElseIf Trim$(Ymd) >= "20091201" And UCase$(swR.Sw6) = "S" Then
                totR.bonKumak = totR.bonKumak + (totR.chongKumak * (kbysR.KiYs(110) / 100))
                totR.bonPercent = kbysR.KiYs(110) / 100
                totR.ctPercent = totR.bonPercent
                oJy = "5"
                totR.ackGubun = "0" & Format((totR.bonPercent * 100), "00")
            ElseIf UCase$(swR.Sw6) = "Y" Then
                totR.bonKumak = totR.bonKumak + (totR.chongKumak * (kbysR.KiYs(197) / 100))
                totR.bonPercent = kbysR.KiYs(197) / 100
                totR.ctPercent = totR.bonPercent
                oJy = "5"
                totR.ackGubun = "0" & Format((totR.bonPercent * 100), "00")
            ElseIf Trim$(Ymd) >= "20090701" And UCase$(swR.Sw3) = "S" Then
                Select Case UCase$(swR.Sw8)
                    Case "V800", "V801", "V810", "V811"
                        totR.bonKumak = totR.bonKumak + (totR.chongKumak * 0.05)
                        totR.bonPercent = 0.05
                    Case Else
                        totR.bonKumak = totR.bonKumak + (totR.chongKumak * (kbysR.KiYs(68) / 100))
                        totR.bonPercent = kbysR.KiYs(68) / 100
                End Select
                totR.ctPercent = totR.bonPercent
                oJy = "5"
                totR.ackGubun = "0" & Format((totR.bonPercent * 100), "00")
            Else
                ' resClinicKumak is taken out of chongKumak so that it is charged a flat 10%
                ' instead of the branch rate, and it is restored afterwards. For example, with
                ' chongKumak 50000, resClinicKumak 10000 and a 30% rate: 40000*0.3 + 10000*0.1 =
                ' 13000.
                If totR.resClinicKumak > 0 Then
                    totR.chongKumak = totR.chongKumak - totR.resClinicKumak
                End If
                totR.bonKumak = totR.bonKumak + (totR.chongKumak * (kbysR.KiYs(199) / 100))
                totR.bonPercent = kbysR.KiYs(199) / 100
                totR.ctPercent = totR.bonPercent
                totR.ackGubun = "0" & Format((totR.bonPercent * 100), "00")
                If totR.resClinicKumak > 0 Then
                    totR.chongKumak = totR.chongKumak + totR.resClinicKumak
                    totR.bonKumak = totR.bonKumak + (totR.resClinicKumak * 0.1)
                End If
            End If

            If totR.covidChongKumak > 0 Then totR.covidBonKumak = totR.covidChongKumak * totR.bonPercent

            ' outCTKumak is subtracted here because the CT out portion was already charged in the
            ' CT block.
            If totR.outChongKumak > 0 Then
                totR.cbonPercent = kbysR.KiYs(199) / 100
                totR.bonKumak = totR.bonKumak + ((totR.outChongKumak - totR.outCTKumak) * totR.cbonPercent)
            End If
        Else
            ' In this branch the share is a fixed KiYs(6) amount instead of a percentage.
            totR.bonKumak = totR.bonKumak + kbysR.KiYs(6)
            totR.ackGubun = "090"

            ' Here the amount is assigned rather than added, which discards everything accumulated
            ' so far, including the CT share.
            If Trim$(Ymd) >= "20080701" And Trim$(Chojae) = "D" Then
                totR.bonKumak = kbysR.KiYs(6)
                totR.ackGubun = "090"
            End If
            ' The KiYs(111) amount is stored in yakKumak and subtracted from the share.
            If UCase$(Trim$(swR.Cherbang)) = "Y" Or (Trim$(Ymd) >= "20080401" And UCase$(swR.Outyn) <> "Y") Then
                totR.yakKumak = kbysR.KiYs(111)
                totR.bonKumak = totR.bonKumak - totR.yakKumak
            End If
            totR.bonIndex = "1"

            If totR.resClinicKumak > 0 Then
                totR.bonKumak = totR.bonKumak + (totR.resClinicKumak * 0.1)
            End If
            ' In this branch covidBonKumak copies the whole bonKumak rather than applying a rate.
            If totR.covidChongKumak > 0 Then totR.covidBonKumak = totR.bonKumak
        End If
        ' This block runs after every branch and zeroes the share. It does not reset bonPercent,
        ' so covidBonKumak below still uses the rate from the earlier branch.
        If Trim$(Ymd) >= "20131001" And UCase$(swR.Sw27) = "Y" Then
            totR.bonKumak = 0
            totR.ctPercent = 0
            totR.bonIndex = 0
            oJy = "5"
            totR.ackGubun = "000"
            If totR.covidChongKumak > 0 Then totR.covidBonKumak = totR.covidChongKumak * totR.bonPercent
        End If
        ' The share is capped at the total. Only the corona amount added below comes after this
        ' cap.
        If totR.chongKumak < totR.bonKumak Then
            totR.bonKumak = totR.chongKumak
        End If

        ' jangKumak follows the Gajungyn branch choices from chongKumak alone, without the CT or
        ' out amounts. The non-Gajungyn case is KiYs(6) times the KiYs(69) percent.
        If UCase$(Gongsang) = "F" Then
            If Trim$(Ymd) >= "20131001" And UCase$(swR.Sw27) = "Y" Then
                totR.jangKumak = 0
            Else

                If UCase$(swR.Gajungyn) = "Y" Then
                    If UCase$(swR.Sw9) = "S" Then
                        Select Case UCase$(swR.Sw8)
                            Case "F019"
                                totR.jangKumak = 0
                            Case "F020"
                                totR.jangKumak = totR.chongKumak * 0.03
                        End Select
                    ElseIf Trim$(Ymd) >= "20091201" And UCase$(swR.Sw6) = "S" Then
                        totR.jangKumak = totR.chongKumak * (kbysR.KiYs(110) / 100)
                    ElseIf UCase$(swR.Sw6) = "Y" Then
                        totR.jangKumak = totR.chongKumak * (kbysR.KiYs(197) / 100)
                    ElseIf Trim$(Ymd) >= "20090701" And UCase$(swR.Sw3) = "S" Then
                        Select Case UCase$(swR.Sw8)
                            Case "V800", "V801", "V810", "V811"
                                totR.jangKumak = totR.chongKumak * 0.05
                            Case Else
                                totR.jangKumak = totR.chongKumak * (kbysR.KiYs(68) / 100)
                        End Select
                    Else
                        ' The same exclusion of resClinicKumak as in the share calculation,
                        ' applied to jangKumak.
                        If totR.resClinicKumak > 0 Then
                            totR.chongKumak = totR.chongKumak - totR.resClinicKumak
                        End If
                        totR.jangKumak = totR.chongKumak * (kbysR.KiYs(199) / 100)
                        If totR.resClinicKumak > 0 Then
                            totR.chongKumak = totR.chongKumak + totR.resClinicKumak
                            totR.jangKumak = totR.jangKumak + (totR.resClinicKumak * 0.1)
                        End If
                    End If
                Else
                    totR.jangKumak = kbysR.KiYs(6) * (kbysR.KiYs(69) / 100)
                    If totR.resClinicKumak > 0 Then
                        totR.jangKumak = totR.jangKumak + (totR.resClinicKumak * 0.1)
                    End If
                End If
            End If

            ' jangKumak is capped at chongKumak in the same way as bonKumak.
            If totR.chongKumak < totR.jangKumak Then
                totR.jangKumak = totR.chongKumak
            End If
        End If
        ''########################## 개정된 공식 *****************************************************************************

        'CORONA 코로나 검사비 부담금 20%
        If (totR.coronaKumak > 0) Then
            ' This is added after the cap, so it can make bonKumak larger than chongKumak.
            totR.bonKumak = totR.bonKumak + (totR.coronaKumak * 0.2)
        End If

        ' The RoundD digit argument depends on the date and on Gongsang. bonKumak is then passed
        ' through RoundD again with 1, whichever branch ran.
        If Trim$(Ymd) >= "20070801" And UCase$(Gongsang) <> "F" Then
            totR.bonKumak = RoundD(totR.bonKumak, 2, True, "-")
            totR.hyBonKumak = RoundD(totR.hyBonKumak, 2, True, "-")
        Else
            totR.bonKumak = RoundD(totR.bonKumak, 1, True, "-")
            totR.hyBonKumak = RoundD(totR.hyBonKumak, 1, True, "-")
        End If
        totR.bonKumak = RoundD(totR.bonKumak, 1, True, "-")
        totR.jangKumak = RoundD(totR.jangKumak, 1, True, "-")

        ' chungKumak is derived from the final rounded share. bChungKumak and dmdKumak are always
        ' cleared.
        totR.chungKumak = totR.chongKumak - totR.bonKumak
        totR.bChungKumak = 0
        totR.dmdKumak = 0
    End Sub

End Class
