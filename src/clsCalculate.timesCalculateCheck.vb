' Works out a claim line's unit price, ojyR.Danga, by applying percentage surcharges and
' reductions and filling the ojyR.Sanjung code slots; it also rewrites codes and flags on ojyR and
' adR.swR. timesCalculateCheck is the public entry point: for eligible lines it hands hCode "03"
' lines to toyakCalculateCheck and hCode "04" lines to a jusa routine picked by claim date, then
' adjusts Danga and codes by Tejang and Wecode. The three private routines in this file change
' only the ojyR passed to them. Every date test compares trimmed yyyymmdd strings, which sort the
' same way as the dates they hold.
Option Strict Off
Option Explicit On

Imports pelnodexModels
Imports pelnodexModels.Common
Imports pelnodexModels.ViewModels
Imports pelnodexRefInterface
Imports pelnodexModCommon
Imports pelnodexModCommon.modCommon

Partial Public Class clsCalculate
	
	
	''' <summary>
	''' Only lines with Gasan "2" are priced. Each surcharge is added as a fraction to one total, so
	''' the percentages add up rather than compound, and the total is applied to Danga once at the
	''' end.
	''' </summary>
	Private Sub sisulCalculateCheck(ByRef adR As ixdeRelStructure.clsCalculateStructure.calculateDateRecord, ByRef ojyR As ixdeRelStructure.clsCalculateStructure.jyRecord)
		Dim owJumsu As Double
		
		
		'시술료 계산
		owJumsu = 0
		
		'수가가 계산되는 것만
		If Trim(ojyR.Gasan) = "2" Then
			
			'퍼센트 처리
			If ojyR.AddPct > 0 Then
				' AddPct wins over MinusPct, so at most one of them counts; 20 percent becomes
				' 0.2.
				owJumsu = owJumsu + (ojyR.AddPct / 100)
			ElseIf ojyR.MinusPct > 0 Then 
				owJumsu = owJumsu - (ojyR.MinusPct / 100)
			End If
			
			'마취계
			If Trim(ojyR.mCode) = "11" Then
				If UCase(Trim(ojyR.Chim)) = "1" Then
					' Each Chim value "1" to "3" adds its own KiYs rate and writes a matching code
					' into slot 8 of Sanjung.
					owJumsu = owJumsu + (adR.kbysR.KiYs(42) / 100)
					ojyR.Sanjung(8) = "2"
				ElseIf UCase(Trim(ojyR.Chim)) = "2" Then 
					owJumsu = owJumsu + (adR.kbysR.KiYs(43) / 100)
					ojyR.Sanjung(8) = "4"
				ElseIf UCase(Trim(ojyR.Chim)) = "3" Then 
					owJumsu = owJumsu + (adR.kbysR.KiYs(44) / 100)
					ojyR.Sanjung(8) = "6"
				End If
				
				'우측NS처리(외래만)
			ElseIf Trim(ojyR.mCode) = "12" Then 
				If UCase(Trim(ojyR.Yongbup)) = "S" Then
					' This halving happens before the final surcharge, so later percentages apply
					' to the halved price.
					ojyR.Danga = RoundD(ojyR.Danga * 0.5, 2, False, "")
					ojyR.Sanjung(8) = 7
					ojyR.Ilto = 1
				ElseIf ojyR.Ilto < 1 Then 
					' An Ilto below 1 scales the price by that fraction, for example Danga 1000
					' with Ilto 0.5 gives 500. Ilto is then reset to 1 so the quantity is not
					' applied again.
					ojyR.Danga = RoundD(ojyR.Danga * ojyR.Ilto, 2, False, "")
					ojyR.Sanjung(8) = "7"
					ojyR.Ilto = 1
				End If
			End If
			
			'마취계이면서 정규화 여부 확인
			If Trim(ojyR.mCode) = "11" Or Trim(ojyR.mCode) = "12" Or Trim(ojyR.mCode) = "21" Or Trim(ojyR.mCode) = "31" Or Trim(ojyR.mCode) = "41" Or Trim(ojyR.mCode) = "51" Then
				' From 20081001 the night and holiday test uses Jy7 and Simya. Before that date it
				' uses ghChk, or smChk combined with the visit codes.
				If Trim(adR.jrR.Ymd) >= "20081001" Then
					'야간공휴일체크
					If UCase(Trim(adR.swR.Ghyn)) = "Y" And Trim(ojyR.Jy7) = "1" Then
						owJumsu = owJumsu + (adR.kbysR.KiYs(45) / 100)
						ojyR.Sanjung(7) = "5"
					ElseIf UCase(Trim(ojyR.Simya)) = "Y" Then 
						owJumsu = owJumsu + (adR.kbysR.KiYs(46) / 100)
						ojyR.Sanjung(7) = "1"
					End If
				ElseIf Trim(adR.swR.Ghyn) = "Y" And Trim(ojyR.ghChk) = "Y" Then 
					'야간공휴일체크
					owJumsu = owJumsu + (adR.kbysR.KiYs(45) / 100)
					ojyR.Sanjung(7) = "5"
				ElseIf Trim(ojyR.smChk) = "Y" Then 
					' The night surcharge applies when Weibgu "1" goes with Chojae "2", when
					' Weibgu "2" goes with Chojae "3" or "4", or whenever Simya is "Y".
					If ((Trim(adR.jrR.Weibgu) = "1" And Trim(adR.jrR.Chojae) = "2") Or (Trim(adR.jrR.Weibgu) = "2" And (Trim(adR.jrR.Chojae) = "3" Or Trim(adR.jrR.Chojae) = "4"))) Or Trim(ojyR.Simya) = "Y" Then
						owJumsu = owJumsu + (adR.kbysR.KiYs(46) / 100)
						ojyR.Sanjung(7) = "1"
					End If
				End If
			End If
			
			'마취계이면서 나이 체크 사항이 Y이면
			If (Trim(ojyR.mCode) = "11" Or Trim(ojyR.mCode) = "12" Or Trim(ojyR.mCode) = "21" Or Trim(ojyR.mCode) = "31") And Trim(ojyR.naiChk) = "Y" Then
				' Only Nai 1 and Nai 2 to 4 add an age surcharge; any other Nai adds nothing.
				If adR.swR.Nai = 1 Then
					owJumsu = owJumsu + (adR.kbysR.KiYs(40) / 100)
					ojyR.Sanjung(6) = "1"
				ElseIf adR.swR.Nai > 1 And adR.swR.Nai < 5 Then 
					owJumsu = owJumsu + (adR.kbysR.KiYs(41) / 100)
					ojyR.Sanjung(6) = "8"
				End If
			End If
			
			'수가계산
			If owJumsu <> 0 Then
				' Example: AddPct 20 gives 0.2 and a KiYs(45) of 30 gives 0.3, so the total is
				' 0.5, and Danga 1000 becomes 1000 + 500 = 1500.
				ojyR.Danga = ojyR.Danga + RoundD(ojyR.Danga * owJumsu, 2, False, "")
			End If
			
		End If
	End Sub
	
	''' <summary>
	''' Keeps the same branches as sisulCalculateCheck but only writes Sanjung codes and adds no
	''' KiYs rates. The surcharge amount comes from a lookup on the joined codes, and owJumsu holds
	''' plain percent rather than fractions.
	''' </summary>
	Private Sub sisulCalculateCheck20170701(ByRef adR As ixdeRelStructure.clsCalculateStructure.calculateDateRecord, ByRef ojyR As ixdeRelStructure.clsCalculateStructure.jyRecord)
		Dim strJunganBun As String
		Dim owJumsu As Double
		
		'시술료 계산
		owJumsu = 0
		
		'수가가 계산되는 것만
		If Trim(ojyR.Gasan) = "2" Then
			
			'퍼센트 처리
            If ojyR.AddPct > 0 Then
                ' Here owJumsu holds whole percent; it is divided by 100 only when applied below.
                owJumsu += ojyR.AddPct
            ElseIf ojyR.MinusPct > 0 Then
                owJumsu -= ojyR.MinusPct
            End If
			
			'마취계
			If Trim(ojyR.mCode) = "11" Then
				If UCase(Trim(ojyR.Chim)) = "1" Then
					ojyR.Sanjung(8) = "2"
				ElseIf UCase(Trim(ojyR.Chim)) = "2" Then 
					ojyR.Sanjung(8) = "4"
				ElseIf UCase(Trim(ojyR.Chim)) = "3" Then 
					ojyR.Sanjung(8) = "6"
				End If
				
				'우측NS처리(외래만)
			ElseIf Trim(ojyR.mCode) = "12" And Trim(adR.jrR.Ymd) < "20170801" Then 
				If UCase(Trim(ojyR.Yongbup)) = "S" Then
					ojyR.Sanjung(8) = 7
					ojyR.Ilto = 1
				ElseIf ojyR.Ilto < 1 Then 
					ojyR.Sanjung(8) = "7"
					ojyR.Ilto = 1
				End If
			End If
			
			'마취계이면서 정규화 여부 확인
			If Trim(ojyR.mCode) = "11" Or Trim(ojyR.mCode) = "12" Or Trim(ojyR.mCode) = "21" Or Trim(ojyR.mCode) = "31" Or Trim(ojyR.mCode) = "41" Or Trim(ojyR.mCode) = "51" Then
				'야간공휴일체크
				If UCase(Trim(adR.swR.Ghyn)) = "Y" And Trim(ojyR.Jy7) = "1" Then
					ojyR.Sanjung(7) = "5"
				ElseIf UCase(Trim(ojyR.Simya)) = "Y" Then 
					ojyR.Sanjung(7) = "1"
				End If
			End If
			
			'마취계이면서 나이 체크 사항이 Y이면
			If (Trim(ojyR.mCode) = "11" Or Trim(ojyR.mCode) = "12" Or Trim(ojyR.mCode) = "21" Or Trim(ojyR.mCode) = "31") And Trim(ojyR.naiChk) = "Y" Then
				'20170701 소생술가 미적용
				If Trim(adR.swR.Sw22) = "1" Then
					ojyR.Sanjung(6) = "1"
				Else
					Select Case adR.swR.Nai
						Case 1
							ojyR.Sanjung(6) = "3"
						Case 2, 3
							ojyR.Sanjung(6) = "6"
					End Select
				End If
			End If
			
			' The Sanjung slots joined in order make the lookup key.
			strJunganBun = Join(ojyR.Sanjung, "")
			
			' When characters 6 to 9 of the key trim to "000", the key is cut to its first five
			' characters. That leaves no code to look up, so the lookup below is skipped.
			If Trim(Mid(strJunganBun, 6, 4)) = "000" Then strJunganBun = Left(strJunganBun, 5)
			
			'수가계산
			Dim myDanga As Double
			
			If Len(strJunganBun) > 5 Then
				' jkDangaSeek replaces Danga using the joined codes, claim date and type, and the
				' percentage is applied afterwards to the looked-up price.
				ojyR.Danga = jkDangaSeek(strJunganBun, adR.jrR.Ymd, adR.jrR.Yuhyung, ojyR.Gu, ojyR.Danga, ojyR.NotJumsu, ojyR.Myung, True, "", False, "", "1")
				If Not owJumsu = 0 Then ojyR.Danga = ojyR.Danga + RoundD(ojyR.Danga * (owJumsu / 100), 2, False, "")
			Else
				' With no code key, only the percentage changes Danga. Example: Danga 1000 with
				' AddPct 10 becomes 1100.
				myDanga = 0
				If Not owJumsu = 0 Then
					myDanga = RoundD(ojyR.Danga * (owJumsu / 100), 2, False, "")
				End If
				
				ojyR.Danga = ojyR.Danga + myDanga
			End If
		End If
	End Sub
	
	''' <summary>
	''' Applies AddPct, or failing that MinusPct, to Danga as a rounded amount. Example: Danga 2000
	''' with AddPct 15 becomes 2300.
	''' </summary>
	Private Sub gumsaCalculateCheckH(ByRef adR As ixdeRelStructure.clsCalculateStructure.calculateDateRecord, ByRef ojyR As ixdeRelStructure.clsCalculateStructure.jyRecord)
        Dim owJumsu As Double = 0

        If ojyR.AddPct > 0 Then
            owJumsu += RoundD(ojyR.Danga * (ojyR.AddPct / 100), 2, False, "d")
        ElseIf ojyR.MinusPct > 0 Then
            owJumsu -= RoundD(ojyR.Danga * (ojyR.MinusPct / 100), 2, False, "")
        End If

        ojyR.Danga += owJumsu
    End Sub
	
	''' <summary>
	''' Lines pass the first filter only if Jy1 is below "1" or is A, B, D or E, Gu is not 2, 8 or
	''' 9, Jy26 is not "0", and they are not a dpGubun "04" or higher with a dpCode. The second
	''' block runs on its own conditions, whether or not the first one ran.
	''' </summary>
	Public Sub timesCalculateCheck(ByRef adR As ixdeRelStructure.clsCalculateStructure.calculateDateRecord, ByRef ojyR As ixdeRelStructure.clsCalculateStructure.jyRecord)
		'계산 가능 데이타
		
		'토요삭감인것, 상대가치점수포기, 종수제 항목, 검사법 항목은 제외
		'「계산 가능 데이타는 액팅코드가 20002이같은 것」
		If (Trim(ojyR.Jy1) < "1" Or UCase(ojyR.Jy1) = "A" Or UCase(ojyR.Jy1) = "B" Or UCase(ojyR.Jy1) = "D" Or UCase(ojyR.Jy1) = "E") And Trim(ojyR.Gu) <> "2" And Trim(ojyR.Gu) <> "8" And Trim(ojyR.Gu) <> "9" And Not (Trim(ojyR.dpGubun) >= "04" And Trim(ojyR.dpCode) <> "") And Trim(ojyR.Jy26) <> "0" Then
			
			'충전 가능 데이타 처리
			If Not BaseListData.계산.수기료산정안함_100 OrElse Not Trim(ojyR.Gu) = "3" Then
                ' hCode is matched here without Trim, unlike the later tests on it.
                Select Case ojyR.hCode

                    Case "03"
                        '유년생 체크
                        '6세미만 주사처치
                        If ((Trim(adR.jrR.Weibgu) = "1" And UCase(WSREC.Setup58) = "Y" And IsDate(Format(Val(WSREC.Setup128), "0000-00-00")) And Trim(WSREC.Setup128) <= Trim(adR.jrR.Ymd) And Trim(ojyR.TewonYak) <> "1" And Val(ojyR.dpGubun) < 1 And ojyR.autoSuga = False And Trim(ojyR.notActing) <> "1") And Trim(ojyR.Wecode) <> "") Then
                            '보정량이 0보다작으면
                            If Trim(ojyR.Bs) = "1" And ojyR.rIlto >= 1 Then
                                ' A Bs of "1" with rIlto of at least 1 scales the quantity by
                                ' rIlto, for example Htoyak 2 and rIlto 3 give Ilto 6.
                                ojyR.Ilto = ojyR.Htoyak * ojyR.rIlto
                                ojyR.Haesu = ojyR.rIlto
                            Else
                                ' Leaving here also skips the Tejang and Wecode handling below, so
                                ' the line keeps its incoming Danga and codes.
                                Exit Sub
                            End If
                        End If

                        Call toyakCalculateCheck(adR, ojyR)
                    Case "04"
                        '유년생 체크
                        '6세미만 주사처치
                        If ((Trim(adR.jrR.Weibgu) = "1" And UCase(WSREC.Setup58) = "Y" And IsDate(Format(Val(WSREC.Setup128), "0000-00-00")) And Trim(WSREC.Setup128) <= Trim(adR.jrR.Ymd) And Trim(ojyR.TewonYak) <> "1" And Val(ojyR.dpGubun) < 1 And ojyR.autoSuga = False And Trim(ojyR.notActing) <> "1") And Trim(ojyR.Wecode) <> "") Then
                            '보정량이 0보다작으면
                            If Trim(ojyR.Bs) = "1" And ojyR.rIlto >= 1 Then
                                ojyR.Ilto = ojyR.Htoyak * ojyR.rIlto
                                ojyR.Haesu = ojyR.rIlto
                            Else
                                Exit Sub
                            End If
                        End If

                        ' The newest rule set whose start date is on or before the claim date is
                        ' chosen.
                        If Trim(adR.jrR.Ymd) >= "20170701" Then
                            Call jusaCalculateCheck20170701(adR, ojyR)
                        ElseIf Trim(adR.jrR.Ymd) >= "20160101" Then
                            Call jusaCalculateCheck20160101(adR, ojyR)
                        Else
                            Call jusaCalculateCheck(adR, ojyR)
                        End If
                End Select
			End If
		End If
		
		' Handles only hCode "03" lines, or "04" lines with mCode below "60", that are not Gasan
		' "2" and have a Yakgu above "2", on claims after 20010630. hCode "03" with mCode "22" is
		' left unchanged.
		If Trim(adR.jrR.Ymd) > "20010630" And (Trim(ojyR.hCode) = "03" Or (Trim(ojyR.hCode) = "04" And Trim(ojyR.mCode) < "60")) And Trim(ojyR.Gasan) <> "2" And Trim(ojyR.Yakgu) > "2" Then
			'국민건강보험법 시행령 별표 2 의 규정
			If Trim(ojyR.hCode) = "03" And Trim(ojyR.mCode) = "22" Then
			Else
				' Before 20200301 a positive Tejang is added to Danga when Wecode is set and
				' replaces Danga otherwise. This discards any price worked out above.
				If ojyR.Tejang > 0 And Trim(adR.jrR.Ymd) < "20200301" Then
					If Trim(ojyR.Wecode) <> "" Then
						ojyR.Danga = ojyR.Danga + ojyR.Tejang
					Else
						ojyR.Danga = ojyR.Tejang
					End If
				Else
					If Trim(ojyR.Wecode) = "" Then
						ojyR.Danga = 0
					End If
				End If
				
				' Gu "2" with no Wecode ends at zero even when a Tejang was set.
				If Trim(ojyR.Gu) = "2" And Trim(ojyR.Wecode) = "" Then
					ojyR.Danga = 0
				End If
				
				' Without a Wecode the line is recoded (mCode 10 to 30, 20 or 21 to 31, and hCode
				' "04" to "03"/"32") and the Cherbang flag is raised.
				If Trim(ojyR.Wecode) = "" Then
                    Select Case Trim(ojyR.hCode)
                        Case "03"

                            Select Case Trim(ojyR.mCode)
                                Case "10"
                                    ojyR.mCode = "30"
                                    adR.swR.Cherbang = "Y"
                                Case "20", "21"
                                    ojyR.mCode = "31"
                                    adR.swR.Cherbang = "Y"

                            End Select
                        Case "04"
                            If Trim(ojyR.Yakgu) > "1" Then
                                ojyR.hCode = "03"
                                ojyR.mCode = "32"
                                adR.swR.Cherbang = "Y"
                            End If
                    End Select

                Else
					' Trim(Gu) below "1" holds for an empty Gu as well as "0".
					If Trim(ojyR.Gu) < "1" And Trim(ojyR.Jy1) < "1" Then
						adR.swR.Outyn = "Y"
					End If
					
					'유년생 처리
					If Trim(adR.swR.Npyn) = "Y" And Trim(adR.jrR.Weibgu) = "2" And Trim(ojyR.hCode) = "03" And Trim(ojyR.Gu) = "" And Not (Trim(ojyR.Jy1) = "1" Or Trim(ojyR.Jy1) = "3") Then
					ElseIf Trim(ojyR.Gu) <= "0" And Trim(ojyR.Jy1) < "1" Then 
						' Sw19 is set only from 20110101, for hCode "03" lines when WSREC.Yewe is
						' "01".
						If Trim(adR.jrR.Ymd) >= "20110101" And Trim(WSREC.Yewe) = "01" And Trim(ojyR.hCode) = "03" Then
							adR.swR.Sw19 = "Y"
						End If
					End If
                End If
				
			End If
		End If
	End Sub
End Class
