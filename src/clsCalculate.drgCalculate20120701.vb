Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon

Partial Public Class clsCalculate

    '## drgCalculate20120701(명세서) #################################################################
    ''' <summary>
    ''' The DRG flat rate of a type 04 stay admitted on or after 20120701, run on the discharge day.
    ''' It prices itR.Drgcode for the whole stay at the tariff of the admission date through
    ''' drgCodeSeek (drgbase from 20200101), fills adR.totR and adR.hkR and appends the DRG line as
    ''' drgCalculate does for older stays. drgBaseIbwonKumak comes in holding the base inpatient
    ''' amount of the stay's earlier days and goes back holding the whole stay's.
    ''' </summary>
    Private Sub drgCalculate20120701(ByRef adR As calculateDateRecord, ByRef wjR As wjtRecord, ByRef itR As ittRecord,
                                     Optional ByVal ynTrue As Boolean = False, Optional ByRef drgBaseIbwonKumak As Double = 0)
        Dim jyCnt As Integer
        Dim Ibsu As Integer
        Dim drgUp As Double, drgDown As Double
        Dim drgBaseIbwonBonKumak As Double, drgExChongKumak As Double, drgExBonKumak As Double

        ' Admission and discharge day count together as one day, so a same-day stay is 1 day.
        Ibsu = DateDiff("d", Format(Val(itR.Ibymd), "0000-00-00"), Format(Val(itR.Teymd), "0000-00-00"))
        If Ibsu < 1 Then Ibsu = 1

        ' This day's base amount joins the stay's here, so the totals join at the end of
        ' drgBonCalculate does not add it a second time.
        drgBaseIbwonKumak = drgBaseIbwonKumak + adR.totR.drgBaseIbwonKumak
        adR.totR.drgBaseIbwonKumak = 0

        ' With no tariff for the group nothing is set and no line is added.
        If drgCodeSeek(adR.kbysR, adR.swR.Sw6, itR.Drgcode, Ibsu, itR.Ibymd, adR.totR.chongKumak,
                       adR.totR.bonKumak, adR.totR.chungKumak, adR.swR.Sw8, adR.jrR.Gongsang, adR.swR.Sw3,
                       "", "", drgUp, drgDown, "", "", "", adR.swR.Sw37, adR.swR.Sw38, adR.swR.Sw42, "",
                       "", ynTrue, drgBaseIbwonKumak, drgBaseIbwonBonKumak, drgExChongKumak, drgExBonKumak, adR.hinfoR.is요양정신병원) = False Then
            Exit Sub
        End If

        Dim drgName = DpQueryFirst(Of String)(myCon, " SELECT db_drgname FROM drgbase WHERE db_drgcode = @drgCode AND db_ymd <= @Ymd ORDER BY db_ymd DESC LIMIT 1 ",
                                              New With {.drgCode = Trim(itR.Drgcode), .Ymd = Trim(itR.Ibymd)}, WSREC.DBDir)

        ' DRG 비급여 재료대 추가 금액, as drgCalculate adds it for stays from 20100701.
        If adR.totR.drgJaeryoAdd Then adR.totR.drKumak = adR.totR.drKumak + 273000

        With adR.totR
            .drgCode = Trim(itR.Drgcode)
            .drgIlsu = Ibsu
            .drgName = Trim(drgName & "")
            .drgChongKumak = .chongKumak        '전체 진료비
            .drgBonKumak = .bonKumak            '본인부담금
            .drgChungKumak = .chungKumak        '보험의료관리원
        End With

        jyCnt = UBound(adR.jyR, 1) + 1
        ReDim Preserve adR.jyR(jyCnt)
        With adR.jyR(jyCnt)
            .ysCode = adR.totR.drgCode
            .yCode = adR.totR.drgCode
            .Danga = adR.totR.chongKumak
            .Gasan = "1"
            .Haesu = 1
            .Htoyak = 1
            .Ilto = 1
            .Chongto = 1
            .Jumsu = adR.totR.chongKumak
            .Kumak = adR.totR.chongKumak
            .hCode = "08"
            .mCode = "01"
            .Myung = adR.totR.drgName
            .Yakgu = "1"

            .Jy17 = 0
            .Jy18 = 0
            .Jy19 = 0

            .bonKumak = adR.totR.bonKumak
            .chungKumak = adR.totR.chungKumak

            .Symd = itR.Startymd
            .Eymd = itR.Endymd
            .Ymd = itR.Startymd
            .pGu = "DRG"
        End With

        adR.hkR(8, 1).Kumak1 = adR.hkR(8, 1).Kumak1 + adR.totR.chongKumak
    End Sub

End Class
