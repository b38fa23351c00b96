' Picks one charge code, amount and three-character modifier for a single date of a stay and
' appends the result to adR.jyR. Inputs come from adR (the date record jrR, the amount table
' kbysR.KiYs and a few patient fields) and from the stay record itR. The code Tstr, amount ysBonin
' and modifier wgap go to ysAdd, which fills jyR; only a True return grows adR.jyR by one element.
' The counters itR.Ibwonilsu, Icuilsu and Isoilsu are incremented in place, so the tier cut-offs
' assume one call per date, in date order. When lDrg is "Y" and adR.adrgCode is set, adrgCode is
' used as the code and the KiYs-based paths are skipped.
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon
Imports MySql.Data.MySqlClient
Imports ixdeRelStructure
Partial Public Class clsCalculate
	
	Private Sub ibwonCode20000401(ByRef adR As calculateDateRecord, ByRef itR As ittRecord, Optional ByRef ibwonAdd As Boolean = False, Optional ByRef lDrg As String = "")
		
		Dim jee As Integer
		Dim ysBonin As Double
		
		Dim Tstr As String
		Dim tmpStr As String = ""
		Dim tmpTe As Date
		Dim tmpIb As Date
		
		Dim tmpAdd As Boolean
		Dim wonilsuTe As Double
		
		
		Dim jyR As jyRecord
		
		
		Dim wgap As String
		Dim DvSDang As String
		
		wgap = ""
		DvSDang = ""
		' DvSDang is passed to every ysAdd call. It is "05" only when It12 holds text, otherwise
		' an empty string.
		If Trim(itR.It12) <> "" Then DvSDang = "05"
		
		' And binds tighter than Or, so this reads (Jaboyn < "1" And Chojae <> "8") Or ((Jaboyn >=
		' "1" Or Jr2 >= "1") And Chojae = "9"). All comparisons here are string comparisons, not
		' numeric ones.
		If Trim(itR.Jaboyn) < "1" And Trim(adR.jrR.Chojae) <> "8" Or (Trim(itR.Jaboyn) >= "1" Or Trim(adR.jrR.Jr2) >= "1") And Trim(adR.jrR.Chojae) = "9" Then
			If UCase(lDrg) = "Y" And Trim(adR.adrgCode) <> "" Then
				' Nothing is added when the discharge date equals the record date with a non-blank
				' time before "1800" and Gubun "2".
				If Not (Trim(itR.Teymd) = Trim(adR.jrR.Ymd) And Trim(itR.Tetime) <> "" And Trim(itR.Tetime) < "1800" And Trim(itR.Gubun) = "2") Then
					
					wgap = "000"
					' Discharge on the record date at or after 1800. Here the counter is
					' incremented and the modifier's first character becomes "2".
					If Trim(itR.Gubun) = "2" And Trim(itR.Teymd) = adR.jrR.Ymd And Trim(itR.Tetime) >= "1800" Then
						itR.Ibwonilsu = itR.Ibwonilsu + 1
						Tstr = adR.adrgCode
						' Mid(wgap, 2, 2) keeps the last two characters, so "000" becomes "200".
						' Because that is nonzero, the code keeps the first five characters of
						' adrgCode and appends "200".
						wgap = "2" & Mid(wgap, 2, 2)
						If myVal(wgap) > 0 Then
							Tstr = Left(Tstr, 5) & Left(wgap, 3)
						End If
						' ysAdd fills jyR through its ByRef argument. UBound needs adR.jyR to be
						' an allocated array, even an empty one, or the append fails.
						If ysAdd(Tstr, adR.jrR, jyR, False, 0, "000", 0, 0, DvSDang, itR.dpCode, False, "0", "", itR.Jinchal, True, adR.kbysR.KiYs(71)) Then
							jee = UBound(adR.jyR) + 1
							ReDim Preserve adR.jyR(jee)
							' The flag is set on the local copy before it is stored, so the stored
							' element carries it.
							jyR.NotLDRG = "1"
							adR.jyR(jee) = jyR
						End If
					Else
						' Admission on the record date before "0601", and only when the caller
						' passes ibwonAdd True. The prefix becomes "1" and Ibwonilsu is not
						' incremented on this path.
						If Trim(itR.Ibymd) = Trim(adR.jrR.Ymd) And Trim(itR.Ibtime) <> "" And Trim(itR.Ibtime) < "0601" And ibwonAdd = True Then
							Tstr = adR.adrgCode
							wgap = "1" & Mid(wgap, 2, 2)
							If myVal(wgap) > 0 Then
								Tstr = Left(Tstr, 5) & Left(wgap, 3)
							End If
							If ysAdd(Tstr, adR.jrR, jyR, True, ysBonin, wgap, 0, 0, DvSDang, itR.dpCode, False, "0", "", itR.Jinchal, True, adR.kbysR.KiYs(71)) Then
								jee = UBound(adR.jyR) + 1
								ReDim Preserve adR.jyR(jee)
								jyR.NotLDRG = "1"
								adR.jyR(jee) = jyR
							End If
						Else
							itR.Ibwonilsu = itR.Ibwonilsu + 1
							Tstr = adR.adrgCode
							' This call leaves out the last ysAdd argument, so that parameter
							' takes its default.
							If ysAdd(Tstr, adR.jrR, jyR, False, 0, "000", 0, 0, DvSDang, itR.dpCode, False, "0", "", itR.Jinchal, True) Then
								jee = UBound(adR.jyR) + 1
								ReDim Preserve adR.jyR(jee)
								jyR.NotLDRG = "1"
								adR.jyR(jee) = jyR
							End If
						End If
					End If
				End If
			Else
				wgap = "000"
				' Non-lDrg path. Chojae decides which KiYs index supplies the amount.
				Select Case UCase(adR.jrR.Chojae)
					Case "7"
						itR.Ibwonilsu = itR.Ibwonilsu + 1
						
						' From "20040801" onward, and when the site's kSetup4 is "Y", index 194
						' replaces index 65. The same switch is repeated in each branch below.
						If Trim(adR.jrR.Ymd) >= "20040801" And UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
							Tstr = "ZZZ99194" : ysBonin = adR.kbysR.KiYs(194)
						Else
							Tstr = "ZZZ99065" : ysBonin = adR.kbysR.KiYs(65)
						End If
						' The value at index 63 is passed to ysAdd as a fraction, for example 10
						' becomes 0.1.
						If ysAdd(Tstr, adR.jrR, jyR, True, ysBonin, wgap, adR.kbysR.KiYs(63) / 100, 0, DvSDang, itR.dpCode, False, "0", "", itR.Jinchal, False) Then
							jee = UBound(adR.jyR) + 1
							ReDim Preserve adR.jyR(jee)
							adR.jyR(jee) = jyR
						End If
					Case "9"
						Tstr = "ZZZ99190" : ysBonin = adR.kbysR.KiYs(190)
						If ysAdd(Tstr, adR.jrR, jyR, True, ysBonin, wgap, 0, 0, DvSDang, itR.dpCode, False, "0", "", itR.Jinchal, False, 0) Then
							jee = UBound(adR.jyR) + 1
							ReDim Preserve adR.jyR(jee)
							adR.jyR(jee) = jyR
						End If
					Case "A"
						' For "A", an entry is added only when ibwonAdd is False.
						If Not ibwonAdd Then
							Tstr = "ZZZ99191" : ysBonin = adR.kbysR.KiYs(191)
							If ysAdd(Tstr, adR.jrR, jyR, True, ysBonin, wgap, 0, 0, DvSDang, itR.dpCode, False, "0", "", itR.Jinchal, False) Then
								jee = UBound(adR.jyR) + 1
								ReDim Preserve adR.jyR(jee)
								adR.jyR(jee) = jyR
							End If
						End If
						
					Case Else
						tmpAdd = False
						' Same-day admission and discharge with Gubun "2" counts as a full day
						' only if the stay lasts at least six whole hours.
						If Trim(itR.Ibymd) = Trim(itR.Teymd) And Trim(itR.Gubun) = "2" Then
							' Both times must be exactly four numeric characters. Otherwise
							' control jumps to the end and no entry is added.
							If Not (IsNumeric(itR.Ibtime) And IsNumeric(itR.Tetime) And Len(itR.Ibtime) = 4 And Len(itR.Tetime) = 4) Then GoTo whzmrla
							
							' Date, time and "01" seconds form a 14-digit number that the pattern
							' turns into "yyyy-mm-dd hh:mm:ss". The first value is built from the
							' Ib fields and the second from the Te fields.
							tmpTe = CDate(Format(myVal(itR.Ibymd & itR.Ibtime & "01"), "0000-00-00 00:00:00"))
							tmpIb = CDate(Format(myVal(itR.Teymd & itR.Tetime & "01"), "0000-00-00 00:00:00"))
							' Integer minutes divided by 60. From 0900 to 1400 gives 300\60 = 5,
							' which exits. From 0900 to 1600 gives 7, which sets tmpAdd.
							If DateDiff("n", tmpTe, tmpIb) \ 60 < 6 Then GoTo whzmrla
							tmpAdd = True
						End If
						
						' The same-day exclusion as above, except that before "19991115" any
						' non-blank discharge time on the record date also excludes. With tmpAdd
						' set, the inner test is False, so the day proceeds.
						If Not (Trim(itR.Teymd) = Trim(adR.jrR.Ymd) And (Trim(itR.Tetime) <> "" And Trim(itR.Tetime) < "1800" Or Trim(itR.Tetime) <> "" And Trim(adR.jrR.Ymd) < "19991115") And Trim(itR.Gubun) = "2" And Not tmpAdd) Then
							' Percentages 50, 40, 30, 20 and 10 at index 121 map to tmpStr "1"
							' through "5". Any other value leaves tmpStr empty. CInt rounds before
							' the comparison.
							If adR.kbysR.KiYs(121) > 0 Then
								If CInt(adR.kbysR.KiYs(121)) = 50 Then
									tmpStr = "1"
								ElseIf CInt(adR.kbysR.KiYs(121)) = 40 Then 
									tmpStr = "2"
								ElseIf CInt(adR.kbysR.KiYs(121)) = 30 Then 
									tmpStr = "3"
								ElseIf CInt(adR.kbysR.KiYs(121)) = 20 Then 
									tmpStr = "4"
								ElseIf CInt(adR.kbysR.KiYs(121)) = 10 Then 
									tmpStr = "5"
								End If
							End If
							' Evening-discharge path, which applies only to record dates after
							' "19991114".
							If Trim(adR.jrR.Ymd) > "19991114" And Trim(itR.Teymd) = Trim(adR.jrR.Ymd) And Trim(itR.Tetime) >= "1800" And Not tmpAdd Then
								wonilsuTe = 0
								itR.Ibwonilsu = itR.Ibwonilsu + 1
								Select Case UCase(adR.jrR.Chojae)
									Case "1", "2"
										If Trim(adR.jrR.Ymd) >= "20040801" And UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
											Tstr = "ZZZ99194" : ysBonin = adR.kbysR.KiYs(194)
										Else
											Tstr = "ZZZ99065" : ysBonin = adR.kbysR.KiYs(65)
										End If
										
										' Again, And binds first: (Nai between 1 and 4) Or Kwamok
										' in 01–03 Or tKwamok in 01–03.
										If adR.swR.Nai > 0 And adR.swR.Nai < 5 Or (Trim(adR.Kwamok) = "01" Or Trim(adR.Kwamok) = "02" Or Trim(adR.Kwamok) = "03") Or (Trim(adR.tKwamok) = "01" Or Trim(adR.tKwamok) = "02" Or Trim(adR.tKwamok) = "03") Then
											' Worked example: a base of 1000 with 20 at index 121
											' gives 300 here plus 1000*0.2 = 200, so ysBonin
											' becomes 1500. The 30% and the index-121 share are
											' both taken from the base, not compounded.
											wonilsuTe = wonilsuTe + RoundD((ysBonin * 0.3), 2, False)
											' The last two characters become "04" while the first
											' is kept.
											wgap = Left(wgap, 1) & "04"
										End If
										wonilsuTe = wonilsuTe + ysBonin * (adR.kbysR.KiYs(121) / 100)
										ysBonin = ysBonin + wonilsuTe
										
									Case "3", "4"
										
										tmpStr = ""
										Tstr = "ZZZ99087" : ysBonin = adR.kbysR.KiYs(87)
									Case "5", "6"
										
										tmpStr = ""
										Tstr = "ZZZ99088" : ysBonin = adR.kbysR.KiYs(88)
									Case Else
										' Other Chojae values add nothing, but Ibwonilsu has
										' already been incremented.
										Exit Sub
								End Select
								wgap = "2" & Mid(wgap, 2, 2)
								
								' The total is scaled by the percentage at index 71 and rounded to
								' two places. With 100 there, 1500 stays 1500.
								ysBonin = RoundD((ysBonin * (adR.kbysR.KiYs(71) / 100)), 2, False)
								If ysAdd(Tstr, adR.jrR, jyR, True, ysBonin, wgap, 0, 0, DvSDang, itR.dpCode, False, "0", tmpStr, itR.Jinchal, False) Then
									jee = UBound(adR.jyR) + 1
									ReDim Preserve adR.jyR(jee)
									adR.jyR(jee) = jyR
								End If
								
							Else
								' Early-morning admission path. It needs the admission date after
								' "19990507" and ibwonAdd True, and it does not increment any
								' counter.
								If Trim(itR.Ibymd) = Trim(adR.jrR.Ymd) And (Trim(itR.Ibtime) <> "" And Trim(itR.Ibtime) < "0601") And Trim(itR.Ibymd) > "19990507" And ibwonAdd And Not tmpAdd Then
									wonilsuTe = 0
									
									Select Case UCase(adR.jrR.Chojae)
										Case "1", "2"
											
											If Trim(adR.jrR.Ymd) >= "20040801" And UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
												Tstr = "ZZZ99194" : ysBonin = adR.kbysR.KiYs(194)
											Else
												Tstr = "ZZZ99065" : ysBonin = adR.kbysR.KiYs(65)
											End If
											
											If adR.swR.Nai > 0 And adR.swR.Nai < 5 Or (Trim(adR.Kwamok) = "01" Or Trim(adR.Kwamok) = "02" Or Trim(adR.Kwamok) = "03") Or (Trim(adR.tKwamok) = "01" Or Trim(adR.tKwamok) = "02" Or Trim(adR.tKwamok) = "03") Then
												wonilsuTe = wonilsuTe + RoundD((ysBonin * 0.3), 2, False)
												wgap = Left(wgap, 1) & "04"
											End If
											wonilsuTe = wonilsuTe + (ysBonin * (adR.kbysR.KiYs(121) / 100))
											ysBonin = ysBonin + wonilsuTe
										Case "3", "4"
											tmpStr = ""
											Tstr = "ZZZ99087" : ysBonin = adR.kbysR.KiYs(87)
										Case "5", "6"
											tmpStr = ""
											Tstr = "ZZZ99088" : ysBonin = adR.kbysR.KiYs(88)
										Case Else
											Exit Sub
									End Select
									
									wgap = "1" & Mid(wgap, 2, 2)
									ysBonin = RoundD((ysBonin * (adR.kbysR.KiYs(71) / 100)), 2, False)
									If ysAdd(Tstr, adR.jrR, jyR, True, ysBonin, wgap, 0, 0, DvSDang, itR.dpCode, False, "0", tmpStr, itR.Jinchal, False) Then
										jee = UBound(adR.jyR) + 1
										ReDim Preserve adR.jyR(jee)
										adR.jyR(jee) = jyR
									End If
								Else
									' Regular-day path. The counters are incremented before the
									' tier tests, so the current date counts toward its own tier.
									wonilsuTe = 0
									Select Case UCase(adR.jrR.Chojae)
										Case "1", "2"
											
											itR.Ibwonilsu = itR.Ibwonilsu + 1
											If Trim(adR.jrR.Ymd) >= "20040801" And UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
												Tstr = "ZZZ99194" : ysBonin = adR.kbysR.KiYs(194)
											Else
												Tstr = "ZZZ99065" : ysBonin = adR.kbysR.KiYs(65)
											End If
											
											' With the kSetup4 switch and Yuhyung at or below
											' "05": days 1–180 are unchanged, 181–360 get ×0.95
											' with prefix "6", and later days get ×0.9 with prefix
											' "7". Example: day 200 with 1000 gives 950.
											If Trim(adR.jrR.Ymd) >= "20040801" And UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" And Trim(adR.jrR.Yuhyung) <= "05" Then
												' From "20050701", It5 "1" with It6 "0" or "3" skips
												' the reduction.
												If Not (Trim(adR.jrR.Ymd) >= "20050701" And Trim(itR.It5) = "1" And (Trim(itR.It6) = "0" Or Trim(itR.It6) = "3")) Then
													If itR.Ibwonilsu < 181 Then
														ysBonin = ysBonin
													ElseIf itR.Ibwonilsu < 361 Then 
														ysBonin = RoundD((ysBonin * 0.95), 2, False)
														' The Mid statement overwrites only the first
														' character of wgap, leaving the other two as they
														' are.
														Mid(wgap, 1, 1) = "6"
													ElseIf itR.Ibwonilsu > 360 Then 
														ysBonin = RoundD((ysBonin * 0.9), 2, False)
														Mid(wgap, 1, 1) = "7"
													End If
												End If
											Else
												' Precedence again: "01" Or "05" Or "09" Or ("04"
												' And Gongsang not in 1/8/9). Here days 1–15 are
												' unchanged, 16–30 get ×0.9 with prefix "8", and
												' later days get ×0.85 with prefix "9".
												If Trim(adR.jrR.Yuhyung) = "01" Or Trim(adR.jrR.Yuhyung) = "05" Or Trim(adR.jrR.Yuhyung) = "09" Or Trim(adR.jrR.Yuhyung) = "04" And Not (Trim(adR.jrR.Gongsang) = "1" Or Trim(adR.jrR.Gongsang) = "8" Or Trim(adR.jrR.Gongsang) = "9") Then
													If Not (Trim(adR.jrR.Ymd) >= "20050701" And Trim(itR.It5) = "1" And (Trim(itR.It6) = "0" Or Trim(itR.It6) = "3")) Then
														If itR.Ibwonilsu < 16 Then
															ysBonin = ysBonin
														ElseIf itR.Ibwonilsu < 31 Then 
															ysBonin = RoundD((ysBonin * 0.9), 2, False)
															Mid(wgap, 1, 1) = "8"
														ElseIf itR.Ibwonilsu > 30 Then 
															ysBonin = RoundD((ysBonin * 0.85), 2, False)
															Mid(wgap, 1, 1) = "9"
														End If
													End If
												ElseIf Trim(adR.jrR.Yuhyung) = "07" And Trim(itR.Ibymd) < "19991008" Then 
													If itR.Ibwonilsu < 181 Then
														ysBonin = ysBonin
													ElseIf itR.Ibwonilsu > 180 Then 
														ysBonin = RoundD((ysBonin * 0.9), 2, False)
														Mid(wgap, 1, 1) = "8"
													End If
												ElseIf Trim(adR.jrR.Yuhyung) = "07" And Trim(itR.Ibymd) > "19991007" Then 
													If Trim(adR.jrR.Ymd) >= "20040801" And UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
														If itR.Ibwonilsu < 181 Then
															ysBonin = ysBonin
														ElseIf itR.Ibwonilsu < 361 Then 
															ysBonin = RoundD((ysBonin * 0.95), 2, False)
															Mid(wgap, 1, 1) = "6"
														ElseIf itR.Ibwonilsu > 360 Then 
															ysBonin = RoundD((ysBonin * 0.9), 2, False)
															Mid(wgap, 1, 1) = "7"
														End If
													Else
														' Without the kSetup4 switch: days 1–50 are
														' unchanged, 51–150 get ×0.9, and later days get
														' ×0.85.
														If itR.Ibwonilsu < 51 Then
															ysBonin = ysBonin
														ElseIf itR.Ibwonilsu < 151 Then 
															ysBonin = RoundD((ysBonin * 0.9), 2, False)
															Mid(wgap, 1, 1) = "8"
														ElseIf itR.Ibwonilsu > 150 Then 
															ysBonin = RoundD((ysBonin * 0.85), 2, False)
															Mid(wgap, 1, 1) = "9"
														End If
													End If
												ElseIf Trim(adR.jrR.Yuhyung) = "08" Or Trim(adR.jrR.Yuhyung) = "04" And (Trim(adR.jrR.Gongsang) = "1" Or Trim(adR.jrR.Gongsang) = "8" Or Trim(adR.jrR.Gongsang) = "9") Then 
													If Trim(adR.jrR.Ymd) >= "20040801" And UCase(Trim(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
														If itR.Ibwonilsu < 181 Then
															ysBonin = ysBonin
														ElseIf itR.Ibwonilsu < 361 Then 
															ysBonin = RoundD((ysBonin * 0.95), 2, False)
															Mid(wgap, 1, 1) = "6"
														ElseIf itR.Ibwonilsu > 360 Then 
															ysBonin = RoundD((ysBonin * 0.9), 2, False)
															Mid(wgap, 1, 1) = "7"
														End If
													Else
														If itR.Ibwonilsu < 51 Then
															ysBonin = ysBonin
														ElseIf itR.Ibwonilsu < 151 Then 
															ysBonin = RoundD((ysBonin * 0.9), 2, False)
															Mid(wgap, 1, 1) = "8"
														ElseIf itR.Ibwonilsu > 150 Then 
															ysBonin = RoundD((ysBonin * 0.85), 2, False)
															Mid(wgap, 1, 1) = "9"
														End If
													End If
												End If
											End If
											
											' The 30% and the index-121 share are computed on the
											' already reduced amount. For example, 950 yields 285
											' + 190, giving 1425.
											If adR.swR.Nai > 0 And adR.swR.Nai < 5 Or (Trim(adR.Kwamok) = "01" Or Trim(adR.Kwamok) = "02" Or Trim(adR.Kwamok) = "03") Or (Trim(adR.tKwamok) = "01" Or Trim(adR.tKwamok) = "02" Or Trim(adR.tKwamok) = "03") Then
												wonilsuTe = wonilsuTe + RoundD((ysBonin * 0.3), 2, False)
												wgap = Left(wgap, 1) & "04"
											End If
											
											wonilsuTe = wonilsuTe + (ysBonin * (adR.kbysR.KiYs(121) / 100))
											ysBonin = ysBonin + wonilsuTe
											
										' Intensive codes use their own counter Icuilsu for the
										' tiers, alongside Ibwonilsu.
										Case "3", "4"
											
											tmpStr = ""
											itR.Ibwonilsu = itR.Ibwonilsu + 1
											itR.Icuilsu = itR.Icuilsu + 1
											Tstr = "ZZZ99087" : ysBonin = adR.kbysR.KiYs(87)
											
											If Trim(adR.jrR.Yuhyung) = "01" Or Trim(adR.jrR.Yuhyung) = "05" Or Trim(adR.jrR.Yuhyung) = "09" Or Trim(adR.jrR.Yuhyung) = "04" And Not (Trim(adR.jrR.Gongsang) = "1" Or Trim(adR.jrR.Gongsang) = "8" Or Trim(adR.jrR.Gongsang) = "9") Then
												If itR.Icuilsu < 16 Then
													ysBonin = ysBonin
												ElseIf itR.Icuilsu < 31 Then 
													ysBonin = RoundD((ysBonin * 0.9), 2, False)
													Mid(wgap, 1, 1) = "8"
												ElseIf itR.Icuilsu > 30 Then 
													ysBonin = RoundD((ysBonin * 0.85), 2, False)
													Mid(wgap, 1, 1) = "9"
												End If
											ElseIf Trim(adR.jrR.Yuhyung) = "07" And Trim(itR.Ibymd) < "19991008" Then 
												If itR.Icuilsu < 181 Then
													ysBonin = ysBonin
												ElseIf itR.Icuilsu > 30 Then 
													ysBonin = RoundD((ysBonin * 0.9), 2, False)
													Mid(wgap, 1, 1) = "8"
												End If
											ElseIf Trim(adR.jrR.Yuhyung) = "07" And Trim(itR.Ibymd) > "19991007" Then 
												If itR.Icuilsu < 51 Then
													ysBonin = ysBonin
												ElseIf itR.Icuilsu < 151 Then 
													ysBonin = RoundD((ysBonin * 0.9), 2, False)
													Mid(wgap, 1, 1) = "8"
												ElseIf itR.Icuilsu > 150 Then 
													ysBonin = RoundD((ysBonin * 0.85), 2, False)
													Mid(wgap, 1, 1) = "9"
												End If
											ElseIf Trim(adR.jrR.Yuhyung) = "08" Or Trim(adR.jrR.Yuhyung) = "04" And (Trim(adR.jrR.Gongsang) = "1" Or Trim(adR.jrR.Gongsang) = "8" Or Trim(adR.jrR.Gongsang) = "9") Then 
												If itR.Icuilsu < 51 Then
													ysBonin = ysBonin
												ElseIf itR.Icuilsu < 151 Then 
													ysBonin = RoundD((ysBonin * 0.9), 2, False)
													Mid(wgap, 1, 1) = "8"
												ElseIf itR.Icuilsu > 150 Then 
													ysBonin = RoundD((ysBonin * 0.85), 2, False)
													Mid(wgap, 1, 1) = "9"
												End If
											End If
										' Same tier rules as the previous case, driven by Isoilsu
										' and the amount at index 88.
										Case "5", "6"
											
											tmpStr = ""
											itR.Ibwonilsu = itR.Ibwonilsu + 1
											itR.Isoilsu = itR.Isoilsu + 1
											Tstr = "ZZZ99088" : ysBonin = adR.kbysR.KiYs(88)
											
											If Trim(adR.jrR.Yuhyung) = "01" Or Trim(adR.jrR.Yuhyung) = "05" Or Trim(adR.jrR.Yuhyung) = "09" Or Trim(adR.jrR.Yuhyung) = "04" And Not (Trim(adR.jrR.Gongsang) = "1" Or Trim(adR.jrR.Gongsang) = "8" Or Trim(adR.jrR.Gongsang) = "9") Then
												If itR.Isoilsu < 16 Then
													ysBonin = ysBonin
												ElseIf itR.Isoilsu < 31 Then 
													ysBonin = RoundD((ysBonin * 0.9), 2, False)
													Mid(wgap, 1, 1) = "8"
												ElseIf itR.Isoilsu > 30 Then 
													ysBonin = RoundD((ysBonin * 0.85), 2, False)
													Mid(wgap, 1, 1) = "9"
												End If
											ElseIf Trim(adR.jrR.Yuhyung) = "07" And Trim(itR.Ibymd) < "19991008" Then 
												If itR.Isoilsu < 181 Then
													ysBonin = ysBonin
												ElseIf itR.Isoilsu > 30 Then 
													ysBonin = RoundD((ysBonin * 0.9), 2, False)
													Mid(wgap, 1, 1) = "8"
												End If
											ElseIf Trim(adR.jrR.Yuhyung) = "07" And Trim(itR.Ibymd) > "19991007" Then 
												If itR.Isoilsu < 51 Then
													ysBonin = ysBonin
												ElseIf itR.Isoilsu < 151 Then 
													ysBonin = RoundD((ysBonin * 0.9), 2, False)
													Mid(wgap, 1, 1) = "8"
												ElseIf itR.Isoilsu > 150 Then 
													ysBonin = RoundD((ysBonin * 0.85), 2, False)
													Mid(wgap, 1, 1) = "9"
												End If
											ElseIf Trim(adR.jrR.Yuhyung) = "08" Or Trim(adR.jrR.Yuhyung) = "04" And (Trim(adR.jrR.Gongsang) = "1" Or Trim(adR.jrR.Gongsang) = "8" Or Trim(adR.jrR.Gongsang) = "9") Then 
												If itR.Isoilsu < 51 Then
													ysBonin = ysBonin
												ElseIf itR.Isoilsu < 151 Then 
													ysBonin = RoundD((ysBonin * 0.9), 2, False)
													Mid(wgap, 1, 1) = "8"
												ElseIf itR.Isoilsu > 150 Then 
													ysBonin = RoundD((ysBonin * 0.85), 2, False)
													Mid(wgap, 1, 1) = "9"
												End If
											End If
										Case Else
											Exit Sub
									End Select
									
									' Both this call and the one above append exactly as the
									' earlier branches do. tmpStr is empty for cases "3" through
									' "6".
									If ysAdd(Tstr, adR.jrR, jyR, True, ysBonin, wgap, 0, 0, DvSDang, itR.dpCode, False, "0", tmpStr, itR.Jinchal, False) Then
										jee = UBound(adR.jyR) + 1
										ReDim Preserve adR.jyR(jee)
										adR.jyR(jee) = jyR
									End If
								End If
							End If
						End If
				End Select
				
			End If
		End If
		
' Target of both GoTo jumps. Nothing is appended after it.
whzmrla: 
		
	End Sub
End Class
