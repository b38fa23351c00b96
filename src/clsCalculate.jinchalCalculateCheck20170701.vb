' Adjusts the unit price (Danga) of one charge record, passed ByRef as ojyR, from the visit data
' in adR. It writes surcharge codes into ojyR.Sanjung, and most branches then join those codes
' into a lookup key. The key goes to jkDangaSeek, and the returned value replaces Danga.
' jinchalCalculateCheck20170701 handles several mCode groups. The two machui routines handle only
' mCode "11" with Gasan "2": the older one adds KiYs percentages to Danga directly, and the
' 20160101 one writes codes and looks the price up.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports pelnodexModCommon

Partial Public Class clsCalculate

    '=====================================================================================
    Private Sub jinchalCalculateCheck20170701(ByRef adR As ixdeRelStructure.clsCalculateStructure.calculateDateRecord,
                                                     ByRef ojyR As ixdeRelStructure.clsCalculateStructure.jyRecord,
                                                     ByRef Chojae As String)

        ' Dispatches on mCode, and any record whose code is not listed here leaves the method with
        ' Danga and Sanjung unchanged.
        Select Case Trim(ojyR.mCode)
            Case "10", "20"
                'Chojae
                If Trim(ojyR.Sanjung(8)) = "2" _
                    Or Trim(ojyR.Sanjung(8)) = "3" _
                    Or Trim(ojyR.Sanjung(8)) = "4" _
                    Or Trim(ojyR.Sanjung(8)) = "5" Then
                    ' Exit Select leaves the whole outer Select. When Sanjung(8) is 2 to 5, no
                    ' codes are written and no lookup is made, and this check runs before the
                    ' 비대면진료시범사업 flag is read.
                    Exit Select
                End If

                ' When this flag is "Y", only the first five joined characters are used as the
                ' key. The age and time codes are not written and are dropped from the key.
                If UCase(adR.swR.비대면진료시범사업) = "Y" Then
                    Dim mSangbyung As String
                    mSangbyung = Join(ojyR.Sanjung, "")
                    mSangbyung = Left(mSangbyung, 5)
                    ojyR.Danga = jkDangaSeek(mSangbyung, adR.jrR.Ymd, adR.jrR.Yuhyung, ojyR.Gu,
                                             ojyR.Danga, ojyR.NotJumsu, ojyR.Myung, False, "", False, "", "1")
                Else
                    Select Case UCase(Chojae)
                        Case "3", "5", "4", "6", "G"
                            ' The 2013 rule below sits inside this Case, so code "2" can only
                            ' replace a "1" set here for the listed Chojae values.
                            ojyR.Sanjung(7) = "1"

                            ' These are string comparisons, so they need fixed-width digits: an
                            ' eight-digit Ymd and a four-digit Time. For example, Time "2130" >=
                            ' "2000" and "0645" < "0700" both fall in the window, while "1500"
                            ' does not.
                            If Trim(adR.jrR.Ymd) >= "20130301" _
                                And adR.swR.Nai >= 1 And adR.swR.Nai <= 3 _
                                And (Trim(adR.jrR.Time) >= "2000" Or Trim(adR.jrR.Time) < "0700") Then
                                ojyR.Sanjung(7) = "2"
                            End If
                    End Select

                    ' Comparing with < "2" lets the Ghyn code "5" replace "0" or "1" but keep a
                    ' night "2". Records with yCode AA900 are never given "5".
                    If UCase(adR.swR.Ghyn) = "Y" And Trim(ojyR.Sanjung(7)) < "2" And Trim(ojyR.yCode) <> "AA900" Then
                        ojyR.Sanjung(7) = "5"
                    End If

                    ' Nai values outside 1 to 3 leave Sanjung(6) as it was.
                    Select Case adR.swR.Nai
                        Case 1
                            ojyR.Sanjung(6) = "1"
                        Case 2, 3
                            ojyR.Sanjung(6) = "6"
                    End Select

                    Dim mSangbyung As String
                    mSangbyung = Join(ojyR.Sanjung, "")
                    ' Characters 6 to 9 that trim to "000" mean the key carries no modifier and is
                    ' cut to five characters. For example, "AA154000" has Mid = "000" and becomes
                    ' "AA154".
                    If Trim(Mid(mSangbyung, 6, 4)) = "000" Then
                        mSangbyung = Left(mSangbyung, 5)
                    End If
                    ' A five-character key means no modifier applies, so the lookup is skipped and
                    ' Danga is kept.
                    If Len(mSangbyung) > 5 Then
                        ojyR.Danga = jkDangaSeek(mSangbyung, adR.jrR.Ymd, adR.jrR.Yuhyung, ojyR.Gu,
                                                 ojyR.Danga, ojyR.NotJumsu, ojyR.Myung, False, "", False, "", "1")
                    End If

                End If

            ' Without the 비대면진료시범사업 flag these codes get no changes at all.
            Case "14", "15", "24", "25"
                If UCase(adR.swR.비대면진료시범사업) = "Y" Then
                    Dim mSangbyung As String = Join(ojyR.Sanjung, "")
                    mSangbyung = Left(mSangbyung, 5)
                    ojyR.Danga = jkDangaSeek(mSangbyung, adR.jrR.Ymd, adR.jrR.Yuhyung, ojyR.Gu,
                                             ojyR.Danga, ojyR.NotJumsu, ojyR.Myung, False, "", False, "", "1")
                End If

            Case "33", "71"
                '131030------------------------------------------------------------------------------------------
                If Trim(ojyR.naiChk) = "Y" Then
                    Select Case adR.swR.Nai
                        Case 1, 2, 3
                            ojyR.Sanjung(6) = "6"
                    End Select

                    Dim mSangbyung As String
                    mSangbyung = Join(ojyR.Sanjung, "")
                    If Trim(Mid(mSangbyung, 6, 4)) = "000" Then
                        mSangbyung = Left(mSangbyung, 5)
                    End If
                    If Len(mSangbyung) > 5 Then
                        ojyR.Danga = jkDangaSeek(mSangbyung, adR.jrR.Ymd, adR.jrR.Yuhyung, ojyR.Gu,
                                                 ojyR.Danga, ojyR.NotJumsu, ojyR.Myung, False, "", False, "", "1")
                    End If
                End If

            Case "50"
                ' Visits on or after 20200101 use the newer rules, and earlier dates fall to the
                ' Else branch. The shared lookup after End If runs for both.
                If Trim(adR.jrR.Ymd) >= "20200101" Then '실전*****
                    Select Case adR.swR.Nai
                        Case 1
                            ojyR.Sanjung(6) = "1"
                    End Select
                    ' Position 8 is tested before position 9, so when both are "1" Sanjung(8)
                    ' becomes "2".
                    If ojyR.autoSuga = True Then
                        If Mid(adR.jrR.jrEtc7, 8, 1) = "1" Then '방문
                            ojyR.Sanjung(8) = "2"
                        ElseIf Mid(adR.jrR.jrEtc7, 9, 1) = "1" Then '재진
                            ojyR.Sanjung(8) = "4"
                        End If
                    End If
                Else
                    Select Case adR.swR.Nai
                        Case 1
                            ojyR.Sanjung(6) = "1"
                        Case 2, 3
                            ojyR.Sanjung(6) = "6"
                        Case 7
                            ojyR.Sanjung(6) = "4"
                    End Select

                    ' The Ghyn code "5" replaces only an explicit "0", not a blank or any other
                    ' value.
                    If UCase(adR.swR.Ghyn) = "Y" And Trim(ojyR.Sanjung(7)) = "0" Then
                        ojyR.Sanjung(7) = "5"
                    End If
                End If

                ' Builds and trims the key the same way as the other cases.
                Dim mSangbyung As String
                mSangbyung = Join(ojyR.Sanjung, "")
                If Trim(Mid(mSangbyung, 6, 4)) = "000" Then
                    mSangbyung = Left(mSangbyung, 5)
                End If
                If Len(mSangbyung) > 5 Then
                    ojyR.Danga = jkDangaSeek(mSangbyung, adR.jrR.Ymd, adR.jrR.Yuhyung, ojyR.Gu,
                                             ojyR.Danga, ojyR.NotJumsu, ojyR.Myung, False, "", False, "", "1")
                End If

            Case "72"

                ' Sw22 "1" takes priority over the Nai mapping, so such records always get "C".
                If Trim(adR.swR.Sw22) = "1" Then
                    ojyR.Sanjung(6) = "C"
                Else
                    Select Case adR.swR.Nai
                        Case 1
                            ojyR.Sanjung(6) = "A"
                        Case 2, 3
                            ojyR.Sanjung(6) = "B"
                    End Select
                End If
                'chojae = 3,5,6,4,G면 1
                Select Case UCase(Chojae)
                    ' This runs before the Ghyn test below, so a Chojae "1" keeps Sanjung(7) from
                    ' becoming "5".
                    Case "3", "5", "4", "6", "G"
                        ojyR.Sanjung(7) = "1"
                End Select

                If UCase(adR.swR.Ghyn) = "Y" And Trim(ojyR.Sanjung(7)) = "0" Then
                    ojyR.Sanjung(7) = "5"
                End If

                Dim mSangbyung As String = Join(ojyR.Sanjung, "")

                If Trim(Mid(mSangbyung, 6, 4)) = "000" Then
                    mSangbyung = Left(mSangbyung, 5)
                End If
                If Len(mSangbyung) > 5 Then
                    ojyR.Danga = jkDangaSeek(mSangbyung, adR.jrR.Ymd, adR.jrR.Yuhyung, ojyR.Gu,
                                             ojyR.Danga, ojyR.NotJumsu, ojyR.Myung, False, "", False, "", "1")
                End If

        End Select

    End Sub

    '=====================================================================================
    Private Sub machuiCalculateCheck(ByRef adR As ixdeRelStructure.clsCalculateStructure.calculateDateRecord,
                                     ByRef ojyR As ixdeRelStructure.clsCalculateStructure.jyRecord)
        ' mChk starts False. It records whether any age or time surcharge was applied, so that the
        ' maChk fallback applies only when none was.
        Dim mChk As Boolean
        Dim mDs As Double = 0

        ' Only mCode "11" with Gasan "2" is processed, and every other record is left as it is.
        If Trim(ojyR.mCode) = "11" And Trim(ojyR.Gasan) = "2" Then
            mDs = 0
            ' Only the first matching age rule applies. Nai 1 with Sw22 "1" is tested before the
            ' wider 1 to 4 range, so it gets KiYs(40) rather than KiYs(41).
            If adR.swR.Nai = 1 And Trim(adR.swR.Sw22) = "1" And Trim(ojyR.naiChk) = "Y" Then
                ' Each surcharge is taken from the original Danga, because Danga is updated only
                ' once at the end. Surcharges therefore add rather than compound: on 1000 with 30%
                ' and 30%, mDs is 600 before RoundD, not 690.
                mDs += RoundD(ojyR.Danga * (adR.kbysR.KiYs(40) / 100), 2, False, "")
                ojyR.Sanjung(6) = "1"
                mChk = True
            ElseIf adR.swR.Nai >= 1 And adR.swR.Nai < 5 And Trim(ojyR.naiChk) = "Y" Then
                mDs += RoundD(ojyR.Danga * (adR.kbysR.KiYs(41) / 100), 2, False, "")
                ojyR.Sanjung(6) = "3"
                mChk = True
            ElseIf adR.swR.Nai = 7 And Trim(ojyR.naiChk) = "Y" And Trim(ojyR.noinChk) = "Y" Then
                mDs += RoundD(ojyR.Danga * (adR.kbysR.KiYs(42) / 100), 2, False, "")
                ojyR.Sanjung(6) = "4"
                mChk = True
            End If

            ' From 20081001 the holiday test uses Jy7 and the night test uses only Simya. Earlier
            ' dates use ghChk and smChk together with the Weibgu and Chojae combinations.
            If Trim(adR.jrR.Ymd) >= "20081001" Then
                If UCase(Trim(adR.swR.Ghyn)) = "Y" And Trim(ojyR.Jy7) = "1" Then
                    mDs += RoundD(ojyR.Danga * (adR.kbysR.KiYs(45) / 100), 2, False, "")
                    ojyR.Sanjung(7) = "5"
                    mChk = True
                ElseIf UCase(Trim(ojyR.Simya)) = "Y" Or UCase(Trim(ojyR.Simya)) = "S" Then
                    mDs += RoundD(ojyR.Danga * (adR.kbysR.KiYs(46) / 100), 2, False, "")
                    ojyR.Sanjung(7) = "1"
                    mChk = True
                End If
            Else
                If Trim(adR.swR.Ghyn) = "Y" And Trim(ojyR.ghChk) = "Y" Then
                    mDs += RoundD(ojyR.Danga * (adR.kbysR.KiYs(43) / 100), 2, False, "")
                    ojyR.Sanjung(7) = "5"
                    mChk = True
                ElseIf Trim(adR.swR.Ghyn) <> "Y" And Trim(ojyR.smChk) = "Y" _
                AndAlso (Trim(adR.jrR.Weibgu) = "1" And Trim(adR.jrR.Chojae) = "2" _
                    Or Trim(adR.jrR.Weibgu) = "2" And (Trim(adR.jrR.Chojae) = "3" Or Trim(adR.jrR.Chojae) = "4") _
                    Or UCase(Trim(ojyR.Simya)) = "Y" _
                    Or UCase(Trim(ojyR.Simya)) = "S") Then
                    mDs += RoundD(ojyR.Danga * (adR.kbysR.KiYs(44) / 100), 2, False, "")
                    ojyR.Sanjung(7) = "1"
                    mChk = True
                End If
            End If

            ' This fallback is based on Kumak, not Danga, and applies only when no age or time
            ' surcharge was added.
            If Trim(ojyR.maChk) = "Y" And mChk = False Then
                mDs += RoundD(ojyR.Kumak * (adR.kbysR.KiYs(60) / 100), 2, False, "")
                mChk = True
            End If

            ' AddPct takes priority, so MinusPct is used only when AddPct is zero or negative.
            If ojyR.AddPct > 0 Then
                mDs += RoundD(ojyR.Danga * (ojyR.AddPct / 100), 2, False, "")
            ElseIf ojyR.MinusPct > 0 Then
                mDs -= RoundD(ojyR.Danga * (ojyR.MinusPct / 100), 2, False, "")
            End If
            ' All collected amounts are applied in a single step, which keeps each percentage
            ' based on the original price.
            ojyR.Danga += mDs
        End If
    End Sub

    '=====================================================================================
    Private Sub machuiCalculateCheck20160101(ByRef adR As ixdeRelStructure.clsCalculateStructure.calculateDateRecord,
                                             ByRef ojyR As ixdeRelStructure.clsCalculateStructure.jyRecord)
        Dim mDs As Double = 0

        ' Uses the same gating and age rules as machuiCalculateCheck, but it writes codes only.
        ' The price change comes from the lookup key, not from KiYs percentages.
        If Trim(ojyR.mCode) = "11" And Trim(ojyR.Gasan) = "2" Then
            mDs = 0
            If adR.swR.Nai = 1 And Trim(adR.swR.Sw22) = "1" And Trim(ojyR.naiChk) = "Y" Then
                ojyR.Sanjung(6) = "1"
            ElseIf adR.swR.Nai >= 1 And adR.swR.Nai < 5 And Trim(ojyR.naiChk) = "Y" Then
                ojyR.Sanjung(6) = "3"
            ElseIf adR.swR.Nai = 7 And Trim(ojyR.naiChk) = "Y" And Trim(ojyR.noinChk) = "Y" Then
                ojyR.Sanjung(6) = "4"
            End If

            ' When Jy6 and Jy37 are both "1", a second set of time codes applies: "2" for the base
            ' case, "4" for holiday and "3" for night, instead of "5" and "1".
            If Trim(ojyR.Jy6) = "1" And Trim(ojyR.Jy37) = "1" Then
                ojyR.Sanjung(7) = "2"
            End If

            If UCase(Trim(adR.swR.Ghyn)) = "Y" And Trim(ojyR.Jy7) = "1" Then
                If Trim(ojyR.Jy6) = "1" And Trim(ojyR.Jy37) = "1" Then
                    ojyR.Sanjung(7) = "4"
                Else
                    ojyR.Sanjung(7) = "5"
                End If
            ElseIf UCase(Trim(ojyR.Simya)) = "Y" Or UCase(Trim(ojyR.Simya)) = "S" Then
                If Trim(ojyR.Jy6) = "1" And Trim(ojyR.Jy37) = "1" Then
                    ojyR.Sanjung(7) = "3"
                Else
                    ojyR.Sanjung(7) = "1"
                End If
            End If

            Dim mSangbyung As String = Join(ojyR.Sanjung, "")
            If Trim(Mid(mSangbyung, 6, 4)) = "000" Then
                mSangbyung = Left(mSangbyung, 5)
            End If
            ' A lookup replaces Danga, and AddPct and MinusPct are then ignored. They apply only
            ' when the key stays at five characters.
            If Len(mSangbyung) > 5 Then
                ojyR.Danga = jkDangaSeek(mSangbyung, adR.jrR.Ymd, adR.jrR.Yuhyung, ojyR.Gu,
                                         ojyR.Danga, ojyR.NotJumsu, ojyR.Myung, False, "", False, "", "1")
            Else
                If ojyR.AddPct > 0 Then
                    mDs += ojyR.Danga * (ojyR.AddPct / 100)
                ElseIf ojyR.MinusPct > 0 Then
                    mDs -= ojyR.Danga * (ojyR.MinusPct / 100)
                End If
                ' Unlike the older routine, the percentage is rounded once as a total rather than
                ' term by term.
                ojyR.Danga += RoundD(mDs, 2, False, "")
            End If
        End If

    End Sub

End Class
