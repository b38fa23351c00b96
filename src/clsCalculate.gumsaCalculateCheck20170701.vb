' Works out the surcharge code and unit price of one charge item. It runs only when the item's
' Yakgu passes the gate. It then picks one branch by mCode and, in most branches, Gasan. The
' chosen branch writes flag characters into the Sanjung slots from the age group (swR.Nai), the
' visit date, item flags and the KiYs counters. Last, the slots are joined into a code string. If
' that code's suffix differs from the item's current one, the price is looked up again through
' jkDangaSeek; otherwise AddPct or MinusPct is applied to Danga. Both records are passed ByRef, so
' the caller sees every change to ojyR.
Option Strict Off
Option Explicit On

Imports MySql.Data.MySqlClient
Imports Microsoft.VisualBasic
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexRefInterface
Imports pelnodexVarSetup
Imports pelnodexModels
Imports pelnodexModCommon.modCommon

Partial Public Class clsCalculate

    ''' <summary>
    ''' adR supplies the visit context: jrR holds the date, Kwamok and Yuhyung, swR holds Nai, Ghyn
    ''' and Sw22, and kbysR holds the KiYs counters. ojyR is the item being adjusted in place.
    ''' </summary>
    Private Sub gumsaCalculateCheck20170701(ByRef adR As calculateDateRecord, ByRef ojyR As jyRecord)
        ' dLineTotal holds only the percentage adjustment computed at the end, so it starts at
        ' zero for each call.
        Dim sResult As String, dLineTotal As Double = 0.00
        Dim strCompCode As String = "", tmpStr As String = ""

        ' This is a string comparison, not a numeric one: "1" and "2" pass, and so does "10",
        ' because "1" sorts before "2".
        If Trim(ojyR.Yakgu) <= "2" Then
            Dim tmpCode As Boolean, strYCode As String

            dLineTotal = 0.00
            ' The text from the sixth character of yCode onward is kept so it can be compared with
            ' the rebuilt code's suffix after the Sanjung slots change.
            strCompCode = Trim(Mid(ojyR.yCode, 6))

            ' A blank item Kwamok is filled from the visit record before any branch reads it,
            ' because the mCode 12 date rule tests Kwamok.
            If Trim(ojyR.Kwamok) = "" Then
                ojyR.Kwamok = Trim(adR.jrR.Kwamok)
            End If

            ' Only the first matching ElseIf runs, so an item gets the rules of one branch at
            ' most. Within a branch, later assignments to the same slot win.
            If Trim(ojyR.mCode) = "11" And Trim(ojyR.Gasan) = "2" Then  '한방과
                If Trim(ojyR.Jy6) = "1" And Trim(ojyR.Jy37) = "1" Then  '중환자관리
                    ojyR.Sanjung(6) = "7"
                End If

            ElseIf Trim(ojyR.mCode) = "12" And Trim(ojyR.Gasan) = "2" Then  '재활의학과
                '물리치료실 (한방재활 포함)
                If Trim(ojyR.Jy6) = "1" And Trim(ojyR.Jy37) = "1" Then '20060501,복합물리치료,초음파치료,레이저치료 중복산정
                    ojyR.Sanjung(6) = "7"
                End If

                ' The age check can overwrite the "7" set just above. Nai values other than 1, 2
                ' or 3 leave slot 6 as it was.
                If Trim(ojyR.naiChk) = "Y" Then
                    Select Case adR.swR.Nai
                        Case 1
                            If Trim(ojyR.Jy6) = "1" And Trim(ojyR.Jy37) = "1" Then
                                ojyR.Sanjung(6) = "4"
                            Else
                                ojyR.Sanjung(6) = "A"
                            End If
                        Case 2, 3
                            If Trim(ojyR.Jy6) = "1" And Trim(ojyR.Jy37) = "1" Then
                                ojyR.Sanjung(6) = "5"
                            Else
                                ojyR.Sanjung(6) = "B"
                            End If
                    End Select
                End If

                ' And binds tighter than Or, so this reads as (Jy14 "1" with Kwamok "04") or (Jy15
                ' "1" with Kwamok "07"). It also needs a visit on or after 20090701 and a
                ' five-character ysCode. When it applies, it overrides any slot 6 value set above.
                If Trim(adR.jrR.Ymd) >= "20090701" And Len(ojyR.ysCode) = 5 _
                   And (Trim(ojyR.Jy14) = "1" And Trim(ojyR.Kwamok) = "04" _
                    Or Trim(ojyR.Jy15) = "1" And Trim(ojyR.Kwamok) = "07") Then

                    '2009-08-02,HIRA_20090515A024 (12) 재활의학과의 경우 [EA,EB,EC 코드 중복산정]
                    If Trim(ojyR.Jy14) = "1" And Trim(ojyR.Kwamok) = "04" Then
                        ojyR.Sanjung(6) = "1"
                    ElseIf Trim(ojyR.Jy15) = "1" And Trim(ojyR.Kwamok) = "07" Then
                        ojyR.Sanjung(6) = "2"
                    End If
                End If

            ElseIf Trim(ojyR.mCode) = "13" And Trim(ojyR.Gasan) = "2" Then '정신과
                ' A Ghyn of "Y" with Jy7 "1" takes precedence over the Simya check. Simya of "Y"
                ' or "S" (case-insensitive) only applies otherwise.
                If UCase(Trim(adR.swR.Ghyn)) = "Y" And Trim(ojyR.Jy7) = "1" Then
                    ojyR.Sanjung(7) = "5" 'a0201     (00) 후산정"
                ElseIf UCase(Trim(ojyR.Simya)) = "Y" Or UCase(Trim(ojyR.Simya)) = "S" Then
                    ojyR.Sanjung(7) = "1" 'a02        (00) 후산정"
                End If
                If Trim(ojyR.naiChk) = "Y" Then
                    Select Case adR.swR.Nai
                        Case 1
                            If adR.swR.Nai = 1 And Trim(adR.swR.Sw22) = "1" Then
                                ojyR.Sanjung(6) = "1"
                            Else
                                ojyR.Sanjung(6) = "A"
                            End If
                        Case 2, 3
                            ojyR.Sanjung(6) = "B"
                        ' Only this branch maps Nai 7 to a slot 6 value.
                        Case 7 '2008-09-25 : 약침시술,2008-04-03,KOFES_20080403031, '시술수가코드 명시(MF006,MF007->MF005)
                            ojyR.Sanjung(6) = "4"
                    End Select
                End If
            ElseIf Trim(ojyR.mCode) = "24" And Trim(ojyR.Gasan) = "2" Then '피부과
                If Trim(ojyR.naiChk) = "Y" Then '나이체크가 필요없는 것들 추가
                    Select Case adR.swR.Nai '2009-04-15 : FF001~FF003->FF011~FF013로 변경, 2008-12-01 : 전신피부미용(3년미만 아동)인 인정특례대상이 해당행위를 받아야 하도록 수정보완
                        Case 1
                            ojyR.Sanjung(6) = "A"  'FF011   (00) 후산정     (초진)
                        Case 2, 3
                            ojyR.Sanjung(6) = "B"  'FF012   (00) 후산정     (재진)
                    End Select
                End If
            ElseIf Trim(ojyR.mCode) = "25" And Trim(ojyR.Gasan) = "2" Then '이비인후과
                ' For Nai 1 to 3 this branch sets the same value, "6", whatever the age group.
                If Trim(ojyR.naiChk) = "Y" Then
                    Select Case adR.swR.Nai
                        Case 1, 2, 3
                            ojyR.Sanjung(6) = "6"       'MZ100   (00) 후산정     (전비후비)
                    End Select
                End If
            ElseIf Trim(ojyR.mCode) = "26" Or Trim(ojyR.mCode) = "29" And Trim(ojyR.Yongbup) = "N" Then 'CT/MRI
                ' Because And binds tighter than Or, mCode "26" enters this branch whatever
                ' Yongbup is, while "29" needs Yongbup "N". Dates are 8-digit YYYYMMDD strings, so
                ' string order matches date order.
                If UCase(Trim(ojyR.xrayChk)) = "Y" And Trim(adR.jrR.Ymd) >= "20040915" Then
                    ' Slot 8 becomes "6" when the first test holds, or when it fails but KiYs(195)
                    ' is positive. If neither holds, the slot is left untouched.
                    If Trim(ojyR.dpGubun) <> "" And Trim(ojyR.SutakKiho) <> "" And Trim(ojyR.Gasan) = "1" And adR.kbysR.KiYs(196) > 0 Then
                        ojyR.Sanjung(8) = CStr(6)
                    Else
                        If adR.kbysR.KiYs(195) > 0 Then
                            ojyR.Sanjung(8) = CStr(6)
                        End If
                    End If
                End If
                '2009-11-24,HIRA_20090522002, USE-IN(N) : 촬영                  '2013-10-01, 패기(합침)-20130913002
                If Trim(ojyR.Dur) = "1" Then
                    ' Val reads the leading number of jyEtc4, so "1" and "1.0" both match. The
                    ' earlier "6" is upgraded to "E"; any other slot 8 value becomes "7".
                    If Val(ojyR.jyEtc4) = 1 Then
                        Select Case Trim(ojyR.Sanjung(8))
                            Case "6" : ojyR.Sanjung(8) = "E"
                            Case Else
                                ojyR.Sanjung(8) = "7"
                        End Select
                    End If
                End If
            ElseIf Trim(ojyR.mCode) = "27" Or Trim(ojyR.mCode) = "28" And Trim(ojyR.Yongbup) = "P" Then 'PET & Spect
                '2011-04-06 중복산정 조건추가
                If UCase(Trim(ojyR.xrayChk)) = "Y" And Trim(adR.jrR.Ymd) >= "20040915" Then
                    '2006-11-20,HIRA_20061016004,PET-CT영상진단시 영상판독료 중복산정
                    If Trim(ojyR.dpGubun) <> "" And Trim(ojyR.SutakKiho) <> "" And Trim(ojyR.Gasan) = "1" And adR.kbysR.KiYs(196) > 0 Then
                        ' As above, mCode "27" enters this branch on its own, while "28" needs
                        ' Yongbup "P".
                        ojyR.Sanjung(8) = CStr(6) '20090102:방사선동위원소 정리
                    Else
                        If adR.kbysR.KiYs(195) > 0 Then
                            ojyR.Sanjung(8) = CStr(6) '20090102:방사선동위원소 정리
                        End If
                    End If
                End If
                '2009-11-24,HIRA_20090522002, USE-IN(N) : 촬영                  '2013-10-01, 패기(합침)-20130913002
                If Trim(ojyR.Dur) = "1" Then
                    ' This works like the CT/MRI rule, but keyed on jyEtc5. A slot 8 value of "9"
                    ' (not set in this method) becomes "G".
                    If Val(ojyR.jyEtc5) = 1 Then
                        Select Case Trim(ojyR.Sanjung(8))
                            Case "6" : ojyR.Sanjung(8) = "F"
                            Case "9" : ojyR.Sanjung(8) = "G"
                            Case Else
                                ojyR.Sanjung(8) = "8"
                        End Select
                    End If
                End If
            ElseIf Trim(ojyR.mCode) = "31" And Trim(ojyR.Gasan) = "2" Then '통합치료실(2008-10-01)
                If Trim(ojyR.naiChk) = "Y" Then
                    tmpCode = False
                    ' The item code's first five characters are matched against a fixed list of
                    ' six codes.
                    strYCode = Left(ojyR.yCode, 5)
                    If strYCode = "EB431" OrElse strYCode = "EB432" OrElse strYCode = "EB433" OrElse strYCode = "EB434" OrElse strYCode = "EB435" OrElse strYCode = "EB611" Then
                        tmpCode = True
                    End If

                    ' From 20210901 the listed codes use "C"/"D" for Nai 1 and Nai 2 or 3. Every
                    ' other case keeps "A"/"B".
                    If Trim(adR.jrR.Ymd) >= "20210901" And tmpCode Then
                        Select Case adR.swR.Nai
                            Case 1
                                ojyR.Sanjung(6) = "C"
                            Case 2, 3
                                ojyR.Sanjung(6) = "D"
                        End Select
                    Else
                        Select Case adR.swR.Nai
                            Case 1
                                ojyR.Sanjung(6) = "A"
                            Case 2, 3
                                ojyR.Sanjung(6) = "B"
                        End Select
                    End If
                End If
            ElseIf Trim(ojyR.mCode) = "32" And Trim(ojyR.Gasan) = "2" Then '내과 결핵관련
                If Trim(ojyR.naiChk) = "Y" Then
                    Select Case adR.swR.Nai
                        Case 1
                            ojyR.Sanjung(6) = "A"       'AA433   (00) 후산정
                        Case 2, 3
                            ojyR.Sanjung(6) = "B"       'AA433   (00) 후산정
                    End Select
                End If
            Else '공통
                '2013-01-01 (F) 일반손상 - 운동치료-NA001~ND470, 물리치료실(재활의학과)만 해당
                If Trim(ojyR.Jy6) = "1" And Trim(ojyR.Jy37) = "1" Then  '중환자관리
                    ' The fallback branch is reached by any mCode not handled above, or by a
                    ' handled mCode whose Gasan is not "2".
                    ojyR.Sanjung(6) = "7"
                End If

                ' The slot 8 "6" rule here is the same as in the CT/MRI and PET branches.
                If UCase(Trim(ojyR.xrayChk)) = "Y" And Trim(adR.jrR.Ymd) >= "20040915" Then '2006-09-01  FKEY_IS_NULL
                    If Trim(ojyR.dpGubun) <> "" And Trim(ojyR.SutakKiho) <> "" And Trim(ojyR.Gasan) = "1" And adR.kbysR.KiYs(196) > 0 Then
                        ojyR.Sanjung(8) = CStr(6)
                    Else
                        If adR.kbysR.KiYs(195) > 0 Then
                            ojyR.Sanjung(8) = CStr(6)
                        End If
                    End If
                End If
                '2013-10-01, 패기(합침)-20130913002
                If Trim(ojyR.Dur) = "1" Then
                    ' From 20240101, jyEtc3 values 5 and 6 are also mapped, pairing "K"/"H" and
                    ' "L"/"J". Values 1 to 4 map the same in both periods: e.g. jyEtc3 2 with slot
                    ' 8 "6" gives "B", otherwise "2". Unlisted values leave slot 8 unchanged.
                    If Trim(adR.jrR.Ymd) >= "20240101" Then
                        Select Case Val(ojyR.jyEtc3)
                            Case 1
                                Select Case Trim(ojyR.Sanjung(8))
                                    Case "6" : ojyR.Sanjung(8) = "A"
                                    Case Else
                                        ojyR.Sanjung(8) = "1"
                                End Select
                            Case 2
                                Select Case Trim(ojyR.Sanjung(8))
                                    Case "6" : ojyR.Sanjung(8) = "B"
                                    Case Else
                                        ojyR.Sanjung(8) = "2"
                                End Select
                            Case 3
                                Select Case Trim(ojyR.Sanjung(8))
                                    Case "6" : ojyR.Sanjung(8) = "C"
                                    Case Else
                                        ojyR.Sanjung(8) = "3"
                                End Select
                            Case 4
                                Select Case Trim(ojyR.Sanjung(8))
                                    Case "6" : ojyR.Sanjung(8) = "D"
                                    Case Else
                                        ojyR.Sanjung(8) = "4"
                                End Select
                            Case 5
                                Select Case Trim(ojyR.Sanjung(8))
                                    Case "6" : ojyR.Sanjung(8) = "K"
                                    Case Else
                                        ojyR.Sanjung(8) = "H"
                                End Select
                            Case 6
                                Select Case Trim(ojyR.Sanjung(8))
                                    Case "6" : ojyR.Sanjung(8) = "L"
                                    Case Else
                                        ojyR.Sanjung(8) = "J"
                                End Select
                        End Select
                    Else
                        Select Case Val(ojyR.jyEtc3)
                            Case 1
                                Select Case Trim(ojyR.Sanjung(8))
                                    Case "6" : ojyR.Sanjung(8) = "A"
                                    Case Else
                                        ojyR.Sanjung(8) = "1"
                                End Select
                            Case 2
                                Select Case Trim(ojyR.Sanjung(8))
                                    Case "6" : ojyR.Sanjung(8) = "B"
                                    Case Else
                                        ojyR.Sanjung(8) = "2"
                                End Select
                            Case 3
                                Select Case Trim(ojyR.Sanjung(8))
                                    Case "6" : ojyR.Sanjung(8) = "C"
                                    Case Else
                                        ojyR.Sanjung(8) = "3"
                                End Select
                            Case 4
                                Select Case Trim(ojyR.Sanjung(8))
                                    Case "6" : ojyR.Sanjung(8) = "D"
                                    Case Else
                                        ojyR.Sanjung(8) = "4"
                                End Select
                        End Select
                    End If
                End If
            End If

            '2024-01-01 판단
            If Trim(adR.jrR.Ymd) >= "20240101" Then
                ' This runs after the branch choice, so its Gasan change does not affect which
                ' branch ran. It does return to the caller, and its slot 9 "Z" overrides any
                ' earlier slot 9 value.
                If Trim(ojyR.dpGubun) = "01" And Trim(ojyR.dpCode) <> "" Then
                    ojyR.Gasan = "1"
                    ojyR.Sanjung(9) = "Z"
                End If
            End If

            ' The slots are concatenated in array order with no separator to form the candidate
            ' code.
            sResult = Join(ojyR.Sanjung, "")

            ' Mid takes up to four characters from position 6. The test matches when those,
            ' stripped of outer spaces, are exactly "000"; for example, an eight-character string
            ' ending in 000 is cut back to its five-character base.
            If Trim(Mid(sResult, 6, 4)) = "000" Then
                sResult = Left(sResult, 5)
            End If

            tmpStr = Trim(Mid(sResult, 6))
            ' A suffix that differs from the one taken from yCode means a new code, so its price
            ' is looked up from the visit date and Yuhyung. A five-character code or an unchanged
            ' suffix keeps the current price and applies the percentage instead.
            If Len(sResult) > 5 AndAlso Trim(strCompCode) <> Trim(tmpStr) Then
                ojyR.Danga = jkDangaSeek(sResult, adR.jrR.Ymd, adR.jrR.Yuhyung, ojyR.Gu, ojyR.Danga, ojyR.NotJumsu, ojyR.Myung, False, "", False, "", "1")
            Else
                If ojyR.AddPct > 0 Then
                    ' AddPct wins over MinusPct when both are set. For example, Danga 1000 with
                    ' AddPct 20 adds 200, giving 1200; with only MinusPct 10 it gives 900.
                    dLineTotal = dLineTotal + (ojyR.Danga * (ojyR.AddPct / 100))
                ElseIf ojyR.MinusPct > 0 Then
                    dLineTotal = dLineTotal - (ojyR.Danga * (ojyR.MinusPct / 100))
                End If

                ' The adjustment passes through RoundD before it is added back to Danga, so only
                ' the delta, not the base price, is rounded.
                ojyR.Danga = ojyR.Danga + RoundD(dLineTotal, 2, False, "")
            End If
        End If
    End Sub

End Class
