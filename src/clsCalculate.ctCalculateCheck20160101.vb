' Adjusts a treatment line's unit price (Danga) for imaging surcharges, with one routine per
' date-based rule set for general imaging and a pair for MRI-type codes. Each routine checks the
' line's mCode and a gating condition, then sets digit slots in the Sanjung array from the visit
' date, the hospital's readingCheck flag, the patient's Nai value and the KiYs rate table. The
' slot-based routines join those slots into a key and, when it is longer than five characters,
' replace Danga with the price jkDangaSeek returns; otherwise, and always in mriCalculateCheck,
' the percentage changes are added straight to Danga. Every routine changes ojyR in place through
' ByRef, and dates are compared as text against eight-digit literals.
Option Strict Off
Option Explicit On

Imports ixdeRelStructure.clsCalculateStructure
Imports ixdeRelStructure.clsCalculateStructure.listViewRecord
Imports ixdeRelStructure.clsCalculateStructure.calculateDateRecord
Imports ixdeRelStructure.clsCalculateStructure.suinDateRecord
Imports ixdeRelStructure.clsCalculateStructure.suiInRecord
Imports ixdeRelStructure.clsCalculateStructure.rePrintListRecord
Imports ixdeRelStructure.clsCalculateStructure.srRecord
Imports ixdeRelStructure.clsCalculateStructure.gsRecord
Imports ixdeRelStructure.clsCalculateStructure.jyRecord
Imports ixdeRelStructure.clsCalculateStructure.hRecord
Imports ixdeRelStructure.clsCalculateStructure.kbysRecord
Imports ixdeRelStructure.clsCalculateStructure.stRecord
Imports ixdeRelStructure.clsCalculateStructure.swRecord
Imports ixdeRelStructure.clsCalculateStructure.knsRecord
Imports ixdeRelStructure.clsCalculateStructure.jrRecord
Imports ixdeRelStructure.clsCalculateStructure.HospInfoRecord
Imports pelnodexModCommon.modCommon
Imports MySql.Data.MySqlClient
Imports ixdeRelStructure.clsCalculateStructure.yljjRecord
Imports ixdeRelStructure.clsCalculateStructure.syRecord
Imports pelnodexVarSetup.varSetup
Imports ixdeRelStructure
Imports pelnodexRefInterface
Imports pelnodexModels

