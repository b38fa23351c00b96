' Finalizes the caller's total record once the base amount is known. It folds chunaBonKumak into
' bonKumak and rounds each share, using a different RoundD setting for one code and date case. For
' some codes it subtracts jangKumak and dmdKumak. It then sets chungKumak. A positive hpv share is
' moved into jiwonKumak before returning; otherwise, Sw13 values "Y" or "S" hand the amounts to a
' shared module routine.
Imports pelnodexModCommon

Partial Public Class clsCalculate

    Private Sub bonCalculateSetting(ByRef totR As ixdeRelStructure.clsCalculateStructure.totalRecord, ByRef swR As ixdeRelStructure.clsCalculateStructure.swRecord, ByRef kbysR As ixdeRelStructure.clsCalculateStructure.kibonRecord,
                                    ByRef Weibgu As String,
                                    ByRef Yuhyung As String, ByRef Ymd As String, ByRef oJy As String, ByRef Gongsang As String)

        '본공제액 구한후
        totR.bChungKumak = 0
        ' chunaBonKumak is added before rounding, so the combined sum is rounded once.
        totR.bonKumak = totR.bonKumak + totR.chunaBonKumak
        ' Ymd is compared as a string, so it must be eight-digit yyyymmdd for the cutoff test to
        ' order correctly.
        If Trim(Yuhyung) = "04" And Trim(Weibgu) = "2" _
                    And ((UCase(WSREC.Local) <> "M" And Trim(Ymd) >= "20070801") _
                        Or (UCase(WSREC.Local) = "M" And Trim(Ymd) >= "20090701")) And UCase(Gongsang) <> "F" Then
            totR.bonKumak = RoundD(totR.bonKumak, 2, True, "-")
            totR.hyBonKumak = RoundD(totR.hyBonKumak, 2, True, "-")
            totR.covidBonKumak = RoundD(totR.covidBonKumak, 2, True, "-")
            totR.hpvBonKumak = RoundD(totR.hpvBonKumak, 2, True, "-")
        Else
            totR.bonKumak = RoundD(totR.bonKumak, 1, True, "-")
            totR.hyBonKumak = RoundD(totR.hyBonKumak, 1, True, "-")
            totR.covidBonKumak = RoundD(totR.covidBonKumak, 1, True, "-")
            totR.hpvBonKumak = RoundD(totR.hpvBonKumak, 1, True, "-")
        End If
        ' jangKumak is rounded first, so the subtraction below and chungKumak both use the rounded
        ' value.
        totR.jangKumak = RoundD(totR.jangKumak, 1, True, "-")

        '공단 65세 이상인 경우 장애인 본인의 본인부담액 이외 다른 가족의 추가부담액 계산
        If Trim(Weibgu) = "2" And (Trim(Yuhyung) = "05" Or (Trim(Yuhyung) = "04" And UCase(Gongsang) = "F")) Then
            totR.bonKumak = totR.bonKumak - totR.jangKumak - totR.dmdKumak
            If totR.covidChongKumak > 0 Then
                totR.covidBonKumak = totR.covidBonKumak - totR.jangKumak
            End If
            totR.bonKumak = RoundD(totR.bonKumak, 1, True, "-")
            totR.covidBonKumak = RoundD(totR.covidBonKumak, 1, True, "-")
        End If

        ' For example, chongKumak 10000, bonKumak 3000 and jangKumak 500 give 6500.
        totR.chungKumak = totR.chongKumak - totR.bonKumak - totR.jangKumak

        ' hpv 부분 다인실 본인 부담 계산처리
        If totR.hpvBonKumak > 0 Then
            totR.jiwonKumak = totR.jiwonKumak + totR.hpvBonKumak
            totR.bonKumak = totR.bonKumak - totR.hpvBonKumak
            totR.bonKumak = RoundD(totR.bonKumak, 1, True, "-")
            ' Returning here means the Sw13 handling never runs while hpvBonKumak is positive.
            Exit Sub
        End If

        If UCase(swR.Sw13) = "Y" Or UCase(swR.Sw13) = "S" Then
            ' chungKumak is not recalculated after this call.
            Call pelnodexModCommon.clsCalcModule.보훈감면환자계산(swR.Sw13, swR.보훈감면환자, totR.bonKumak, totR.hyBonKumak, totR.covidBonKumak, totR.jiwonKumak, totR.bChungKumak, totR.pBonKumak, totR.pBChungKumak, totR.exemptKumak, False)
        End If

    End Sub


End Class
