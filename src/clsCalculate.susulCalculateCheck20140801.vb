' Adjusts a jyRecord's Sanjung code positions and its Danga, only when Gasan is "2", using visit
' data from the calculateDateRecord. It first collects a percentage from AddPct or MinusPct. It
' then sets Sanjung positions 6, 7 and 8 by mCode group, Ymd cut-off dates, Nai and flag fields,
' and joins Sanjung into a code. A code that collapses to five characters keeps the incoming Danga
' scaled by the percentage, and a longer code gets its Danga from jkDangaSeek. One path for the
' mCode 21 to 28 group prices at once and leaves before the shared final step.
Option Strict Off
Option Explicit On

Imports ixdeRel.modCalculate
Imports pelnodexModCommon.modCommon
Imports pelnodexRefInterface.refInterface
Imports pelnodexVarSetup.varSetup
Imports MySql.Data.MySqlClient
Imports pelnodexModels.modelDrug
Imports pelnodexModels.modelTables
Imports pelnodexModels.modelsBase
Imports pelnodexModels.modOldJaws
Imports ixdeRelStructure.clsCalculateStructure


Partial Public Class clsCalculate

    ''' <summary>
    ''' Both records are passed ByRef and updated in place; nothing happens unless Gasan trims to
    ''' "2".
    ''' </summary>
    Private Sub susulCalculateCheck20140801(ByRef adR As calculateDateRecord, ByRef ojyR As jyRecord)

        ' Holds a fraction, not a percent: AddPct 30 gives 0.3, MinusPct 10 gives -0.1. It is used
        ' only when the final code is five characters long.
        Dim addPct1 As Double = 0
        Dim yCode1 As String

        Dim nDanga2 As Double = 0, oDanga2 As Double = 0

        If Trim(ojyR.Gasan) = "2" Then
            ' A blank Kwamok is filled from adR.jrR.Kwamok, so the later Kwamok tests for "04",
            ' "07" and "08" have a value to compare.
            If Trim(ojyR.Kwamok) = "" Then ojyR.Kwamok = Trim(adR.jrR.Kwamok)
            Select Case Trim(ojyR.mCode)
                Case "11", "12", "21", "27", "28", "41"
                    ' AddPct takes precedence, and MinusPct counts only when AddPct is not
                    ' positive. For mCode 22, 24 and 26 the fraction stays zero.
                    If ojyR.AddPct > 0 Then
                        addPct1 = addPct1 + (ojyR.AddPct / 100)
                    ElseIf ojyR.MinusPct > 0 Then
                        addPct1 = addPct1 - (ojyR.MinusPct / 100)
                    End If
            End Select

            Select Case Trim(ojyR.mCode)
                Case "11", "12"
                    ' The order sets priority for Sanjung(7): Ghyn with Jy7 gives "5" even when
                    ' Simya is set, and "2" is reached only for mCode "12" with Jy6 and a positive
                    ' KiYs(184).
                    If UCase(Trim(adR.swR.Ghyn)) = "Y" And Trim(ojyR.Jy7) = "1" Then
                        ojyR.Sanjung(7) = "5"
                    ElseIf UCase(Trim(ojyR.Simya)) = "Y" Or UCase(Trim(ojyR.Simya)) = "S" Then
                        ojyR.Sanjung(7) = "1"
                    ElseIf Trim(ojyR.Jy6) = "1" And Trim(ojyR.mCode) = "12" And adR.Kbysr.KiYs(184) > 0 Then
                        ojyR.Sanjung(7) = "2"
                    End If

                    ' Ymd is compared as text, which orders correctly for eight-digit
                    ' year-month-day strings. From 20140801, with Weibgu "1" and naiChk "Y", Nai 1
                    ' to 4 rewrites Sanjung(6): an earlier "9" becomes "W" or "Z", and anything
                    ' else becomes "6" or "7". The first of each pair applies when Nai is 1 and
                    ' Sw22 is "1".
                    If Trim(adR.jrR.Ymd) >= "20140801" And Trim(adR.JrR.Weibgu) = "1" And UCase(ojyR.naiChk) = "Y" Then
                        Select Case adR.swR.Nai
                            Case 1, 2, 3, 4
                                If adR.swR.Nai = 1 And Trim(adR.swR.Sw22) = "1" Then
                                    If Trim(ojyR.Sanjung(6)) = "9" Then
                                        ojyR.Sanjung(6) = "W"
                                    Else
                                        ojyR.Sanjung(6) = "6"
                                    End If
                                Else
                                    If Trim(ojyR.Sanjung(6)) = "9" Then
                                        ojyR.Sanjung(6) = "Z"
                                    Else
                                        ojyR.Sanjung(6) = "7"
                                    End If
                                End If
                        End Select
                    End If

                Case "21", "22", "24", "26", "27", "28"
                    '20150131 : 모듈에서 처리. 그 이전일자는 그대로 유지.
                    If UCase(adR.swR.Sw1) = "Y" And Trim(adR.JrR.Ymd) >= "20150130" Then
                        ' When Sw1 is "Y" from 20150130 and Yongbup is U, V or W, the percentage
                        ' and Sanjung 6 and 7 are cleared and Sanjung(8) is set from Yongbup.
                        ' Danga is then looked up and drgGubun becomes "COP". Exit Sub skips every
                        ' later rule and the final pricing step.
                        Select Case UCase(ojyR.Yongbup)
                            Case "U", "V", "W"
                                addPct1 = 0
                                ojyR.Sanjung(6) = "0"
                                ojyR.Sanjung(7) = "0"
                                Select Case UCase(ojyR.Yongbup)
                                    Case "U" : ojyR.Sanjung(8) = "0"
                                    Case "V" : ojyR.Sanjung(8) = "4"
                                    Case "W" : ojyR.Sanjung(8) = "1"
                                End Select

                                ' Join concatenates the Sanjung elements. If characters 6 to 9
                                ' trim to "000", only the first five are kept; for example, an
                                ' eight-character join ending in "000" shrinks to its first five
                                ' characters.
                                yCode1 = Join(ojyR.Sanjung, "")
                                If Trim(Mid(yCode1, 6, 4)) = "000" Then yCode1 = Left(yCode1, 5)

                                ojyR.Danga = jkDangaSeek(yCode1, adR.JrR.Ymd, adR.JrR.Yuhyung, ojyR.Gu, ojyR.Danga, ojyR.NotJumsu, ojyR.Myung)
                                ojyR.drgGubun = "COP"
                                Exit Sub
                        End Select
                    End If

                    If UCase(Trim(adR.swR.Ghyn)) = "Y" And Trim(ojyR.Jy7) = "1" Then
                        ojyR.Sanjung(7) = "5"
                    ElseIf UCase(Trim(ojyR.Simya)) = "Y" Or UCase(Trim(ojyR.Simya)) = "S" Then
                        ojyR.Sanjung(7) = "1"
                    End If

                    ' For mCode "27" from 20130215 with Age 35 or over, Sanjung(6) becomes "5".
                    ' Later branches can still overwrite it; for example, the Nai rule in the
                    ' final Else turns "5" into "6" or "7".
                    If Trim(adR.JrR.Ymd) >= "20130215" And Trim(ojyR.mCode) = "27" And adR.JrR.Age >= 35 Then
                        ojyR.Sanjung(6) = "5"
                    End If

                    ' Yongbup "S", or an Ilto below 1, forces both Sanjung(8) and Ilto to 1. The
                    ' integer is stored as text because Option Strict is Off.
                    If UCase(Trim(ojyR.Yongbup)) = "S" Then
                        ojyR.Sanjung(8) = 1
                        ojyR.Ilto = 1
                    ElseIf ojyR.Ilto < 1 Then
                        ojyR.Sanjung(8) = 1
                        ojyR.Ilto = 1
                    End If

                    '2009년 7월부터.. 보험자부담률부분 계산
                    If Trim(adR.JrR.Ymd) >= "20090701" And Len(ojyR.yCode) = 5 And _
                        ((Trim(ojyR.Jy14) = "1" And Trim(ojyR.Kwamok) = "04") Or (Trim(ojyR.Jy15) = "1" And Trim(ojyR.Kwamok) = "07")) Then

                        ' This branch needs Ymd from 20090701, a five-character yCode, and either
                        ' Jy14 with Kwamok "04" or Jy15 with Kwamok "07". The first pair sets
                        ' Sanjung(6) to "1", the second to "2".
                        If Trim(ojyR.Jy14) = "1" And Trim(ojyR.Kwamok) = "04" Then
                            ojyR.Sanjung(6) = "1"
                            If Trim(adR.JrR.Weibgu) = "1" And UCase(adR.swR.Sw1) = "Y" And Trim(adR.JrR.Ymd) >= "20090701" Then
                                ' tKumak1 is the price difference caused by Sanjung(6). The first
                                ' lookup uses "00" in positions 6 and 7, and the second uses
                                ' Sanjung(6) followed by "0"; both keep Sanjung 8 and 9. Only the
                                ' first code is shortened when its suffix is "000".
                                yCode1 = Left(ojyR.yCode, 5) & "00" & ojyR.Sanjung(8) & ojyR.Sanjung(9)
                                If Trim(Mid(yCode1, 6, 4)) = "000" Then yCode1 = Left(yCode1, 5)

                                oDanga2 = jkDangaSeek(yCode1, adR.JrR.Ymd, adR.JrR.Yuhyung, ojyR.Gu, ojyR.Danga)
                                yCode1 = Left(ojyR.yCode, 5) & ojyR.Sanjung(6) & "0" & ojyR.Sanjung(8) & ojyR.Sanjung(9)
                                nDanga2 = jkDangaSeek(yCode1, adR.JrR.Ymd, adR.JrR.Yuhyung, ojyR.Gu, ojyR.Danga)

                                ojyR.tKumak1 = nDanga2 - oDanga2

                            End If

                        ElseIf Trim(ojyR.Jy15) = "1" And Trim(ojyR.Kwamok) = "07" Then
                            ojyR.Sanjung(6) = "2"
                        End If

                        ' This is the same Nai rule as above, except that "1" maps to "U" or "X"
                        ' and "2" maps to "V" or "Y".
                        If Trim(adR.JrR.Ymd) >= "20140801" And Trim(adR.JrR.Weibgu) = "1" And UCase(ojyR.naiChk) = "Y" Then
                            Select Case adR.swR.Nai
                                Case 1, 2, 3, 4
                                    If adR.swR.Nai = 1 And Trim(adR.swR.Sw22) = "1" Then
                                        If Trim(ojyR.Sanjung(6)) = "1" Then
                                            ojyR.Sanjung(6) = "U"
                                        ElseIf Trim(ojyR.Sanjung(6)) = "2" Then
                                            ojyR.Sanjung(6) = "V"
                                        Else
                                            ojyR.Sanjung(6) = "6"
                                        End If
                                    Else
                                        If Trim(ojyR.Sanjung(6)) = "1" Then
                                            ojyR.Sanjung(6) = "X"
                                        ElseIf Trim(ojyR.Sanjung(6)) = "2" Then
                                            ojyR.Sanjung(6) = "Y"
                                        Else
                                            ojyR.Sanjung(6) = "7"
                                        End If
                                    End If
                            End Select
                        End If

                    ElseIf Trim(adR.JrR.Ymd) >= "20150401" And Len(ojyR.yCode) = 5 And _
                        (Trim(ojyR.Jy34) = "1" And Trim(ojyR.Kwamok) = "08") Then
                        ' From 20150401, Jy34 with Kwamok "08" sets "4" and skips the Nai rule. It
                        ' is reached only when the Jy14/Jy15 test fails.
                        ojyR.Sanjung(6) = "4"

                    Else
                        If Trim(adR.JrR.Ymd) >= "20140801" And Trim(adR.JrR.Weibgu) = "1" And UCase(ojyR.naiChk) = "Y" Then
                            Select Case adR.swR.Nai
                                Case 1, 2, 3, 4
                                    If adR.swR.Nai = 1 And Trim(adR.swR.Sw22) = "1" Then
                                        If Trim(ojyR.Sanjung(6)) = "9" Then
                                            ojyR.Sanjung(6) = "W"
                                        Else
                                            ojyR.Sanjung(6) = "6"
                                        End If
                                    Else
                                        If Trim(ojyR.Sanjung(6)) = "9" Then
                                            ojyR.Sanjung(6) = "Z"
                                        Else
                                            ojyR.Sanjung(6) = "7"
                                        End If
                                    End If
                            End Select
                        End If
                    End If

                Case "41"

                    If UCase(Trim(adR.swR.Ghyn)) = "Y" And Trim(ojyR.Jy7) = "1" Then
                        ojyR.Sanjung(7) = "5"
                    ElseIf UCase(Trim(ojyR.Simya)) = "Y" Or UCase(Trim(ojyR.Simya)) = "S" Then
                        ojyR.Sanjung(7) = "1"
                    End If

                    ' Unlike the other branches, naiChk is trimmed but not upper-cased here, and
                    ' neither Ymd nor Weibgu is checked. Nai 1 to 4 gives Sanjung(6) the value
                    ' "3".
                    If Trim(ojyR.naiChk) = "Y" Then
                        Select Case adR.swR.Nai
                            Case 1, 2, 3, 4
                                ojyR.Sanjung(6) = "3"
                        End Select
                    End If

            End Select

            yCode1 = Join(ojyR.Sanjung, "")
            If Trim(Mid(yCode1, 6, 4)) = "000" Then yCode1 = Left(yCode1, 5)

            ' This is the final pricing for every path that did not exit early. For example, Danga
            ' 1000 with AddPct 30 and a five-character code becomes 1000 + RoundD(300, 2). A
            ' longer code replaces Danga with the jkDangaSeek result and ignores addPct1.
            If Len(yCode1) = 5 Then
                ojyR.Danga = ojyR.Danga + RoundD(ojyR.Danga * addPct1, 2)
            Else
                ojyR.Danga = jkDangaSeek(yCode1, adR.JrR.Ymd, adR.JrR.Yuhyung, _
                                        ojyR.Gu, ojyR.Danga,
                                        ojyR.NotJumsu, ojyR.Myung)
            End If
        End If

    End Sub


End Class
