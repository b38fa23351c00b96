' Computes examination add-ons for one claim line, changing the line record ojyR in place through
' ByRef and reading the date record adR: patient flags in swR, visit data in jrR and the rate
' table KiYs in kbysR. jinchalCalculateCheckH builds an increment from percentages of KiYs entries
' plus fixed age-band amounts, adds it to ojyR.Danga, and sets Sanjung(6) to Sanjung(8) and
' sometimes mCode. jinchalCalculateCheck20200101H adds nothing: it rewrites Sanjung flags and may
' replace ojyR.Danga with the value jkDangaSeek returns for a key joined from Sanjung. Date and
' time tests compare trimmed strings, which order correctly only as fixed-width yyyyMMdd and HHmm
' text.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports ixdeRelStructure.clsCalculateStructure
Imports ixdeRelStructure.clsCalculateStructure.jkType
Imports ixdeRelStructure.clsCalculateStructure.noType
Imports ixdeRelStructure.clsCalculateStructure.levelRecord
Imports ixdeRelStructure.clsCalculateStructure.isusType
Imports ixdeRelStructure.clsCalculateStructure.buType
Imports ixdeRelStructure.clsCalculateStructure.kbysType
Imports ixdeRelStructure.clsCalculateStructure.jrType
Imports ixdeRelStructure.clsCalculateStructure.ptsType
Imports ixdeRelStructure.clsCalculateStructure.sgjkType
Imports ixdeRelStructure.clsCalculateStructure.swjkType
Imports ixdeRelStructure.clsCalculateStructure.jaType
Imports pelnodexModCommon.modCommon

