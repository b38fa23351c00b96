' Two private clsCalculate routines turn the one-character judgement code Chojae, the Local flag
' and fields of adR into one code string, then call ysAdd with it. When ysAdd returns True, the
' jyRecord left in wjyR is appended to adR.jyR. Both routines pick the code with a Select on
' Chojae. The record's Ymd is checked against cut-offs, and Weibgu, Yuhyung and swR.Nai choose
' among the candidates. The second routine also lets jrR.examIndex choose the code and can then
' rewrite its seventh character.
Imports ixdeRel.modCalculateCode
Imports ixdeRelStructure.clsCalculateStructure
Imports System.Windows.Forms
Imports pelnodexVarSetup.modVarSetup
Imports pelnodexRefInterface.clsRefIf
Imports MySql.Data.MySqlClient
Imports ixdeRel.modDiseaseCode
Imports pelnodexModCommon

Partial Public Class clsCalculate

#Region "Private section"
    ''' <summary>
    ''' Codes "7", "8", "H" and "I" return before ysAdd, so no record is added for them. Each other
    ''' path ends at the shared label. That includes an unmatched Chojae, which reaches it with
    ''' wKaCode still "". Only the E and F branches can leave without calling ysAdd.
    ''' </summary>
    Private Sub jinchalCode20101001(ByRef adR As calculateDateRecord, ByRef Chojae As String, ByRef Local As String)
        Dim wKaCode = ""
        Dim wjyR As New jyRecord
        If Trim(Chojae) = "7" Or Trim(Chojae) = "8" Or UCase(Chojae) = "H" Or Trim(Chojae) = "I" Then
            Exit Sub
        End If
        ' UCase lets a lower-case letter code pick the same branch as its upper-case form.
        Select Case UCase(Chojae)
            Case "1", "3", "5"    '視力（矯正のないとき）（旧）=（裸眼、但し矯正視力が0.6未満の者）（新）
                '------------------------------------------------------------------------------------------------------------------------------------
                'ZZZ99124	(旧)84:視力（RY）矯正１.０未満の者　(新)84:視力（裸眼）矯和かつ矯正
                '-----------------------------------------------------------------------------------------------------------------------------------
                wKaCode = "ZZZ99124"
                Dim wZZZ99124 = adR.kbysR.KiYs(124)
            Case "2", "4", "6"        '視力（矯正のあるとき）=（矯正視力）
                '------------------------------------------------------------------------------------------------------------------------------------
                'ZZZ99125	(旧)84:視力（RG）矯正１.０未満の者　(新)84:視力（矯正視力）
                '------------------------------------------------------------------------------------------------------------------------------------
                wKaCode = "ZZZ99125"
                Dim wZZZ99125 = adR.kbysR.KiYs(125)
            Case "9"    'リパーゼ初回検査判定^^^^13：ＣＫ＞１３：ＣＫ
                '------------------------------------------------------------------------------------------------------------------------------------
                'ZZZ99185	^^^^13：ＣＫ
                '------------------------------------------------------------------------------------------------------------------------------------
                wKaCode = "ZZZ99185"
                Dim wZZZ99185 = adR.kbysR.KiYs(185)
            Case "A"    'ペプシノゲン検査判定^^^^13：ＣＫ＞１３：ＣＫ
                '------------------------------------------------------------------------------------------------------------------------------------
                'ZZZ99187	^^^^13：ＣＫ
                '------------------------------------------------------------------------------------------------------------------------------------
                wKaCode = "ZZZ99187"
                Dim wZZZ99187 = adR.kbysR.KiYs(187)
            Case "B", "C"    'ベプシノゲン判定=ペプシノゲン法による胃がん検診
                '------------------------------------------------------------------------------------------------------------------------------------
                'ZZZ99066	71:胃がん検診（ABC評価)
                '------------------------------------------------------------------------------------------------------------------------------------
                wKaCode = "ZZZ99066"
                Dim wZZZ99066 = adR.kbysR.KiYs(66)
            Case "D"    '医療機関受信の指示（要二次）^^^^MS：保険種別・月単位保険証別レコード＞０４：老人（single占）
                'AA900
                If Trim(adR.jrR.Ymd) >= "20080701" And Trim(adR.jrR.Weibgu) = "2" Then
                    If Trim(adR.jrR.Yuhyung) = "04" Then
                        If UCase(Local) = "M" Then
                            wKaCode = "AA255080"
                        Else
                            wKaCode = "AA254080"
                        End If
                    ElseIf Trim(adR.jrR.Yuhyung) = "05" Then
                        wKaCode = "AA900"
                    End If
                Else
                    ' GoTo only jumps to the label, which still makes the ysAdd call, here with an
                    ' empty code.
                    GoTo JinChalCode20101001Exit
                End If
            Case "E", "F", "G"  '特検判定=特殊健診実施分（要指導１・要指導２）    AA255003/AA255603/AA155602
                ' If the date or Weibgu test fails, none of E, F or G sets a code, and control
                ' falls through to the ysAdd call with "".
                If Trim(adR.jrR.Ymd) >= "20101001" And Trim(adR.jrR.Weibgu) = "2" Then
                    Select Case UCase(Chojae)
                        Case "E"
                            ' Any Nai that is nonzero and below 4 passes this test. For non-M,
                            ' only 1, 2 and 3 then pick a code, for example Nai 2 gives AA154702.
                            If adR.swR.Nai <> 0 And adR.swR.Nai < 4 Then
                                If UCase(Local) = "M" Then
                                    wKaCode = "AA155602"    '判定（要指導）
                                Else
                                    Select Case adR.swR.Nai
                                        Case 1
                                            wKaCode = "AA154102" 'AA154003 同じ法定要指導項目
                                        Case 2
                                            wKaCode = "AA154702" '次回→治療
                                        Case 3
                                            wKaCode = "AA154602"  'AA154003　次回→継続治療
                                    End Select
                                End If
                            Else
                                ' Exit Sub returns at once, so ysAdd is never called and adR.jyR
                                ' is left unchanged, unlike the GoTo used for D.
                                Exit Sub
                            End If
                        Case "F"
                            ' F takes the E scheme with the 255/254 prefixes. Any Nai other than 1
                            ' to 3 leaves the routine without adding a record.
                            If adR.swR.Nai = 1 Or adR.swR.Nai = 2 Or adR.swR.Nai = 3 Then
                                If UCase(Local) = "M" Then
                                    wKaCode = "AA255602"    '判定（要指導）
                                Else
                                    Select Case adR.swR.Nai
                                        Case 1
                                            wKaCode = "AA254102"
                                        Case 2
                                            wKaCode = "AA254702" '次回→治療
                                        Case 3
                                            wKaCode = "AA254602"  'AA254003　次回→継続治療
                                    End Select
                                End If
                            Else
                                Exit Sub
                            End If
                        Case "G"
                            ' G never exits early. A Nai outside 1 to 3 gets the ...003 code, for
                            ' example AA255003 for M or AA254003 otherwise.
                            If UCase(Local) = "M" Then
                                Select Case adR.swR.Nai
                                    Case 1, 2, 3
                                        wKaCode = "AA255603"
                                    Case Else
                                        wKaCode = "AA255003"
                                End Select
                            Else
                                Select Case adR.swR.Nai
                                    Case 1
                                        wKaCode = "AA254103"
                                    Case 2
                                        wKaCode = "AA254703" '次回→治療
                                    Case 3
                                        wKaCode = "AA254603"  'AA254003　次回→継続治療
                                    Case Else
                                        wKaCode = "AA254003"
                                End Select
                            End If
                    End Select
                End If
        End Select
JinChalCode20101001Exit:
        If ysAdd(wKaCode, adR.jrR, wjyR, False, 0, "000", 0, 0, "", "", False, "0", "", "", False, 0, False, False, Nothing, 0, False, "", "", "", "", "", "", "") Then
            ' The array grows by one and the new record goes into the last slot. A three-element
            ' array (UBound 2) becomes indices 0 to 3, with wjyR at 3. adR.jyR must already be an
            ' array, because UBound fails on Nothing.
            Dim wUbound = UBound(adR.jyR) + 1
            ReDim Preserve adR.jyR(wUbound)
            adR.jyR(wUbound) = wjyR
        End If
    End Sub
    ''' <summary>
    ''' The exit set differs from the earlier routine: "E" returns early here, while "H" and "I"
    ''' fall to the Select and, with no matching Case, reach ysAdd with an empty code.
    ''' </summary>
    Private Sub jinchalCode20120401(ByRef adR As calculateDateRecord, ByRef Chojae As String, ByRef Local As String)
        Dim wKaCode = ""
        Dim wkensaKbn = ""
        Dim wjyR As New jyRecord

        If Trim(Chojae) = "7" Or Trim(Chojae) = "8" Or UCase(Chojae) = "E" Then
            Exit Sub
        End If

        ' adR is ByRef, so this reset stays in the caller's record. It also means examIndex then
        ' matches none of "1" to "4". Vision codes keep their ZZZ defaults and the rewrite block
        ' at the end does nothing.
        If Trim(adR.jrR.Weibgu) = "1" Then adR.jrR.examIndex = "0"

        Select Case UCase(Chojae)
            Case "1", "3", "5"    '視力（矯正のないとき）
                '------------------------------------------------------------------------------------------------------------------------------------
                'ZZZ99124	(旧)84:視力（RY）矯正１.０未満の者　(新)84:視力（裸眼）矯和かつ矯正
                '-----------------------------------------------------------------------------------------------------------------------------------
                wKaCode = "ZZZ99124"
                Dim wZZZ99124 = adR.kbysR.KiYs(124)
                ' examIndex "1" selects by Nai. For M, a Nai outside 1 to 3 leaves ZZZ99124, and
                ' the ZZZ prefix then keeps the code out of the rewrite block. Indexes "2" to "4"
                ' give codes ending in 003, 004 and 005.
                Select Case Trim(adR.jrR.examIndex)
                    Case "1"
                        If UCase(Local) = "M" Then
                            Select Case adR.swR.Nai
                                Case 1 To 3
                                    wKaCode = "AA155602"
                            End Select
                        Else
                            Select Case adR.swR.Nai
                                Case 1
                                    wKaCode = "AA154102" 'AA154003 同じ法定要指導項目
                                Case 2
                                    wKaCode = "AA154702" '次回→治療
                                Case 3
                                    wKaCode = "AA154602"  'AA154003　次回→継続治療
                            End Select
                        End If
                    Case "2"
                        If UCase(Local) = "M" Then
                            wKaCode = "AA155003"
                        Else
                            wKaCode = "AA154003"
                        End If
                    Case "3"
                        If UCase(Local) = "M" Then
                            wKaCode = "AA155004"
                        Else
                            wKaCode = "AA154004"
                        End If
                    Case "4"
                        If UCase(Local) = "M" Then
                            wKaCode = "AA155005"
                        Else
                            wKaCode = "AA154005"
                        End If
                End Select
            Case "2", "4", "6"        '視力（矯正のあるとき）（旧）=（矯正視力）                       AA255003/AA254003
                'ZZZ99125	(旧)84:視力（RG）矯正１.０未満の者　(新)84:視力（矯正視力）
                wKaCode = "ZZZ99125"
                Dim wZZZ99125 = adR.kbysR.KiYs(125)
                ' Same selection as the uncorrected-vision branch, using the AA255/AA254 prefixes
                ' and the default ZZZ99125.
                Select Case Trim(adR.jrR.examIndex)
                    Case "1"
                        If UCase(Local) = "M" Then
                            Select Case adR.swR.Nai
                                Case 1 To 3
                                    wKaCode = "AA255602"
                            End Select
                        Else
                            Select Case adR.swR.Nai
                                Case 1
                                    wKaCode = "AA254102"
                                Case 2
                                    wKaCode = "AA254702" '次回→治療
                                Case 3
                                    wKaCode = "AA254602"  'AA254003　次回→継続治療
                            End Select
                        End If
                    Case "2"
                        If UCase(Local) = "M" Then
                            wKaCode = "AA255003"
                        Else
                            wKaCode = "AA254003"
                        End If
                    Case "3"
                        If UCase(Local) = "M" Then
                            wKaCode = "AA255004"
                        Else
                            wKaCode = "AA254004"
                        End If
                    Case "4"
                        If UCase(Local) = "M" Then
                            wKaCode = "AA255005"
                        Else
                            wKaCode = "AA254005"
                        End If
                End Select
            Case "9"    'リパーゼ初回検査判定^^^^13：ＣＫ＞１３：ＣＫ
                '------------------------------------------------------------------------------------------------------------------------------------
                'ZZZ99185	^^^^13：ＣＫ
                '------------------------------------------------------------------------------------------------------------------------------------
                wKaCode = "ZZZ99185"
                Dim wZZZ99185 = adR.kbysR.KiYs(185)
            Case "A"    'ペプシノゲン検査判定^^^^13：ＣＫ＞１３：ＣＫ
                '------------------------------------------------------------------------------------------------------------------------------------
                'ZZZ99187	^^^^13：ＣＫ
                '------------------------------------------------------------------------------------------------------------------------------------
                wKaCode = "ZZZ99187"
                Dim wZZZ99187 = adR.kbysR.KiYs(187)
            Case "B"
                ' From the cut-off on, a three-digit flag string is built and may be appended to
                ' the five-character base AN400 (M) or AN500. Before it, the fixed ZZZ99066 code
                ' is used.
                If Trim(adR.jrR.Ymd) >= "20140801" Then
                    wkensaKbn = "000"
                    If UCase(Local) = "M" Then
                        wKaCode = "AN400"
                    Else
                        wKaCode = "AN500"
                    End If
                    ' The first flag digit becomes 3 for Nai 1 to 4 and 4 for Nai 7. Any other Nai
                    ' leaves it 0.
                    Select Case adR.swR.Nai
                        Case 1 To 4
                            wkensaKbn = "3" & Mid(wkensaKbn, 2, 2)
                        Case 7
                            wkensaKbn = "4" & Mid(wkensaKbn, 2, 2)
                    End Select
                    ' A Ghyn of "Y" sets the middle digit to 5. For example, Nai 2 gives "300",
                    ' and then "350".
                    If UCase(adR.swR.Ghyn) = "Y" Then
                        wkensaKbn = Left(wkensaKbn, 1) & "5" & Mid(wkensaKbn, 3, 1)
                    End If

                    ' When the flags pass the myVal check, they replace everything after the fifth
                    ' character. For example, non-M with "350" becomes AN500350. If the check
                    ' fails, the five-character base code is kept.
                    If modCommon.myVal(wkensaKbn) > 0 Then
                        wKaCode = Left(wKaCode, 5) & Left(wkensaKbn, 3)
                    End If
                Else
                    wKaCode = "ZZZ99066"
                    Dim wZZZ99066 = adR.kbysR.KiYs(66)
                End If
            Case "C"
                If Trim(adR.jrR.Ymd) >= "20140801" Then
                    ' Unlike B, the flags start at "010" and Ghyn is not consulted. For example,
                    ' Nai 3 gives "310".
                    wkensaKbn = "010"
                    If UCase(Local) = "M" Then
                        wKaCode = "AN400010"""
                    Else
                        wKaCode = "AN500010"
                    End If
                    Select Case adR.swR.Nai
                        Case 1 To 4
                            wkensaKbn = "3" & Mid(wkensaKbn, 2, 2)
                        Case 7
                            wkensaKbn = "4" & Mid(wkensaKbn, 2, 2)
                    End Select
                    ' Left(wKaCode, 5) drops the suffix set above, so the result depends only on
                    ' the base and the flags. For example, non-M with "310" gives AN500310.
                    If modCommon.myVal(wkensaKbn) > 0 Then
                        wKaCode = Left(wKaCode, 5) & Left(wkensaKbn, 3)
                    End If
                Else
                    wKaCode = "ZZZ99066"
                    Dim wZZZ99066 = adR.kbysR.KiYs(66)
                End If
            Case "D"    '医療機関受信の指示（要二次）^^^^MS：保険種別・月単位保険証別レコード＞０４：老人（single占）
                'AA900
                If UCase(adR.jrR.Ymd) >= "20080701" And Trim(adR.jrR.Weibgu) = "2" Then
                    If Trim(adR.jrR.Yuhyung) = "04" Then
                        If UCase(Local) = "M" Then
                            wKaCode = "AA255080"
                        Else
                            wKaCode = "AA254080"
                        End If
                    ElseIf Trim(adR.jrR.Yuhyung) = "05" Then
                        wKaCode = "AA900"
                    End If
                Else
                    ' Jumping to the label skips the examIndex rewrite block as well as the rest
                    ' of this branch. ysAdd is still called, with an empty code.
                    GoTo JinChalCode20120401Exit
                End If
            Case "F", "G"  '特検判定=特殊健診実施分（要指導１・要指導２）    AA255003/AA255603/AA155602
                ' Only non-M records at or after the cut-off with Weibgu "2" get an AA250 code.
                ' Otherwise wKaCode stays "".
                If Trim(adR.jrR.Ymd) >= "20120401" And Trim(adR.jrR.Weibgu) = "2" And UCase(Local) <> "M" Then
                    wKaCode = "AA250"
                    ' With examIndex "1" and a Nai outside 1 to 3, the five-character AA250 stays
                    ' as it is.
                    Select Case Trim(adR.jrR.examIndex)
                        Case "1"
                            Select Case adR.swR.Nai
                                Case 1
                                    wKaCode = "AA250102"
                                Case 2
                                    wKaCode = "AA250702" '次回→治療
                                Case 3
                                    wKaCode = "AA250602"  'AA250003　次回→継続治療
                            End Select
                        Case "2"
                            wKaCode = "AA250003"
                        Case "3"
                            wKaCode = "AA250004"
                        Case "4"
                            wKaCode = "AA250005"
                    End Select
                End If
        End Select
        ' The rewrite only applies to non-ZZZ codes whose examIndex is "1" to "4". So a reset
        ' examIndex of "0", or any ZZZ default, passes through unchanged.
        If UCase(Left(wKaCode, 3)) <> "ZZZ" Then
            Select Case Trim(adR.jrR.examIndex)
                Case "1", "2", "3", "4"
                    If Trim(adR.swR.Ghyn) = "Y" Then
                        ' With Ghyn "Y", only vision codes and F/G are rewritten. Every other
                        ' Chojae jumps to the label with its code unchanged, and ysAdd still runs.
                        Select Case UCase(Chojae)
                            Case "1", "2", "3", "4", "5", "6"
                            Case "F", "G"
                            Case Else
                                GoTo JinChalCode20120401Exit
                        End Select
                        ' This expects 8 characters: positions 1–6 are kept, the 7th becomes 5 and
                        ' the 8th is kept. Example: AA154102 becomes AA154152. A shorter code
                        ' is left as it is, so "AA250" stays "AA250".
                        If Len(wKaCode) >= 8 Then wKaCode = Left(wKaCode, 6) & "5" & Mid(wKaCode, 8, 1)
                    Else
                        ' Without Ghyn "Y", the seventh character becomes 1 for Chojae 3 to 6 and
                        ' G. For example, AA254702 becomes AA254712. Codes "1", "2" and "F" are
                        ' left unchanged.
                        Select Case UCase(Chojae)
                            Case "3", "5"    '視力（矯正のないとき）
                                wKaCode = Left(wKaCode, 6) & "1" & Mid(wKaCode, 8, 1)
                            Case "4", "6"    '視力（矯正のあるとき）
                                wKaCode = Left(wKaCode, 6) & "1" & Mid(wKaCode, 8, 1)
                            Case "G"  '特検判定=特殊健診実施分（要指導１・要指導２）    AA255003/AA255603/AA155602
                                wKaCode = Left(wKaCode, 6) & "1" & Mid(wKaCode, 8, 1)
                        End Select
                    End If
            End Select
        End If
JinChalCode20120401Exit:
        ' Same add-and-append step as the earlier routine. adR.jyR must already be allocated for
        ' UBound to succeed.
        If ysAdd(wKaCode, adR.jrR, wjyR, False, 0, "000", 0, 0, "", "", False, "0", "", "", False, 0, False, False, Nothing, 0, False, "", "", "", "", "", "", "") Then
            Dim wUbound = UBound(adR.jyR) + 1
            ReDim Preserve adR.jyR(wUbound)
            adR.jyR(wUbound) = wjyR
        End If
    End Sub
#End Region

End Class
