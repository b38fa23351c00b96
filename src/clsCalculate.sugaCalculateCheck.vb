' Applies date-dependent pricing checks to a single detail record (ojyR) within the context of one
' treatment date (adR). Both records are passed ByRef and changed in place. The public entry
' point, sugaCalculateCheck, first handles a small set of yCode prefixes that can re-price the
' line and stop early. Otherwise it dispatches on hCode to the routine whose start date is the
' latest one not after adR.jrR.Ymd. The two jusa routines fold each qualifying line into running
' totals and flags in adR.chkR, or rebuild ojyR.Sanjung into a code for a fresh jkDangaSeek price.
Imports ixdeRelStructure

Partial Public Class clsCalculate
    ''' <summary>
    ''' Called once per detail line, so adR.chkR holds totals across all lines of the date. The
    ''' listed Gu values have empty cases and change nothing. Other values proceed only when Wecode
    ''' is not blank.
    ''' </summary>
    Private Sub jusaCalculateCheck20160101(ByRef adR As clsCalculateStructure.calculateDateRecord, ByRef ojyR As clsCalculateStructure.jyRecord)
        Dim jinStr As String

        Select Case UCase(ojyR.Gu)
            Case "2"
            Case "8"
            Case "9"
            Case "A"
            Case "B"
            Case "D"
            Case "E"
            Case Else
                If Trim(ojyR.Wecode) <> "" Then
                    Select Case Trim(ojyR.Gasan)
                        Case "1"
                            ' A zero Ilto stops before any flag or total is touched. A fractional
                            ' or negative Ilto gets past this check and is treated as 1 below.
                            If ojyR.Ilto = 0 Then Exit Sub
                            adR.chkR.inMedExist = True
                            ' injKeepDay keeps the largest Chongto seen, not a sum.
                            If adR.chkR.injKeepDay < ojyR.Chongto Then adR.chkR.injKeepDay = ojyR.Chongto
                            Select Case Trim(ojyR.mCode)
                                Case "10"
                                    ' Adds Ilto times Chongto, with Ilto counted as at least 1.
                                    ' For example, Ilto 2 and Chongto 3 adds 6, while Ilto 0.5 and
                                    ' Chongto 3 adds 3. Codes 20 through 40 below use the same
                                    ' rule.
                                    If ojyR.Ilto >= 1 Then
                                        adR.chkR.imInjDay = adR.chkR.imInjDay + (ojyR.Ilto * ojyR.Chongto)
                                    Else
                                        adR.chkR.imInjDay = adR.chkR.imInjDay + (1 * ojyR.Chongto)
                                    End If
                                Case "20"
                                    If ojyR.Ilto >= 1 Then
                                        adR.chkR.ivInjDay = adR.chkR.ivInjDay + (ojyR.Ilto * ojyR.Chongto)
                                    Else
                                        adR.chkR.ivInjDay = adR.chkR.ivInjDay + (1 * ojyR.Chongto)
                                    End If
                                Case "30"
                                    If ojyR.Ilto < 1 Then
                                        adR.chkR.fd100InjDay = adR.chkR.fd100InjDay + (1 * ojyR.Chongto)
                                    Else
                                        adR.chkR.fd100InjDay = adR.chkR.fd100InjDay + (ojyR.Ilto * ojyR.Chongto)
                                    End If
                                Case "31"
                                    If ojyR.Ilto < 1 Then
                                        adR.chkR.fd500InjDay = adR.chkR.fd500InjDay + (1 * ojyR.Chongto)
                                    Else
                                        adR.chkR.fd500InjDay = adR.chkR.fd500InjDay + (ojyR.Ilto * ojyR.Chongto)
                                    End If
                                Case "32"
                                    If ojyR.Ilto < 1 Then
                                        adR.chkR.fd1000InjDay = adR.chkR.fd1000InjDay + (1 * ojyR.Chongto)
                                    Else
                                        adR.chkR.fd1000InjDay = adR.chkR.fd1000InjDay + (ojyR.Ilto * ojyR.Chongto)
                                    End If
                                Case "40"
                                    ' Ymd is compared as a fixed-width yyyymmdd string, so the
                                    ' text order matches date order. A blank Ymd fails the test
                                    ' and adds nothing.
                                    If Trim(adR.jrR.Ymd) > "20000331" Then
                                        If ojyR.Ilto >= 1 Then
                                            adR.chkR.ivsInjDay = adR.chkR.ivsInjDay + (ojyR.Ilto * ojyR.Chongto)
                                        Else
                                            adR.chkR.ivsInjDay = adR.chkR.ivsInjDay + (1 * ojyR.Chongto)
                                        End If
                                    End If
                                Case "42"
                                    If Trim(ojyR.Wecode) <> "" And Trim(adR.jrR.Weibgu) = "2" Then
                                        ' Keeps the largest Chongto, and only when Weibgu is "2".
                                        If ojyR.Chongto > adR.chkR.etcInjDay Then adR.chkR.etcInjDay = ojyR.Chongto
                                    End If
                            End Select
                        Case "2"
                            Select Case Trim(ojyR.mCode)
                                Case "41"
                                    ' Nai must be 1 through 4 and naiChk "Y" before position 6 of
                                    ' Sanjung is set.
                                    If adR.swR.Nai > 0 And adR.swR.Nai < 5 And Trim(ojyR.naiChk) = "Y" Then
                                        ojyR.Sanjung(6) = "3"
                                    End If
                                    If Trim(ojyR.Jy6) = "1" And Trim(ojyR.Jy37) = "1" Then
                                        ojyR.Sanjung(7) = "2"
                                    End If
                                    ' Sanjung is joined with no separator. When characters 6 to 9,
                                    ' trimmed, read "000", the code is cut to its first five
                                    ' characters. Only a code still longer than five characters is
                                    ' re-priced; otherwise Danga keeps its current value.
                                    jinStr = Join(ojyR.Sanjung, "")
                                    If Trim(Mid(jinStr, 6, 4)) = "000" Then
                                        jinStr = Left(jinStr, 5)
                                    End If
                                    If Len(jinStr) > 5 Then
                                        ojyR.Danga = jkDangaSeek(jinStr, adR.jrR.Ymd, adR.jrR.Yuhyung, ojyR.Gu, ojyR.Danga, ojyR.NotJumsu, ojyR.Myung, False, "", False, "", "1")
                                    End If
                            End Select
                    End Select
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Differs from the 20160101 routine in these ways: it also skips Gu "1" and "5", and it has no
    ''' early exit for Ilto 0. It also tracks injTotDay, sets drugExist for dates from 20190101, and
    ''' chooses the Sanjung position 6 value from Nai alone.
    ''' </summary>
    Private Sub jusaCalculateCheck20170701(ByRef adR As clsCalculateStructure.calculateDateRecord, ByRef ojyR As clsCalculateStructure.jyRecord)
        Dim jinStr As String

        Select Case UCase(ojyR.Gu)
            Case "1"
            Case "2"
            Case "5"
            Case "8"
            Case "9"
            Case "A"
            Case "B"
            Case "D"
            Case "E"
            Case Else
                If Trim(ojyR.Wecode) <> "" Then
                    Select Case Trim(ojyR.Gasan)
                        Case "1"
                            adR.chkR.inMedExist = True
                            If adR.chkR.injKeepDay < ojyR.Chongto Then adR.chkR.injKeepDay = ojyR.Chongto
                            ' injTotDay, like injKeepDay, holds the maximum Chongto, not a total.
                            If adR.chkR.injTotDay < ojyR.Chongto Then adR.chkR.injTotDay = ojyR.Chongto
                            Select Case Trim(ojyR.mCode)
                                Case "10"
                                    ' For codes 10, 20 and 40, an Ilto of zero or less now adds
                                    ' nothing, and 0 < Ilto < 1 adds Chongto once.
                                    If ojyR.Ilto > 0 Then
                                        If ojyR.Ilto >= 1 Then
                                            adR.chkR.imInjDay = adR.chkR.imInjDay + (ojyR.Ilto * ojyR.Chongto)
                                        Else
                                            adR.chkR.imInjDay = adR.chkR.imInjDay + (1 * ojyR.Chongto)
                                        End If
                                    End If
                                Case "20"
                                    If ojyR.Ilto > 0 Then
                                        If ojyR.Ilto >= 1 Then
                                            adR.chkR.ivInjDay = adR.chkR.ivInjDay + (ojyR.Ilto * ojyR.Chongto)
                                        Else
                                            adR.chkR.ivInjDay = adR.chkR.ivInjDay + (1 * ojyR.Chongto)
                                        End If
                                    End If
                                Case "30"
                                    ' Codes 30, 31 and 32 have no Ilto > 0 guard. An Ilto of zero
                                    ' or less still adds 1 × Chongto, so Ilto 0 with Chongto 4
                                    ' adds 4.
                                    If ojyR.Ilto < 1 Then
                                        adR.chkR.fd100InjDay = adR.chkR.fd100InjDay + (1 * ojyR.Chongto)
                                    Else
                                        adR.chkR.fd100InjDay = adR.chkR.fd100InjDay + (ojyR.Ilto * ojyR.Chongto)
                                    End If
                                Case "31"
                                    If ojyR.Ilto < 1 Then
                                        adR.chkR.fd500InjDay = adR.chkR.fd500InjDay + (1 * ojyR.Chongto)
                                    Else
                                        adR.chkR.fd500InjDay = adR.chkR.fd500InjDay + (ojyR.Ilto * ojyR.Chongto)
                                    End If
                                Case "32"
                                    If ojyR.Ilto < 1 Then
                                        adR.chkR.fd1000InjDay = adR.chkR.fd1000InjDay + (1 * ojyR.Chongto)
                                    Else
                                        adR.chkR.fd1000InjDay = adR.chkR.fd1000InjDay + (ojyR.Ilto * ojyR.Chongto)
                                    End If
                                Case "40"
                                    If ojyR.Ilto > 0 And Trim(adR.jrR.Ymd) > "20000331" Then
                                        If ojyR.Ilto >= 1 Then
                                            adR.chkR.ivsInjDay = adR.chkR.ivsInjDay + (ojyR.Ilto * ojyR.Chongto)
                                        Else
                                            adR.chkR.ivsInjDay = adR.chkR.ivsInjDay + (1 * ojyR.Chongto)
                                        End If
                                    End If
                                Case "42"
                                    If Trim(ojyR.Wecode) <> "" And Trim(adR.jrR.Weibgu) = "2" Then
                                        If ojyR.Chongto > adR.chkR.etcInjDay Then adR.chkR.etcInjDay = ojyR.Chongto
                                    End If
                            End Select
                            ' Runs after the mCode branch for every Gasan "1" line, whatever its
                            ' mCode.
                            If Trim(adR.jrR.Ymd) >= "20190101" Then
                                Select Case Trim(ojyR.Jy28)
                                    Case "1", "2"
                                        adR.chkR.drugExist = True
                                End Select
                            End If
                        Case "2"
                            Select Case Trim(ojyR.mCode)
                                Case "41"
                                    ' Nai 1 gives "1", and Nai 2 or 3 gives "6". Any other Nai
                                    ' leaves position 6 as it came in.
                                    Select Case adR.swR.Nai
                                        Case 1
                                            ojyR.Sanjung(6) = "1"
                                        Case 2, 3
                                            ojyR.Sanjung(6) = "6"
                                    End Select
                                    If Trim(ojyR.Jy6) = "1" And Trim(ojyR.Jy37) = "1" Then
                                        ojyR.Sanjung(7) = "2"
                                    End If
                                    ' Same truncate-then-reprice step as in the 20160101 routine.
                                    jinStr = Join(ojyR.Sanjung, "")
                                    If Trim(Mid(jinStr, 6, 4)) = "000" Then
                                        jinStr = Left(jinStr, 5)
                                    End If
                                    If Len(jinStr) > 5 Then
                                        ojyR.Danga = jkDangaSeek(jinStr, adR.jrR.Ymd, adR.jrR.Yuhyung, ojyR.Gu, ojyR.Danga, ojyR.NotJumsu, ojyR.Myung, False, "", False, "", "1")
                                    End If
                            End Select
                    End Select
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Called per detail line. isInspect is reset first, so a value left over from an earlier call
    ''' never carries into this one.
    ''' </summary>
    Public Sub sugaCalculateCheck(ByRef adR As clsCalculateStructure.calculateDateRecord, ByRef ojyR As clsCalculateStructure.jyRecord, ByRef itChojae As String)
        ojyR.isInspect = False
        Dim a2 As String
        Dim aChojae As String

        ' Giwang is compared as text, so a blank value, "0" and "1" all pass. Left takes at most
        ' five characters, so a shorter yCode is compared as it stands.
        If adR.swR.isInspect And Trim(ojyR.Giwang) <= "1" Then
            a2 = Left(ojyR.yCode, 5)
            If a2 = "AA154" Or a2 = "AA155" Or a2 = "D5820" Or a2 = "G2101" Then
                ojyR.isInspect = True
                ' A matching yCode longer than five characters is cut to five characters, and
                ' Sanjung positions 6 to 8 are zeroed. It is then priced again and the method
                ' returns without the hCode dispatch. A matching five-character yCode is only
                ' flagged and falls through to the dispatch.
                If Len(ojyR.yCode) > 5 Then
                    ojyR.yCode = Left(ojyR.yCode, 5)
                    ojyR.Sanjung(6) = "0"
                    ojyR.Sanjung(7) = "0"
                    ojyR.Sanjung(8) = "0"
                    ojyR.Danga = jkDangaSeek(ojyR.yCode, adR.jrR.Ymd, adR.jrR.Yuhyung, ojyR.Gu, ojyR.Danga, ojyR.NotJumsu, ojyR.Myung, False, "", False, "", "1")
                    Exit Sub
                End If
            End If
        End If

        ' Each branch picks a version by Ymd, compared as yyyymmdd text. A blank Ymd is lower than
        ' every threshold and so selects the oldest routine. hCode values not listed here get no
        ' check.
        Select Case ojyR.hCode
            Case "01"
                ' This is a string range, so "1" and "2" pass, and so do longer values such as
                ' "10".
                If Trim(ojyR.Yakgu) >= "1" And Trim(ojyR.Yakgu) <= "2" Then
                    aChojae = itChojae
                    ' The record's own Chojae replaces the passed-in itChojae only when Weibgu is
                    ' "2".
                    If Trim(adR.jrR.Weibgu) = "2" Then
                        aChojae = Trim(adR.jrR.Chojae)
                    End If
                    ' Records whose Sahoiyn is "Y", in any case, skip the check entirely.
                    If UCase(Trim(adR.swR.Sahoiyn)) <> "Y" Then
                        If Trim(adR.jrR.Ymd) < "20170701" Then
                            Call jinchalCalculateCheck(adR, ojyR, aChojae)
                        Else
                            If Trim(adR.jrR.Ymd) >= "20170701" Then
                                Call jinchalCalculateCheck20170701(adR, ojyR, aChojae)
                            End If
                        End If
                    End If
                End If
            Case "05"
                If Trim(adR.jrR.Ymd) >= "20170701" Then
                    Call machuiCalculateCheck20170701(adR, ojyR)
                Else
                    If Trim(adR.jrR.Ymd) >= "20160101" Then
                        Call machuiCalculateCheck20160101(adR, ojyR)
                    Else
                        Call machuiCalculateCheck(adR, ojyR)
                    End If
                End If
            Case "07"
                ' Only one version exists for this hCode, used whatever the date.
                Call jongsinCalculateCheck20160101(adR, ojyR)
            Case "08"
                If Trim(adR.jrR.Ymd) >= "20170701" Then
                    Call susulCalculateCheck20170701(adR, ojyR)
                Else
                    If Trim(adR.jrR.Ymd) >= "20160101" Then
                        Call susulCalculateCheck20160101(adR, ojyR)
                    Else
                        ' The upper bound is already guaranteed by the outer branch. So dates from
                        ' 20140801 up to 20151231 take this routine, and earlier dates take the
                        ' base one.
                        If Trim(adR.jrR.Ymd) >= "20140801" And Trim(adR.jrR.Ymd) < "20160101" Then
                            Call susulCalculateCheck20140801(adR, ojyR)
                        Else
                            Call susulCalculateCheck(adR, ojyR)
                        End If
                    End If
                End If
            Case "09"
                If Trim(adR.jrR.Ymd) >= "20170701" Then
                    Call gumsaCalculateCheck20170701(adR, ojyR)
                Else
                    If Trim(adR.jrR.Ymd) >= "20160101" Then
                        Call gumsaCalculateCheck20160101(adR, ojyR)
                    Else
                        Call gumsaCalculateCheck(adR, ojyR)
                    End If
                End If
            Case "10"
                ' Four date bands: from 20240101, from 20170701, from 20160101, and anything
                ' earlier. The "11" and "12" branches use the same cutoffs.
                If Trim(adR.jrR.Ymd) >= "20240101" Then
                    Call xrayCalculateCheck20240101(adR, ojyR)
                ElseIf Trim(adR.jrR.Ymd) >= "20170701" Then
                    Call xrayCalculateCheck20170701(adR, ojyR)
                Else
                    If Trim(adR.jrR.Ymd) >= "20160101" Then
                        Call xrayCalculateCheck20160101(adR, ojyR)
                    Else
                        Call xrayCalculateCheck(adR, ojyR)
                    End If
                End If
            Case "11"
                ' Same four date bands as hCode "10".
                If Trim(adR.jrR.Ymd) >= "20240101" Then
                    Call ctCalculateCheck20240101(adR, ojyR)
                ElseIf Trim(adR.jrR.Ymd) >= "20170701" Then
                    Call ctCalculateCheck20170701(adR, ojyR)
                Else
                    If Trim(adR.jrR.Ymd) >= "20160101" Then
                        Call ctCalculateCheck20160101(adR, ojyR)
                    Else
                        Call ctCalculateCheck(adR, ojyR)
                    End If
                End If
            Case "12"
                ' Same four date bands as hCode "10".
                If Trim(adR.jrR.Ymd) >= "20240101" Then
                    Call mriCalculateCheck20240101(adR, ojyR)
                ElseIf Trim(adR.jrR.Ymd) >= "20170701" Then
                    Call mriCalculateCheck20170701(adR, ojyR)
                Else
                    If Trim(adR.jrR.Ymd) >= "20160101" Then
                        Call mriCalculateCheck20160101(adR, ojyR)
                    Else
                        Call mriCalculateCheck(adR, ojyR)
                    End If
                End If
        End Select
    End Sub
End Class
