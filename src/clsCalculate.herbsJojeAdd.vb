' Adds automatically calculated fee rows to a per-day calculation record; each routine builds one
' row with ysAdd or AddHanbangClaimItem and appends it to adR.jyR only when that call returns
' True. actionSugaAdd is the driver: it calls the drug-fee, dispensing, self-injection, storage
' and injection routines in a fixed order, with inpatient (Weibgu "1") and outpatient (Weibgu "2")
' taking different branches. herbsSuagAdd does the same for an herbal prescription held in a row's
' obj field. herbsDangaCalculate prices such a prescription from its lines. Dates are yyyymmdd
' strings compared as text, so a cutoff test is a plain string comparison.
Option Strict Off
Option Explicit On

Imports ixdeRelStructure
Imports pelnodexModCommon

Partial Public Class clsCalculate

    ''' <summary>
    ''' Runs only when weEmMedDay is positive. The code pair is chosen by whether weImMedDay is zero
    ''' or positive, and the amount K is read from kbysR.KiYs at the index that matches the code's
    ''' last digits (for example 22 for ZZZ99022).
    ''' </summary>
    Public Sub autoWereEmAdd(ByRef adR As clsCalculateStructure.calculateDateRecord)
        Dim n As String
        Dim G As String = ""
        Dim K As Double = 0
        Dim kyR As New clsCalculateStructure.jyRecord
        kyR = New clsCalculateStructure.jyRecord
        If adR.chkR.weEmMedDay > 0 Then
            G = "000"
            n = ""
            ' The first branch applies to records dated before the first cutoff or flagged
            ' Gajungyn "Y". The second branch applies only after a later cutoff, with
            ' pharmacistCheck1 "1" and neither Cherbang nor Gajungyn set to "Y". Dates between the
            ' two cutoffs match neither branch, so n stays empty.
            If Trim(adR.jrR.Ymd) < "20010701" Or UCase(adR.swR.Gajungyn) = "Y" Then
                If adR.chkR.weImMedDay = 0 Then
                    n = "ZZZ99022"
                    K = adR.kbysR.KiYs(22)
                ElseIf adR.chkR.weImMedDay > 0 Then
                    n = "ZZZ99023"
                    K = adR.kbysR.KiYs(23)
                End If
            ElseIf Trim(adR.jrR.Ymd) > "20011130" And Trim(adR.hinfoR.pharmacistCheck1) = "1" And UCase(Trim(adR.swR.Cherbang)) <> "Y" And UCase(adR.swR.Gajungyn) <> "Y" Then
                If adR.chkR.weImMedDay = 0 Then
                    n = "ZZZ99138"
                    K = adR.kbysR.KiYs(138)
                ElseIf adR.chkR.weImMedDay > 0 Then
                    n = "ZZZ99139"
                    K = adR.kbysR.KiYs(139)
                End If
            End If
            Dim f As Integer
            If ysAdd(n, adR.jrR, kyR, True, K, G, 0, 0, "", "", False, "0", "", "", False, 0, False, True, adR.kbysR, 0, False, "", "", "", "", "", "", "") Then
                ' Grows jyR by one slot and stores the new row there. UBound requires jyR to be an
                ' allocated array already.
                f = UBound(adR.jyR) + 1
                ReDim Preserve adR.jyR(f)
                adR.jyR(f) = kyR
            End If
        End If
    End Sub

    Public Sub autoIbwonJojeAdd(ByRef adR As clsCalculateStructure.calculateDateRecord, ByRef Jaboyn As String, Optional ByVal checkTrue As Boolean = False)
        Dim n As String
        Dim G As String = ""
        Dim K As Double = 0
        Dim kyR As New clsCalculateStructure.jyRecord
        kyR = New clsCalculateStructure.jyRecord
        ' This guard exits early when there is no inpatient medication, when the record is not
        ' inpatient, for Jaboyn "1", "3", "4" or "5", for Jr2 "1" or "3", or when pharmacistCheck4
        ' is "1". It also exits for Sw5 records before a date that depends on whether Yuhyung is
        ' "08", and for Sw18 records unless checkTrue is set.
        If adR.chkR.inMedExist = False Or Trim(adR.jrR.Weibgu) <> "1" Or Trim(Jaboyn) = "1" Or Trim(Jaboyn) = "3" Or Trim(Jaboyn) = "4" Or Trim(Jaboyn) = "5" Or Trim(adR.jrR.Jr2) = "1" Or Trim(adR.jrR.Jr2) = "3" Or (UCase(adR.swR.Sw5) = "Y" And ((Trim(adR.jrR.Yuhyung) = "08" And Trim(adR.jrR.Ymd) < "20220401") Or (Trim(adR.jrR.Yuhyung) <> "08" And Trim(adR.jrR.Ymd) < "20191101"))) Or (UCase(adR.swR.Sw18) = "Y" And checkTrue = False) Or Trim(adR.hinfoR.pharmacistCheck4) = "1" Then Exit Sub
        If Trim(Jaboyn) = "2" Then
            With BaseListData.정신과협진조제료
                If .산정안함 Then
                    ' 산정시점 is stored as yyyymmdd. For example, 20200101 is formatted as
                    ' "2020-01-01" to test that it is a valid date. Records dated before it are
                    ' then skipped, but only when 산정안함 is set.
                    If IsDate(Format(Val(.산정시점), "0000-00-00")) Then
                        If Trim(adR.jrR.Ymd) < Trim(.산정시점) Then Exit Sub
                    End If
                End If
            End With
        End If
        If Trim(adR.jrR.Yuhyung) = "08" And Trim(adR.hinfoR.pharmacistCheck1) <> "1" And UCase(WSREC.Setup228) = "Y" Then Exit Sub
        G = "000"
        n = ""
        ' From the cutoff onward, pack-only days (no ibImMedDay but some ibPackMedDay) get code
        ' ZZZ99261. Otherwise any im, em or te inpatient day gets ZZZ99061.
        If Trim(adR.jrR.Ymd) >= "20110701" And adR.chkR.ibImMedDay = 0 And adR.chkR.ibPackMedDay > 0 Then
            n = "ZZZ99261"
            K = adR.kbysR.KiYs(261)
        ElseIf adR.chkR.ibImMedDay > 0 Or adR.chkR.ibEmMedDay > 0 Or adR.chkR.teIbMedDay > 0 Then
            n = "ZZZ99061"
            K = adR.kbysR.KiYs(61)
        End If
        Dim f As Integer
        If Trim(adR.jrR.Ymd) >= "20190101" And adR.chkR.pulvDay = True And adR.chkR.ibImMedDay > 0 Then
            ' Adds 30% to the amount and marks the third character of G as "4". For example, K =
            ' 1000 becomes 1000 + 300 = 1300 and G goes from "000" to "004".
            K = K + RoundD(K * 0.3, 2, False, "")
            G = Left(G, 2) & "4"
        End If
        If ysAdd(n, adR.jrR, kyR, True, K, G, 0, 0, "", "", False, "0", "", "", False, 0, False, True, adR.kbysR, 0, False, "", "", "", "", "", "", "") Then
            f = UBound(adR.jyR) + 1
            ReDim Preserve adR.jyR(f)
            adR.jyR(f) = kyR
        End If
    End Sub

    Public Sub drugFeeAdd(ByRef adR As clsCalculateStructure.calculateDateRecord, Optional ByRef npTewonYak As Boolean = False, Optional ByVal checkTrue As Boolean = False)
        Dim n As String
        Dim G As String = ""
        Dim K As Double = 0
        Dim kyR As New clsCalculateStructure.jyRecord
        kyR = New clsCalculateStructure.jyRecord
        Dim f As Integer
        ' For inpatient records, these lines clear drugExist and teDrugExist on adR.chkR itself,
        ' because adR is passed ByRef. The cleared flags stay visible to the caller after this sub
        ' returns.
        If Trim(adR.jrR.Weibgu) = "1" Then
            If (UCase(adR.swR.Sw5) = "Y" And Trim(adR.jrR.Ymd) < "20191101") Or (UCase(adR.swR.Sw18) = "Y" And checkTrue = False) Then
                adR.chkR.drugExist = False
                adR.chkR.teDrugExist = False
            End If
            If UCase(adR.swR.Npyn) = "Y" And Trim(adR.jrR.Ymd) < "20190601" Then
                adR.chkR.drugExist = False
            End If
        End If
        G = "000"
        n = ""
        ' Inpatients get AL010 when drugExist is set and otherwise AL020 when only teDrugExist is
        ' set. Outpatients get AL020 only when drugExist is set. If no code is chosen, nothing is
        ' added.
        If Trim(adR.jrR.Weibgu) = "1" Then
            If adR.chkR.drugExist = True Then
                n = "AL010"
            ElseIf adR.chkR.teDrugExist = True Then
                n = "AL020"
            End If
        Else
            If adR.chkR.drugExist = True Then n = "AL020"
        End If
        If Trim(n) <> "" Then
            Dim yesNpTewonYak As Boolean = False
            If npTewonYak = True Then yesNpTewonYak = True
            ' Unlike the dispensing routines, this passes False in the fourth argument and leaves
            ' K at 0.
            If ysAdd(n, adR.jrR, kyR, False, K, G, 0, 0, "", "", False, "0", "", "", False, 0, yesNpTewonYak, True, adR.kbysR, 0, False, "", "", "", "", "", "", "") Then
                f = UBound(adR.jyR) + 1
                ReDim Preserve adR.jyR(f)
                adR.jyR(f) = kyR
            End If
        End If
    End Sub

    Public Function selfInjCalculate(ByRef adR As clsCalculateStructure.calculateDateRecord, Optional ByRef npTewonYak As Boolean = False, Optional ByVal checkTrue As Boolean = False) As Boolean
        Dim n As String
        Dim G As String = ""
        Dim K As Double = 0
        Dim kyR As New clsCalculateStructure.jyRecord
        kyR = New clsCalculateStructure.jyRecord
        Dim f As Integer
        ' Returns False under the same Sw5, Sw18 and Npyn conditions that clear the drug flags in
        ' drugFeeAdd. Past those checks the code is J1700 for inpatients and J5700 otherwise.
        If Trim(adR.jrR.Weibgu) = "1" Then
            If (UCase(adR.swR.Sw5) = "Y" And Trim(adR.jrR.Ymd) < "20191101") Or (UCase(adR.swR.Sw18) = "Y" And checkTrue = False) Then
                Return False
            End If
            If UCase(adR.swR.Npyn) = "Y" And Trim(adR.jrR.Ymd) < "20190601" Then
                Return False
            End If
        End If
        G = "000"
        n = ""
        If Trim(adR.jrR.Weibgu) = "1" Then
            n = "J1700"
        Else
            n = "J5700"
        End If
        If Trim(n) = "" Then
            Return False
        End If
        Dim yesNpTewonYak As Boolean = False
        If npTewonYak = True Then yesNpTewonYak = True
        If ysAdd(n, adR.jrR, kyR, False, K, G, 0, 0, "", "", False, "0", "", "", False, 0, yesNpTewonYak, True, adR.kbysR, 0, False, "", "", "", "", "", "", "") Then
            f = UBound(adR.jyR) + 1
            ReDim Preserve adR.jyR(f)
            adR.jyR(f) = kyR
        End If
        ' Returns True once the code checks pass, whether or not ysAdd appended a row.
        Return True
    End Function

    Public Function actionSugaAdd(ByRef adR As clsCalculateStructure.calculateDateRecord, ByRef itR As clsCalculateStructure.ittRecord, ByRef mediIlsu As Integer, Optional ByVal checkTrue As Boolean = False)
        ' Outpatient records with Chojae "7" and Etc7 "A" skip all automatic fees but still report
        ' success.
        If Trim(adR.jrR.Weibgu) = "2" And Trim(adR.jrR.Chojae) = "7" And Trim(adR.jrR.Etc7) = "A" Then Return True
        If Trim(adR.jrR.Ymd) >= "20190101" Then
            ' Inpatient Npyn records dated from the cutoff onward skip both the drug fee and
            ' autoJojeAdd. autoIbwonJojeAdd still runs for them.
            If (Trim(adR.jrR.Weibgu) = "1" And UCase(adR.swR.Npyn) = "Y" And Trim(adR.jrR.Ymd) >= "20210401") = False Then
                drugFeeAdd(adR, False, checkTrue)
            End If
        End If
        If Trim(adR.jrR.Weibgu) = "1" Then
            If (Trim(adR.jrR.Weibgu) = "1" And UCase(adR.swR.Npyn) = "Y" And Trim(adR.jrR.Ymd) >= "20210401") = False Then
                autoJojeAdd(adR, itR.Jaboyn, adR.chkR.teMedDay, False, checkTrue)
                ' A second autoJojeAdd call is made only when a second day count teMedDay2 exists.
                If adR.chkR.teMedDay2 > 0 Then
                    autoJojeAdd(adR, itR.Jaboyn, adR.chkR.teMedDay2, False, checkTrue)
                End If
            End If
            autoIbwonJojeAdd(adR, itR.Jaboyn, checkTrue)
        Else
            autoJojeAdd(adR, "", adR.chkR.weImMedDay, False, False)
        End If
        ' From the cutoff onward, self-injection is added only when no other medication is present
        ' on the day. For outpatients that means no pack, im or em medication days. For inpatients
        ' it means teMedExist is False.
        If (Trim(adR.jrR.Ymd) >= "20211101" And adR.chkR.selfInjDay > 0 And ((Trim(adR.jrR.Weibgu) = "2" And adR.chkR.wePackMedDay = 0 And adR.chkR.weImMedDay = 0 And adR.chkR.weEmTotMedDay = 0) Or (Trim(adR.jrR.Weibgu) = "1" And adR.chkR.teMedExist = False))) Then
            selfInjCalculate(adR, False, checkTrue)
        End If
        autoOutJojeAdd(adR)
        If Trim(adR.jrR.Weibgu) = "2" Then
            autoWereEmAdd(adR)
        End If
        ' Outpatients get autoWereMediKeepAdd; every other Weibgu value goes to the inpatient
        ' storage routine along with mediIlsu.
        If Trim(adR.jrR.Weibgu) = 2 Then
            autoWereMediKeepAdd(adR)
        Else
            autoIbwonMediKeepAdd(adR, itR, mediIlsu, checkTrue)
        End If
        ' The function is declared without a type, so it returns Object, and every path returns
        ' True.
        autoJusaAdd(adR, itR.Jaboyn, checkTrue)
        Return True
    End Function

    Public Sub herbsSuagAdd(ByRef adR As clsCalculateStructure.calculateDateRecord, ByVal ojyR As clsCalculateStructure.jyRecord)
        ' DirectCast returns Nothing when obj is Nothing, which the next line handles. It throws
        ' when obj holds any type other than HerbsRxModel.
        Dim rx = DirectCast(ojyR.obj, HerbsRxModel)
        If rx IsNot Nothing Then
            With rx
                ' The two calls are independent: a prescription can add a Sim row, a dispensing
                ' row, both or neither. Gubun "03" never adds a dispensing row.
                If Trim(.Sim) = "Y" Then
                    herbsSimAdd(adR, rx)
                End If
                If Trim(.Gubun) <> "03" Then
                    herbsJojeAdd(adR, rx)
                End If
            End With
        End If
    End Sub

    Public Function herbsSimAdd(ByRef adR As clsCalculateStructure.calculateDateRecord, ByVal rx As HerbsRxModel) As Boolean
        Dim n As String = ""
        Dim kyR As New clsCalculateStructure.jyRecord
        kyR = New clsCalculateStructure.jyRecord
        n = "90401"
        If AddHanbangClaimItem(n, adR.jrR, kyR, False, 0, "000", 0, 0, "", "", False, "0", "", "", False, 0, False, False, Nothing, "", "", "", "", "") Then
            Dim f2 As Integer = UBound(adR.jyR) + 1
            ReDim Preserve adR.jyR(f2)
            adR.jyR(f2) = kyR
            ' Jy9 is filled from the row's own Jkymd, and Gu "3" is copied from the prescription.
            ' The doctor fields come from the day record here, whereas herbsJojeAdd takes them
            ' from the prescription.
            With adR.jyR(f2)
                .Kind = "1"
                .Jy9 = adR.jyR(f2).Jkymd
                If Trim(rx.Gu) = "3" Then
                    .Gu = "3"
                End If
                .docKind = adR.jrR.docKind
                .docMeonheo = adR.jrR.docMeonheo
            End With
        End If
        Return True
    End Function

    Public Function herbsJojeAdd(ByRef adR As clsCalculateStructure.calculateDateRecord, ByVal rx As HerbsRxModel) As Boolean
        Dim n As String = ""
        Dim kyR As New clsCalculateStructure.jyRecord
        kyR = New clsCalculateStructure.jyRecord
        Dim f As Integer
        Dim code2 As String = ""
        Dim memo2 As String = ""
        Select Case Trim(rx.Gubun)
            Case "01"
                ' When Chongto is 5, the alternate code in each pair is used.
                n = If(rx.Chongto = 5, "90412", "90411")
                code2 = "JT027"
                ' The memo is date/1/room code, and the room code defaults to "01" when Pub_code
                ' is blank. For example, a blank Pub_code on day 20240105 gives "20240105/1/01".
                memo2 = adR.jrR.Ymd & "/" & "1" & "/" & If(Trim(rx.Pub_code) = "", "01", rx.Pub_code)
            Case "02"
                n = If(rx.Chongto = 5, "90422", "90421")
                code2 = "JT028"
                If Trim(rx.Etc1) = "" Then
                    Dim room2 As HerbsRoomModel = HerbsRoomRepository.GetModel("02", rx.Pub_code)
                    If room2 IsNot Nothing Then
                        ' Writes the looked-up room number back into rx.Etc1, so the caller's
                        ' prescription object keeps it. If the lookup finds nothing, Etc1 stays
                        ' blank in the memo.
                        rx.Etc1 = room2.Num
                    End If
                End If
                memo2 = rx.Pub_yoyangkiho & "/" & adR.jrR.Ymd & "/" & "2" & "/" & rx.Etc1
            Case Else
                Return False
        End Select
        If AddHanbangClaimItem(n, adR.jrR, kyR, False, 0, "000", 0, 0, "", "", False, "0", "", "", False, 0, False, False, Nothing, "", "", "", "", "") Then
            f = UBound(adR.jyR) + 1
            ReDim Preserve adR.jyR(f)
            adR.jyR(f) = kyR

            With adR.jyR(f)
                .Kind = "1"
                .Jy9 = adR.jyR(f).Jkymd
                If Trim(rx.Gu) = "3" Then
                    .Gu = "3"
                End If
                .docKind = rx.Pr_doctype
                .docMeonheo = rx.Pr_meonheo
                ' Attaches the memo with code2 to the new row's cgR. This happens only when
                ' AddHanbangClaimItem returned True.
                Call chamgoAdd(.cgR, memo2, adR.jrR.Ymd, "2", code2, "", 0, "", False, 0)
            End With
        End If
        Return True
    End Function

    Function herbsDangaCalculate(ByVal obj As Object, ByVal Ymd As String) As Double
        Dim rx = DirectCast(obj, HerbsRxModel)
        If rx Is Nothing Then Return 0
        Dim f, f2 As Double
        f = 0
        With rx
            If Trim(.Gubun) = "03" Then
                Return 0
            End If
            ' Each line contributes Amount × Danga × 2, with Danga first rounded to 2 digits and
            ' the product rounded to 0 digits by RoundD. For example, Amount 3 and Danga 1.5 give
            ' 9. Gagam "O" or "P" subtracts the line instead of adding it.
            For Each item In .Rxls
                f2 = RoundD(item.Amount * RoundD(item.Danga, 2, False, "") * 2, 0, False, "")
                Select Case UCase(item.Gagam)
                    Case "O", "P"
                        f = f - f2
                    Case Else
                        f = f + f2
                End Select
            Next
        End With

        Dim x As Double
        x = HerbsPresRepository.GetDanga(rx.Code, Ymd)
        ' The sum is capped at the unit price that HerbsPresRepository returns for the
        ' prescription code on Ymd. There is no lower bound, so subtracted lines can leave the
        ' result below zero.
        If f > x Then
            f = x
        End If
        Return f
    End Function


End Class
