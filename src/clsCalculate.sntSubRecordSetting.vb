' Routes one numbered charge category into the matching sub-record fields of the running total
' record. Each branch passes one or more of those fields to hmKumakSeek, along with the percent
' from totR and, for some categories, the amounts collected in totR. Every call also passes the
' same bonIndex, the hkR table, Inx and Yuhyung.
Imports ixdeRelStructure

Partial Public Class clsCalculate
    ''' <summary>
    ''' Inx picks the category. sntR is passed ByRef, so the field handed to each call belongs to
    ''' the caller's record. Only Case 2 changes sntR directly.
    ''' </summary>
    Public Sub sntSubRecordSetting(ByRef Inx As Integer, '......숫자 인덱스 1 2 3...
                               ByRef sntR As clsCalculateStructure.snTotalRecord,
                               ByRef hkR As clsCalculateStructure.hKumakRecord(,),
                               ByRef totR As clsCalculateStructure.totalRecord,
                               ByRef Yuhyung As String, ByRef Sw26 As String)
        '2. SntSubRecord 에 누계금액 누적
        '   후에 계산할 예비금등....(God컨버전금액=지금까지 계산된 누계금액)
        Select Case Inx
            Case 1
                ' For the bon amount, this case sums the jin, traffic, op and ms amounts. The
                ' chung amount adds exJinchalKumak on top of the matching chung sums.
                Call hmKumakSeek(sntR.bonIndex, hkR, Inx, sntR.Jin, "0", totR.bonPercent, 0, totR.jinBon + totR.trafficBon + totR.opBonKumak + totR.msBonKumak, totR.jinChung + totR.trafficChung + totR.opChungKumak + totR.msChungKumak + totR.exJinchalKumak, 0, 0, 0, Yuhyung, "", 0, 0)
            Case 2 '입원 ...1 2로 구분 처리
                ' This is the only call that fills the last two arguments, with the two inpatient
                ' split amounts.
                Call hmKumakSeek(sntR.bonIndex, hkR, Inx, sntR.Ib, "0", totR.bonPercent, 0, totR.ibBonKumak, totR.ibChungKumak, 0, 0, 0, Yuhyung, "", totR.ib1Kumak, totR.ib2Kumak)
                ' The values added here are read from totR after hmKumakSeek returns. Moving these
                ' lines above the call would change what is added to Ib1 and Ib2.
                sntR.Ib1.bigupKumak += totR.ib1Kumak '입원일(바로입원일수) 24-7-11
                sntR.Ib2.bigupKumak += totR.ib2Kumak '입원일(바로입원일수) 24-7-11
            Case 3
                ' The "1" call carries the toyak amounts and Sw26. The paired "2" call passes
                ' zeros but the same Sw26.
                Call hmKumakSeek(sntR.bonIndex, hkR, Inx, sntR.Toyak1, "1", totR.bonPercent, 0, totR.toyakBon, totR.toyakChung, 0, 0, 0, Yuhyung, Sw26, 0, 0)
                Call hmKumakSeek(sntR.bonIndex, hkR, Inx, sntR.Toyak2, "2", totR.bonPercent, 0, 0, 0, 0, 0, 0, Yuhyung, Sw26, 0, 0)
            Case 4
                Call hmKumakSeek(sntR.bonIndex, hkR, Inx, sntR.Jusa1, "1", totR.bonPercent, 0, 0, 0, 0, 0, 0, Yuhyung, Sw26, 0, 0)
                Call hmKumakSeek(sntR.bonIndex, hkR, Inx, sntR.Jusa2, "2", totR.bonPercent, 0, 0, 0, 0, 0, 0, Yuhyung, Sw26, 0, 0)
            Case 5
                Call hmKumakSeek(sntR.bonIndex, hkR, Inx, sntR.Machi, "0", totR.bonPercent, 0, 0, 0, 0, 0, 0, Yuhyung, "", 0, 0)
            Case 6
                Call hmKumakSeek(sntR.bonIndex, hkR, Inx, sntR.Ihak, "0", totR.bonPercent, 0, 0, 0, 0, 0, 0, Yuhyung, "", 0, 0)
            Case 7
                Call hmKumakSeek(sntR.bonIndex, hkR, Inx, sntR.Jong, "0", totR.bonPercent, 0, totR.psyBonKumak, totR.psyChungKumak, 0, 0, 0, Yuhyung, "", 0, 0)
            Case 8
                ' Where a case holds several calls, the first one lists codes in its later integer
                ' slots. The following calls in that case carry the same codes in their first
                ' integer slot. Here the codes are 8 and 3. The same pattern holds for 9 (3), 10
                ' (2), 12 (2) and 15 (6 and 4).
                Call hmKumakSeek(sntR.bonIndex, hkR, Inx, sntR.Jaeryo, "1", totR.bonPercent, 8, totR.jaeryoBon, totR.jaeryoChung, 0, 0, 0, Yuhyung, "", 0, 0) '할증율 포함 할증전금액
                Call hmKumakSeek(sntR.bonIndex, hkR, Inx, sntR.Susul, "0", totR.bonPercent, 0, totR.drgBonKumak, totR.drgChungKumak, 3, 8, 0, Yuhyung, "", 0, 0) '할증율 포함 할증전금액
                Call hmKumakSeek(sntR.bonIndex, hkR, Inx, sntR.Blood, "0", totR.bonPercent, 3, 0, 0, 0, 0, 0, Yuhyung, "", 0, 0)
            Case 9 '병리...검사료 영상진단..1
                Call hmKumakSeek(sntR.bonIndex, hkR, Inx, sntR.Lab, "0", totR.bonPercent, 0, 0, totR.exLabKumak, 3, 0, 0, Yuhyung, "", 0, 0) '할증율 포함 할증전금액
                Call hmKumakSeek(sntR.bonIndex, hkR, Inx, sntR.Sono, "0", totR.bonPercent, 3, 0, 0, 0, 0, 0, Yuhyung, "", 0, 0)
            Case 10
                Call hmKumakSeek(sntR.bonIndex, hkR, Inx, sntR.Xray, "0", totR.bonPercent, 0, 0, 0, 2, 0, 0, Yuhyung, "", 0, 0)
                Call hmKumakSeek(sntR.bonIndex, hkR, Inx, sntR.XrayChiryo, "0", totR.bonPercent, 2, 0, 0, 0, 0, 0, Yuhyung, "", 0, 0)
            Case 11
                ' Cases 11 and 12 pass ctPercent rather than bonPercent.
                Call hmKumakSeek(sntR.bonIndex, hkR, Inx, sntR.CT, "0", totR.ctPercent, 0, 0, 0, 0, 0, 0, Yuhyung, "", 0, 0)
            Case 12
                Call hmKumakSeek(sntR.bonIndex, hkR, Inx, sntR.MRI, "0", totR.ctPercent, 0, 0, 0, 2, 0, 0, Yuhyung, "", 0, 0)
                Call hmKumakSeek(sntR.bonIndex, hkR, Inx, sntR.PET, "0", totR.ctPercent, 2, 0, 0, 0, 0, 0, Yuhyung, "", 0, 0)
            Case 14
                Call hmKumakSeek(sntR.bonIndex, hkR, Inx, sntR.ldrgKumak, "0", totR.bonPercent, 0, 0, 0, 0, 0, 0, Yuhyung, "", 0, 0)
            Case 15
                Call hmKumakSeek(sntR.bonIndex, hkR, Inx, sntR.Kita, "0", totR.bonPercent, 0, 0, 0, 6, 4, 0, Yuhyung, "", 0, 0)
                Call hmKumakSeek(sntR.bonIndex, hkR, Inx, sntR.Bo, "0", totR.bonPercent, 6, 0, 0, 0, 0, 0, Yuhyung, "", 0, 0)
                Call hmKumakSeek(sntR.bonIndex, hkR, Inx, sntR.certKumak, "0", totR.bonPercent, 4, 0, 0, 0, 0, 0, Yuhyung, "", 0, 0)
            Case 16
                Call hmKumakSeek(sntR.bonIndex, hkR, Inx, sntR.Diet, "0", totR.bonPercent, 0, totR.dietBon, totR.dietChung, 0, 0, 0, Yuhyung, "", 0, 0)
            Case 19
                ' This is the only "0"-free call outside Cases 3 and 4 that uses type "2", with
                ' integer 1.
                Call hmKumakSeek(sntR.bonIndex, hkR, Inx, sntR.gasanKumak, "2", totR.bonPercent, 1, 0, 0, 0, 0, 0, Yuhyung, "", 0, 0)
            ' Case 20 falls through with no call, so nothing is accumulated for it.
            Case 20
            ' Any other index, such as 13, 17 or 18, goes to Kita with zero amounts. Case 15 also
            ' uses Kita.
            Case Else
                Call hmKumakSeek(sntR.bonIndex, hkR, Inx, sntR.Kita, "0", totR.bonPercent, 0, 0, 0, 0, 0, 0, Yuhyung, "", 0, 0)
        End Select
    End Sub
End Class
