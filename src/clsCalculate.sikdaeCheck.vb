' Builds claim lines that depend on dietitian and cook staffing for one calculation day. Two
' functions append a fixed claim item when staffing flags qualify. sikdaeCheck sums several priced
' conditions into one extra entry, and foodCheck rewrites an item's code and price in place when
' staffing is short. Staffing comes from adR.hinfoR and prices from adR.kbysR. Dates are compared
' as strings, which orders correctly only for equal-length year-month-day strings.
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon

Partial Public Class clsCalculate
	''' <summary>
	''' Returns True only after appending one priced claim item to adR.jyR. Every gate that fails
	''' leaves adR untouched and returns False.
	''' </summary>
	Function sikdaeCheckJikyong(ByRef adR As calculateDateRecord, ByRef ojyR As jyRecord, Optional tHanbang As Boolean = False, Optional otherIndex As String = "") As Boolean
		Dim Jcode, mCode As String
		Dim jyR As New jyRecord
		
		sikdaeCheckJikyong = False
		' The date, hCode, mCode and the first five characters of yCode must all pass. The
		' accepted code prefixes differ between the tHanbang path and the other path.
		If Trim(adR.jrR.Ymd) < "20160615" Then Exit Function
		If Trim(ojyR.hCode) <> "02" Then Exit Function
		
		If tHanbang = True Then
			mCode = Trim(ojyR.mCode)
			If mCode = "91" Or mCode = "92" Or mCode = "93" Then
				Jcode = UCase(Left(ojyR.yCode, 5))
				If Jcode <> "62300" And Jcode <> "62400" And Jcode <> "63300" And Jcode <> "63400" And Jcode <> "66300" And Jcode <> "66400" Then Exit Function
			Else
				Exit Function
			End If
		Else
			mCode = Trim(ojyR.mCode)
			If mCode = "91" Or mCode = "92" Or mCode = "93" Then
				Jcode = UCase(Left(ojyR.yCode, 5))
				If Jcode <> "Y2300" And Jcode <> "Y2400" And Jcode <> "Y3300" And Jcode <> "Y3400" And Jcode <> "Y6300" And Jcode <> "Y6400" Then Exit Function
			Else
				Exit Function
			End If
		End If
		
		sikdaeCheckJikyong = False
		' And binds tighter than OrElse, so directCheck "2" qualifies on its own, while "1" also
		' needs at least one dietitian.
		If myVal(adR.hinfoR.dietitianCount) >= 1 And Trim(adR.hinfoR.directCheck) = "1" OrElse Trim(adR.hinfoR.directCheck) = "2" Then
			If tHanbang = True Then
				' The add routine fills jyR with the item's base data. A False result aborts
				' without appending anything.
				If AddHanbangClaimItem("00070030", adR.jrR, jyR, False, 0, "000", 0, 0, "", "", False, "0", "", "", False, 0, False, False, Nothing, "", "", "", "", "") = False Then Exit Function
			Else
				If ysAdd("Z0030", adR.jrR, jyR, False, 0, "000", 0, 0, "", "", False, "0", "", "", False, 0, False, False, Nothing, 0, False, "", "", "", "", "", "", "") = False Then Exit Function
			End If
			
			' Danga is rounded by rule before any amount is computed. For Yakgu 1 or 2, non-point
			' items round with a precision that depends on Gasan, and point items are converted
			' through jumsuDangGaesan using price table entry 114.
			If Trim(jyR.Yakgu) = "1" Or Trim(jyR.Yakgu) = "2" Then
				If Trim(jyR.NotJumsu) = "1" Then
					If Trim(jyR.Gasan) = "1" Then
						jyR.Danga = RoundD(jyR.Danga, 0, True, "")
					Else
						jyR.Danga = RoundD(jyR.Danga, 1, True, "")
					End If
				Else
					jyR.Danga = jumsuDangGaesan(adR.jrR.Ymd, jyR.Danga, adR.kbysR.KiYs(114), jyR.Gasan)
				End If
			Else
				jyR.Danga = RoundD(jyR.Danga, 0, False, "")
			End If
			
			jyR.Ilto = ojyR.Ilto
			jyR.Haesu = ojyR.Haesu
			jyR.Chongto = ojyR.Chongto
			' Haesu is copied but not part of the amount. For example, Danga 100, Ilto 3 and
			' Chongto 2 give Kumak 600. The Gasan flag then chooses whether that goes into Kumak1
			' or Kumak2.
			jyR.Kumak = jyR.Danga * jyR.Ilto * jyR.Chongto
			If Trim(jyR.Gasan) = "1" Then
				jyR.Kumak1 = jyR.Kumak
			Else
				jyR.Kumak2 = jyR.Kumak
			End If
			
			If Trim(otherIndex) <> "" Then jyR.Giwang = otherIndex
			
			' Grows the array by one. An empty array (UBound -1) gets index 0, but the array
			' itself must not be Nothing.
			Dim i As Integer = UBound(adR.jyR) + 1
			ReDim Preserve adR.jyR(i)
			adR.jyR(i) = jyR
			
			sikdaeCheckJikyong = True
		End If
	End Function
	
	''' <summary>
	''' Needs only dietitianCheck "1", with no date or code gate. Otherwise it prices and appends an
	''' item the same way sikdaeCheckJikyong does.
	''' </summary>
	Function sikdaeCheckChiryo(ByRef adR As calculateDateRecord, ByRef ojyR As jyRecord, Optional tHanbang As Boolean = False, Optional otherIndex As String = "") As Boolean
		Dim jyR As New jyRecord
		
		sikdaeCheckChiryo = False
		If Trim(adR.hinfoR.dietitianCheck) <> "1" Then Exit Function
		
		If tHanbang = True Then
			If AddHanbangClaimItem("00070020", adR.jrR, jyR, False, 0, "000", 0, 0, "", "", False, "0", "", "", False, 0, False, False, Nothing, "", "", "", "", "") = False Then Exit Function
		Else
			If ysAdd("Z0020", adR.jrR, jyR, False, 0, "000", 0, 0, "", "", False, "0", "", "", False, 0, False, False, Nothing, 0, False, "", "", "", "", "", "", "") = False Then Exit Function
		End If
		
		If Trim(jyR.Yakgu) = "1" Or Trim(jyR.Yakgu) = "2" Then
			If Trim(jyR.NotJumsu) = "1" Then
				If Trim(jyR.Gasan) = "1" Then
					jyR.Danga = RoundD(jyR.Danga, 0, True, "")
				Else
					jyR.Danga = RoundD(jyR.Danga, 1, True, "")
				End If
			Else
				jyR.Danga = jumsuDangGaesan(adR.jrR.Ymd, jyR.Danga, adR.kbysR.KiYs(114), jyR.Gasan)
			End If
		Else
			jyR.Danga = RoundD(jyR.Danga, 0, False, "")
		End If
		
		' Ilto and Haesu are fixed at 1, so Kumak equals Danga times the source Chongto.
		jyR.Ilto = 1
		jyR.Haesu = 1
		jyR.Chongto = ojyR.Chongto
		jyR.Kumak = jyR.Danga * jyR.Ilto * jyR.Chongto
		If Trim(jyR.Gasan) = "1" Then
			jyR.Kumak1 = jyR.Kumak
		Else
			jyR.Kumak2 = jyR.Kumak
		End If
		
		If Trim(otherIndex) <> "" Then jyR.Giwang = otherIndex
		
		Dim i As Integer = UBound(adR.jyR) + 1
		ReDim Preserve adR.jyR(i)
		adR.jyR(i) = jyR
		
		sikdaeCheckChiryo = True
	End Function
	
	''' <summary>
	''' Keeps the earliest date on or after Chungymd if one has been seen, otherwise the latest date
	''' before it. Example with Chungymd 20200301: 20200115 is taken first, 20200410 replaces it by
	''' reaching Chungymd, and 20200320 replaces that as an earlier qualifying date. Fsymd is
	''' updated ByRef as well as returned.
	''' </summary>
	Private Function FoodYmdSeek(ByRef Fsymd As String, ByRef Chungymd As String, ByRef Ymd As String) As String
		If Trim(Fsymd) = "" Then Fsymd = Trim(Ymd)
		If Trim(Fsymd) < Trim(Chungymd) Then
			If Trim(Ymd) >= Trim(Chungymd) Then
				Fsymd = Trim(Ymd)
			ElseIf Trim(Ymd) > Trim(Fsymd) Then 
				Fsymd = Trim(Ymd)
			End If
		ElseIf Trim(Ymd) >= Trim(Chungymd) AndAlso Trim(Fsymd) > Trim(Ymd) Then 
			Fsymd = Trim(Ymd)
		End If
		FoodYmdSeek = Fsymd
	End Function
	
	''' <summary>
	''' Adds up prices for each staffing condition met, records each one in a Sanjung slot and a
	''' label, then appends a single copy of ojyR carrying the total. Returns False, appending
	''' nothing, when the total stays 0.
	''' </summary>
	Function sikdaeCheck(ByRef adR As calculateDateRecord, ByRef ojyR As jyRecord, ByRef Chungymd As String) As Boolean
		Dim Sanjung(9) As String
		Dim Danga As Double
		Dim i As Integer
		Dim aMyung, Fsymd As String
		
		Danga = 0
		' ojyR.Sanjung must reach index 9. Index 0 of the local copy is unused.
		For i = 1 To 9
			Sanjung(i) = ojyR.Sanjung(i)
		Next 
		aMyung = ""
		Fsymd = ""
		If Trim(adR.jrR.Yuhyung) <> "05" And Trim(adR.jrR.Ymd) >= "20060101" Then
			Select Case Trim(ojyR.mCode)
				Case "91"
					' Under Local "M" each staff bonus needs two people rather than one.
					If UCase(WSREC.Local) = "M" Then
						If myVal(adR.hinfoR.dietitianCount) >= 2 Then
							Sanjung(2) = "1"
							Danga = Danga + adR.kbysR.KiYs(200)
							aMyung = aMyung + ",영양사"
							Fsymd = FoodYmdSeek(Fsymd, Chungymd, adR.hinfoR.dietitianDate)
						End If
						If myVal(adR.hinfoR.cookerCount) >= 2 Then
							Sanjung(3) = "1"
							Danga = Danga + adR.kbysR.KiYs(201)
							aMyung = aMyung + ",조리사"
							Fsymd = FoodYmdSeek(Fsymd, Chungymd, adR.hinfoR.cookerDate)
						End If
					Else
						If myVal(adR.hinfoR.dietitianCount) >= 1 Then
							Sanjung(2) = "1"
							Danga = Danga + adR.kbysR.KiYs(200)
							aMyung = aMyung + ",영양사"
							Fsymd = FoodYmdSeek(Fsymd, Chungymd, adR.hinfoR.dietitianDate)
						End If
						If myVal(adR.hinfoR.cookerCount) >= 1 Then
							Sanjung(3) = "1"
							Danga = Danga + adR.kbysR.KiYs(201)
							aMyung = aMyung + ",조리사"
							Fsymd = FoodYmdSeek(Fsymd, Chungymd, adR.hinfoR.cookerDate)
						End If
					End If
					
					' The select-menu bonus needs a dietitian plus either the facility flag or the
					' item's own Jy10 flag.
					If myVal(adR.hinfoR.dietitianCount) >= 1 And (Trim(adR.hinfoR.selectCheck) = "1" Or Trim(ojyR.Jy10) = "1") Then
						Sanjung(4) = "1"
						Danga = Danga + adR.kbysR.KiYs(202)
						aMyung = aMyung + ",선택메뉴"
						Fsymd = FoodYmdSeek(Fsymd, Chungymd, adR.hinfoR.selectDate)
					End If
					
					' Comparison binds before And. Direct operation qualifies when directCheck is
					' "1", unless Local is "M" with no dietitian.
					If (UCase(WSREC.Local) = "M" And myVal(adR.hinfoR.dietitianCount) < 1) = False And Trim(adR.hinfoR.directCheck) = "1" Then
						Sanjung(5) = "1"
						Danga = Danga + adR.kbysR.KiYs(203)
						aMyung = aMyung + ",직영"
						Fsymd = FoodYmdSeek(Fsymd, Chungymd, adR.hinfoR.directDate)
					End If
				Case "92"
					' The grade is stored in Sanjung(2) as its digit and picks its own price
					' entry. Grades other than 1–4 add nothing.
					Select Case myVal(adR.hinfoR.dietitianGrade)
						Case 1
							Sanjung(2) = "1"
							Danga = Danga + adR.kbysR.KiYs(204)
							aMyung = aMyung + ",영양사1등급"
							Fsymd = FoodYmdSeek(Fsymd, Chungymd, adR.hinfoR.dietitianDate)
						Case 2
							Sanjung(2) = "2"
							Danga = Danga + adR.kbysR.KiYs(205)
							aMyung = aMyung + ",영양사2등급"
							Fsymd = FoodYmdSeek(Fsymd, Chungymd, adR.hinfoR.dietitianDate)
						Case 3
							Sanjung(2) = "3"
							Danga = Danga + adR.kbysR.KiYs(206)
							aMyung = aMyung + ",영양사3등급"
							Fsymd = FoodYmdSeek(Fsymd, Chungymd, adR.hinfoR.dietitianDate)
						Case 4
							Sanjung(2) = "4"
							Danga = Danga + adR.kbysR.KiYs(207)
							aMyung = aMyung + ",영양사4등급"
							Fsymd = FoodYmdSeek(Fsymd, Chungymd, adR.hinfoR.dietitianDate)
					End Select
					
					Select Case myVal(adR.hinfoR.cookerGrade)
						Case 1
							Sanjung(3) = "1"
							Danga = Danga + adR.kbysR.KiYs(208)
							aMyung = aMyung + ",조리사1등급"
							Fsymd = FoodYmdSeek(Fsymd, Chungymd, adR.hinfoR.cookerDate)
						Case 2
							Sanjung(3) = "2"
							Danga = Danga + adR.kbysR.KiYs(209)
							aMyung = aMyung + ",조리사2등급"
							Fsymd = FoodYmdSeek(Fsymd, Chungymd, adR.hinfoR.cookerDate)
					End Select
					
					If (UCase(WSREC.Local) = "M" And myVal(adR.hinfoR.dietitianCount) < 1) = False And Trim(adR.hinfoR.directCheck) = "1" Then
						Sanjung(5) = "1"
						Danga = Danga + adR.kbysR.KiYs(203)
						aMyung = aMyung + ",직영"
						Fsymd = FoodYmdSeek(Fsymd, Chungymd, adR.hinfoR.directDate)
					End If
			End Select
		End If
		
		' Example: mCode 91, not "M", one dietitian, no cook, directCheck "1". The total is
		' KiYs(200)+KiYs(203), slots 2 and 5 are set, and the label becomes ",영양사,직영".
		If Danga > 0 Then
			Dim n As Integer = UBound(adR.jyR) + 1
			ReDim Preserve adR.jyR(n)
			adR.jyR(n) = ojyR
			' The appended entry gets its own Sanjung array copied from ojyR before the flags are
			' written into it.
			ReDim adR.jyR(n).Sanjung(UBound(ojyR.Sanjung))
			Array.Copy(ojyR.Sanjung, adR.jyR(n).Sanjung, ojyR.Sanjung.Length)
			With adR.jyR(n)
				For i = 1 To 9
					.Sanjung(i) = Sanjung(i)
				Next 
				.Myung = .Myung + aMyung + " 가산"
				.Danga = Danga
				.mCode = "95"
				' Both date fields receive the date FoodYmdSeek chose. This is blank if no
				' condition qualified, which cannot happen once Danga is above 0 unless every
				' price added was 0.
				.Jy29 = Trim(Fsymd)
				.Jkymd = Trim(Fsymd)
			End With
			sikdaeCheck = True
		Else
			sikdaeCheck = False
		End If
	End Function
	
	''' <summary>
	''' Changes ojyR in place: when staffing falls short, it gives yCode a three-digit suffix, sets
	''' the matching digit in Sanjung(8), and looks up Danga again. Here yCode is matched after
	''' UCase without Trim.
	''' </summary>
	Private Sub foodCheck(ByRef adR As calculateDateRecord, ByRef ojyR As jyRecord, Optional tHanbang As Boolean = False)
		Dim xjin As String
		xjin = ""
		If Trim(adR.jrR.Yuhyung) = "05" Then
			Select Case UCase(ojyR.yCode)
				Case "AS520", "16520"
					' The empty Then branch means a fully staffed day keeps the item unchanged.
					If adR.hinfoR.dietitianCount >= 1 And adR.hinfoR.cookerCount >= 1 Then
					Else
						ojyR.Sanjung(8) = "1"
						xjin = Left(ojyR.yCode, 5) & "001"
					End If
				Case "AS530"
					If adR.hinfoR.dietitianCount >= 1 And adR.hinfoR.cookerCount >= 1 Then
					Else
						ojyR.Sanjung(8) = "3"
						xjin = Left(ojyR.yCode, 5) & "003"
					End If
			End Select
		Else
			Select Case Trim(ojyR.mCode)
				Case "91"
					If Trim(WSREC.Local) = "M" Then
						' The Etc counts are added to the regular counts for this test.
						If (adR.hinfoR.dietitianCount + adR.hinfoR.dietitianEtcCount) >= 1 And (adR.hinfoR.cookerCount + adR.hinfoR.cookerEtcCount) >= 1 Then
						Else
							ojyR.Sanjung(8) = "1"
							xjin = Left(ojyR.yCode, 5) & "001"
						End If
					End If
				Case "92"
					If adR.hinfoR.dietitianCount >= 1 And adR.hinfoR.cookerCount >= 1 Then
					Else
						' Y4000 always takes suffix 003. Other codes take 002 if the counts
						' including Etc staff suffice, else 001. Example: dietitianCount 0,
						' dietitianEtcCount 1, cookerCount 1 turns Y2300 into Y2300002.
						Select Case UCase(ojyR.yCode)
							Case "Y4000"
								ojyR.Sanjung(8) = "3"
								xjin = Left(ojyR.yCode, 5) & "003"
							Case Else
								If (adR.hinfoR.dietitianCount + adR.hinfoR.dietitianEtcCount) >= 1 And (adR.hinfoR.cookerCount + adR.hinfoR.cookerEtcCount) >= 1 Then
									ojyR.Sanjung(8) = "2"
									xjin = Left(ojyR.yCode, 5) & "002"
								Else
									ojyR.Sanjung(8) = "1"
									xjin = Left(ojyR.yCode, 5) & "001"
								End If
						End Select
					End If
				Case "93"
					Select Case UCase(ojyR.yCode)
						Case "Y6300", "66300"
							If Trim(WSREC.Local) = "M" Then
								If (adR.hinfoR.dietitianCount + adR.hinfoR.dietitianEtcCount) >= 1 And (adR.hinfoR.cookerCount + adR.hinfoR.cookerEtcCount) >= 1 Then
								Else
									ojyR.Sanjung(8) = "1"
									xjin = Left(ojyR.yCode, 5) & "001"
								End If
							End If
					End Select
			End Select
		End If
		
		' The price is looked up with the new code before yCode is replaced, so both change
		' together or not at all.
		If Trim(xjin) <> "" Then
			ojyR.Danga = jkDangaSeek(xjin, adR.jrR.Ymd, adR.jrR.Yuhyung, ojyR.Gu, ojyR.Danga, ojyR.NotJumsu, ojyR.Myung, tHanbang, "", False, "", "1")
			ojyR.yCode = xjin
		End If
	End Sub
End Class
