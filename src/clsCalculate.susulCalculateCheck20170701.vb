' Applies the surcharge step to one line item (ojyR) of a calculation record (adR), but only when
' the item's Gasan flag is "2". It works out a percentage adjustment and fills the modifier slots
' Sanjung(6), Sanjung(7) and Sanjung(8) from the item's flags, the record's switches (adR.swR),
' the visit date and the shared WSREC settings. The item's mCode picks one of three rule sets, and
' within each set the visit date, compared as an eight-digit yyyymmdd string, decides which newer
' codes apply. At the end the Sanjung elements are joined into the item's new yCode: a code longer
' than five characters is priced through jkDangaSeek, while a five-character code keeps its Danga
' scaled by the percentage. The emergency path for Yongbup U, V or W builds its code and exits
' early, skipping that final pricing.
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon

Partial Public Class clsCalculate


    ''' <summary>
    ''' ojyR is passed ByRef and changed in place, so Kwamok, mCode, Sanjung, Ilto, Danga, tKumak1,
    ''' drgGubun and yCode can all be rewritten for the caller. Items whose Gasan is not "2" pass
    ''' through untouched.
    ''' </summary>
    Private Sub susulCalculateCheck20170701(ByRef adR As calculateDateRecord, ByRef ojyR As jyRecord)
        ' Fractional price adjustment, used only when the final code stays five characters long.
        ' It stays 0 for mCodes outside the first Select and is reset to 0 on the emergency path.
        Dim dIlto As Double = 0
        Dim sCode As String
        Dim sauIlung As Double = 0
        Dim sauTot As Double = 0
        If Trim(ojyR.Gasan) = "2" Then '급여 가산
            ' A blank item department is filled from the record's department, so the Kwamok checks
            ' below (04, 07, 08, 06) test a real value.
            If Trim(ojyR.Kwamok) = "" Then
                ojyR.Kwamok = Trim(adR.jrR.Kwamok)
            End If
            ' Only these mCodes get a percentage; 22, 24, 26 and 51 reach the code rules below
            ' with dIlto still 0.
            Select Case Trim(ojyR.mCode)
                Case "11", "12", "21", "25", "27", "28", "41"
                    ' Only one of the two applies: a positive AddPct wins, and MinusPct is read
                    ' only when AddPct is zero or less. Example: AddPct 30 gives dIlto 0.3; AddPct
                    ' 0 with MinusPct 20 gives -0.2.
                    If ojyR.AddPct > 0 Then
                        dIlto += ojyR.AddPct / 100 '가산율
                    ElseIf ojyR.MinusPct > 0 Then
                        dIlto -= ojyR.MinusPct / 100 '감산율
                    End If
            End Select
            ' Each branch below sets Sanjung(7) first, then Sanjung(6) and in some cases
            ' Sanjung(8). Later assignments overwrite earlier ones, so the order of the checks is
            ' the priority order.
            Select Case Trim(ojyR.mCode)
                Case "11", "12"
                    ' This value is only a default; it survives only when neither the Ghyn/Jy7
                    ' test nor the Simya test below matches.
                    If Trim(ojyR.Jy6) = "1" And Trim(ojyR.Jy37) = "1" Then
                        ojyR.Sanjung(7) = "2"
                    End If
                    ' Ghyn with Jy7 takes precedence over Simya: when both hold, the Ghyn result
                    ' (4, 5 or M) is kept and Simya is not examined.
                    If UCase(Trim(adR.swR.Ghyn)) = "Y" And Trim(ojyR.Jy7) = "1" Then
                        If Trim(ojyR.Jy6) = "1" And Trim(ojyR.Jy37) = "1" Then
                            ojyR.Sanjung(7) = "4"
                        Else
                            ' When Local is "M" and HanLocalYn is False, visits from 20250101
                            ' onward get the letters M (here) or L (for Simya) instead of the
                            ' digits 5 and 1. The Jy6/Jy37 pair still takes priority and keeps 4
                            ' or 3.
                            If UCase(WSREC.Local) = "M" And WSREC.HanLocalYn = False Then
                                If Trim(adR.jrR.Ymd) >= "20250101" Then
                                    ojyR.Sanjung(7) = "M"
                                Else
                                    ojyR.Sanjung(7) = "5"
                                End If
                            Else
                                ojyR.Sanjung(7) = "5"
                            End If
                        End If
                    ElseIf UCase(Trim(ojyR.Simya)) = "Y" Or UCase(Trim(ojyR.Simya)) = "S" Then
                        If Trim(ojyR.Jy6) = "1" And Trim(ojyR.Jy37) = "1" Then
                            ojyR.Sanjung(7) = "3"
                        Else
                            If UCase(WSREC.Local) = "M" And WSREC.HanLocalYn = False Then
                                If Trim(adR.jrR.Ymd) >= "20250101" Then
                                    ojyR.Sanjung(7) = "L"
                                Else
                                    ojyR.Sanjung(7) = "1"
                                End If
                            Else
                                ojyR.Sanjung(7) = "1"
                            End If
                        End If
                    End If
                    ' Ymd is compared as text, which orders correctly only while it holds an
                    ' eight-digit yyyymmdd string.
                    If (Trim(adR.jrR.Ymd) >= "20140801" And Trim(adR.jrR.Weibgu) = "1" And UCase(ojyR.naiChk) = "Y") Then
                        If Trim(adR.swR.Sw22) = "1" Then
                            ' A Sanjung(6) that already holds "9" is mapped to its own letter (W,
                            ' Q or M) so that mark is kept in combination; any other value is
                            ' replaced by 6, A or B.
                            If Trim(ojyR.Sanjung(6)) = "9" Then
                                ojyR.Sanjung(6) = "W"
                            Else
                                ojyR.Sanjung(6) = "6"
                            End If
                        Else
                            ' Nai values other than 1, 2 or 3 match no case and leave Sanjung(6)
                            ' as it was.
                            Select Case adR.swR.Nai
                                Case 1
                                    If Trim(ojyR.Sanjung(6)) = "9" Then
                                        ojyR.Sanjung(6) = "Q"
                                    Else
                                        ojyR.Sanjung(6) = "A"
                                    End If
                                Case 2, 3
                                    If Trim(ojyR.Sanjung(6)) = "9" Then
                                        ojyR.Sanjung(6) = "M"
                                    Else
                                        ojyR.Sanjung(6) = "B"
                                    End If
                            End Select
                        End If
                    End If
                ' mCode 51 is listed here too, so a code already at 51 follows the same rules as
                ' the others in this group.
                Case "21", "22", "24", "25", "26", "27", "28", "51"
                    ' The outer Select has already chosen this branch, so the rewrite to 51 only
                    ' affects later tests in this branch that check for mCode 51, such as the
                    ' Sanjung(8) and age rules further down.
                    If Trim(adR.jrR.Ymd) >= "20250101" Then
                        If Trim(ojyR.AgeDanwi) = "1" Then
                            ojyR.mCode = "51"
                        End If
                    End If
                    ' Emergency copay path: Yongbup U, V and W set Ilto to 1, 0.7 and 0.5 and drop
                    ' any percentage adjustment. The item is then finished here without reaching
                    ' the common pricing at the end.
                    If UCase(adR.swR.Sw1) = "Y" And Trim(adR.jrR.Ymd) >= "20150130" Then
                        Select Case UCase(ojyR.Yongbup)
                            Case "U", "V", "W"
                                '응급환자 본인부담금
                                dIlto = 0
                                Select Case UCase(ojyR.Yongbup)
                                    Case "U"
                                        ojyR.Ilto = 1
                                    Case "V"
                                        ojyR.Ilto = 0.7
                                    Case "W"
                                        ojyR.Ilto = 0.5
                                End Select
                                ' For a five-character code with Jy14 set in department 04, the
                                ' copay share is folded into the price instead: Sanjung(8) records
                                ' the U, V or W choice as 0, 4 or 1, and Ilto goes back to 1.
                                If Len(ojyR.yCode) = 5 And (Trim(ojyR.Jy14) = "1" And Trim(ojyR.Kwamok) = "04") Then
                                    Select Case UCase(ojyR.Yongbup)
                                        Case "U"
                                            ojyR.Sanjung(8) = "0"
                                        Case "V"
                                            ojyR.Sanjung(8) = "4"
                                        Case "W"
                                            ojyR.Sanjung(8) = "1"
                                    End Select
                                    ojyR.Sanjung(6) = "1"
                                    sCode = Left(ojyR.yCode, 5)
                                    ' The first lookup uses the base code with "00" in the sixth
                                    ' and seventh places, without the Sanjung(6) mark. The second
                                    ' lookup uses Sanjung(6) = "1", and the difference between the
                                    ' two becomes Danga.
                                    sCode = sCode & "00" & ojyR.Sanjung(8) & ojyR.Sanjung(9)
                                    ' When characters six to nine trim to "000", the code is cut
                                    ' back to its five-character base, so the lookup is made on
                                    ' the plain code.
                                    If Trim(Mid(sCode, 6, 4)) = "000" Then
                                        sCode = Left(sCode, 5)
                                    End If
                                    '전체
                                    sauIlung = jkDangaSeek(sCode, adR.jrR.Ymd, adR.jrR.Yuhyung, ojyR.Gu, ojyR.Danga, "", "", False, "", False, "", "1")
                                    '본인부담 제외
                                    sCode = Left(ojyR.yCode, 5)
                                    sCode = sCode & ojyR.Sanjung(6) & "0" & ojyR.Sanjung(8) & ojyR.Sanjung(9)
                                    sauTot = jkDangaSeek(sCode, adR.jrR.Ymd, adR.jrR.Yuhyung, ojyR.Gu, ojyR.Danga, "", "", False, "", False, "", "1")
                                    ' Example: if the marked code prices at 15000 and the base
                                    ' code at 10000, Danga becomes 5000.
                                    ojyR.Danga = sauTot - sauIlung
                                    ojyR.Ilto = 1
                                End If
                                ' Whether or not the prices were recomputed, yCode is rebuilt from
                                ' all Sanjung elements and shortened the same way as at the end of
                                ' the method.
                                sCode = Join(ojyR.Sanjung, "")
                                If Trim(Mid(sCode, 6, 4)) = "000" Then
                                    sCode = Left(sCode, 5)
                                End If
                                ojyR.drgGubun = "COP"
                                ojyR.yCode = sCode
                                ' Returning here skips the final jkDangaSeek call, so the Danga
                                ' set above, or the original Danga, is kept as it is.
                                Exit Sub
                        End Select
                    End If
                    If Trim(ojyR.Jy6) = "1" And Trim(ojyR.Jy37) = "1" Then
                        ojyR.Sanjung(7) = "2"
                    End If
                    If UCase(Trim(adR.swR.Ghyn)) = "Y" And Trim(ojyR.Jy7) = "1" Then
                        If Trim(ojyR.Jy6) = "1" And Trim(ojyR.Jy37) = "1" Then
                            ojyR.Sanjung(7) = "4"
                        Else
                            If UCase(WSREC.Local) = "M" And WSREC.HanLocalYn = False Then
                                If Trim(adR.jrR.Ymd) >= "20250101" Then
                                    ojyR.Sanjung(7) = "M"
                                Else
                                    ojyR.Sanjung(7) = "5"
                                End If
                            Else
                                ojyR.Sanjung(7) = "5"
                            End If
                        End If
                    ElseIf UCase(Trim(ojyR.Simya)) = "Y" Then
                        If Trim(ojyR.Jy6) = "1" And Trim(ojyR.Jy37) = "1" Then
                            ojyR.Sanjung(7) = "3"
                        Else
                            If UCase(WSREC.Local) = "M" And WSREC.HanLocalYn = False Then
                                If Trim(adR.jrR.Ymd) >= "20250101" Then
                                    ojyR.Sanjung(7) = "L"
                                Else
                                    ojyR.Sanjung(7) = "1"
                                End If
                            Else
                                ojyR.Sanjung(7) = "1"
                            End If
                        End If
                    ElseIf UCase(Trim(ojyR.Simya)) = "S" Then
                        ' Night code S differs from Y only here: from 20161101, mCodes 25 and 28
                        ' get 7 or 6 instead of 3, 1 or L.
                        If Trim(adR.jrR.Ymd) >= "20161101" And (Trim(ojyR.mCode) = "25" Or Trim(ojyR.mCode) = "28") Then
                            If Trim(ojyR.Jy6) = "1" And Trim(ojyR.Jy37) = "1" Then
                                ojyR.Sanjung(7) = "7"     '2016.11.01 실 1종 야간 = "7"
                            Else
                                ojyR.Sanjung(7) = "6"     '2016.11.01 가산 3종에서 "6"으로 수정
                            End If
                        Else
                            If Trim(ojyR.Jy6) = "1" And Trim(ojyR.Jy37) = "1" Then
                                ojyR.Sanjung(7) = "3"
                            Else
                                If UCase(WSREC.Local) = "M" And WSREC.HanLocalYn = False Then
                                    If Trim(adR.jrR.Ymd) >= "20250101" Then
                                        ojyR.Sanjung(7) = "L"
                                    Else
                                        ojyR.Sanjung(7) = "1"
                                    End If
                                Else
                                    ojyR.Sanjung(7) = "1"
                                End If
                            End If
                        End If
                    ElseIf Trim(WSREC.Local) <> "M" And Trim(adR.jrR.Weibgu) = "2" And Trim(ojyR.satChk) = "1" _
                        AndAlso (UCase(adR.swR.Ghyn) = "Y" Or Weekday(CDate(Format(myVal(adR.jrR.Ymd), "0000-00-00"))) = 7 _
                        Or UCase(adR.jrR.Chojae) = "3" Or UCase(adR.jrR.Chojae) = "4" _
                        Or UCase(adR.jrR.Chojae) = "C" Or UCase(adR.jrR.Chojae) = "G") Then
                        ' Reached only when neither the Ghyn/Jy7 test nor a Simya test matched. It
                        ' needs Local other than "M", Weibgu "2" and satChk "1", plus one of
                        ' these: Ghyn is Y, Chojae is 3, 4, C or G, or the visit falls on a
                        ' Saturday. Weekday returns 7 for Saturday with the default Sunday-first
                        ' week. Ymd becomes a date by formatting its number as 0000-00-00, so it
                        ' must hold eight digits.
                        ojyR.Sanjung(7) = "8"
                    End If
                    ' From 20130215, mCode 27 for a patient aged 35 or over gets 5 in Sanjung(6);
                    ' the rules below may still overwrite it.
                    If Trim(adR.jrR.Ymd) >= "20130215" And Trim(ojyR.mCode) = "27" And adR.jrR.Age >= 35 Then
                        ojyR.Sanjung(6) = "5"
                    End If
                    If Trim(adR.jrR.Ymd) >= "20161101" And Trim(adR.swR.Sw43) = "1" And Trim(ojyR.mCode) = "25" Then
                        ojyR.Sanjung(6) = "S"
                    End If
                    ' This rule must run after the Sw43 rule: an S set there combines with Sw42
                    ' into T, while Sw42 alone gives R.
                    If Trim(adR.jrR.Ymd) >= "20161101" And Trim(adR.swR.Sw42) = "1" And (Trim(ojyR.mCode) = "25" Or Trim(ojyR.mCode) = "28") Then
                        If UCase(ojyR.Sanjung(6)) = "S" Then
                            ojyR.Sanjung(6) = "T"
                        Else
                            ojyR.Sanjung(6) = "R"
                        End If
                    End If
                    '골절 등에서 본인부담율 100%이면 세번째 본인부담코드 '1'로 수정
                    If UCase(Trim(ojyR.Yongbup)) = "S" Or (ojyR.Ilto < 1 AndAlso UCase(ojyR.Yongbup) <> "EX") Then
                        If Trim(ojyR.mCode) = "51" AndAlso Trim(adR.jrR.Ymd) >= "20210201" Then
                            ojyR.Sanjung(8) = 1
                        Else
                            ojyR.Sanjung(8) = 1
                        End If
                        ojyR.Ilto = 1
                    End If
                    ' From 20090701, a five-character code with Jy14 in department 04 or Jy15 in
                    ' department 07 gets Sanjung(6) set to 1 or 2. All other items go to the Else
                    ' chain, which tries Jy34/08, then Neuro/06, then the age rule, and applies
                    ' only the first match.
                    If Trim(adR.jrR.Ymd) >= "20090701" And Len(ojyR.yCode) = 5 _
                        And ((Trim(ojyR.Jy14) = "1" And Trim(ojyR.Kwamok) = "04") Or (Trim(ojyR.Jy15) = "1" And Trim(ojyR.Kwamok) = "07")) Then
                        If Trim(ojyR.Jy14) = "1" And Trim(ojyR.Kwamok) = "04" Then
                            ojyR.Sanjung(6) = "1"
                            ' For Weibgu 1 with Sw1 Y, the price difference between the code
                            ' carrying Sanjung(6) and the base code is built as on the emergency
                            ' path but stored in tKumak1. Danga itself is not changed here.
                            If Trim(adR.jrR.Weibgu) = "1" And UCase(adR.swR.Sw1) = "Y" And Trim(adR.jrR.Ymd) >= "20090701" Then
                                sCode = Left(ojyR.yCode, 5)
                                sCode = sCode & "00" & ojyR.Sanjung(8) & ojyR.Sanjung(9)
                                If Trim(Mid(sCode, 6, 4)) = "000" Then
                                    sCode = Left(sCode, 5)
                                End If
                                sauIlung = jkDangaSeek(sCode, adR.jrR.Ymd, adR.jrR.Yuhyung, ojyR.Gu, ojyR.Danga, "", "", False, "", False, "", "1")
                                '본인부담 제외
                                sCode = Left(ojyR.yCode, 5)
                                sCode = sCode & ojyR.Sanjung(6) & "0" & ojyR.Sanjung(8) & ojyR.Sanjung(9)
                                sauTot = jkDangaSeek(sCode, adR.jrR.Ymd, adR.jrR.Yuhyung, ojyR.Gu, ojyR.Danga, "", "", False, "", False, "", "1")
                                ojyR.tKumak1 = sauTot - sauIlung
                            End If
                        ElseIf Trim(ojyR.Jy15) = "1" And Trim(ojyR.Kwamok) = "07" Then
                            ojyR.Sanjung(6) = "2"
                        End If
                        ' Age marks combine with the department mark: 1 becomes U, N or K, and 2
                        ' becomes V, P or L, depending on Sw22 and Nai. A Nai outside 1 to 3
                        ' leaves the mark unchanged unless Sw22 is 1.
                        If (Trim(adR.jrR.Ymd) >= "20140801" And Trim(adR.jrR.Weibgu) = "1" And UCase(ojyR.naiChk) = "Y") Then
                            If Trim(adR.swR.Sw22) = "1" Then
                                If Trim(ojyR.Sanjung(6)) = "1" Then
                                    ojyR.Sanjung(6) = "U"
                                ElseIf Trim(ojyR.Sanjung(6)) = "2" Then
                                    ojyR.Sanjung(6) = "V"
                                Else
                                    ojyR.Sanjung(6) = "6"
                                End If
                            Else
                                Select Case adR.swR.Nai
                                    Case 1
                                        If Trim(ojyR.Sanjung(6)) = "1" Then
                                            ojyR.Sanjung(6) = "N"
                                        ElseIf Trim(ojyR.Sanjung(6)) = "2" Then
                                            ojyR.Sanjung(6) = "P"
                                        Else
                                            ojyR.Sanjung(6) = "A"
                                        End If
                                    Case 2, 3
                                        If Trim(ojyR.Sanjung(6)) = "1" Then
                                            ojyR.Sanjung(6) = "K"
                                        ElseIf Trim(ojyR.Sanjung(6)) = "2" Then
                                            ojyR.Sanjung(6) = "L"
                                        Else
                                            ojyR.Sanjung(6) = "B"
                                        End If
                                End Select
                            End If
                        End If
                    Else
                        ' From 20150401, a five-character code with Jy34 in department 08 gets 4,
                        ' and no age mark is added in this case.
                        If Trim(adR.jrR.Ymd) >= "20150401" And Len(ojyR.yCode) = 5 _
                            And (Trim(ojyR.Jy34) = "1" And Trim(ojyR.Kwamok) = "08") Then
                            ojyR.Sanjung(6) = "4"
                        ElseIf Trim(adR.jrR.Ymd) >= "20181201" And Len(ojyR.yCode) = 5 _
                            And (Trim(ojyR.Neuro) = "1" And Trim(ojyR.Kwamok) = "06") Then '신경과 신경근전도
                            ' Neuro in department 06 from 20181201 starts at D and is replaced by
                            ' E, G or H when naiChk is Y; a Nai outside 1 to 3 keeps D.
                            ojyR.Sanjung(6) = "D"
                            If UCase(ojyR.naiChk) = "Y" Then
                                If Trim(adR.swR.Sw22) = "1" Then
                                    ojyR.Sanjung(6) = "E"
                                Else
                                    Select Case adR.swR.Nai
                                        Case 1
                                            ojyR.Sanjung(6) = "G"
                                        Case 2, 3
                                            ojyR.Sanjung(6) = "H"
                                    End Select
                                End If
                            End If
                        ElseIf (Trim(adR.jrR.Ymd) >= "20140801" And Trim(adR.jrR.Weibgu) = "1" And UCase(ojyR.naiChk) = "Y") Then
                            ' For mCode 51 from 20210201, the age mark goes into Sanjung(8) rather
                            ' than Sanjung(6). It depends on whether Sanjung(8) already holds "1"
                            ' from the copay rule above: with Sw22 or Nai 1, a "1" becomes D and
                            ' anything else becomes B.
                            If Trim(ojyR.mCode) = "51" AndAlso Trim(adR.jrR.Ymd) >= "20210201" Then
                                If Trim(adR.swR.Sw22) = "1" Then
                                    If ojyR.Sanjung(8) = "1" Then
                                        ojyR.Sanjung(8) = "D"
                                    Else
                                        ojyR.Sanjung(8) = "B"
                                    End If
                                Else
                                    Select Case adR.swR.Nai
                                        Case 1
                                            If ojyR.Sanjung(8) = "1" Then
                                                ojyR.Sanjung(8) = "D"
                                            Else
                                                ojyR.Sanjung(8) = "B"
                                            End If
                                        Case 2, 3
                                            ' For Nai 2 or 3, visits from 20240501 get H over a
                                            ' "1" and G otherwise in Sanjung(8).
                                            If Trim(adR.jrR.Ymd) >= "20240501" Then
                                                If ojyR.Sanjung(8) = "1" Then
                                                    ojyR.Sanjung(8) = "H"
                                                Else
                                                    ojyR.Sanjung(8) = "G"
                                                End If
                                            Else
                                                ojyR.Sanjung(6) = "B"
                                            End If
                                    End Select
                                End If
                            Else
                                ' Other mCodes keep the age mark in Sanjung(6): 6 for Sw22, A for
                                ' Nai 1, and B for Nai 2 or 3.
                                If Trim(adR.swR.Sw22) = "1" Then
                                    ojyR.Sanjung(6) = "6"
                                Else
                                    Select Case adR.swR.Nai
                                        Case 1
                                            ojyR.Sanjung(6) = "A"
                                        Case 2, 3
                                            ojyR.Sanjung(6) = "B"
                                    End Select
                                End If
                            End If
                        End If
                    End If
                ' mCode 41 uses the plain surcharge rules: no Local M letters, no Saturday code,
                ' and Simya Y and S are treated alike.
                Case "41"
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
                    ' Unlike the other branches, the age mark here needs only naiChk Y, compared
                    ' without UCase, with no date or Weibgu condition.
                    If Trim(ojyR.naiChk) = "Y" Then
                        Select Case adR.swR.Nai
                            Case 1
                                ojyR.Sanjung(6) = "A"
                            Case 2, 3
                                ojyR.Sanjung(6) = "B"
                        End Select
                    End If
            End Select
            ' Common finish: the Sanjung elements are joined into the candidate code. A code whose
            ' sixth to ninth characters trim to "000" carries no modifier and is cut to five
            ' characters.
            sCode = Join(ojyR.Sanjung, "")
            If Trim(Mid(sCode, 6, 4)) = "000" Then
                sCode = Left(sCode, 5)
            End If
            ' A longer code is priced by lookup, passing the current Danga, NotJumsu and Myung;
            ' dIlto is not applied to it.
            If Len(sCode) > 5 Then
                ojyR.Danga = jkDangaSeek(sCode, adR.jrR.Ymd, adR.jrR.Yuhyung, ojyR.Gu, ojyR.Danga, ojyR.NotJumsu, ojyR.Myung, False, "", False, "", "1")
            Else
                ' A five-character code keeps its price adjusted by dIlto and rounded through
                ' RoundD. Example: Danga 10000 with AddPct 30 gives 10000 + 3000 = 13000, and with
                ' MinusPct 20 it gives 8000.
                ojyR.Danga = ojyR.Danga + RoundD(ojyR.Danga * dIlto, 2, False, "")
            End If
            ' yCode is replaced even when it was cut back to five characters, so callers read the
            ' final code from here.
            ojyR.yCode = sCode
        End If
    End Sub



End Class
