' Recomputes the amount fields of single line records and folds duplicate line records of a
' calculation date into one. kumakReSet may zero or raise Danga, then sets Kumak = Danga * Ilto *
' Chongto and copies it into one of Kumak1 to Kumak4, sometimes remapping mCode and hCode through
' bigupHMCodeSeek. naeyorkMerge rebuilds adR.jyR by merging entries with the same Key
' (case-insensitive), summing Ilto and amounts. When a merged Ilto passes maxIlto, it caps Ilto
' and calls kumakReSet to recompute the amounts. Both arrays are walked from index 1, with slot 0
' left as a placeholder.
Option Strict Off
Option Explicit On

Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon

Partial Public Class clsCalculate

	Private Sub kumakReSet(ByRef adR As calculateDateRecord, ByRef ojyR As jyRecord, ByRef wjR As wjtRecord)

		Dim dtmp1 As Double
		Dim stmp1 As Short
		Dim blnStmp1 As Boolean

		' String comparison: a blank or "0" Gu sorts below "1" and takes this Jy1-driven path; any
		' Gu from "1" up takes the Gu-driven path below.
		If Trim(ojyR.Gu) < "1" Then

			'##-> 1018
			If UCase(Trim(adR.swR.Sw1)) = "Y" And Trim(ojyR.hCode) <> "12" And (Trim(ojyR.hCode) <> "02" Or Left(ojyR.mCode, 1) <> "9") And Trim(ojyR.Jy14) <> "1" Then
				' With switch Sw1 on, every amount is cleared and nothing is bucketed, so the
				' record carries no charge.
				ojyR.Danga = 0
				ojyR.Kumak = 0
				ojyR.Kumak1 = 0
				ojyR.Kumak2 = 0
				ojyR.Kumak3 = 0
				ojyR.Kumak4 = 0
				Exit Sub
			End If

			'### Case A02002139415
			If UCase(adR.swR.Sw5) = "Y" And Trim(ojyR.NotLDRG) <> "1" And Trim(ojyR.hCode) <> "14" Then
				' Sw5 and Sw18 clear everything in the same way, except for records flagged
				' NotLDRG "1" (Sw5), Jy20 "1" (Sw18), or hCode "14".
				ojyR.Danga = 0 : ojyR.Kumak = 0 : ojyR.Kumak1 = 0 : ojyR.Kumak2 = 0 : ojyR.Kumak3 = 0 : ojyR.Kumak4 = 0
				Exit Sub
			End If
			If UCase(adR.swR.Sw18) = "Y" And Trim(ojyR.Jy20) <> "1" And Trim(ojyR.hCode) <> "14" Then
				ojyR.Danga = 0 : ojyR.Kumak = 0 : ojyR.Kumak1 = 0 : ojyR.Kumak2 = 0 : ojyR.Kumak3 = 0 : ojyR.Kumak4 = 0
				Exit Sub
			End If

			If Trim(ojyR.Jy1) = "5" Or Trim(ojyR.Jy1) = "6" And Trim(adR.jrR.Gongsang) = "0" Then
				ojyR.Danga = 0
			End If

			'구2_급여관행(2009년) {반영
			If Trim(adR.jrR.Weibgu) = "1" And UCase(adR.swR.Sw1) = "Y" And Trim(adR.jrR.Ymd) >= "20090701" And Trim(ojyR.Jy14) = "1" And Trim(adR.jrR.Kwamok) = "04" Then
				' Adds the KiYs(1) percentage to Danga, rounded to 0 places; e.g. 1000 at 20
				' becomes 1200.
				ojyR.Danga += RoundD(ojyR.Danga * (adR.kbysR.KiYs(1) / 100), 0)
			End If

			' E.g. Danga 1200, Ilto 3, Chongto 2 gives Kumak 7200; the Kumak buckets are not
			' cleared first, so buckets not assigned below keep their old values.
			ojyR.Kumak = ojyR.Danga * ojyR.Ilto * ojyR.Chongto

			Select Case Trim(ojyR.Jy1)
				Case "1", "3"
					If Trim(adR.jrR.Yuhyung) = "05" And Trim(wjR.Jongbl) = "9" Or _
						(Trim(adR.jrR.Gongsang) = "4" Or Trim(adR.jrR.Gongsang) = "7") Then

						' mCode must be looked up before hCode is overwritten, so the lookup sees
						' the original hCode; mCode "30" routes to Kumak2 and anything else to
						' Kumak1.
						ojyR.mCode = bigupHMCodeSeek(ojyR.hCode, ojyR.mCode)
						ojyR.hCode = 18 '산재/공상 공란- 경계선 통합

						If Trim(ojyR.mCode) = "30" Then
							ojyR.Kumak2 = ojyR.Kumak
						Else
							ojyR.Kumak1 = ojyR.Kumak
						End If
					Else
						' Jy1 "1" and "3" fall back to Kumak4, while Jy1 "4" uses Kumak3.
						ojyR.Kumak4 = ojyR.Kumak
					End If

				Case "4"
					If Trim(adR.jrR.Yuhyung) = "05" And Trim(wjR.Jongbl) = "9" Or _
						(Trim(adR.jrR.Gongsang) = "4" Or Trim(adR.jrR.Gongsang) = "7") Then

						ojyR.mCode = bigupHMCodeSeek(ojyR.hCode, ojyR.mCode)
						ojyR.hCode = 17 '산재/공상 공란- 경계선 통합

						If Trim(ojyR.mCode) = "30" Then
							ojyR.Kumak2 = ojyR.Kumak
						Else
							ojyR.Kumak1 = ojyR.Kumak
						End If
					Else
						ojyR.Kumak3 = ojyR.Kumak
					End If

				Case "5", "6"
					ojyR.Kumak4 = ojyR.Kumak

				Case Else '환자부담금 치료내용 포함할경우
					' A Gasan other than "1" or "2" leaves every bucket untouched.
					If Trim(ojyR.Gasan) = "1" Then
						ojyR.Kumak1 = ojyR.Kumak
					End If
					If Trim(ojyR.Gasan) = "2" Then
						ojyR.Kumak2 = ojyR.Kumak
					End If
			End Select

		ElseIf Trim(ojyR.Gu) <> "" Or Trim(ojyR.Jy1) > "0" Then

			' Under Option Strict Off, Yakgu is converted and compared numerically against 1.
			If Trim(adR.jrR.Ymd) > "20000630" And (Trim(ojyR.hCode) = "03" Or Trim(ojyR.hCode) = "04") And Trim(ojyR.Yakgu) > 1 And Trim(ojyR.Wecode) = "" Then
				ojyR.Danga = 0
			End If

			If Trim(ojyR.Gu) = "5" Or Trim(ojyR.Gu) = "6" And Trim(adR.jrR.Gongsang) = "0" Then
				ojyR.Danga = 0
			End If

			ojyR.Kumak = ojyR.Danga * ojyR.Ilto * ojyR.Chongto

			'(2009년_진료별구분 ) {반영

			If Trim(ojyR.Gu) = "1" Then '금액 외래
				' Grouping is (Yuhyung "05" And Jongbl "9" And Bigup "1") Or (Gongsang "4"/"7" And
				' Bohoon "1").
				If Trim(adR.jrR.Yuhyung) = "05" And Trim(wjR.Jongbl) = "9" And Trim(ojyR.Bigup) = "1" Or _
					(Trim(adR.jrR.Gongsang) = "4" Or Trim(adR.jrR.Gongsang) = "7") And Trim(ojyR.Bohoon) = "1" Then
					ojyR.mCode = bigupHMCodeSeek(ojyR.hCode, ojyR.mCode)
					ojyR.hCode = 18 '산재/공상 공란- 경계선 통합

					If Trim(ojyR.mCode) = "30" Then
						ojyR.Kumak2 = ojyR.Kumak
					Else
						ojyR.Kumak1 = ojyR.Kumak
					End If
				Else
					If Trim(ojyR.Gasan) = "2" And (Trim(ojyR.Yakgu) = "1" Or Trim(ojyR.Yakgu) = "2") Then
						'##-> 2602362205
						'해당 출처에 맞는 구분율 적용시 병원 산정금액을 구한 후 단가에 금액을 더해주는 형태로 수정.
						If Trim(adR.jrR.Yuhyung) = "01" Or Trim(adR.jrR.Yuhyung) = "06" Or Trim(adR.jrR.Yuhyung) = "07" Or Trim(adR.jrR.Yuhyung) = "09" Or _
							Trim(adR.jrR.Yuhyung) = "04" And Not (Trim(adR.jrR.Gongsang) = "1" Or Trim(adR.jrR.Gongsang) = "8" Or Trim(adR.jrR.Gongsang) = "9") Then
							' Gasan is overwritten with the surcharge amount, with the rate chosen
							' by Yuhyung: KiYs(1), KiYs(7) for "05", or KiYs(14) for "08" and for
							' "04" with Gongsang 1/8/9. For example, Danga 500 at 30 gives Gasan
							' 150 and Danga 650.
							ojyR.Gasan = RoundD(ojyR.Danga * (adR.kbysR.KiYs(1) / 100), 1)
							ojyR.Danga = ojyR.Danga + ojyR.Gasan
						ElseIf Trim(adR.jrR.Yuhyung) = "05" Then
							ojyR.Gasan = RoundD(ojyR.Danga * (adR.kbysR.KiYs(7) / 100), 1)
							ojyR.Danga = ojyR.Danga + ojyR.Gasan
						ElseIf Trim(adR.jrR.Yuhyung) = "08" Or _
							Trim(adR.jrR.Yuhyung) = "04" And (Trim(adR.jrR.Gongsang) = "1" Or Trim(adR.jrR.Gongsang) = "8" Or Trim(adR.jrR.Gongsang) = "9") Then
							ojyR.Gasan = RoundD(ojyR.Danga * (adR.kbysR.KiYs(14) / 100), 1)
							ojyR.Danga = ojyR.Danga + ojyR.Gasan
						End If
					End If

					ojyR.Kumak = ojyR.Danga * ojyR.Ilto * ojyR.Chongto
					ojyR.Kumak4 = ojyR.Kumak
				End If
			Else
				' Gu values other than "1" to "3" get Kumak but no bucket.
				If Trim(ojyR.Gu) = "2" Then '금액 입원
					If Trim(adR.jrR.Yuhyung) = "05" And Trim(wjR.Jongbl) = "9" And Trim(ojyR.Bigup) = "1" Or _
						(Trim(adR.jrR.Gongsang) = "4" Or Trim(adR.jrR.Gongsang) = "7") And Trim(ojyR.Bohoon) = "1" Then
						ojyR.mCode = bigupHMCodeSeek(ojyR.hCode, ojyR.mCode)
						ojyR.hCode = 18 '산재/공상 공란- 경계선 통합

						If Trim(ojyR.mCode) = "30" Then
							ojyR.Kumak2 = ojyR.Kumak
						Else
							ojyR.Kumak1 = ojyR.Kumak
						End If
					Else
						ojyR.Kumak4 = ojyR.Kumak
					End If
				ElseIf Trim(ojyR.Gu) = "3" Then '금액 기타
					If Trim(adR.jrR.Yuhyung) = "05" And Trim(wjR.Jongbl) = "9" And Trim(ojyR.Bigup) = "1" Or _
						(Trim(adR.jrR.Gongsang) = "4" Or Trim(adR.jrR.Gongsang) = "7") And Trim(ojyR.Bohoon) = "1" Then

						ojyR.mCode = bigupHMCodeSeek(ojyR.hCode, ojyR.mCode)
						ojyR.hCode = 17 '산재/공상 공란- 경계선 통합

						If Trim(ojyR.mCode) = "30" Then
							ojyR.Kumak2 = ojyR.Kumak
						Else
							ojyR.Kumak1 = ojyR.Kumak
						End If
					Else
						ojyR.Kumak3 = ojyR.Kumak
					End If
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' Entries with a matching Key are merged into the first compatible earlier entry; anything
	''' unmatched is appended in its original order.
	''' </summary>
	Private Sub naeyorkMerge(ByRef adR As calculateDateRecord, ByRef wjR As wjtRecord)

		Dim stmp1 As Integer
		Dim itmp1, itmp2, int1 As Integer
		Dim flag1 As Boolean
		Dim jy() As jyRecord

		itmp1 = UBound(adR.jyR)

		' Slot 0 keeps jy 1-based like adR.jyR, whose slot 0 is never read.
		ReDim Preserve jy(0)

		For int1 = 1 To itmp1

			With adR.jyR(int1)
				flag1 = False
				itmp2 = UBound(jy)
				For stmp1 = 1 To itmp2
					If UCase(.Key) = UCase(jy(stmp1).Key) Then

						'같은 항목의 비급여 항목이면 합산함.
						If Trim(.hCode) = "04" And .Chongto = jy(stmp1).Chongto And .Ilto = jy(stmp1).Ilto Then
							jy(stmp1).Ilto = jy(stmp1).Ilto + .Ilto
							' Capping applies only when Yakgu is "1", maxIlto exceeds
							' BaseListR.최대일투.사용, and the summed Ilto exceeds maxIlto. For example,
							' 3+3=6 against a maxIlto of 5 caps Ilto to 5.
							If Trim(jy(stmp1).Yakgu) = "1" And jy(stmp1).maxIlto > BaseListR.최대일투.사용 And jy(stmp1).Ilto > jy(stmp1).maxIlto Then

								' dpGubun is read from the incoming record; for the listed codes,
								' Ilto stays over the cap and the amounts are simply summed.
								If Not (Trim(.dpGubun) = "01" Or Trim(.dpGubun) = "04" Or Trim(.dpGubun) = "05" Or Trim(.dpGubun) = "06") Then
									jy(stmp1).Ilto = jy(stmp1).maxIlto
									' Instead of being summed, the amounts are rebuilt from Danga
									' and the capped Ilto.
									kumakReSet(adR, jy(stmp1), wjR)
								Else
									jy(stmp1).Kumak1 = jy(stmp1).Kumak1 + .Kumak1
									jy(stmp1).Kumak2 = jy(stmp1).Kumak2 + .Kumak2
									jy(stmp1).Kumak3 = jy(stmp1).Kumak3 + .Kumak3
									jy(stmp1).Kumak4 = jy(stmp1).Kumak4 + .Kumak4
								End If
							Else
								jy(stmp1).Kumak1 = jy(stmp1).Kumak1 + .Kumak1
								jy(stmp1).Kumak2 = jy(stmp1).Kumak2 + .Kumak2
								jy(stmp1).Kumak3 = jy(stmp1).Kumak3 + .Kumak3
								jy(stmp1).Kumak4 = jy(stmp1).Kumak4 + .Kumak4
							End If

							' These three totals are summed on every merge, including capped ones.
							jy(stmp1).gasanKumak = jy(stmp1).gasanKumak + .gasanKumak
							jy(stmp1).bonKumak = jy(stmp1).bonKumak + .bonKumak
							jy(stmp1).chungKumak = jy(stmp1).chungKumak + .chungKumak

							flag1 = True
							Exit For
						Else
							'묶음처방 안될경우 조치로직 추가 2014.04.10
							If .Chongto = jy(stmp1).Chongto Then '같은 초회투약량에서만 일투가 합산됨

								jy(stmp1).Ilto = jy(stmp1).Ilto + .Ilto
								If Trim(jy(stmp1).Yakgu) = "1" And jy(stmp1).maxIlto > BaseListR.최대일투.사용 And jy(stmp1).Ilto > jy(stmp1).maxIlto Then

									If Not (Trim(.dpGubun) = "01" Or Trim(.dpGubun) = "04" Or Trim(.dpGubun) = "05" Or Trim(.dpGubun) = "06") Then
										jy(stmp1).Ilto = jy(stmp1).maxIlto
										kumakReSet(adR, jy(stmp1), wjR)
									Else
										jy(stmp1).Kumak1 = jy(stmp1).Kumak1 + .Kumak1
										jy(stmp1).Kumak2 = jy(stmp1).Kumak2 + .Kumak2
										jy(stmp1).Kumak3 = jy(stmp1).Kumak3 + .Kumak3
										jy(stmp1).Kumak4 = jy(stmp1).Kumak4 + .Kumak4
									End If
								Else
									jy(stmp1).Kumak1 = jy(stmp1).Kumak1 + .Kumak1
									jy(stmp1).Kumak2 = jy(stmp1).Kumak2 + .Kumak2
									jy(stmp1).Kumak3 = jy(stmp1).Kumak3 + .Kumak3
									jy(stmp1).Kumak4 = jy(stmp1).Kumak4 + .Kumak4
								End If

								jy(stmp1).gasanKumak = jy(stmp1).gasanKumak + .gasanKumak
								jy(stmp1).bonKumak = jy(stmp1).bonKumak + .bonKumak
								jy(stmp1).chungKumak = jy(stmp1).chungKumak + .chungKumak

								flag1 = True
								Exit For
							End If
						End If
					End If
				Next

				' No compatible entry was found, so the record is added as a new entry.
				If Not flag1 Then
					itmp2 = itmp2 + 1
					ReDim Preserve jy(itmp2)

					jy(itmp2) = adR.jyR(int1)
				End If
			End With

		Next

		' The merged array replaces the date's records, leaving fewer or the same number of
		' entries.
		Erase adR.jyR
		ReDim Preserve adR.jyR(0)

		adR.jyR = jy
	End Sub

End Class
