' Adjusts the unit price (Danga) of one surgery item record ojyR in place, using the claim context
' in adR, and does nothing unless Gasan is "2". A fractional rate ghJuksung is built up from
' percentage overrides and from holiday, night and age rates read as percentages from
' adR.kbysR.KiYs. The rules that apply depend on mCode and the treatment date. Danga then grows by
' Danga times that rate, rounded to two places. For mCodes 21, 24, 27 and 28 the price may first
' be looked up again through jkDangaSeek and then scaled by the Yongbup factor. Each adjustment
' applied leaves a code in Sanjung slots 6, 7 or 8.
Imports pelnodexModCommon.modCommon
Imports ixdeRelStructure.clsCalculateStructure

Partial Public Class clsCalculate
	
	''' <summary>
	''' 수술지식 챔크루틴
	''' </summary>
	Private Sub susulCalculateCheck(ByRef adR As calculateDateRecord, ByRef ojyR As jyRecord)
		' ghJuksung is the surcharge as a fraction, so 0.3 means +30%; every rule adds to it and
		' it is applied once per mCode branch.
		Dim ghJuksung As Double
		' Sql holds the fee code passed to jkDangaSeek, not a query; it is set only in the 04/07
		' branch.
		Dim Sql As String = ""
		Dim ghAmount As Double
		Dim sjAmount As Double
		Dim ohanAmount As Double = 0
		
		'가산율 변수제거에 따른 초기화
		ghJuksung = 0
		ghAmount = 0
		sjAmount = 0
		
		If Trim(ojyR.Gasan) = "2" Then
			' The item's Kwamok falls back to the claim's Kwamok, which the "04"/"07" checks
			' further down compare against.
			If Trim(ojyR.Kwamok) = "" Then ojyR.Kwamok = Trim(adR.jrR.Kwamok)
			'산정특례 가산율 부분 추가 2018-01-16
			Select Case Trim(ojyR.mCode)
				' AddPct wins over MinusPct, so AddPct 20 gives +0.2 and MinusPct is ignored;
				' mCode 24 gets no percentage here.
				Case "11", "12", "21", "27", "28", "41"
					If ojyR.AddPct > 0 Then
						ghJuksung = ghJuksung + (ojyR.AddPct / 100)
					ElseIf ojyR.MinusPct > 0 Then
						ghJuksung = ghJuksung - (ojyR.MinusPct / 100)
					End If
			End Select
			Select Case Trim(ojyR.mCode)
				Case "11", "12"
					' Dates are compared as strings, which orders correctly only for eight-digit
					' yyyyMMdd values.
					If Trim(adR.jrR.Ymd) >= "20081001" Then
						' Only the first matching branch applies, and holiday (KiYs(45),
						' Sanjung(7)="5") takes precedence over night (KiYs(46), Sanjung(7)="1").
						If UCase(Trim(adR.swR.Ghyn)) = "Y" And Trim(ojyR.Jy7) = "1" Then
							ohanAmount = adR.kbysR.KiYs(45) / 100
							ojyR.Sanjung(7) = "5"
							ghJuksung = ghJuksung + ohanAmount
						ElseIf UCase(Trim(ojyR.Simya)) = "Y" Or UCase(Trim(ojyR.Simya)) = "S" Then
							ohanAmount = adR.kbysR.KiYs(46) / 100
							ojyR.Sanjung(7) = "1"
							ghJuksung = ghJuksung + ohanAmount
						ElseIf Trim(ojyR.Jy6) = "1" And Trim(ojyR.mCode) = "12" And adR.kbysR.KiYs(184) > 0 Then '전동비뇨기 눈 등 3, 4행위
							' This third option applies only to mCode 12 with Jy6 "1" and a
							' positive KiYs(184) rate, recorded as Sanjung(7)="2".
							ohanAmount = adR.kbysR.KiYs(184) / 100
							ojyR.Sanjung(7) = "2"
							ghJuksung = ghJuksung + ohanAmount
						End If
					Else
						' Before 20081001, the holiday rate also applies when ghChk or a night
						' flag is set, provided Ghyn is "Y".
						If UCase(Trim(adR.swR.Ghyn)) = "Y" And (UCase(Trim(ojyR.ghChk)) = "Y" Or UCase(Trim(ojyR.Simya)) = "Y" Or UCase(Trim(ojyR.Simya)) = "S") Then
							ohanAmount = adR.kbysR.KiYs(45) / 100
							ojyR.Sanjung(7) = "5"
							ghJuksung = ghJuksung + ohanAmount
						ElseIf UCase(Trim(ojyR.smChk)) = "Y" And (Trim(adR.jrR.Weibgu) = "1" And (Trim(adR.jrR.Chojae) = "2" Or Trim(adR.jrR.Chojae) = "4" Or Trim(adR.jrR.Chojae) = "6") Or Trim(adR.jrR.Weibgu) = "2" And (Trim(adR.jrR.Chojae) = "3" Or Trim(adR.jrR.Chojae) = "4")) Or UCase(Trim(ojyR.Simya)) = "Y" Or UCase(Trim(ojyR.Simya)) = "S" Then
							' And binds tighter than Or in the condition above, so a Simya of "Y"
							' or "S" alone selects the night rate, whatever smChk, Weibgu and
							' Chojae are.
							ohanAmount = adR.kbysR.KiYs(46) / 100
							ojyR.Sanjung(7) = "1"
							ghJuksung = ghJuksung + ohanAmount
						ElseIf Trim(ojyR.Jy6) = "1" And Trim(ojyR.mCode) = "12" And adR.kbysR.KiYs(184) > 0 Then '전동비뇨기 눈 등 3, 4행위
							ohanAmount = adR.kbysR.KiYs(184) / 100
							ojyR.Sanjung(7) = "2"
							ghJuksung = ghJuksung + ohanAmount
						End If
					End If
					' Example: Danga 10000 with ghJuksung 0.3 becomes 10000 + 3000 = 13000.
					ojyR.Danga = ojyR.Danga + RoundD(ojyR.Danga * ghJuksung, 2, False, "")
				Case "21", "24", "27", "28" '전동비뇨기, 눈, 두개, 항문, 여성2행위
					' ghAmount keeps the price as received, before any re-lookup or surcharge, for
					' the tKumak1 difference below.
					ghAmount = ojyR.Danga
					If Trim(adR.jrR.Ymd) >= "20081001" Then
						If UCase(Trim(adR.swR.Ghyn)) = "Y" And Trim(ojyR.Jy7) = "1" Then
							ohanAmount = adR.kbysR.KiYs(45) / 100
							ojyR.Sanjung(7) = "5"
							ghJuksung = ghJuksung + ohanAmount
						ElseIf UCase(Trim(ojyR.Simya)) = "Y" Or UCase(Trim(ojyR.Simya)) = "S" Then
							ohanAmount = adR.kbysR.KiYs(46) / 100
							ojyR.Sanjung(7) = "1"
							ghJuksung = ghJuksung + ohanAmount
						End If
					Else
						If UCase(Trim(adR.swR.Ghyn)) = "Y" And (UCase(Trim(ojyR.ghChk)) = "Y" Or UCase(Trim(ojyR.Simya)) = "Y" Or UCase(Trim(ojyR.Simya)) = "S") Then
							ohanAmount = adR.kbysR.KiYs(45) / 100
							ojyR.Sanjung(7) = "5"
							ghJuksung = ghJuksung + ohanAmount
						ElseIf UCase(Trim(ojyR.smChk)) = "Y" And (Trim(adR.jrR.Weibgu) = "1" And (Trim(adR.jrR.Chojae) = "2" Or Trim(adR.jrR.Chojae) = "4" Or Trim(adR.jrR.Chojae) = "6") Or Trim(adR.jrR.Weibgu) = "2" And (Trim(adR.jrR.Chojae) = "3" Or Trim(adR.jrR.Chojae) = "4")) Or UCase(Trim(ojyR.Simya)) = "Y" Or UCase(Trim(ojyR.Simya)) = "S" Then
							ohanAmount = adR.kbysR.KiYs(46) / 100
							ojyR.Sanjung(7) = "1"
							ghJuksung = ghJuksung + ohanAmount
						End If
					End If
					' 사산아병원급 20130215~
					If Trim(adR.jrR.Ymd) >= "20130215" And Trim(ojyR.mCode) = "27" And adR.jrR.Age >= 35 Then '만35세이상 산모
						' This applies for mCode 27 from 20130215 when the patient is 35 or older;
						' Sanjung(6)="5" can be overwritten by the "1"/"2" codes set just below.
						ohanAmount = adR.kbysR.KiYs(267) / 100
						ojyR.Sanjung(6) = "5"
						ghJuksung = ghJuksung + ohanAmount
					End If
					Dim dangaGubun As String
					' The lookup code is the first five characters of yCode plus "100" for Kwamok
					' 04 with Jy14, or "200" for Kwamok 07 with Jy15. The current Danga is passed
					' in along with the claim date and type.
					If Trim(adR.jrR.Ymd) >= "20090701" And Len(ojyR.yCode) = 5 And (Trim(ojyR.Jy14) = "1" And Trim(ojyR.Kwamok) = "04" Or Trim(ojyR.Jy15) = "1" And Trim(ojyR.Kwamok) = "07") Then
						If Trim(ojyR.Jy14) = "1" And Trim(ojyR.Kwamok) = "04" Then
							Sql = Left(ojyR.yCode, 5) & "100"
							ojyR.Sanjung(6) = "1"
						ElseIf Trim(ojyR.Jy15) = "1" And Trim(ojyR.Kwamok) = "07" Then
							Sql = Left(ojyR.yCode, 5) & "200"
							ojyR.Sanjung(6) = "2"
						End If
						dangaGubun = "1"
						ojyR.Danga = jkDangaSeek(Sql, adR.jrR.Ymd, adR.jrR.Yuhyung, ojyR.Gu, ojyR.Danga, ojyR.NotJumsu, ojyR.Myung, False, "", False, "", dangaGubun)
					End If
					' sjAmount is the price after any re-lookup but before the surcharge.
					sjAmount = ojyR.Danga
					ojyR.Danga = ojyR.Danga + RoundD(ojyR.Danga * ghJuksung, 2, False, "")
					'비뇨기과PNL제거
					If UCase(Trim(ojyR.Yongbup)) = "S" Then
						' S halves all three amounts; under the Weibgu 1 / Sw1 / Kwamok 04
						' condition, Danga and sjAmount pass "-" as RoundD's last argument.
						If Trim(adR.jrR.Weibgu) = "1" And UCase(adR.swR.Sw1) = "Y" And Trim(adR.jrR.Ymd) >= "20090701" And Trim(ojyR.Jy14) = "1" And Trim(ojyR.Kwamok) = "04" Then
							ojyR.Danga = RoundD(ojyR.Danga * 0.5, 2, False, "-")
							sjAmount = RoundD(sjAmount * 0.5, 2, False, "-")
							ghAmount = RoundD(ghAmount * 0.5, 2, False, "")
						Else
							ojyR.Danga = RoundD(ojyR.Danga * 0.5, 2, False, "")
							sjAmount = RoundD(sjAmount * 0.5, 2, False, "")
							ghAmount = RoundD(ghAmount * 0.5, 2, False, "")
						End If
						ojyR.Sanjung(8) = CStr(1)
						' Ilto is reset to 1 once its factor has been folded into the price, so
						' Danga is not multiplied by it again here.
						ojyR.Ilto = 1
					ElseIf UCase(Trim(ojyR.Yongbup)) = "R" Then
						If Trim(adR.jrR.Weibgu) = "1" And UCase(adR.swR.Sw1) = "Y" And Trim(adR.jrR.Ymd) >= "20090701" And Trim(ojyR.Jy14) = "1" And Trim(ojyR.Kwamok) = "04" Then
							ojyR.Danga = RoundD(ojyR.Danga * 0.5, 2, False, "-")
							sjAmount = RoundD(sjAmount * 0.5, 2, False, "-")
							ghAmount = RoundD(ghAmount * 0.5, 2, False, "")
						Else
							ojyR.Danga = RoundD(ojyR.Danga * 0.5, 2, False, "")
							sjAmount = RoundD(sjAmount * 0.5, 2, False, "")
							ghAmount = RoundD(ghAmount * 0.5, 2, False, "")
						End If
						ojyR.Sanjung(8) = CStr(2)
						ojyR.Ilto = 1
					ElseIf UCase(Trim(ojyR.Yongbup)) = "RS" Then
						' RS quarters the amounts, e.g. 13000 becomes 3250.
						ojyR.Danga = RoundD(ojyR.Danga * 0.25, 2, False, "")
						sjAmount = RoundD(sjAmount * 0.25, 2, False, "")
						ghAmount = RoundD(ghAmount * 0.25, 2, False, "")
						ojyR.Sanjung(8) = CStr(3)
						ojyR.Ilto = 1
					ElseIf ojyR.Ilto < 1 Then '탈장
						'새로 추가된 S, R, R-S 용법이 아니고 기존 용법중 탈장에 해당하는 수치는 0.5 = S, 0.25 = RS, 0.1 = MRS
						ojyR.Danga = RoundD(ojyR.Danga * ojyR.Ilto, 2, False, "")
						' Any other Ilto below 1 is used directly as the multiplier, e.g. 0.1
						' gives a tenth.
						sjAmount = RoundD(sjAmount * ojyR.Ilto, 2, False, "")
						ghAmount = RoundD(ghAmount * ojyR.Ilto, 2, False, "")
						ojyR.Sanjung(8) = CStr(1)
						ojyR.Ilto = 1
					End If
					' tKumak1 records the re-looked-up base minus the original price, after both
					' have had the same Yongbup factor applied.
					If Trim(adR.jrR.Weibgu) = "1" And UCase(adR.swR.Sw1) = "Y" And Trim(adR.jrR.Ymd) >= "20090701" And Trim(ojyR.Jy14) = "1" And Trim(ojyR.Kwamok) = "04" Then
						ojyR.tKumak1 = sjAmount - ghAmount
					End If
				' For mCode 41, pre-2000 Ilto factors of exactly 0.5, 0.25 or 0.1 reduce Danga
				' before the surcharge, so the surcharge is figured on the reduced price.
				Case "41"
					' 2000년 이전 영유아 할인상향 내역
					If Trim(adR.jrR.Ymd) < "20000101" Then
						'탈장 보철
						If ojyR.Ilto = 0.5 Then
							ojyR.Danga = RoundD(ojyR.Danga * ojyR.Ilto, 2, False, "")
							ojyR.Sanjung(8) = "1"
							ojyR.Ilto = 1
						ElseIf ojyR.Ilto = 0.25 Then
							ojyR.Danga = RoundD(ojyR.Danga * ojyR.Ilto, 2, False, "")
							ojyR.Sanjung(8) = "3"
							ojyR.Ilto = 1
						ElseIf ojyR.Ilto = 0.1 Then
							ojyR.Danga = RoundD(ojyR.Danga * ojyR.Ilto, 2, False, "")
							ojyR.Sanjung(8) = "5"
							ojyR.Ilto = 1
						End If
					End If
					If Trim(adR.jrR.Ymd) >= "20081001" Then
						If UCase(Trim(adR.swR.Ghyn)) = "Y" And Trim(ojyR.Jy7) = "1" Then
							ohanAmount = adR.kbysR.KiYs(45) / 100
							ojyR.Sanjung(7) = "5"
							ghJuksung = ghJuksung + ohanAmount
						ElseIf UCase(Trim(ojyR.Simya)) = "Y" Or UCase(Trim(ojyR.Simya)) = "S" Then
							ohanAmount = adR.kbysR.KiYs(46) / 100
							ojyR.Sanjung(7) = "1"
							ghJuksung = ghJuksung + ohanAmount
						End If
					Else
						' Time surcharges apply here only for dates from 19991115 up to 20080930;
						' earlier dates get none.
						If Trim(adR.jrR.Ymd) > "19991114" Then
							If UCase(Trim(adR.swR.Ghyn)) = "Y" And (UCase(Trim(ojyR.ghChk)) = "Y" Or UCase(Trim(ojyR.Simya)) = "Y" Or UCase(Trim(ojyR.Simya)) = "S") Then
								ohanAmount = adR.kbysR.KiYs(45) / 100
								ojyR.Sanjung(7) = "5"
								ghJuksung = ghJuksung + ohanAmount
							ElseIf UCase(Trim(ojyR.smChk)) = "Y" And (Trim(adR.jrR.Weibgu) = "1" And (Trim(adR.jrR.Chojae) = "2" Or Trim(adR.jrR.Chojae) = "4" Or Trim(adR.jrR.Chojae) = "6") Or Trim(adR.jrR.Weibgu) = "2" And (Trim(adR.jrR.Chojae) = "3" Or Trim(adR.jrR.Chojae) = "4")) Or UCase(Trim(ojyR.Simya)) = "Y" Or UCase(Trim(ojyR.Simya)) = "S" Then
								ohanAmount = adR.kbysR.KiYs(46) / 100
								ojyR.Sanjung(7) = "1"
								ghJuksung = ghJuksung + ohanAmount
							End If
						End If
					End If
					' Nai from 1 to 4 with naiChk exactly "Y" (no case folding) adds the KiYs(47)
					' rate and sets Sanjung(6)="3".
					If adR.swR.Nai > 0 And adR.swR.Nai < 5 And Trim(ojyR.naiChk) = "Y" Then
						ohanAmount = adR.kbysR.KiYs(47) / 100
						ojyR.Sanjung(6) = "3"
						ghJuksung = ghJuksung + ohanAmount
					End If
					' The holiday, night and age rates add together before being applied once,
					' e.g. 0.3 + 0.5 on 2000 gives 3600.
					ojyR.Danga = ojyR.Danga + RoundD(ojyR.Danga * ghJuksung, 2, False, "")
			End Select
			
		End If
		
	End Sub
	
	
End Class
