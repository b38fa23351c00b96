' Two per-record checks fold one jyRecord into the day counters and flags held in a
' calculateDateRecord's chkR. Both take their records ByRef, so every change reaches the caller.
' toyakCalculateCheck acts only when Gasan is "1", branching on whether Wecode is blank, then on
' mCode, Weibgu and teChongto, and mostly keeps the largest Chongto seen in each counter.
' jusaCalculateCheck acts only when Wecode is non-blank: for Gasan "1" it adds Ilto times Chongto
' into per-mCode totals, and for Gasan "2" with mCode "41" it can raise the record's own Danga.
' Both methods return early for the same set of Gu codes.
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon

Partial Public Class clsCalculate

    ''' <summary>
    ''' Most updates keep the larger of the stored value and Chongto, so their result does not
    ''' depend on record order. teOutMedDay (mCode "23") and teMedDay/teMedDay2 (mCode "22") are
    ''' plainly assigned, so for those the later record wins.
    ''' </summary>
    Private Sub toyakCalculateCheck(ByRef adR As calculateDateRecord, ByRef ojyR As jyRecord)
        Dim sKesan As String = UCase(ojyR.Gu)
        ' Gu is upper-cased first, so lower-case "a", "b", "d" and "e" are skipped too.
        Select Case sKesan
            Case "2", "8", "9", "A", "B", "D", "E"
                Exit Sub
        End Select

        If Trim(ojyR.Gasan) = "1" Then
            ' With a blank Wecode only the three out-counters below can change; no exist flag is
            ' set on this path.
            If Trim(ojyR.Wecode) = "" Then
                With ojyR
                    Select Case Trim(.mCode)
                        Case "30"
                            If .Chongto > adR.chkR.outImMedDay Then adR.chkR.outImMedDay = .Chongto
                        Case "31", "32"
                            If .Chongto > adR.chkR.outEmMedDay Then adR.chkR.outEmMedDay = .Chongto
                        Case "23"
                            adR.chkR.teOutMedDay = .Chongto
                    End Select
                End With
            Else
                Select Case Trim(ojyR.mCode)
                    Case "10"
                        ' medKeepDay is raised for mCode "10" records whatever Weibgu is.
                        If adR.chkR.medKeepDay < ojyR.Chongto Then adR.chkR.medKeepDay = ojyR.Chongto
                        If Trim(adR.jrR.Weibgu) = "1" Then      '급여_입원
                            If adR.chkR.ibTotDay < ojyR.Chongto Then adR.chkR.ibTotDay = ojyR.Chongto
                            ' Ymd is compared as text, which orders correctly only while it is an
                            ' eight-digit yyyymmdd string.
                            If Trim(ojyR.Amp) = "2" And Trim(adR.jrR.Ymd) >= "20110701" Then   '약제_자가조제
                                If adR.jrR.teChongto > 0 Then
                                    ' And binds tighter than Or, so this test is the same as the
                                    ' parenthesised one on the non-Amp path. Example: teChongto 1,
                                    ' Chongto 3, TewonYak "1" passes; teChongto 2, Chongto 1 fails
                                    ' and falls to the else branch.
                                    If adR.jrR.teChongto = 1 And ojyR.Chongto > 0 And Trim(ojyR.TewonYak) = "1" Or adR.jrR.teChongto > 1 And ojyR.Chongto > 1 Then    '회복실 퇴원당일 약제 체크(이전날 지정관리료)
                                        With adR.chkR
                                            If ojyR.Chongto > .tePackMedDay Then .tePackMedDay = ojyR.Chongto
                                            ' teIbMedDay is set only when Chongto runs past
                                            ' teChongto, e.g. teChongto 1 and Chongto 3.
                                            If adR.jrR.teChongto < ojyR.Chongto Then
                                                .teIbMedDay = 1
                                            End If
                                            If Trim(adR.jrR.Ymd) >= "20190101" Then '약제분류조건추가_20190204
                                                Select Case Trim(ojyR.Jy28)
                                                    Case "1", "2"
                                                        .teDrugExist = True
                                                End Select
                                            End If
                                            ' This branch sets teMedExist and teDrugExist but
                                            ' leaves inMedExist and drugExist untouched.
                                            .teMedExist = True
                                        End With
                                    Else
                                        ' The record fails the te test, so its days count toward
                                        ' the ib counters, yet teIbMedDay is still set to 1.
                                        adR.chkR.inMedExist = True
                                        If ojyR.Chongto > adR.chkR.ibPackMedDay Then adR.chkR.ibPackMedDay = ojyR.Chongto
                                        adR.chkR.teIbMedDay = 1
                                        If Trim(adR.jrR.Ymd) >= "20190101" Then '약제분류조건추가_20190204
                                            Select Case Trim(ojyR.Jy28)
                                                Case "1", "2"
                                                    adR.chkR.drugExist = True
                                            End Select
                                        End If
                                    End If
                                Else
                                    ' With teChongto 0 the te test is skipped and teIbMedDay is
                                    ' left unchanged.
                                    adR.chkR.inMedExist = True
                                    If ojyR.Chongto > adR.chkR.ibPackMedDay Then adR.chkR.ibPackMedDay = ojyR.Chongto
                                    If Trim(adR.jrR.Ymd) >= "20190101" Then '약제분류조건추가_20190204
                                        Select Case Trim(ojyR.Jy28)
                                            Case "1", "2"
                                                adR.chkR.drugExist = True
                                        End Select
                                    End If
                                End If
                            Else
                                ' This mirrors the Amp "2" path, but it writes the Im counters
                                ' (teImMedDay, ibImMedDay) instead of the Pack ones.
                                If adR.jrR.teChongto > 0 Then
                                    If (adR.jrR.teChongto = 1 And ojyR.Chongto > 0 And Trim(ojyR.TewonYak) = "1") Or (adR.jrR.teChongto > 1 And ojyR.Chongto > 1) Then  '회복실 퇴원당일 약제 체크(이전날 지정관리료)
                                        With adR.chkR
                                            If ojyR.Chongto > .teImMedDay Then .teImMedDay = ojyR.Chongto
                                            If adR.jrR.teChongto < ojyR.Chongto Then
                                                .teIbMedDay = 1
                                            End If
                                            If Trim(adR.jrR.Ymd) >= "20190101" Then '약제분류조건추가_20190204
                                                Select Case Trim(ojyR.Jy28)
                                                    Case "1", "2"
                                                        .teDrugExist = True
                                                End Select
                                            End If
                                            .teMedExist = True
                                        End With
                                    Else
                                        adR.chkR.inMedExist = True
                                        If ojyR.Chongto > adR.chkR.ibImMedDay Then adR.chkR.ibImMedDay = ojyR.Chongto
                                        adR.chkR.teIbMedDay = 1
                                        If Trim(adR.jrR.Ymd) >= "20190101" Then '약제분류조건추가_20190204
                                            Select Case Trim(ojyR.Jy28)
                                                Case "1", "2"
                                                    adR.chkR.drugExist = True
                                            End Select
                                        End If
                                    End If
                                Else
                                    adR.chkR.inMedExist = True
                                    If ojyR.Chongto > adR.chkR.ibImMedDay Then adR.chkR.ibImMedDay = ojyR.Chongto
                                    If Trim(adR.jrR.Ymd) >= "20190101" Then '약제분류조건추가_20190204
                                        Select Case Trim(ojyR.Jy28)
                                            Case "1", "2"
                                                adR.chkR.drugExist = True
                                        End Select
                                    End If
                                End If
                            End If
                        Else
                            ' When Weibgu is not "1", teChongto is never consulted; the days go to
                            ' the we counters.
                            adR.chkR.inMedExist = True
                            If adR.chkR.weTotDay < ojyR.Chongto Then adR.chkR.weTotDay = ojyR.Chongto
                            ' Amp "2" on or after 20110701 feeds wePackMedDay; every other case
                            ' feeds weImMedDay.
                            If Trim(ojyR.Amp) = "2" And Trim(adR.jrR.Ymd) >= "20110701" Then   '약제_자가조제
                                If ojyR.Chongto > adR.chkR.wePackMedDay Then adR.chkR.wePackMedDay = ojyR.Chongto
                            Else
                                If ojyR.Chongto > adR.chkR.weImMedDay Then adR.chkR.weImMedDay = ojyR.Chongto
                            End If
                            If Trim(adR.jrR.Ymd) >= "20190101" Then '약제분류조건추가_20190204
                                Select Case Trim(ojyR.Jy28)
                                    Case "1", "2"
                                        adR.chkR.drugExist = True
                                End Select
                            End If
                        End If
                    ' mCode "20" and "21" always set inMedExist, even when teChongto is above zero
                    ' and teMedExist is also set.
                    Case "20", "21"
                        adR.chkR.inMedExist = True
                        If adR.chkR.medKeepDay < ojyR.Chongto Then adR.chkR.medKeepDay = ojyR.Chongto
                        If Trim(adR.jrR.Weibgu) = "1" Then      '급여_입원
                            If adR.chkR.ibTotDay < ojyR.Chongto Then adR.chkR.ibTotDay = ojyR.Chongto
                            ' Any teChongto above zero sends the days to teEmMedDay; the TewonYak
                            ' and Chongto test used for mCode "10" is not applied here.
                            If adR.jrR.teChongto > 0 Then
                                If ojyR.Chongto > adR.chkR.teEmMedDay Then adR.chkR.teEmMedDay = ojyR.Chongto
                                adR.chkR.teMedExist = True
                            Else
                                If ojyR.Chongto > adR.chkR.ibEmMedDay Then adR.chkR.ibEmMedDay = ojyR.Chongto
                            End If
                        Else
                            If adR.chkR.weTotDay < ojyR.Chongto Then adR.chkR.weTotDay = ojyR.Chongto
                            If ojyR.Chongto > adR.chkR.weEmTotMedDay Then adR.chkR.weEmTotMedDay = ojyR.Chongto
                            ' weEmTotMedDay takes both "20" and "21", while weEmMedDay takes only
                            ' "20".
                            If Trim(ojyR.mCode) = "20" Then       '응급실만 해당
                                If ojyR.Chongto > adR.chkR.weEmMedDay Then adR.chkR.weEmMedDay = ojyR.Chongto
                            End If
                        End If
                        If Trim(adR.jrR.Ymd) >= "20190101" Then '약제분류조건추가_20190204
                            Select Case Trim(ojyR.Jy28)
                                Case "1", "2"
                                    adR.chkR.drugExist = True
                            End Select
                        End If
                    Case "22"
                        ' Gu is trimmed here but only upper-cased in the early exit, so a padded "
                        ' 8" or " 9" gets past the first check and is caught by this one.
                        Select Case Trim(ojyR.Gu)
                            Case "8", "9"
                            Case Else
                                ' When Npyn is "Y", each record overwrites teMedDay. Otherwise the
                                ' first non-zero value fills teMedDay and later ones overwrite
                                ' teMedDay2. Example: values 5, 3, 2 give teMedDay 5 and teMedDay2
                                ' 2.
                                If Trim(adR.swR.Npyn) = "Y" Then
                                    adR.chkR.teMedDay = ojyR.Chongto
                                Else
                                    If adR.chkR.teMedDay = 0 Then
                                        adR.chkR.teMedDay = ojyR.Chongto
                                    Else
                                        adR.chkR.teMedDay2 = ojyR.Chongto
                                    End If
                                End If
                        End Select
                    Case "40"
                        ' mCode "40" is ignored entirely for Ymd before 20211101.
                        If Trim(adR.jrR.Ymd) >= "20211101" Then '2021.11.01적용
                            If Trim(adR.jrR.Weibgu) = "1" Then      '급여_입원
                                ' On the Weibgu "1" path, selfInjDay moves only when teChongto is
                                ' above zero and the te day test passes; with teChongto 0 nothing
                                ' is recorded.
                                If adR.jrR.teChongto > 0 Then
                                    If (adR.jrR.teChongto = 1 And ojyR.Chongto > 0 And Trim(ojyR.TewonYak) = "1") Or (adR.jrR.teChongto > 1 And ojyR.Chongto > 1) Then    '회복실 퇴원당일 약제 체크(이전날 지정관리료)
                                        If ojyR.Chongto > adR.chkR.selfInjDay Then adR.chkR.selfInjDay = ojyR.Chongto
                                    End If
                                End If
                            Else
                                ' Outside Weibgu "1", selfInjDay takes the largest Chongto with no
                                ' te test.
                                If ojyR.Chongto > adR.chkR.selfInjDay Then adR.chkR.selfInjDay = ojyR.Chongto
                            End If
                        End If
                End Select
            End If
        End If
    End Sub


    ''' <summary>
    ''' Unlike toyakCalculateCheck, the mCode totals here are summed with +=, so passing the same
    ''' record twice double-counts it.
    ''' </summary>
    Private Sub jusaCalculateCheck(ByRef adR As calculateDateRecord, ByRef ojyR As jyRecord)
        Dim bd As Double
        Dim sKesan As String

        ' bd stays 0 unless the surcharge condition below holds, so the later Danga += bd leaves
        ' Danga unchanged in that case.
        bd = 0

        sKesan = UCase(ojyR.Gu)
        Select Case sKesan
            Case "2", "8", "9", "A", "B", "D", "E"
                Exit Sub
        End Select

        ' A blank Wecode means no injection counter or price is touched at all.
        If Trim(ojyR.Wecode) <> "" Then

            Select Case Trim(ojyR.Gasan)
                Case "1"
                    ' The Ilto = 0 exit comes before inMedExist and injKeepDay, so such a record
                    ' leaves no trace.
                    If ojyR.Ilto = 0 Then       'Npmk5ni로 인하여 일투수가 없는 경우 대비
                        Exit Sub
                    End If

                    adR.chkR.inMedExist = True

                    If adR.chkR.injKeepDay < ojyR.Chongto Then adR.chkR.injKeepDay = ojyR.Chongto


                    Select Case Trim(ojyR.mCode)
                        Case "10" 'im                주사처치료
                            ' An Ilto below 1 counts as one per day. Example: Ilto 2 and Chongto 3
                            ' adds 6; Ilto 0.5 and Chongto 3 adds 3. Zero has already exited, so
                            ' only fractional or negative Ilto reaches the else branch.
                            If ojyR.Ilto >= 1 Then
                                adR.chkR.imInjDay += ojyR.Ilto * ojyR.Chongto
                            ElseIf ojyR.Ilto < 1 Then
                                adR.chkR.imInjDay += 1 * ojyR.Chongto
                            End If
                        Case "20" 'iv                주입처치료/정주
                            If ojyR.Ilto >= 1 Then
                                adR.chkR.ivInjDay += ojyR.Ilto * ojyR.Chongto
                            ElseIf ojyR.Ilto < 1 Then
                                adR.chkR.ivInjDay += 1 * ojyR.Chongto
                            End If
                        Case "30" 'mask          흡입처치료
                            ' Same rule as mCode "10", written with the test reversed: an Ilto
                            ' below 1 counts as one per day.
                            If ojyR.Ilto < 1 Then
                                adR.chkR.fd100InjDay += 1 * ojyR.Chongto
                            Else
                                adR.chkR.fd100InjDay += ojyR.Ilto * ojyR.Chongto
                            End If
                        Case "31" 'wash           세정/방광세정
                            If ojyR.Ilto < 1 Then
                                adR.chkR.fd500InjDay += 1 * ojyR.Chongto
                            Else
                                adR.chkR.fd500InjDay += ojyR.Ilto * ojyR.Chongto
                            End If
                        Case "32" 'pkdi            투석 및 신대체요법료
                            If ojyR.Ilto < 1 Then
                                adR.chkR.fd1000InjDay += 1 * ojyR.Chongto
                            Else
                                adR.chkR.fd1000InjDay += ojyR.Ilto * ojyR.Chongto
                            End If
                        Case "40"
                            ' mCode "40" also needs Ilto above zero, so a negative Ilto is skipped
                            ' here rather than counted as one. Ymd must be after 20000331 as text.
                            If ojyR.Ilto > 0 And Trim(adR.jrR.Ymd) > "20000331" Then
                                If ojyR.Ilto >= 1 Then
                                    adR.chkR.ivsInjDay += ojyR.Ilto * ojyR.Chongto
                                ElseIf ojyR.Ilto < 1 Then
                                    adR.chkR.ivsInjDay += 1 * ojyR.Chongto
                                End If
                            End If
                        Case "42"
                            ' The Wecode test always holds at this point because of the outer
                            ' check, so only Weibgu "2" decides. etcInjDay keeps the largest
                            ' Chongto rather than a sum.
                            If Trim(ojyR.Wecode) <> "" And Trim(adR.jrR.Weibgu) = "2" Then
                                If ojyR.Chongto > adR.chkR.etcInjDay Then adR.chkR.etcInjDay = ojyR.Chongto
                            End If
                    End Select

                Case "2"
                    Select Case Trim(ojyR.mCode)
                        Case "41"
                            ' Nai must be greater than 0 and less than 5, and naiChk must be "Y";
                            ' otherwise bd stays 0.
                            If adR.swR.Nai > 0 And adR.swR.Nai < 5 And Trim(ojyR.naiChk) = "Y" Then
                                ' The surcharge is Danga times KiYs(39) percent, passed through
                                ' RoundD with 2 as its second argument. Example: Danga 1000 and
                                ' KiYs(39) 30 give 300 before RoundD. Sanjung(6) is then set to
                                ' "3" on the same record.
                                bd = RoundD(ojyR.Danga * (adR.kbysR.KiYs(39) / 100), 2, False, "")
                                ojyR.Sanjung(6) = "3"
                            End If
                            ' Danga belongs to the caller's ByRef record, so each call that
                            ' qualifies adds the surcharge again.
                            ojyR.Danga += bd
                    End Select
            End Select

        End If
    End Sub
End Class
