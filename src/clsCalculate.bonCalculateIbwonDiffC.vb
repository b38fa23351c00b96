' Each routine fills in the amounts of one billing case on the totalRecord passed ByRef. It writes
' bonKumak, then chungKumak, then the percent fields, the diet split and the three-character
' ackGubun code, and the caller reads these back. Rates come from kbysR.KiYs as percentages, or
' from fixed factors such as 0.2 and 0.3. Several routines briefly take coronaKumak or
' chunaChongKumak out of chongKumak and add them back later, so the order of steps decides which
' amounts a rate applies to. The Jabo, Sanjae, Ilban and 05Not routines also set the ByRef oJy to
' "2" for the caller.
Option Strict Off
Option Explicit On

Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon
Imports pelnodexModels.modelClass
Imports MySql.Data.MySqlClient

Partial Public Class clsCalculate
	
	''' <summary>
	''' The bonKumak set from Sw25 below ignores the rounded sum computed first, in every branch;
	''' only the Sw25 code decides the final amounts.
	''' </summary>
	Private Sub bonCalculateBohoon7(ByRef totR As totalRecord, ByRef swR As swRecord, ByRef kbysR As kibonRecord, ByRef Weibgu As String, ByRef Yuhyung As String, ByRef Ymd As String, ByRef oJy As String, ByRef Gongsang As String)
		totR.bonKumak = totR.bonKumak + totR.chunaBonKumak
		' Ymd is compared as text, which orders yyyyMMdd dates correctly. For example, Yuhyung
		' "04", Weibgu "2", Local not "M" and Ymd "20080115" gives RoundD with 2; anything else
		' uses 1.
		If Trim(Yuhyung) = "04" And Trim(Weibgu) = "2" And ((UCase(WSREC.Local) <> "M" And Trim(Ymd) >= "20070801") Or (UCase(WSREC.Local) = "M" And Trim(Ymd) >= "20090701")) Then
			totR.bonKumak = RoundD(totR.bonKumak, 2, True, "-")
		Else
			totR.bonKumak = RoundD(totR.bonKumak, 1, True, "-")
		End If
		
		' Uses the precomputed bohunEx amounts. bChungKumak takes the remainder, so bonKumak +
		' chungKumak + bChungKumak equals bhChongKumak.
		If UCase(swR.Sw25) = "E" Then
			totR.bonKumak = totR.bohunExBonKumak
			totR.chungKumak = totR.bohunExChongKumak - totR.bohunExBonKumak
			totR.bChungKumak = totR.bhChongKumak - totR.bonKumak - totR.chungKumak
			totR.pBonKumak = 0
			totR.pChungKumak = 0
			totR.pBChungKumak = totR.pChongKumak
		ElseIf UCase(swR.Sw25) = "Y" Then
			totR.chungKumak = 0
			' The "Y" rate is KiYs(265) percent. With 30, aChong 1000, uChong 200 and bChong 100,
			' bBon is 270; bonKumak is then chongKumak*0.3 plus 270 plus the full 200 of
			' uChongKumak.
			totR.bBonKumak = RoundD((totR.aChongKumak - totR.uChongKumak + totR.bChongKumak) * (kbysR.KiYs(265) / 100), 1, True, "-")
			totR.bonKumak = RoundD(totR.chongKumak * (kbysR.KiYs(265) / 100), 1, True, "-") + totR.bBonKumak + totR.uChongKumak
			totR.bChungKumak = totR.bhChongKumak - totR.bonKumak - totR.chungKumak
			totR.pBonKumak = RoundD(totR.pChongKumak * (kbysR.KiYs(265) / 100), 1, True, "-")
			totR.pBChungKumak = RoundD(totR.pChongKumak - totR.pBonKumak, 1, True, "-")
			totR.pChungKumak = 0
		Else
			' No patient share, so the whole bhChongKumak goes to bChungKumak and the whole
			' pChongKumak to pBChungKumak.
			totR.bonKumak = 0
			totR.chungKumak = 0
			totR.bChungKumak = totR.bhChongKumak - totR.bonKumak - totR.chungKumak
			totR.pBonKumak = 0
			totR.pChungKumak = 0
			totR.pBChungKumak = totR.pChongKumak
		End If
		' Percent fields end at "0" whichever branch ran.
		totR.bonPercent = "0"
        totR.ctPercent = totR.bonPercent
    End Sub
	
	Private Sub bonCalculateIbwonDiffC(ByRef totR As totalRecord, ByRef swR As swRecord, ByRef kbysR As kibonRecord, ByRef Weibgu As String, ByRef Yuhyung As String, ByRef Ymd As String, ByRef oJy As String, ByRef Gongsang As String)
        ' Corona and chuna totals leave chongKumak before the rates apply. Chuna is restored
        ' before the diet figures, and corona just before chungKumak, so chungKumak is based on
        ' the full total.
        If totR.coronaKumak > 0 Then
            totR.chongKumak = totR.chongKumak - totR.coronaKumak
        End If

		If totR.chunaChongKumak > 0 Then
			totR.chongKumak = totR.chongKumak - totR.chunaChongKumak
		End If
		
		' Sw30 "Y" counts only from 20120701; an earlier date falls to the meal-only branch. With
		' chongKumak 100000, sikDae 10000, gasanSikdae 2000, KiYs(273)=20 and KiYs(8)=50, bonKumak
		' is 90000*0.2 + 8000*0.5 = 22000.
		If Trim(Ymd) >= "20120701" And UCase(swR.Sw30) = "Y" Then
			totR.bonKumak = (totR.chongKumak - totR.sikDae) * (kbysR.KiYs(273) / 100) + (totR.sikDae - totR.gasanSikdae) * (kbysR.KiYs(8) / 100)
			totR.bonPercent = kbysR.KiYs(273) / 100
            totR.ctPercent = totR.bonPercent
        ElseIf UCase(swR.Sw30) = "S" Then
            totR.bonKumak = (totR.chongKumak - totR.sikDae) * (kbysR.KiYs(280) / 100) + (totR.sikDae - totR.gasanSikdae) * (kbysR.KiYs(8) / 100)
            totR.bonPercent = kbysR.KiYs(280) / 100
            totR.ctPercent = totR.bonPercent
        Else
			totR.bonKumak = (totR.sikDae - totR.gasanSikdae) * (kbysR.KiYs(8) / 100)
			totR.bonPercent = 0
            totR.ctPercent = totR.bonPercent

        End If

		If totR.chunaChongKumak > 0 Then
			totR.chongKumak = totR.chongKumak + totR.chunaChongKumak
		End If
		totR.bonKumak = totR.bonKumak + totR.chunaBonKumak
		
		If totR.coronaKumak > 0 Then
			' Corona is charged at a fixed 20%, so 5000 adds 1000.
			totR.bonKumak = totR.bonKumak + totR.coronaKumak * 0.2
		End If
		
		' Diet share is rounded with 0 digits. dietChung is sikDae minus it, so the gasanSikdae
		' part lands in dietChung.
		totR.dietBon = RoundD((totR.sikDae - totR.gasanSikdae) * (kbysR.KiYs(8) / 100), 0, True, "")
		totR.dietChung = totR.sikDae - totR.dietBon
		totR.dietPercent = kbysR.KiYs(8) / 100
		totR.dietGPercent = 0
		' Gives "0" plus the two-digit percent, so 0.2 yields "020".
		totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
		If totR.coronaKumak > 0 Then
			totR.chongKumak = totR.chongKumak + totR.coronaKumak
		End If
		totR.bonKumak = RoundD(totR.bonKumak, 1, True, "-")
		' Computed after rounding and after corona returns to chongKumak.
		totR.chungKumak = totR.chongKumak - totR.bonKumak
		totR.bChungKumak = 0
		totR.hyBonKumak = 0
		If UCase(swR.Sw13) = "Y" Or UCase(swR.Sw13) = "S" Then
            ' Called last, so chungKumak is not recomputed from anything this call changes.
            pelnodexModCommon.clsCalcModule.보훈감면환자계산(swR.Sw13, swR.보훈감면환자, totR.bonKumak, totR.hyBonKumak, totR.covidBonKumak, totR.jiwonKumak, totR.bChungKumak, totR.pBonKumak, totR.pBChungKumak, totR.exemptKumak, False)
        End If
    End Sub
	
	Private Sub bonCalculateWereDiffC(ByRef totR As totalRecord, ByRef swR As swRecord, ByRef kbysR As kibonRecord, ByRef Weibgu As String, ByRef Yuhyung As String, ByRef Ymd As String, ByRef oJy As String, ByRef Gongsang As String)
        ' Corona is removed and restored with no use of chongKumak in between, so chongKumak ends
        ' unchanged.
        If totR.coronaKumak > 0 Then
            totR.chongKumak = totR.chongKumak - totR.coronaKumak
        End If

        ' Starts from zero and adds only chuna, inspection at KiYs(3) percent, house at 5%, corona
        ' at 20% and diffBonKumak.
        totR.bonKumak = 0

        totR.bonKumak = totR.bonKumak + totR.chunaBonKumak

        totR.covidBonKumak = 0
		totR.hyBonKumak = 0
		If totR.inspectKumak > 0 Then
			totR.bonKumak = totR.bonKumak + totR.inspectKumak * (kbysR.KiYs(3) / 100)
		End If
		
		If totR.houseChongKumak > 0 Then
			' houseChongKumak 20000 adds 1000.
			totR.bonKumak = totR.bonKumak + totR.houseChongKumak * 0.05
		End If
		
		totR.bonPercent = 0
        totR.ctPercent = totR.bonPercent

        'infection
        If totR.coronaKumak > 0 Then
            totR.bonKumak = totR.bonKumak + totR.coronaKumak * 0.2
        End If
        If totR.coronaKumak > 0 Then
            totR.chongKumak = totR.chongKumak + totR.coronaKumak
        End If

        ' diffBonKumak counts only when diffChongKumak is positive.
        If totR.diffChongKumak > 0 Then
            totR.bonKumak = totR.bonKumak + totR.diffBonKumak
        End If

        ' Rounded with 2 digits, unlike most routines here. bonPercent stays 0, so ackGubun is
        ' "000".
        totR.bonKumak = RoundD(totR.bonKumak, 2, True, "-")
        totR.chungKumak = totR.chongKumak - totR.bonKumak
		totR.bChungKumak = 0
		totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
	End Sub
	
	Private Sub bonCalculateGongsang_HG(ByRef totR As totalRecord, ByRef swR As swRecord, ByRef kbysR As kibonRecord, ByRef Weibgu As String, ByRef Yuhyung As String, ByRef Ymd As String, ByRef oJy As String, ByRef Gongsang As String, ByVal Saup As String)
		' Same test as the one before the final reset below. When it holds, ibwonRoomBonKumak is
		' left out of the rounded amount and of jiwonKumak.
		If Trim(Ymd) >= "20190701" And UCase(WSREC.Local) = "M" And UCase(WorkRecords(Saup).kSetup4) <> "Y" And Not (UCase(Gongsang) = "G" And UCase(swR.Sw20) <> "Y") Then
			totR.bonKumak = totR.bonKumak - totR.ibwonRoomBonKumak
		End If
		
		totR.bonKumak = totR.bonKumak + totR.chunaBonKumak
		
		If Trim(Yuhyung) = "04" And Trim(Weibgu) = "2" And ((UCase(WSREC.Local) <> "M" And Trim(Ymd) >= "20070801") Or (UCase(WSREC.Local) = "M" And Trim(Ymd) >= "20090701")) Then
			totR.bonKumak = RoundD(totR.bonKumak, 2, True, "-")
		Else
			totR.bonKumak = RoundD(totR.bonKumak, 1, True, "-")
		End If
		' Uses the rounded interim bonKumak, before bonKumak is reset below.
		totR.chungKumak = totR.chongKumak - totR.bonKumak
		
		' With bonKumak 30000, room 5000, chuna 2000 and the test true: the interim is 27000,
		' jiwonKumak 25000, and final bonKumak 7000.
		totR.jiwonKumak = totR.bonKumak - totR.chunaBonKumak
		If Trim(Ymd) >= "20190701" And UCase(WSREC.Local) = "M" And UCase(WorkRecords(Saup).kSetup4) <> "Y" And Not (UCase(Gongsang) = "G" And UCase(swR.Sw20) <> "Y") Then
			totR.bonKumak = totR.ibwonRoomBonKumak + totR.chunaBonKumak
		Else
			totR.bonKumak = totR.chunaBonKumak
		End If
		totR.dmdKumak = 0
		totR.bChungKumak = 0
		totR.hyBonKumak = 0
		' For Gongsang "G" without Sw20 "Y", pBonKumak moves into jiwonKumak and is zeroed.
		If UCase(Gongsang) = "G" And UCase(swR.Sw20) <> "Y" Then
			totR.jiwonKumak = totR.jiwonKumak + totR.pBonKumak
            totR.pBonKumak = 0
        End If
        totR.covidBonKumak = 0
    End Sub
	
	Private Sub CalculateGongsang189(ByRef totR As totalRecord, ByRef swR As swRecord, ByRef kbysR As kibonRecord, ByRef Weibgu As String, ByRef Yuhyung As String, ByRef Ymd As String, ByRef oJy As String, ByRef Gongsang As String)
		' Only chuna is charged, and the whole meal cost goes to dietChung.
		totR.bonKumak = totR.chunaBonKumak
		totR.chungKumak = totR.chongKumak - totR.bonKumak
		totR.bChungKumak = 0
		totR.hyBonKumak = 0
		totR.bonPercent = 0
        totR.ctPercent = totR.bonPercent

        totR.dietPercent = 0
		totR.dietGPercent = 0
		totR.dietBon = 0
		totR.dietChung = totR.sikDae
		totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
	End Sub
	
	Private Sub bonCalculateForeigner(ByRef totR As totalRecord, ByRef swR As swRecord, ByRef kbysR As kibonRecord, ByRef Weibgu As String, ByRef Yuhyung As String, ByRef Ymd As String, ByRef oJy As String, ByRef Gongsang As String)
		' Like CalculateGongsang189, but it also zeroes dmdKumak and jangKumak.
		totR.bonKumak = 0
		
		totR.bonKumak = totR.bonKumak + totR.chunaBonKumak
		
		totR.dmdKumak = 0
		totR.jangKumak = 0
		totR.chungKumak = totR.chongKumak - totR.bonKumak
		totR.bChungKumak = 0
		totR.hyBonKumak = 0
		totR.bonPercent = 0
        totR.ctPercent = totR.bonPercent

        totR.dietPercent = 0
		totR.dietGPercent = 0
		totR.dietBon = 0
		totR.dietChung = totR.sikDae
		totR.ackGubun = "0" & Format(totR.bonPercent * 100, "00")
	End Sub
	
	Private Sub bonCalculateJabo(ByRef totR As totalRecord, ByRef swR As swRecord, ByRef kbysR As kibonRecord, ByRef Weibgu As String, ByRef Yuhyung As String, ByRef Ymd As String, ByRef oJy As String, ByRef Saupkiho As String)
        ' oJy is ByRef, so the caller sees "2".
        oJy = "2"
		' Saupkiho "88" charges everything, with ackGubun "100". Otherwise it charges jhBonKumak,
		' plus ibwonRoomBonKumak from 20190701.
		If Trim(Saupkiho) = "88" Then
			totR.bonKumak = totR.chongKumak
			totR.bonPercent = 1
			totR.dietPercent = 1
			totR.dietGPercent = 0
			totR.dietBon = totR.sikDae
			totR.dietChung = 0
			totR.ackGubun = "100"
		Else
			totR.bonKumak = totR.jhBonKumak
			 If Trim(Ymd) >= "20190701" Then
                totR.bonKumak = totR.bonKumak + totR.ibwonRoomBonKumak
            End If
            totR.bonPercent = 0
			totR.dietPercent = 0
			totR.dietGPercent = 0
			totR.dietBon = 0
			totR.dietChung = totR.sikDae
			totR.ackGubun = "000"
		End If
		' For "88" this comes to 0.
		totR.chungKumak = RoundD(totR.chongKumak - totR.bonKumak, 1, True, "-")
        totR.ctPercent = totR.bonPercent

    End Sub
	
	Private Sub bonCalculateSanjae(ByRef totR As totalRecord, ByRef swR As swRecord, ByRef kbysR As kibonRecord, ByRef Weibgu As String, ByRef Yuhyung As String, ByRef Ymd As String, ByRef oJy As String, ByRef Saupkiho As String)
        oJy = "2"
		' Saupkiho "99" charges the full total; any other value charges nothing and sends the meal
		' to dietChung.
		If Trim(Saupkiho) = "99" Then
			totR.bonKumak = totR.chongKumak
			totR.bonPercent = 1
			totR.dietPercent = 1
			totR.dietGPercent = 0
			totR.dietBon = totR.sikDae
			totR.dietChung = 0
			totR.ackGubun = "100"
		Else
			totR.bonKumak = 0
			totR.bonPercent = 0
			totR.dietPercent = 0
			totR.dietGPercent = 0
			totR.dietBon = 0
			totR.dietChung = totR.sikDae
			totR.ackGubun = "000"
		End If
		totR.chungKumak = RoundD(totR.chongKumak - totR.bonKumak, 1, True, "-")
        totR.ctPercent = totR.bonPercent

    End Sub
	
	Private Sub bonCalculateIlban(ByRef totR As totalRecord, ByRef swR As swRecord, ByRef kbysR As kibonRecord, ByRef Weibgu As String, ByRef Yuhyung As String, ByRef Ymd As String, ByRef oJy As String, ByRef Saupkiho As String)
        oJy = "2"
        ' The whole total is charged, so chungKumak is 0 and ackGubun is "100".
        totR.bonKumak = totR.chongKumak
		totR.chungKumak = RoundD(totR.chongKumak - totR.bonKumak, 1, True, "-")
		totR.bonPercent = 1
        totR.ctPercent = totR.bonPercent

        totR.dietPercent = 1
		totR.dietGPercent = 0
		totR.dietBon = totR.sikDae
		totR.dietChung = 0
		totR.ackGubun = "100"
	End Sub
	
	Private Sub bonCalculateIbwon05Not(ByRef totR As totalRecord, ByRef swR As swRecord, ByRef kbysR As kibonRecord, ByRef Weibgu As String, ByRef Ymd As String, ByRef oJy As String)
        oJy = "2"
        ' Corona shares the 20% rate but is not part of chongKumak. With chongKumak 100000 and
        ' corona 10000, bonKumak is 22000 and chungKumak 78000.
        totR.bonKumak = (totR.chongKumak + totR.coronaKumak) * 0.2
		totR.chungKumak = RoundD(totR.chongKumak - totR.bonKumak, 1, True, "-")
		totR.bonPercent = 0.2
        totR.ctPercent = totR.bonPercent

        totR.dietPercent = 0.2
		totR.dietGPercent = 0
		totR.dietBon = RoundD(totR.sikDae * 0.2, 0, True, "")
		totR.dietChung = totR.sikDae - totR.dietBon
		totR.ackGubun = "020"
	End Sub
	
	Private Sub bonCalculateWere05Not(ByRef totR As totalRecord, ByRef swR As swRecord, ByRef kbysR As kibonRecord, ByRef Weibgu As String, ByRef Ymd As String, ByRef oJy As String)
        oJy = "2"
        ' Main amount at 30%, corona at 20%. Both diet amounts are zeroed.
        totR.bonKumak = totR.chongKumak * 0.3 + totR.coronaKumak * 0.2
		totR.chungKumak = RoundD(totR.chongKumak - totR.bonKumak, 1, True, "-")
		totR.bonPercent = 0.3
        totR.ctPercent = totR.bonPercent

        totR.dietPercent = 0.3
		totR.dietGPercent = 0
		totR.dietBon = 0
		totR.dietChung = 0
		totR.ackGubun = "030"
		
		'covid
		If totR.covidChongKumak > 0 Then
			' Set only when covidChongKumak is positive; otherwise covidBonKumak keeps its
			' incoming value.
			totR.covidBonKumak = totR.covidChongKumak * totR.bonPercent
		End If
	End Sub
End Class