Partial Public Class clsCalculate
	Private Sub ctCalculateCheck20160101(ByRef adR As calculateDateRecord, ByRef ojyR As jyRecord)
		Dim oAddValue As Double
		Dim dStr As String
		
		oAddValue = 0
		
		' VB's And binds tighter than Or, so this accepts mCode 11, 12, 13 or 14, or mCode 21 only
		' when dCode is blank; Gasan must be 2 in every case.
		If (Trim(ojyR.Gasan) = "2") And (Trim(ojyR.mCode) = "11" Or Trim(ojyR.mCode) = "21" And Trim(ojyR.dCode) = "" Or Trim(ojyR.mCode) = "12" Or Trim(ojyR.mCode) = "13" Or Trim(ojyR.mCode) = "14") Then
			oAddValue = 0
			''100.00% 영상표장검사 판독가산율 추가 S
			If Trim(adR.jrR.Ymd) >= "20070801" And Trim(adR.hinfoR.readingCheck) = "1" Then
				ojyR.Sanjung(8) = "7"
			End If
			''100.00% 영상표장검사 판독가산율 추가 E
			''2001103 치과임플란트 본인부담율 50/100->30/100. 의료보호1종->본인부담300/100
			If Trim(ojyR.Jy6) = "1" And Trim(ojyR.Jy37) = "1" Then
				ojyR.Sanjung(6) = "7"
			End If
			
			' Slot 6 may already hold 7 from the check above; when mCode is 11, 13 or 14, Nai lies
			' strictly between 0 and 5 and naiChk is Y, it is overwritten with 8 in the Jy6/Jy37
			' case or 3 otherwise, so the last assignment wins.
			If (Trim(ojyR.mCode) = "11" Or Trim(ojyR.mCode) = "13" Or Trim(ojyR.mCode) = "14") And adR.swR.Nai > 0 And adR.swR.Nai < 5 And Trim(ojyR.naiChk) = "Y" Then
				
				If Trim(ojyR.Jy6) = "1" And Trim(ojyR.Jy37) = "1" Then
					ojyR.Sanjung(6) = "8"
				Else
					ojyR.Sanjung(6) = "3"
				End If
			End If
			
			' The empty Then branch leaves slot 8 untouched for visits on or after 20070801 when
			' Setup163 is Y; otherwise a positive KiYs(59) rate and an xrayChk other than N set
			' slot 8 to 6 for mCode 11, 13 or 14, overwriting any 7 set by the reading check.
			If (Trim(adR.jrR.Ymd) >= "20070801" And UCase(WSREC.Setup163) = "Y") Then
			ElseIf (adR.kbysR.KiYs(59) > 0) And (UCase(Trim(ojyR.xrayChk)) <> "N") Then
				If (Trim(ojyR.mCode) = "11" Or Trim(ojyR.mCode) = "13" Or Trim(ojyR.mCode) = "14") And Trim(adR.jrR.Ymd) > "19991114" Then
					''99.11.14 첨단 의료장비 부속장비 가산율 추가 S
					ojyR.Sanjung(8) = "6"
					''99.11.14 첨단 의료장비 부속장비 가산율 추가 E
				End If
			End If
			
			dStr = Join(ojyR.Sanjung, "")			''산정분리하여 검색
			
			' If the four characters from position 6 trim to 000, the key is cut to its first five
			' characters, which sends the length test below to the percentage path instead of
			' jkDangaSeek.
			If Trim(Mid(dStr, 6, 4)) = "000" Then dStr = Left(dStr, 5)
			
			If Len(dStr) > 5 Then
				' jkDangaSeek receives the key, the visit date and type and the current Danga, and
				' its result replaces Danga outright, so AddPct and MinusPct are not applied on
				' this path.
				ojyR.Danga = jkDangaSeek(dStr, adR.jrR.Ymd, adR.jrR.Yuhyung, ojyR.Gu, ojyR.Danga, ojyR.NotJumsu, ojyR.Myung, False, "", False, "", "1")
			Else
				''EX) 산정방법 03.6 식이 1회 첨가 S
				If ojyR.AddPct > 0 Then
					' AddPct wins when both are positive. Example: Danga 1000 with AddPct 30 adds
					' 300 for 1300; with MinusPct 20 instead, 200 is subtracted for 800.
					oAddValue = oAddValue + (ojyR.Danga * (ojyR.AddPct / 100))
				ElseIf ojyR.MinusPct > 0 Then    ''EX) 산정방법 09 7세미만
					oAddValue = oAddValue - (ojyR.Danga * (ojyR.MinusPct / 100))
				End If
				''EX) 산정방법 03.6 식이 1회 첨가 E
				ojyR.Danga = ojyR.Danga + RoundD(oAddValue, 2)
			End If
		End If
	End Sub
	
	''' <summary>
	''' Same flow as ctCalculateCheck20160101 except the Nai rule: mCode 12 is now included, Nai
	''' must be exactly 1, 2 or 3, and slot 6 becomes 6 whatever Jy6 and Jy37 hold, overwriting a 7
	''' set just above.
	''' </summary>
	Private Sub ctCalculateCheck20170701(ByRef adR As calculateDateRecord, ByRef ojyR As jyRecord)
		Dim oAddValue As Double
		Dim dStr As String
		
		oAddValue = 0
		
		If (Trim(ojyR.Gasan) = "2") And (Trim(ojyR.mCode) = "11" Or Trim(ojyR.mCode) = "21" And Trim(ojyR.dCode) = "" Or Trim(ojyR.mCode) = "12" Or Trim(ojyR.mCode) = "13" Or Trim(ojyR.mCode) = "14") Then
			oAddValue = 0
			''100.00% 영상표장검사 판독가산율 추가 S
			If Trim(adR.jrR.Ymd) >= "20070801" And Trim(adR.hinfoR.readingCheck) = "1" Then
				ojyR.Sanjung(8) = "7"
			End If
			''100.00% 영상표장검사 판독가산율 추가 E
			''2001103 치과임플란트 본인부담율 50/100->30/100. 의료보호1종->본인부담300/100
			If Trim(ojyR.Jy6) = "1" And Trim(ojyR.Jy37) = "1" Then
				ojyR.Sanjung(6) = "7"
			End If
			''20% 영상표장검사 부속장비가산율 적용 S
			If Trim(ojyR.naiChk) = "Y" Then
				Select Case Trim(ojyR.mCode)
					Case "11", "12", "13", "14"
						Select Case adR.swR.Nai
							Case 1, 2, 3
								ojyR.Sanjung(6) = "6"
						End Select
				End Select
			End If
			''20% 영상표장검사 부속장비가산율 적용 E
			''10% 영상표장검사 부속장비가산율 추가 S
			If (Trim(adR.jrR.Ymd) >= "20070801" And UCase(WSREC.Setup163) = "Y") Then
			ElseIf (adR.kbysR.KiYs(59) > 0) And (UCase(Trim(ojyR.xrayChk)) <> "N") Then
				If (Trim(ojyR.mCode) = "11" Or Trim(ojyR.mCode) = "13" Or Trim(ojyR.mCode) = "14") And adR.jrR.Ymd > "19991114" Then
					ojyR.Sanjung(8) = "6"
				End If
			End If
			
			dStr = Join(ojyR.Sanjung, "")			''산정분리하여 검색
			If Trim(Mid(dStr, 6, 4)) = "000" Then dStr = Left(dStr, 5)
			
			If Len(dStr) > 5 Then
				ojyR.Danga = jkDangaSeek(dStr, adR.jrR.Ymd, adR.jrR.Yuhyung, ojyR.Gu, ojyR.Danga, ojyR.NotJumsu, ojyR.Myung, False, "", False, "", "1")
			Else
				'EX) 산정방법 03.6 식이 1회 첨가 S
				If ojyR.AddPct > 0 Then
					oAddValue = oAddValue + (ojyR.Danga * (ojyR.AddPct / 100))
				ElseIf ojyR.MinusPct > 0 Then    ''EX) 산정방법 09 7세미만
					oAddValue = oAddValue - (ojyR.Danga * (ojyR.MinusPct / 100))
				End If
				'EX) 산정방법 03.6 식이 1회 첨가 E
				ojyR.Danga = ojyR.Danga + RoundD(oAddValue, 2)
			End If
		End If
	End Sub

	'''''2017.07.01 수가구조개선 또는 그이후 적용
	Private Sub ctCalculateCheck20240101(ByRef adR As calculateDateRecord, ByRef ojyR As jyRecord)
		Dim oAddValue As Double
		Dim dStr As String

		oAddValue = 0

		' Gasan is not checked here; the line qualifies when xrayExCodeExist returns false for
		' yCode and the mCode test, with the same And/Or grouping, passes. The remaining steps
		' match ctCalculateCheck20170701.
		If Not xrayExCodeExist(ojyR.yCode) AndAlso (Trim(ojyR.mCode) = "11" Or Trim(ojyR.mCode) = "21" And Trim(ojyR.dCode) = "" Or Trim(ojyR.mCode) = "12" Or Trim(ojyR.mCode) = "13" Or Trim(ojyR.mCode) = "14") Then
			oAddValue = 0
			'100.00% 영상표장검사 판독가산율 추가 S
			If Trim(adR.jrR.Ymd) >= "20070801" And Trim(adR.hinfoR.readingCheck) = "1" Then
				ojyR.Sanjung(8) = "7"
			End If
			'100.00% 영상표장검사 판독가산율 추가 E
			'2001103 치과임플란트 본인부담율 50/100->30/100. 의료보호1종->본인부담300/100
			If Trim(ojyR.Jy6) = "1" And Trim(ojyR.Jy37) = "1" Then
				ojyR.Sanjung(6) = "7"
			End If
			'20% 영상표장검사 부속장비가산율 적용 S
			If Trim(ojyR.naiChk) = "Y" Then
				Select Case Trim(ojyR.mCode)
					Case "11", "12", "13", "14"
						Select Case adR.swR.Nai
							Case 1, 2, 3
								ojyR.Sanjung(6) = "6"
						End Select
				End Select
			End If
			'20% 영상표장검사 부속장비가산율 적용 E
		
			'10% 영상표장검사 부속장비가산율 추가 S
			If (Trim(adR.jrR.Ymd) >= "20070801" And UCase(WSREC.Setup163) = "Y") Then
			ElseIf (adR.kbysR.KiYs(59) > 0) And (UCase(Trim(ojyR.xrayChk)) <> "N") Then
				If (Trim(ojyR.mCode) = "11" Or Trim(ojyR.mCode) = "13" Or Trim(ojyR.mCode) = "14") And adR.jrR.Ymd > "19991114" Then
					ojyR.Sanjung(8) = "6"
				End If
			End If
			'10% 영상표장검사 부속장비가산율 추가 E
			dStr = Join(ojyR.Sanjung, "")
			If Trim(Mid(dStr, 6, 4)) = "000" Then dStr = Left(dStr, 5)
			If Len(dStr) > 5 Then
				ojyR.Danga = jkDangaSeek(dStr, adR.jrR.Ymd, adR.jrR.Yuhyung, ojyR.Gu, ojyR.Danga, ojyR.NotJumsu, ojyR.Myung, False, "", False, "", "1")
			Else
				'EX) 산정방법 03.6 식이 1회 첨가 S
				If ojyR.AddPct > 0 Then
					oAddValue = oAddValue + (ojyR.Danga * (ojyR.AddPct / 100))
				ElseIf ojyR.MinusPct > 0 Then    'EX) 산정방법 09 7세미만
					oAddValue = oAddValue - (ojyR.Danga * (ojyR.MinusPct / 100))
				End If
				'EX) 산정방법 03.6 식이 1회 첨가 E
				ojyR.Danga = ojyR.Danga + RoundD(oAddValue, 2)
			End If
		End If
	End Sub
	''' <summary>
	''' Computes the MRI surcharges arithmetically rather than through jkDangaSeek, for Gasan 2 and
	''' mCode 11, 13, 21 or 23.
	''' </summary>
	Private Sub mriCalculateCheck(ByRef adR As calculateDateRecord, ByRef ojyR As jyRecord)
		''2004.4.21 신규
		If (Trim(ojyR.Gasan) = "2") And (Trim(ojyR.mCode) = "11" Or Trim(ojyR.mCode) = "13" Or Trim(ojyR.mCode) = "21" Or Trim(ojyR.mCode) = "23") Then
			Dim dRateValue As Double
			Dim oAddValue As Double = 0
			
			''100.00% 영상표장검사 판독가산율 추가 S
			If Trim(adR.jrR.Ymd) >= "20070801" And Trim(adR.hinfoR.readingCheck) = "1" Then
				' The reading-check rate rescales Danga first, so every later percentage uses the
				' rescaled price. Example: Danga 10000 with KiYs(218) at 150 becomes 15000 before
				' any addition.
				ojyR.Danga = RoundD(ojyR.Danga * (adR.kbysR.KiYs(218) / 100), 2)
				ojyR.Sanjung(8) = "7"
			End If
			''100.00% 영상표장검사 판독가산율 추가 E
			If adR.swR.Nai > 0 And adR.swR.Nai < 5 And Trim(ojyR.naiChk) = "Y" Then
				' Each surcharge is taken on the same base Danga and summed, not compounded.
				' Example: base 10000 with KiYs(84) at 20 and KiYs(59) at 10 adds 2000 + 1000, so
				' Danga ends at 13000 before AddPct or MinusPct.
				oAddValue = oAddValue + (ojyR.Danga * (adR.kbysR.KiYs(84) / 100))
				ojyR.Sanjung(6) = 3
			End If
			''10% 영상표장검사 부속장비가산율 추가 S
			If (Trim(adR.jrR.Ymd) >= "20070801" And UCase(WSREC.Setup163) = "Y") Then
			ElseIf (adR.kbysR.KiYs(59) > 0) And (UCase(Trim(ojyR.xrayChk)) <> "N") And Trim(adR.jrR.Ymd) >= "20050101" Then
				' This path also requires a visit on or after 20050101; the Setup163 rule leaves
				' the rate out exactly as in the ct routines.
				dRateValue = ojyR.Danga * (adR.kbysR.KiYs(59) / 100)
				ojyR.Sanjung(8) = 6
				oAddValue = oAddValue + dRateValue
			End If
			''10% 영상표장검사 부속장비가산율 추가 E
			
			If ojyR.AddPct > 0 Then
				' AddPct and MinusPct also use the possibly rescaled Danga, and the whole sum is
				' rounded once with RoundD before it is added.
				oAddValue = oAddValue + (ojyR.Danga * (ojyR.AddPct / 100))
			ElseIf ojyR.MinusPct > 0 Then    ''EX) 산정방법 09 7세미만
				oAddValue = oAddValue - (ojyR.Danga * (ojyR.MinusPct / 100))
			End If
			''EX) 산정방법 03.6 식이 1회 첨가 E
			''산정된 수가에 가산율이 존재하므로..
			ojyR.Danga = ojyR.Danga + RoundD(oAddValue, 2)
		End If
	End Sub
	''' <summary>
	''' Slot-based counterpart of mriCalculateCheck: instead of applying KiYs rates, it marks slot 8
	''' with 7 or 6 and slot 6 with 3, then prices through jkDangaSeek or the percentage fallback as
	''' the ct routines do.
	''' </summary>
	Private Sub mriCalculateCheck20160101(ByRef adR As calculateDateRecord, ByRef ojyR As jyRecord)
		Dim dStr As String
		If (Trim(ojyR.Gasan) = "2") And (Trim(ojyR.mCode) = "11" Or Trim(ojyR.mCode) = "13" Or Trim(ojyR.mCode) = "21" Or Trim(ojyR.mCode) = "23") Then
			Dim oAddValue As Double = 0
			
			''100.00% 영상표장검사 판독가산율 추가 S
			If Trim(adR.jrR.Ymd) >= "20070801" And Trim(adR.hinfoR.readingCheck) = "1" Then
				ojyR.Sanjung(8) = "7"
			End If
			''100.00% 영상표장검사 판독가산율 추가 E
			''20% 영상표장검사 부속장비가산율 적용 S
			If adR.swR.Nai > 0 And adR.swR.Nai < 5 And Trim(ojyR.naiChk) = "Y" Then
				''//MRI/MRA영상검사부속장비 3% 가감]
				ojyR.Sanjung(6) = "3"
			End If
			' When the reading check and this rate both apply, slot 8 goes from 7 to 6, since the
			' later assignment overwrites the reading-check mark.
			If (Trim(adR.jrR.Ymd) >= "20070801" And UCase(WSREC.Setup163) = "Y") Then
			ElseIf (adR.kbysR.KiYs(59) > 0) And (UCase(Trim(ojyR.xrayChk)) <> "N") And Trim(adR.jrR.Ymd) >= "20050101" Then
				ojyR.Sanjung(8) = "6"
			End If
			dStr = Join(ojyR.Sanjung, "")			''산정분리하여 검색
			If Trim(Mid(dStr, 6, 4)) = "000" Then dStr = Left(dStr, 5)
			
			If Len(dStr) > 5 Then
				ojyR.Danga = jkDangaSeek(dStr, adR.jrR.Ymd, adR.jrR.Yuhyung, ojyR.Gu, ojyR.Danga, ojyR.NotJumsu, ojyR.Myung, False, "", False, "", "1")
			Else
				'EX) 산정방법 03.6 식이 1회 첨가 S
				If ojyR.AddPct > 0 Then
					oAddValue = oAddValue + (ojyR.Danga * (ojyR.AddPct / 100))
				ElseIf ojyR.MinusPct > 0 Then    ''EX) 산정방법 09 7세미만
					oAddValue = oAddValue - (ojyR.Danga * (ojyR.MinusPct / 100))
				End If
				'EX) 산정방법 03.6 식이 1회 첨가 E
				ojyR.Danga = ojyR.Danga + RoundD(oAddValue, 2)
			End If
		End If
	End Sub
End Class
