' Adds up to six day-count charge lines to the record adR, with codes ZZZ99024, ZZZ99025,
' ZZZ99089, ZZZ99026, ZZZ99027 and ZZZ99028, one for each counter in adR.chkR that is above zero.
' For each line, the counter is first clamped in place to a cap. The cap comes from fixed-position
' fields of WSREC.Setup9 and WSREC.Setup23, or from fixed fallback limits chosen by Weibgu,
' Yuhyung and Ymd. Next, a unit price is read from adR.kbysR.KiYs and an age-based surcharge may
' be added to it. ysAdd then fills x, and x is appended to adR.jyR when ysAdd returns True. Ymd is
' compared as eight-digit text, so the string comparisons order the same way as the dates they
' hold.
Option Strict Off
Option Explicit On

Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon
Imports pelnodexVarSetup.clsVarSetup
Imports pelnodexModels.clsModels
Imports pelnodexRefInterface.ICommonInterface

Partial Public Class clsCalculate

    ''' <summary>
    ''' Callers see the clamped day counters afterwards because adR is passed ByRef. Jaboyn and
    ''' checkTrue only decide which lines are added. adR.jyR must already be an allocated array,
    ''' because every append reads its UBound.
    ''' </summary>
    Public Sub autoJusaAdd(ByRef adR As calculateDateRecord, ByRef Jaboyn As String, Optional ByVal checkTrue As Boolean = False)
        Dim i As Integer, jyjy As String, n As Integer, K As Integer
        Dim gaCode As String
        Dim jsSage1 As Integer, jsSage11 As Integer, jsSage2 As Integer, jsSage22 As Integer
        Dim jsSage3 As Integer, jsSage33 As Integer, jsSage4 As Integer, jsSage44 As Integer
        Dim jsSage5 As Integer, jsSage55 As Integer


        gaCode = ""
        Dim iSuik As Double = 0
        Dim iGama As Double = 0
        ' A single x serves as the output of every ysAdd call, and its contents are copied into
        ' adR.jyR after each successful call.
        Dim x As jyRecord

        x = New jyRecord



        i = 0
        ' Setup9 is read as two-digit fields starting at characters 1, 4, 7 and 10 of the trimmed
        ' text. A field that is not numeric leaves its variable at 0, and a 0 makes the later code
        ' fall back to fixed limits.
        If IsNumeric(Left(Trim(WSREC.Setup9), 2)) = True Then i = CInt(Left(Trim(WSREC.Setup9), 2))
        jsSage1 = 0
        If IsNumeric(Mid(Trim(WSREC.Setup9), 4, 2)) = True Then jsSage1 = CInt(Mid(Trim(WSREC.Setup9), 4, 2))
        jsSage11 = 0
        If IsNumeric(Mid(Trim(WSREC.Setup9), 7, 2)) = True Then jsSage11 = CInt(Left(Trim(WSREC.Setup9), 2))
        jsSage44 = 0
        If IsNumeric(Mid(Trim(WSREC.Setup9), 10, 2)) = True Then jsSage44 = CInt(Mid(Trim(WSREC.Setup9), 4, 2))



        jsSage2 = 0
        ' Setup23 is parsed in the same way. jsSage2 caps the first counter for Weibgu "1" with
        ' Yuhyung "07", and jsSage22 caps it for other Weibgu values with Yuhyung "07".
        If IsNumeric(Left(Trim(WSREC.Setup23), 2)) = True Then jsSage2 = CInt(Left(Trim(WSREC.Setup23), 2))
        jsSage22 = 0
        If IsNumeric(Mid(Trim(WSREC.Setup23), 4, 2)) = True Then jsSage22 = CInt(Mid(Trim(WSREC.Setup23), 4, 2))
        jsSage33 = 0
        If IsNumeric(Mid(Trim(WSREC.Setup23), 7, 2)) = True Then jsSage33 = CInt(Left(Trim(WSREC.Setup23), 2))
        jsSage55 = 0
        If IsNumeric(Mid(Trim(WSREC.Setup23), 10, 2)) = True Then jsSage55 = CInt(Mid(Trim(WSREC.Setup23), 4, 2))


        ' VB's And binds tighter than Or here. So the line is skipped only when all three hold:
        ' Weibgu is "1"; Jaboyn is 1, 3 or 5, or Jr2 is 1 or 3; and either Ymd lies outside the
        ' Sw5 "Y" window, or Sw18 is "Y" with checkTrue set. The Sw5 window runs from 20080101 to
        ' before 20220401 for Yuhyung "08", and to before 20191101 for other types.
        If adR.chkR.imInjDay > 0 And Not (Trim(adR.jrR.Weibgu) = "1" And (Trim(Jaboyn) = "1" Or Trim(Jaboyn) = "3" Or Trim(Jaboyn) = "5" Or Trim(adR.jrR.Jr2) = "1" Or Trim(adR.jrR.Jr2) = "3") And (Trim(adR.jrR.Weibgu) = "1" And Not (UCase(adR.swR.Sw5) = "Y" And Trim(adR.jrR.Ymd) >= "20080101" And ((Trim(adR.jrR.Yuhyung) = "08" And Trim(adR.jrR.Ymd) < "20220401") Or (Trim(adR.jrR.Yuhyung) <> "08" And Trim(adR.jrR.Ymd) < "20191101"))) Or UCase(adR.swR.Sw18) = "Y" And checkTrue)) Then
            jyjy = ""
            gaCode = "000"
            If Trim(adR.jrR.Weibgu) = "1" Then
                If Trim(adR.jrR.Yuhyung) = "07" Then
                    If jsSage2 > 0 Then
                        If adR.chkR.imInjDay > jsSage2 Then adR.chkR.imInjDay = jsSage2
                    Else
                        ' With no Setup23 cap, any count above 1 becomes 2; for example, 5 becomes
                        ' 2. The one exception is Ymd from 20000820 up to 20011130, where counts
                        ' above 3 become 4.
                        If Trim(adR.jrR.Ymd) < "19991008" Then
                            If adR.chkR.imInjDay > 1 Then adR.chkR.imInjDay = 2
                        ElseIf Trim(adR.jrR.Ymd) < "20000820" Then
                            If adR.chkR.imInjDay > 1 Then adR.chkR.imInjDay = 2
                        ElseIf Trim(adR.jrR.Ymd) < "20011201" Then
                            If adR.chkR.imInjDay > 3 Then adR.chkR.imInjDay = 4
                        Else
                            If adR.chkR.imInjDay > 1 Then adR.chkR.imInjDay = 2
                        End If
                    End If

                ElseIf Trim(adR.jrR.Yuhyung) = "06" Then
                Else

                    ' Yuhyung "06" leaves the count as it is. For other types, the count is capped
                    ' at i from Setup9, or at 2 when i is 0.
                    If adR.chkR.imInjDay <= 1 Then
                        adR.chkR.imInjDay = 1
                    End If


                    If i > 0 Then
                        If adR.chkR.imInjDay > i Then adR.chkR.imInjDay = i
                    Else
                        If adR.chkR.imInjDay > 1 Then adR.chkR.imInjDay = 2
                    End If
                End If
            Else
                ' When Weibgu is not "1", the caps are jsSage22 for Yuhyung "07" and jsSage1 for
                ' the other types. Each falls back to a limit of 1 when its field was 0.
                If Trim(adR.jrR.Yuhyung) = "07" Then
                    If jsSage22 > 0 Then
                        If adR.chkR.imInjDay > jsSage22 Then adR.chkR.imInjDay = jsSage22
                    Else
                        If adR.chkR.imInjDay > 0 Then adR.chkR.imInjDay = 1
                    End If
                ElseIf Trim(adR.jrR.Yuhyung) = "06" Then
                Else
                    If jsSage1 > 0 Then
                        If adR.chkR.imInjDay > jsSage1 Then adR.chkR.imInjDay = jsSage1
                    Else
                        If adR.chkR.imInjDay > 0 Then adR.chkR.imInjDay = 1
                    End If
                End If

            End If
            ' The billed day count is never below 1.
            If adR.chkR.imInjDay < 1 Then adR.chkR.imInjDay = 1

            jyjy = "ZZZ99024"
            ' The unit price for this line is element 24 of KiYs, which matches the code suffix
            ' 24. The day count goes to ysAdd as a Long.
            iSuik = adR.kbysR.KiYs(24)
            If ysAdd(jyjy, adR.jrR, x, True, iSuik, gaCode, CLng(adR.chkR.imInjDay), 0, "", "", False, "0", "", "", False, 0, False, True, adR.kbysR, 0, False, "", "", "", "", "", "", "") = True Then
                ' The array grows by one and the new slot takes the filled x. Earlier entries are
                ' kept by Preserve.
                ReDim Preserve adR.jyR(UBound(adR.jyR) + 1)
                adR.jyR(UBound(adR.jyR)) = x
            End If
        End If
        ' The gate is identical to the one for the first line, but applied to ivInjDay.
        If adR.chkR.ivInjDay > 0 And Not (Trim(adR.jrR.Weibgu) = "1" And (Trim(Jaboyn) = "1" Or Trim(Jaboyn) = "3" Or Trim(Jaboyn) = "5" Or Trim(adR.jrR.Jr2) = "1" Or Trim(adR.jrR.Jr2) = "3") And (Trim(adR.jrR.Weibgu) = "1" And Not (UCase(adR.swR.Sw5) = "Y" And Trim(adR.jrR.Ymd) >= "20080101" And ((Trim(adR.jrR.Yuhyung) = "08" And Trim(adR.jrR.Ymd) < "20220401") Or (Trim(adR.jrR.Yuhyung) <> "08" And Trim(adR.jrR.Ymd) < "20191101"))) Or UCase(adR.swR.Sw18) = "Y" And checkTrue)) Then
            jyjy = ""
            gaCode = "000"
            ' Here there is no split by Weibgu. Every branch except Yuhyung "06" turns any
            ' positive count into 1.
            If Trim(adR.jrR.Yuhyung) = "07" Then
                If Trim(adR.jrR.Ymd) < "19991008" Then
                    If adR.chkR.ivInjDay > 0 Then adR.chkR.ivInjDay = 1
                ElseIf Trim(adR.jrR.Ymd) < "20000820" Then
                    If adR.chkR.ivInjDay > 0 Then adR.chkR.ivInjDay = 1
                Else
                    If adR.chkR.ivInjDay <> 1 Then adR.chkR.ivInjDay = 1
                End If
            ElseIf Trim(adR.jrR.Yuhyung) = "06" Then
            Else
                If adR.chkR.ivInjDay > 0 Then adR.chkR.ivInjDay = 1
            End If
            If adR.chkR.ivInjDay < 1 Then adR.chkR.ivInjDay = 1
            jyjy = "ZZZ99025"
            iSuik = adR.kbysR.KiYs(25)

            ' Before 20170701, Nai values 1 to 4 add a surcharge of KiYs(39) percent and set the
            ' first gaCode digit to "3".
            If Trim(adR.jrR.Ymd) < "20170701" Then
                n = adR.swR.Nai
                Select Case n
                    Case 1, 2, 3, 4
                        iGama = iSuik * (adR.kbysR.KiYs(39) / 100)
                        iGama = RoundD(iGama, 2, False, "")
                        gaCode = "3" & Mid(gaCode, 2, 2)
                End Select
            Else
                ' From 20170701, Nai 1 adds 50% and gives gaCode "100", and Nai 2 or 3 adds 30%
                ' and gives "600". For example, a price of 1000 with Nai 1 gives iGama 500 and a
                ' total of 1500.
                K = adR.swR.Nai
                Select Case K
                    Case 1
                        iGama = iSuik * 0.5
                        iGama = RoundD(iGama, 2, False, "")
                        gaCode = "1" & Mid(gaCode, 2, 2)
                    Case 2, 3
                        iGama = iSuik * 0.3
                        iGama = RoundD(iGama, 2, False, "")
                        gaCode = "6" & Mid(gaCode, 2, 2)
                End Select
            End If
            ' ysAdd receives the surcharged price.
            iSuik = iSuik + iGama

            If ysAdd(jyjy, adR.jrR, x, True, iSuik, gaCode, CLng(adR.chkR.ivInjDay), 0, "", "", False, "0", "", "", False, 0, False, True, adR.kbysR, 0, False, "", "", "", "", "", "", "") = True Then
                ReDim Preserve adR.jyR(UBound(adR.jyR) + 1)
                adR.jyR(UBound(adR.jyR)) = x
            End If
        End If
        ' The ZZZ99089 line and the three fd lines are considered only when Ymd is 20000401 or
        ' later.
        If Trim(adR.jrR.Ymd) >= "20000401" Then
            If adR.chkR.ivsInjDay > 0 And Not (Trim(adR.jrR.Weibgu) = "1" And (Trim(Jaboyn) = "1" Or Trim(Jaboyn) = "3" Or Trim(Jaboyn) = "5" Or Trim(adR.jrR.Jr2) = "1" Or Trim(adR.jrR.Jr2) = "3") And (Trim(adR.jrR.Weibgu) = "1" And Not (UCase(adR.swR.Sw5) = "Y" And Trim(adR.jrR.Ymd) >= "20080101" And ((Trim(adR.jrR.Yuhyung) = "08" And Trim(adR.jrR.Ymd) < "20220401") Or (Trim(adR.jrR.Yuhyung) <> "08" And Trim(adR.jrR.Ymd) < "20191101"))) Or UCase(adR.swR.Sw18) = "Y" And checkTrue)) Then
                jyjy = ""
                gaCode = "000"
                ' For Weibgu "1", every branch except Yuhyung "06" caps ivsInjDay at 2, whatever
                ' the date.
                If Trim(adR.jrR.Weibgu) = "1" Then
                    If Trim(adR.jrR.Yuhyung) = "07" Then
                        If Trim(adR.jrR.Ymd) < "19991008" Then
                            If adR.chkR.ivsInjDay > 1 Then adR.chkR.ivsInjDay = 2
                        ElseIf Trim(adR.jrR.Ymd) < "20000820" Then
                            If adR.chkR.ivsInjDay > 1 Then adR.chkR.ivsInjDay = 2
                        Else
                            If adR.chkR.ivsInjDay > 1 Then adR.chkR.ivsInjDay = 2
                        End If
                    ElseIf Trim(adR.jrR.Yuhyung) = "06" Then
                    Else
                        If adR.chkR.ivsInjDay > 1 Then adR.chkR.ivsInjDay = 2
                    End If
                Else

                    ' The cap of 1 applies only to Weibgu "2"; other non-"1" values keep their
                    ' count.
                    If adR.jrR.Weibgu = "2" Then
                        If adR.chkR.ivsInjDay > 0 Then adR.chkR.ivsInjDay = 1
                    End If
                End If
                If adR.chkR.ivsInjDay < 1 Then adR.chkR.ivsInjDay = 1
                jyjy = "ZZZ99089"
                iSuik = adR.kbysR.KiYs(89)
                If ysAdd(jyjy, adR.jrR, x, True, iSuik, gaCode, CLng(adR.chkR.ivsInjDay), 0, "", "", False, "0", "", "", False, 0, False, True, adR.kbysR, 0, False, "", "", "", "", "", "", "") = True Then
                    ReDim Preserve adR.jyR(UBound(adR.jyR) + 1)
                    adR.jyR(UBound(adR.jyR)) = x
                End If
            End If
            ' When checkTrue is set and Weibgu is "1" with Sw5 "Y" inside the same date window as
            ' the gate, the method returns here. In that case none of the three fd lines is added.
            If checkTrue = True Then
                If Trim(adR.jrR.Weibgu) = "1" Then
                    If UCase(adR.swR.Sw5) = "Y" Then
                        If Trim(adR.jrR.Yuhyung) = "08" Then
                            If UCase(adR.swR.Sw5) = "Y" And Trim(adR.jrR.Ymd) >= "20080101" And Trim(adR.jrR.Ymd) < "20220401" Then
                                Exit Sub
                            End If
                        Else
                            If UCase(adR.swR.Sw5) = "Y" And Trim(adR.jrR.Ymd) >= "20080101" And Trim(adR.jrR.Ymd) < "20191101" Then
                                Exit Sub
                            End If
                        End If
                    End If
                End If

            End If
            ' The fd lines do not check the Jaboyn/Jr2 gate; they depend only on their counter
            ' being positive and on the early return above.
            If adR.chkR.fd100InjDay > 0 Then
                jyjy = ""
                gaCode = "000"
                If adR.chkR.fd100InjDay < 1 Then adR.chkR.fd100InjDay = 1
                jyjy = "ZZZ99026"
                iSuik = adR.kbysR.KiYs(26)

                ' This surcharge follows the same age and date rules as the ZZZ99025 line, but its
                ' percentage before 20170701 is KiYs(38) instead of KiYs(39).
                If Trim(adR.jrR.Ymd) < "20170701" Then
                    jsSage3 = adR.swR.Nai
                    Select Case jsSage3
                        Case 1, 2, 3, 4
                            iGama = iSuik * (adR.kbysR.KiYs(38) / 100)
                            iGama = RoundD(iGama, 2, False, "")
                            gaCode = "3" & Mid(gaCode, 2, 2)
                    End Select
                Else
                    jsSage33 = adR.swR.Nai
                    Select Case jsSage33
                        Case 1
                            iGama = iSuik * 0.5
                            iGama = RoundD(iGama, 2, False, "")
                            gaCode = "1" & Mid(gaCode, 2, 2)
                        Case 2, 3
                            iGama = iSuik * 0.3
                            iGama = RoundD(iGama, 2, False, "")
                            gaCode = "6" & Mid(gaCode, 2, 2)
                    End Select
                End If
                iSuik = iSuik + iGama

                If ysAdd(jyjy, adR.jrR, x, True, iSuik, gaCode, CLng(adR.chkR.fd100InjDay), 0, "", "", False, "0", "", "", False, 0, False, True, adR.kbysR, 0, False, "", "", "", "", "", "", "") = True Then
                    ReDim Preserve adR.jyR(UBound(adR.jyR) + 1)
                    adR.jyR(UBound(adR.jyR)) = x
                End If
            End If
            ' The fd500 line repeats the fd100 pattern with code ZZZ99027 and price KiYs(27),
            ' using the same KiYs(38) percentage before 20170701.
            If adR.chkR.fd500InjDay > 0 Then
                jyjy = ""
                gaCode = "000"
                If adR.chkR.fd500InjDay < 1 Then adR.chkR.fd500InjDay = 1
                jyjy = "ZZZ99027"
                iSuik = adR.kbysR.KiYs(27)
                If Trim(adR.jrR.Ymd) < "20170701" Then
                    jsSage4 = adR.swR.Nai
                    Select Case jsSage4
                        Case 1, 2, 3, 4
                            iGama = iSuik * (adR.kbysR.KiYs(38) / 100)
                            iGama = RoundD(iGama, 2, False, "")
                            gaCode = "3" & Mid(gaCode, 2, 2)
                    End Select
                Else
                    jsSage44 = adR.swR.Nai
                    Select Case jsSage44
                        Case 1
                            iGama = iSuik * 0.5
                            iGama = RoundD(iGama, 2, False, "")
                            gaCode = "1" & Mid(gaCode, 2, 2)
                        Case 2, 3
                            iGama = iSuik * 0.3
                            iGama = RoundD(iGama, 2, False, "")
                            gaCode = "6" & Mid(gaCode, 2, 2)
                    End Select
                End If
                iSuik = iSuik + iGama
                If ysAdd(jyjy, adR.jrR, x, True, iSuik, gaCode, CLng(adR.chkR.fd500InjDay), 0, "", "", False, "0", "", "", False, 0, False, True, adR.kbysR, 0, False, "", "", "", "", "", "", "") = True Then
                    ReDim Preserve adR.jyR(UBound(adR.jyR) + 1)
                    adR.jyR(UBound(adR.jyR)) = x
                End If
            End If
            ' The fd1000 line repeats the pattern with code ZZZ99028 and price KiYs(28).
            If adR.chkR.fd1000InjDay > 0 Then
                jyjy = ""
                gaCode = "000"
                If adR.chkR.fd1000InjDay < 1 Then adR.chkR.fd1000InjDay = 1
                jyjy = "ZZZ99028"
                iSuik = adR.kbysR.KiYs(28)
                If Trim(adR.jrR.Ymd) < "20170701" Then
                    jsSage5 = adR.swR.Nai
                    Select Case jsSage5
                        Case 1, 2, 3, 4
                            iGama = iSuik * (adR.kbysR.KiYs(38) / 100)
                            iGama = RoundD(iGama, 2, False, "")
                            gaCode = "3" & Mid(gaCode, 2, 2)
                    End Select
                Else
                    jsSage55 = adR.swR.Nai
                    Select Case jsSage55
                        Case 1
                            iGama = iSuik * 0.5
                            iGama = RoundD(iGama, 2, False, "")
                            gaCode = "1" & Mid(gaCode, 2, 2)
                        Case 2, 3
                            iGama = iSuik * 0.3
                            iGama = RoundD(iGama, 2, False, "")
                            gaCode = "6" & Mid(gaCode, 2, 2)
                    End Select
                End If
                iSuik = iSuik + iGama
                If ysAdd(jyjy, adR.jrR, x, True, iSuik, gaCode, CLng(adR.chkR.fd1000InjDay), 0, "", "", False, "0", "", "", False, 0, False, True, adR.kbysR, 0, False, "", "", "", "", "", "", "") = True Then
                    ReDim Preserve adR.jyR(UBound(adR.jyR) + 1)
                    adR.jyR(UBound(adR.jyR)) = x
                End If
            End If
        End If

    End Sub

End Class