Partial Public Class clsCalculate
#Region "검사"
	'***********************************************************************************
	'진료비 계산을 위한 검사료 계산 함수
	Private Sub jinchalCalculateCheckH(ByRef adR As calculateDateRecord, ByRef ojyR As jyRecord, ByRef Chojae As String)
		' Danga holds only this call's increment. It starts at 0 and is added to ojyR.Danga at the
		' end, so any price the line already carries is kept.
		Dim Danga As Double
		Dim mItem As String

        Danga = 0
        mItem = Trim(ojyR.mCode)
		' Only mCode "10", "20" and "50" are handled; any other code leaves the record untouched.
		Select Case mItem
			Case "10", "20"
                ' A Sanjung(8) of "2" to "5" makes the sub return with nothing changed.
                If Trim(ojyR.Sanjung(8)) = "2" Or Trim(ojyR.Sanjung(8)) = "3" Or Trim(ojyR.Sanjung(8)) = "4" Or Trim(ojyR.Sanjung(8)) = "5" Then Exit Sub
                ' When Ghyn is "Y", the base is a percentage of KiYs(54) for 급여 or KiYs(55) for
                ' 비급여, and Sanjung(7) becomes "5", or "2" for the night rule.
                If Trim(adR.swR.Ghyn) = "Y" Then
                    Select Case UCase(Chojae)
                        Case "1" '급여 검사
                            ojyR.Sanjung(7) = "5"
                            ' Worked example: with KiYs(54) = 1000 and KiYs(35) = 30, RoundD(1000
                            ' * 0.30, 2, ...) gives Danga = 300.
                            Danga = RoundD(adR.kbysR.KiYs(54) * (adR.kbysR.KiYs(35) / 100), 2, False, "")

                        Case "3", "5" '급여 검사
                            ' The night rule needs a visit on or after 20130301, Nai from 1 to 3,
                            ' and Time at or after "2000" or before "0700". For example, "2330"
                            ' and "0615" qualify, but "0700" does not. KiYs(266) then replaces
                            ' KiYs(35) as the rate.
                            If Trim(adR.jrR.Ymd) >= "20130301" And adR.swR.Nai >= 1 And adR.swR.Nai <= 3 And (Trim(adR.jrR.Time) >= "2000" Or Trim(adR.jrR.Time) < "0700") Then '소아야간가산 10 %)
                                ojyR.Sanjung(7) = "2"
                                Danga = RoundD(adR.kbysR.KiYs(54) * (adR.kbysR.KiYs(266) / 100), 2, False, "")
                            Else
                                ojyR.Sanjung(7) = "5"
                                Danga = RoundD(adR.kbysR.KiYs(54) * (adR.kbysR.KiYs(35) / 100), 2, False, "")
                            End If

                        ' Chojae "2", like "1", has no night variant, unlike "4" and "6".
                        Case "2" '비급여
                            ojyR.Sanjung(7) = "5"
                            Danga = RoundD(adR.kbysR.KiYs(55) * (adR.kbysR.KiYs(35) / 100), 2, False, "")

                        Case "4", "6" '비급여
                            If Trim(adR.jrR.Ymd) >= "20130301" And adR.swR.Nai >= 1 And adR.swR.Nai <= 3 And (Trim(adR.jrR.Time) >= "2000" Or Trim(adR.jrR.Time) < "0700") Then '소아야간가산 10 %)
                                ojyR.Sanjung(7) = "2"
                                Danga = RoundD(adR.kbysR.KiYs(55) * (adR.kbysR.KiYs(266) / 100), 2, False, "")
                            Else
                                ojyR.Sanjung(7) = "5"
                                Danga = RoundD(adR.kbysR.KiYs(55) * (adR.kbysR.KiYs(35) / 100), 2, False, "")
                            End If

                    End Select
                Else
                    ' Outside Ghyn, only Chojae "3" to "6" set a base. For "1" and "2", Danga
                    ' stays 0, but the age-band amount below is still added.
                    Select Case UCase(Chojae)
                        Case "3", "5" '급여 검사
                            ojyR.Sanjung(7) = "1" '본인 외래
                            ' When all six conditions hold (Yuhyung "04", a date from 20100701 up
                            ' to but not including 20151201, Weibgu "2", Sw16 not "1", Local not
                            ' "M"), the line is recoded to "14" with Sanjung(8) = "1". mItem keeps
                            ' the old code, so this Select still runs to its end.
                            If Trim(adR.jrR.Yuhyung) = "04" And Trim(adR.jrR.Ymd) >= "20100701" And Trim(adR.jrR.Ymd) < "20151201" And Trim(adR.jrR.Weibgu) = "2" And Trim(adR.swR.Sw16) <> "1" And UCase(WSREC.Local) <> "M" Then
                                ojyR.Sanjung(8) = "1"
                                ojyR.mCode = "14"
                            End If
                            If Trim(adR.jrR.Ymd) >= "20130301" And adR.swR.Nai >= 1 And adR.swR.Nai <= 3 And (Trim(adR.jrR.Time) >= "2000" Or Trim(adR.jrR.Time) < "0700") Then '소아야간가산 10 %)
                                ojyR.Sanjung(7) = "2"
                                Danga = RoundD(adR.kbysR.KiYs(54) * (adR.kbysR.KiYs(266) / 100), 2, False, "")
                            Else
                                ' The non-night rate outside Ghyn is KiYs(36) rather than
                                ' KiYs(35).
                                Danga = RoundD(adR.kbysR.KiYs(54) * (adR.kbysR.KiYs(36) / 100), 2, False, "")
                            End If

                        Case "4", "6" '비급여
                            ojyR.Sanjung(7) = "1" '본인 외래
                            If Trim(adR.jrR.Yuhyung) = "04" And Trim(adR.jrR.Ymd) >= "20100701" And Trim(adR.jrR.Ymd) < "20151201" And Trim(adR.jrR.Weibgu) = "2" And Trim(adR.swR.Sw16) <> "1" And UCase(WSREC.Local) <> "M" Then
                                ojyR.Sanjung(8) = "1"
                                ' This is the same recoding rule as for "3"/"5", but it gives code
                                ' "24" for the 비급여 base KiYs(55).
                                ojyR.mCode = "24"
                            End If
                            If Trim(adR.jrR.Ymd) >= "20130301" And adR.swR.Nai >= 1 And adR.swR.Nai <= 3 And (Trim(adR.jrR.Time) >= "2000" Or Trim(adR.jrR.Time) < "0700") Then '소아야간가산 10 %)
                                ojyR.Sanjung(7) = "2"
                                Danga = RoundD(adR.kbysR.KiYs(55) * (adR.kbysR.KiYs(266) / 100), 2, False, "")
                            Else
                                Danga = RoundD(adR.kbysR.KiYs(55) * (adR.kbysR.KiYs(36) / 100), 2, False, "")
                            End If

                    End Select
                End If

                ' The age-band amount is a fixed KiYs entry, not a percentage, and is not rounded.
                ' There are three date eras: before 19990101; from 20030301 when Local is not "M";
                ' and everything else, meaning 19990101 to 20030228, or any later date with Local
                ' "M". A Nai outside 1 to 3 adds nothing in any era.
                If Trim(adR.jrR.Ymd) < "19990101" Then
                    Select Case adR.swR.Nai
                        Case 1
                            'School new
                            Select Case UCase(Chojae)
                                Case "1", "3", "5"
                                    ojyR.Sanjung(6) = "1"
                                    ' Worked example: the 300 from above plus a KiYs(29) of 50
                                    ' gives Danga = 350.
                                    Danga = Danga + adR.kbysR.KiYs(29)
                                Case "2", "4", "6"
                                    ojyR.Sanjung(6) = "1"
                                    Danga = Danga + adR.kbysR.KiYs(32)
                            End Select

                        Case 2
                            'Middle New
                            Select Case UCase(Chojae)
                                Case "1", "3", "5"
                                    ojyR.Sanjung(6) = "7"
                                    Danga = Danga + adR.kbysR.KiYs(30)
                                Case "2", "4", "6"
                                    ojyR.Sanjung(6) = "7"
                                    Danga = Danga + adR.kbysR.KiYs(33)
                            End Select

                        Case 3
                            'high New
                            Select Case UCase(Chojae)
                                Case "1", "3", "5"
                                    ' Before 1999, band 3 is flagged "8"; the later eras use "6".
                                    ojyR.Sanjung(6) = "8"
                                    Danga = Danga + adR.kbysR.KiYs(31)
                                Case "2", "4", "6"
                                    ojyR.Sanjung(6) = "8"
                                    Danga = Danga + adR.kbysR.KiYs(34)
                            End Select
                    End Select
                ElseIf Trim(adR.jrR.Ymd) >= "20030301" And UCase(Trim(WSREC.Local)) <> "M" Then
                    Select Case adR.swR.Nai
                        Case 1
                            'School new
                            Select Case UCase(Chojae)
                                Case "1", "3", "5"
                                    ojyR.Sanjung(6) = "1"
                                    Danga = Danga + adR.kbysR.KiYs(29)
                                ' Only in this era do Chojae "F" and "G" get the 비급여 band amounts.
                                ' They get no base above, so the band amount is their whole
                                ' increment.
                                Case "2", "4", "6", "F", "G"
                                    ojyR.Sanjung(6) = "1"
                                    Danga = Danga + adR.kbysR.KiYs(32)
                            End Select

                        Case 2
                            'Middle New
                            Select Case UCase(Chojae)
                                Case "1", "3", "5"
                                    ojyR.Sanjung(6) = "7"
                                    Danga = Danga + adR.kbysR.KiYs(30)
                                Case "2", "4", "6", "F", "G"
                                    ojyR.Sanjung(6) = "7"
                                    Danga = Danga + adR.kbysR.KiYs(33)
                            End Select

                        Case 3
                            'high New
                            Select Case UCase(Chojae)
                                Case "1", "3", "5"
                                    ojyR.Sanjung(6) = "6"
                                    Danga = Danga + adR.kbysR.KiYs(31)
                                Case "2", "4", "6", "F", "G"
                                    ojyR.Sanjung(6) = "6"
                                    Danga = Danga + adR.kbysR.KiYs(34)
                            End Select
                    End Select
                Else

                    ' In this era all three bands share flag "6" and the amounts
                    ' KiYs(31)/KiYs(34), and "F"/"G" get nothing.
                    Select Case adR.swR.Nai
                        Case 1, 2, 3
                            'High New
                            Select Case UCase(Chojae)
                                Case "1", "3", "5"
                                    ojyR.Sanjung(6) = "6"
                                    Danga = Danga + adR.kbysR.KiYs(31)
                                Case "2", "4", "6"
                                    ojyR.Sanjung(6) = "6"
                                    Danga = Danga + adR.kbysR.KiYs(34)
                            End Select
                    End Select
                End If
                ' The increment is added, not assigned, so running this twice on one line doubles
                ' the add-on.
                ojyR.Danga = ojyR.Danga + Danga

			Case "50" '산전
				' From 20140801 on, code "50" leaves Danga at 0 and ojyR.Danga unchanged.
				If Trim(adR.jrR.Ymd) < "20140801" Then
					If Trim(adR.swR.Ghyn) = "Y" Then
						If UCase(ojyR.ghChk) = "Y" Then
							ojyR.Sanjung(7) = "5" '공단부담금
							' The rate applies to the line's existing price. For example,
							' ojyR.Danga 2000 with KiYs(45) = 50 adds 1000, giving 3000.
							Danga = Danga + RoundD(ojyR.Danga * (adR.kbysR.KiYs(45) / 100), 2, False, "")
						End If
					Else
						' Outside Ghyn, only Chojae "C" (any case, through UCase) qualifies, and
						' ghChk is not consulted.
						If UCase(Chojae) = "C" Then
							ojyR.Sanjung(7) = "1" '본인부담금
							Danga = Danga + RoundD(ojyR.Danga * (adR.kbysR.KiYs(46) / 100), 2, False, "")
						End If
					End If
				End If
				ojyR.Danga = ojyR.Danga + Danga
        End Select
    End Sub

    ''' <summary>
    ''' Reprices the same codes by replacing ojyR.Danga with a jkDangaSeek lookup instead of adding
    ''' KiYs percentages.
    ''' </summary>
    Private Sub jinchalCalculateCheck20200101H(ByRef adR As calculateDateRecord, ByRef ojyR As jyRecord, ByRef Chojae As String)
        Dim mXx As String
        Select Case Trim(ojyR.mCode)
            Case "10", "14", "15", "20", "24", "25"    '의과외래
                ' With 비대면진료시범사업 "Y", the lookup uses only the first five joined Sanjung
                ' characters. Sanjung(6) to Sanjung(8) are then zeroed and the sub returns.
                ' Without "Y", these outpatient codes leave the record unchanged.
                If UCase(adR.swR.비대면진료시범사업) = "Y" Then
                    mXx = Join(ojyR.Sanjung, "")
                    ' Because of this cut, the flags zeroed next are never part of this lookup
                    ' key.
                    mXx = Left(mXx, 5)
                    ojyR.Danga = jkDangaSeek(mXx, adR.jrR.Ymd, adR.jrR.Yuhyung, ojyR.Gu, ojyR.Danga, ojyR.NotJumsu, ojyR.Myung, True, "", False, "", "1")
                    ojyR.Sanjung(6) = "0"
                    ojyR.Sanjung(7) = "0"
                    ojyR.Sanjung(8) = "0"
                    Exit Sub

                End If

            ' For code "50", only Nai 1 sets Sanjung(6) = "1"; other ages keep their prior flag.
            Case "50"
                Select Case adR.swR.Nai
                    Case 1
                        ojyR.Sanjung(6) = "1"
                End Select
                '2020년부터 (기본출산 + 아동)
                If Trim(adR.jrR.Ymd) >= "20200101" Then
                    ' Position 8 of jrEtc7 takes priority over position 9, so if both are "1",
                    ' Sanjung(8) becomes "2". If neither is "1", Sanjung(8) keeps its prior value.
                    If Mid(adR.jrR.jrEtc7, 8, 1) = "1" Then
                        ojyR.Sanjung(8) = "2"
                    ElseIf Mid(adR.jrR.jrEtc7, 9, 1) = "1" Then
                        ojyR.Sanjung(8) = "4"
                    End If
                Else
                    ' Before 20200101, a Ghyn "Y" line whose trimmed Sanjung(7) is "0" gets "5".
                    If UCase(adR.swR.Ghyn) = "Y" And Trim(ojyR.Sanjung(7)) = "0" Then ojyR.Sanjung(7) = "5" '과거에는 이렇게 처리됨...???
                End If

                mXx = Join(ojyR.Sanjung, "")
                ' Cutting the key to five characters makes the length test below fail. So when the
                ' trimmed text from position 6 reads "000", the existing Danga is kept and no
                ' lookup runs.
                If Trim(Mid(mXx, 6, 4)) = "000" Then mXx = Left(mXx, 5)
                ' The current Danga is passed to jkDangaSeek, and its return value replaces
                ' ojyR.Danga rather than adding to it.
                If Len(mXx) > 5 Then ojyR.Danga = jkDangaSeek(mXx, adR.jrR.Ymd, adR.jrR.Yuhyung, ojyR.Gu, ojyR.Danga, ojyR.NotJumsu, ojyR.Myung, True, "", False, "", "1")
        End Select

    End Sub
#End Region

End Class
