' Adjusts the price of one item record for a visit, and touches only items whose Gasan is "2". A
' percentage factor comes from AddPct or MinusPct. Then flag characters in the Sanjung array are
' set by the item's mCode group, the visit date in adR.jrR.Ymd, the Nai group, the night and
' holiday flags, and department rules. The flags are joined into a code. A code longer than five
' characters gets its price from jkDangaSeek; otherwise the existing Danga is scaled by the
' factor. Both records are passed ByRef, and the item record is changed in place.
Option Strict Off
Option Explicit On

Imports pelnodexModCommon
Imports ixdeRelStructure
Imports System.windows.forms

Partial Public Class clsCalculate

    ''' <summary>
    ''' Every date test compares Trim(Ymd) with an eight-digit literal as a string, which orders
    ''' correctly only when Ymd is also eight digits. Items whose Gasan is not "2" return with no
    ''' change.
    ''' </summary>
    Private Sub susulCalculateCheck20160101(ByRef adR As clsCalculateStructure.calculateDateRecord, ByRef ojyR As clsCalculateStructure.jyRecord)
        ' jung is a fraction: AddPct 20 gives 0.2 and MinusPct 10 gives -0.1. It is used only when
        ' no extended code survives to the lookup at the end.
        Dim jung As Double = 0
        Dim vTmp As String
        Dim vDanga1 As Double = 0
        Dim vDanga2 As Double = 0

        With ojyR
            If Trim(.Gasan) = "2" Then
                ' A blank Kwamok is filled from the visit record, because the department rules for
                ' "04", "07" and "08" further down test it.
                If Trim(.Kwamok) = "" Then
                    .Kwamok = Trim(adR.jrR.Kwamok)
                End If
                ' AddPct wins when both are positive. mCodes "22", "24" and "26" are not in this
                ' list, so jung stays 0 for them.
                Select Case Trim(.mCode)
                    Case "11", "12", "21", "25", "27", "28", "41"
                        If .AddPct > 0 Then
                            jung = jung + .AddPct / 100
                        ElseIf .MinusPct > 0 Then
                            jung = jung - .MinusPct / 100
                        End If
                End Select


                Select Case Trim(.mCode)
                    Case "11", "12"
                        ' Sanjung(7) starts at "2" when Jy6 and Jy37 are both "1". The holiday and
                        ' night rules below may replace it; if neither applies, the "2", or
                        ' whatever value was already there, stays.
                        If Trim(.Jy6) = "1" And Trim(.Jy37) = "1" Then
                            .Sanjung(7) = "2"
                        End If

                        '20170125
                        If UCase(Trim(adR.swR.Ghyn)) = "Y" And Trim(.Jy7) = "1" Then
                            ' Holiday with Jy7 takes precedence over night. For this group, Simya
                            ' "Y" and "S" are treated alike.
                            If Trim(.Jy6) = "1" And Trim(.Jy37) = "1" Then
                                .Sanjung(7) = "4"
                            Else
                                .Sanjung(7) = "5"
                            End If
                        ElseIf UCase(Trim(.Simya)) = "Y" Or UCase(Trim(.Simya)) = "S" Then
                            If Trim(.Jy6) = "1" And Trim(.Jy37) = "1" Then
                                .Sanjung(7) = "3"
                            Else
                                .Sanjung(7) = "1"
                            End If
                        End If

                        '기침
                        If (Trim(adR.jrR.Ymd) >= "20140801" And Trim(adR.jrR.Weibgu) = "1" And UCase(.naiChk) = "Y") Then
                            ' From 20140801, for Weibgu "1" with naiChk set, Nai groups 1 to 4 set
                            ' Sanjung(6). A prior "9" is kept distinct as "W" or "Z"; any other
                            ' value becomes "6" or "7". Nai 1 with Sw22 "1" takes the first pair.
                            Select Case adR.swR.Nai
                                Case 1 To 4
                                    If adR.swR.Nai = 1 And Trim(adR.swR.Sw22) = "1" Then
                                        If Trim(.Sanjung(6)) = "9" Then
                                            .Sanjung(6) = "W"
                                        Else
                                            .Sanjung(6) = "6"
                                        End If
                                    Else
                                        If Trim(.Sanjung(6)) = "9" Then
                                            .Sanjung(6) = "Z"
                                        Else
                                            .Sanjung(6) = "7"
                                        End If
                                    End If
                            End Select
                        End If

                    Case "21", "22", "24", "25", "26", "27", "28"

                        '2015.01.12 자궁질출혈은 장기요양급여(증  적용 X
                        If UCase(adR.swR.Sw1) = "Y" And Trim(adR.jrR.Ymd) >= "20150130" Then
                            ' With Sw1 "Y" from 20150130, Yongbup U, V or W takes a separate path.
                            ' The percentage factor and the Sanjung(6) and Sanjung(7) flags are
                            ' cleared, and Sanjung(8) is set from Yongbup. The price is then
                            ' looked up at once and the routine leaves with drgGubun "COP", so
                            ' none of the group rules below run for this item.
                            Select Case UCase(.Yongbup)
                                Case "U", "V", "W"
                                    jung = 0
                                    .Sanjung(6) = "0"
                                    .Sanjung(7) = "0"
                                    Select Case UCase(.Yongbup)
                                        Case "U"
                                            .Sanjung(8) = "0"
                                        Case "V"
                                            .Sanjung(8) = "4"
                                        Case "W"
                                            .Sanjung(8) = "1"
                                    End Select

                                    '산정특례가 없는경우 
                                    vTmp = Join(.Sanjung, "")
                                    ' Unlike the final step, this lookup runs even when the code
                                    ' has been cut back to five characters.
                                    If (Trim(Mid(vTmp, 6, 4)) = "000") Then
                                        vTmp = Left(vTmp, 5)
                                    End If

                                    .Danga = jkDangaSeek(vTmp, adR.jrR.Ymd, adR.jrR.Yuhyung, .Gu, .Danga, .NotJumsu, .Myung, False, "", False, "", "1")

                                    .drgGubun = "COP"
                                    Exit Sub
                            End Select
                        End If

                        If Trim(.Jy6) = "1" And Trim(.Jy37) = "1" Then
                            .Sanjung(7) = "2"
                        End If

                        '20170125
                        If UCase(Trim(adR.swR.Ghyn)) = "Y" And Trim(.Jy7) = "1" Then
                            ' Same holiday and night order as the "11"/"12" group, but Simya "S"
                            ' is handled apart in the next branch.
                            If Trim(.Jy6) = "1" And Trim(.Jy37) = "1" Then
                                .Sanjung(7) = "4"
                            Else
                                .Sanjung(7) = "5"
                            End If
                        ElseIf UCase(Trim(.Simya)) = "Y" Then
                            If Trim(.Jy6) = "1" And Trim(.Jy37) = "1" Then
                                .Sanjung(7) = "3"
                            Else
                                .Sanjung(7) = "1"
                            End If
                        ElseIf UCase(Trim(.Simya)) = "S" Then
                            ' From 20161101, mCode "25" or "28" with Simya "S" gets its own flags,
                            ' "7" or "6". Other codes, and earlier dates, fall back to the night
                            ' flags "3" or "1".
                            If Trim(adR.jrR.Ymd) >= "20161101" And (Trim(.mCode) = "25" Or Trim(.mCode) = "28") Then
                                If Trim(.Jy6) = "1" And Trim(.Jy37) = "1" Then
                                    .Sanjung(7) = "7"
                                Else
                                    .Sanjung(7) = "6"
                                End If
                            Else
                                If Trim(.Jy6) = "1" And Trim(.Jy37) = "1" Then
                                    .Sanjung(7) = "3"
                                Else
                                    .Sanjung(7) = "1"
                                End If
                            End If
                        End If

                        ' This sets "5" for mCode "27" with Age 35 or over. Later rules in this
                        ' group can still overwrite Sanjung(6).
                        If Trim(adR.jrR.Ymd) >= "20130215" And Trim(.mCode) = "27" And adR.jrR.Age >= 35 Then
                            .Sanjung(6) = "5"
                        End If

                        '로타바이러스
                        If Trim(adR.jrR.Ymd) >= "20161101" And Trim(adR.swR.Sw43) = "1" And Trim(.mCode) = "25" Then
                            ' The two rotavirus-related rules must run in this order. When Sw43
                            ' has already set "S" and Sw42 also holds, the result is "T"; Sw42
                            ' alone gives "R".
                            .Sanjung(6) = "S"
                        End If

                        If Trim(adR.jrR.Ymd) >= "20161101" And Trim(adR.swR.Sw42) = "1" And (Trim(.mCode) = "25" Or Trim(.mCode) = "28") Then
                            If UCase(.Sanjung(6)) = "S" Then
                                .Sanjung(6) = "T"
                            Else
                                .Sanjung(6) = "R"
                            End If

                        End If
                        ' Ilto is forced to at least 1. Yongbup "S", or an Ilto below 1, also sets
                        ' Sanjung(8) to "1".
                        If UCase(Trim(.Yongbup)) = "S" Then
                            .Sanjung(8) = "1"
                            .Ilto = 1
                        Else
                            If .Ilto < 1 Then
                                .Sanjung(8) = "1"
                                .Ilto = 1
                            End If
                        End If

                        ' The department rules apply only to five-character yCodes from 20090701.
                        ' Jy14 with Kwamok "04" gives "1", and Jy15 with Kwamok "07" gives "2".
                        ' Because of And/Or precedence, each Jy flag is paired with its own
                        ' Kwamok.
                        If Trim(adR.jrR.Ymd) >= "20090701" And Len(.yCode) = 5 And (Trim(.Jy14) = "1" And Trim(.Kwamok) = "04" Or Trim(.Jy15) = "1" And Trim(.Kwamok) = "07") Then
                            If Trim(.Jy14) = "1" And Trim(.Kwamok) = "04" Then
                                .Sanjung(6) = "1"
                                If Trim(adR.jrR.Weibgu) = "1" And UCase(adR.swR.Sw1) = "Y" And Trim(adR.jrR.Ymd) >= "20090701" Then
                                    ' For the "04" case with Weibgu "1" and Sw1 "Y", tKumak1 holds
                                    ' the price with the department flag minus the price without
                                    ' it. The code is the same except that the sixth character is
                                    ' "0" in the first lookup and Sanjung(6) in the second. For
                                    ' example, prices of 1500 and 1200 give 300.
                                    vTmp = Left(.yCode, 5) & "00" & .Sanjung(8) & .Sanjung(9)
                                    If (Trim(Mid(vTmp, 6, 4)) = "000") Then vTmp = Left(vTmp, 5)
                                    vDanga1 = jkDangaSeek(vTmp, adR.jrR.Ymd, adR.jrR.Yuhyung, .Gu, .Danga, "", "", False, "", False, "", "1")
                                    vTmp = Left(.yCode, 5) & .Sanjung(6) & "0" & .Sanjung(8) & .Sanjung(9)
                                    vDanga2 = jkDangaSeek(vTmp, adR.jrR.Ymd, adR.jrR.Yuhyung, .Gu, .Danga, "", "", False, "", False, "", "1")
                                    .tKumak1 = vDanga2 - vDanga1
                                End If
                            ElseIf Trim(.Jy15) = "1" And Trim(.Kwamok) = "07" Then
                                .Sanjung(6) = "2"
                            End If

                            '기침 
                            If (Trim(adR.jrR.Ymd) >= "20140801" And Trim(adR.jrR.Weibgu) = "1" And UCase(.naiChk) = "Y") Then
                                ' Inside the department branch, the Nai mapping keeps the
                                ' department flag: "1" becomes "U" or "X", and "2" becomes "V" or
                                ' "Y". Any other value becomes "6" or "7". Nai 1 with Sw22 "1"
                                ' takes the first of each pair.
                                Select Case adR.swR.Nai
                                    Case 1 To 4
                                        If adR.swR.Nai = 1 And Trim(adR.swR.Sw22) = "1" Then
                                            If Trim(.Sanjung(6)) = "1" Then
                                                .Sanjung(6) = "U"
                                            ElseIf Trim(.Sanjung(6)) = "2" Then
                                                .Sanjung(6) = "V"
                                            Else
                                                .Sanjung(6) = "6"
                                            End If
                                        Else
                                            If Trim(.Sanjung(6)) = "1" Then
                                                .Sanjung(6) = "X"
                                            ElseIf Trim(.Sanjung(6)) = "2" Then
                                                .Sanjung(6) = "Y"
                                            Else
                                                .Sanjung(6) = "7"
                                            End If
                                        End If
                                End Select
                            End If
                        ElseIf Trim(adR.jrR.Ymd) >= "20150401" And Len(.yCode) = 5 And (Trim(.Jy34) = "1" And Trim(.Kwamok) = "08") Then
                            ' From 20150401, Jy34 with Kwamok "08" sets "4", and no Nai mapping
                            ' follows in this branch.
                            .Sanjung(6) = "4"
                        Else
                            ' With no department flag, the same Nai mapping used for "11"/"12"
                            ' applies, keeping a prior "9" as "W" or "Z".
                            If (Trim(adR.jrR.Ymd) >= "20140801" And Trim(adR.jrR.Weibgu) = "1" And UCase(.naiChk) = "Y") Then
                                '20200519 수정
                                Select Case adR.swR.Nai
                                    Case 1 To 4
                                        If adR.swR.Nai = 1 And Trim(adR.swR.Sw22) = "1" Then
                                            If Trim(.Sanjung(6)) = "9" Then
                                                .Sanjung(6) = "W"
                                            Else
                                                .Sanjung(6) = "6"
                                            End If
                                        Else
                                            If Trim(.Sanjung(6)) = "9" Then
                                                .Sanjung(6) = "Z"
                                            Else
                                                .Sanjung(6) = "7"
                                            End If
                                        End If
                                End Select
                            End If
                        End If


                    Case "41"
                        ' Holiday and night flags follow the "11"/"12" rules. For Nai groups 1 to
                        ' 4, Sanjung(6) becomes "3" whenever Trim(naiChk) is exactly "Y", with no
                        ' date or Weibgu condition and no case folding.
                        If Trim(.Jy6) = "1" And Trim(.Jy37) = "1" Then
                            .Sanjung(7) = "2"
                        End If

                        '20170125
                        If UCase(Trim(adR.swR.Ghyn)) = "Y" And Trim(.Jy7) = "1" Then
                            If Trim(.Jy6) = "1" And Trim(.Jy37) = "1" Then
                                .Sanjung(7) = "4"
                            Else
                                .Sanjung(7) = "5"
                            End If
                        ElseIf UCase(Trim(.Simya)) = "Y" Or UCase(Trim(.Simya)) = "S" Then
                            If Trim(.Jy6) = "1" And Trim(.Jy37) = "1" Then
                                .Sanjung(7) = "3"
                            Else
                                .Sanjung(7) = "1"
                            End If
                        End If

                        If Trim(.naiChk) = "Y" Then
                            Select Case adR.swR.Nai
                                Case 1 To 4
                                    .Sanjung(6) = "3"
                            End Select
                        End If
                End Select

                ' The flags are joined into the code sent to the price lookup. When characters 6
                ' to 9 trim to "000", only the first five are kept. That makes the length test
                ' fail, so the percentage path is taken.
                vTmp = Join(.Sanjung, "")
                If (Trim(Mid(vTmp, 6, 4)) = "000") Then
                    vTmp = Left(vTmp, 5)
                End If

                ' An extended code replaces Danga with the looked-up price, and jung is ignored.
                ' Otherwise Danga 1000 with AddPct 20 becomes 1000 plus RoundD(200, 2, False, "").
                If Len(vTmp) > 5 Then
                    .Danga = jkDangaSeek(vTmp, adR.jrR.Ymd, adR.jrR.Yuhyung, .Gu, .Danga, .NotJumsu, .Myung, False, "", False, "", "1")
                Else
                    .Danga = .Danga + RoundD(.Danga * jung, 2, False, "")
                End If
            Else
                '급여
            End If
        End With

    End Sub

End Class
