' Works out a patient-share amount for one charge by picking a rate and applying it to the amount.
' codeBonCalculateOneH chooses the rate by walking nested Select Case blocks over hCode, then the
' bed, omCode, Yuhyung and related codes. Most branches pass the chosen rate to kumakBonCalculate,
' where the Gu code can still replace it before the product is rounded. Some branches call RoundD
' directly and so skip that Gu override. treatmentAdd is separate: it converts each jy record into
' a treatment record and inserts it into trR, optionally keeping only corona-flagged records.
Imports pelnodexModCommon
Imports ixdeRelStructure.clsCalculateStructure

Partial Public Class clsCalculate
    ''' <summary>
    ''' Returns 0 whenever no branch assigns a value, so callers get 0 rather than an error for code
    ''' combinations that are not listed. Codes are compared after Trim, except Gu, bedResaon and
    ''' Gongsang, which are compared after UCase only. Of the rate parameters, only bonPercent,
    ''' dietPercent, dietGPercent, requestBonKumak and the kbysR table entries decide the result.
    ''' </summary>
    Private Function codeBonCalculateOneH(ByVal kbysR As kibonRecord, ByVal Kumak As Double, ByVal Gu As String, ByVal Gasan As String, ByVal hCode As String, ByVal mCode As String, ByVal ohCode As String, ByVal omCode As String, ByVal Weibgu As String, ByVal Yuhyung As String, ByVal swNai As Integer, ByVal medGubun As String, ByVal ibIndex As String, ByVal Wecode As String, ByVal bonPercent As Double, ByVal ctPercent As Double, ByVal dietPercent As Double, ByVal dietGPercent As Double,
                                ByVal jinBon As Double, ByVal ibBonKumak As Double, ByVal toyakBon As Double, ByVal npInjBon As Double, ByVal jaeryoBon As Double, Optional ByVal psyBonKumak As Double = 0, Optional ByVal psyPercent As Double = 0,
                                Optional voucherTestWork As String = "", Optional ByVal yCode As String = "", Optional ByVal Gongsang As String = "", Optional ByVal exCheck As String = "0", Optional ByVal Jongbl As String = "",
                                Optional ByVal bedGubun As String = "", Optional ByVal bedIndex As String = "", Optional ByVal bedResaon As String = "", Optional ByVal bedDay As String = "0", Optional ByVal roomException As Boolean = False, Optional saupKiho As String = "", Optional requestBonKumak As Double = 0) As Double

        ' Stays 0 for any path that sets nothing, for example hCode "01" with omCode "74".
        Dim returnValue As Double = 0

        ' Chooses the rate family from hCode; any hCode not listed falls through to the plain
        ' bonPercent rate at the end.
        Select Case Trim(hCode)
            Case "01"
                Select Case Trim(omCode)
                    Case "43"
                        ' A positive requestBonKumak forces the fixed 0.3 rate in place of
                        ' bonPercent. Gu can still override it inside kumakBonCalculate.
                        If requestBonKumak > 0 Then
                            returnValue = kumakBonCalculate(Kumak, Gu, 0.3)
                        Else
                            returnValue = kumakBonCalculate(Kumak, Gu, bonPercent)
                        End If
                    ' Deliberately empty, so this omCode yields 0.
                    Case "74"

                    Case Else
                        returnValue = kumakBonCalculate(Kumak, Gu, bonPercent)
                End Select
            Case "02"
                ' bedIndex "1" and "2" choose fixed bed rates. Any other value, including the
                ' empty default, goes to the general rule in Case Else.
                Select Case Trim(bedIndex)
                    Case "1"
                        ' For Yuhyung "07", the amounts below go straight to RoundD with an empty
                        ' last argument. That bypasses the Gu override and differs from the "-"
                        ' argument kumakBonCalculate passes.
                        If Trim(Yuhyung) = "07" Then
                            If Trim(saupKiho) = "88" Then
                                returnValue = kumakBonCalculate(Kumak, Gu, bonPercent)
                            Else
                                ' A bedGubun other than "2" or "3" leaves the result at 0.
                                Select Case Trim(bedGubun)
                                    Case "2"
                                        ' "M" yields 0. "E" charges only when Val(bedDay) is 1,
                                        ' and the default bedDay "0" gives 0. "W" always charges.
                                        ' A value such as " w" is upper-cased but not trimmed, so
                                        ' it matches nothing and yields 0.
                                        Select Case UCase(bedResaon)
                                            Case "M"
                                            Case "E"
                                                If Val(bedDay) = 1 Then
                                                    ' Kumak 12345 gives 4938 before RoundD is applied.
                                                    returnValue = RoundD(Kumak * 0.4, 0, True, "")
                                                End If
                                            Case "W"
                                                returnValue = RoundD(Kumak * 0.4, 0, True, "")
                                        End Select
                                    Case "3"
                                        Select Case UCase(bedResaon)
                                            Case "M"
                                            Case "E"
                                                If Val(bedDay) = 1 Then
                                                    returnValue = RoundD(Kumak * 0.3, 0, True, "")
                                                End If
                                            Case "W"
                                                returnValue = RoundD(Kumak * 0.3, 0, True, "")
                                        End Select
                                End Select
                            End If
                        Else
                            ' Outside Yuhyung "07", the fixed rates go through kumakBonCalculate,
                            ' so a Gu such as "B" turns the 0.4 here into 0.8.
                            Select Case Trim(bedGubun)
                                Case "2"
                                    returnValue = kumakBonCalculate(Kumak, Gu, 0.4)
                                Case "3"
                                    returnValue = kumakBonCalculate(Kumak, Gu, 0.3)
                            End Select
                        End If
                    ' Works like bedIndex "1", but the rate also depends on ibIndex. An ibIndex
                    ' other than "1" or "2" yields 0.
                    Case "2"
                        If Trim(Yuhyung) = "07" Then
                            If Trim(saupKiho) = "88" Then
                                returnValue = kumakBonCalculate(Kumak, Gu, bonPercent)
                            Else
                                ' The ibIndex "2" rates are 0.05 above the ibIndex "1" rates: 0.5
                                ' vs 0.45 for bedGubun "2", and 0.4 vs 0.35 for bedGubun "3".
                                Select Case Trim(bedGubun)
                                    Case "2"
                                        Select Case Trim(ibIndex)
                                            Case "1"
                                                Select Case UCase(bedResaon)
                                                    Case "M"
                                                    Case "E"
                                                        If Val(bedDay) = 1 Then
                                                            returnValue = RoundD(Kumak * 0.45, 0, True, "")
                                                        End If
                                                    Case "W"
                                                        returnValue = RoundD(Kumak * 0.45, 0, True, "")
                                                End Select
                                            Case "2"
                                                Select Case UCase(bedResaon)
                                                    Case "M"
                                                    Case "E"
                                                        If Val(bedDay) = 1 Then
                                                            returnValue = RoundD(Kumak * 0.5, 0, True, "")
                                                        End If
                                                    Case "W"
                                                        returnValue = RoundD(Kumak * 0.5, 0, True, "")
                                                End Select
                                        End Select
                                    Case "3"
                                        Select Case Trim(ibIndex)
                                            Case "1"
                                                Select Case UCase(bedResaon)
                                                    Case "M"
                                                    Case "E"
                                                        If Val(bedDay) = 1 Then
                                                            returnValue = RoundD(Kumak * 0.35, 0, True, "")
                                                        End If
                                                    Case "W"
                                                        returnValue = RoundD(Kumak * 0.35, 0, True, "")
                                                End Select
                                            Case "2"
                                                Select Case UCase(bedResaon)
                                                    Case "M"
                                                    Case "E"
                                                        If Val(bedDay) = 1 Then
                                                            returnValue = RoundD(Kumak * 0.4, 0, True, "")
                                                        End If
                                                    Case "W"
                                                        returnValue = RoundD(Kumak * 0.4, 0, True, "")
                                                End Select
                                        End Select
                                End Select
                            End If
                        Else
                            Select Case Trim(bedGubun)
                                Case "2"
                                    Select Case Trim(ibIndex)
                                        Case "1"
                                            ' roomException drops the rate to the bedIndex "1"
                                            ' level for the same bedGubun. Here that is 0.4
                                            ' instead of 0.45; with ibIndex "2" it is 0.4 instead
                                            ' of 0.5.
                                            If roomException Then
                                                returnValue = kumakBonCalculate(Kumak, Gu, 0.4)
                                            Else
                                                returnValue = kumakBonCalculate(Kumak, Gu, 0.45)
                                            End If
                                        Case "2"
                                            If roomException Then
                                                returnValue = kumakBonCalculate(Kumak, Gu, 0.4)
                                            Else
                                                returnValue = kumakBonCalculate(Kumak, Gu, 0.5)
                                            End If
                                    End Select
                                Case "3"
                                    Select Case Trim(ibIndex)
                                        Case "1"
                                            If roomException Then
                                                returnValue = kumakBonCalculate(Kumak, Gu, 0.3)
                                            Else
                                                returnValue = kumakBonCalculate(Kumak, Gu, 0.35)
                                            End If
                                        Case "2"
                                            If roomException Then
                                                returnValue = kumakBonCalculate(Kumak, Gu, 0.3)
                                            Else
                                                returnValue = kumakBonCalculate(Kumak, Gu, 0.4)
                                            End If
                                    End Select
                            End Select
                        End If
                    Case Else
                        ' All four conditions must hold, including a positive ibBonKumak.
                        ' Otherwise bonPercent is used. Because the If already limits ibIndex to
                        ' "1" or "2", the inner Select always assigns.
                        If Trim(Weibgu) = "1" And Trim(Yuhyung) = "04" And (Trim(ibIndex) = "1" Or Trim(ibIndex) = "2") And ibBonKumak > 0 Then
                            Select Case Trim(ibIndex)
                                Case "1"
                                    ' The table holds whole-number percentages, so a stored 20
                                    ' becomes a rate of 0.2 before any Gu override.
                                    returnValue = kumakBonCalculate(Kumak, Gu, kbysR.KiYs(276) / 100)
                                Case "2"
                                    returnValue = kumakBonCalculate(Kumak, Gu, kbysR.KiYs(277) / 100)
                            End Select
                        Else
                            returnValue = kumakBonCalculate(Kumak, Gu, bonPercent)
                        End If
                End Select
            Case "04"
                Select Case Trim(omCode)
                    ' Only Yuhyung "04" and "05" get fixed rates here.
                    Case "53"
                        Select Case Trim(Yuhyung)
                            Case "04"
                                ' Gongsang "C" gives 0.3, "E" or "F" give 0.4, and anything else,
                                ' including the empty default, gives 0.5.
                                Select Case UCase(Gongsang)
                                    Case "C"
                                        returnValue = kumakBonCalculate(Kumak, Gu, 0.3)
                                    Case "E", "F"
                                        returnValue = kumakBonCalculate(Kumak, Gu, 0.4)
                                    Case Else
                                        returnValue = kumakBonCalculate(Kumak, Gu, 0.5)
                                End Select
                            Case "05"
                                ' Only Jongbl "1", "2" and "7" are priced. Any other value,
                                ' including the empty default, leaves 0.
                                Select Case Trim(Jongbl)
                                    Case "1"
                                        returnValue = kumakBonCalculate(Kumak, Gu, 0.3)
                                    Case "2", "7"
                                        returnValue = kumakBonCalculate(Kumak, Gu, 0.4)
                                End Select
                            Case Else
                                returnValue = kumakBonCalculate(Kumak, Gu, bonPercent)
                        End Select
                    Case "54"
                        ' With Yuhyung "04" or "05" the rate is 0.8. For Kumak 5000 with an empty
                        ' Gu, that is 4000 before rounding.
                        If Trim(Yuhyung) = "04" Or Trim(Yuhyung) = "05" Then
                            returnValue = kumakBonCalculate(Kumak, Gu, 0.8)
                        Else
                            returnValue = kumakBonCalculate(Kumak, Gu, bonPercent)
                        End If
                    Case Else
                        returnValue = kumakBonCalculate(Kumak, Gu, bonPercent)
                End Select
            Case "16"
                ' dietGPercent applies only when both Yuhyung "04" and mCode "02" match. Every
                ' other combination uses dietPercent.
                If Trim(Yuhyung) = "04" And Trim(mCode) = "02" Then
                    returnValue = kumakBonCalculate(Kumak, Gu, dietGPercent)
                Else
                    returnValue = kumakBonCalculate(Kumak, Gu, dietPercent)
                End If
            Case Else
                returnValue = kumakBonCalculate(Kumak, Gu, bonPercent)
        End Select

        ' This is the only exit, so every branch returns through here, including those that leave
        ' 0.
        Return returnValue
    End Function
    ''' <summary>
    ''' The caller's rate can be replaced by Gu: "A" gives 0.5, "B" 0.8, "D" 0.3 and "E" 0.9, and
    ''' any other Gu keeps bonPercent. For example, Kumak 10000 at bonPercent 0.2 gives 2000 with an
    ''' empty Gu, but 8000 with Gu "B".
    ''' </summary>
    Private Function kumakBonCalculate(ByVal Kumak As Double, ByVal Gu As String, ByVal bonPercent As Double, Optional ByVal onlyPercent As Boolean = False) As Double
        Dim returnValue As Double = bonPercent

        ' onlyPercent skips the Gu override so the caller's rate is used as given. No call in this
        ' code sets it.
        If Not onlyPercent Then
            Select Case UCase(Gu)
                Case "A"
                    returnValue = 0.5
                Case "B"
                    returnValue = 0.8
                Case "D"
                    returnValue = 0.3
                Case "E"
                    returnValue = 0.9
            End Select
        End If
        ' Rounding goes through RoundD with 0 digits, the True flag and "-". The direct RoundD
        ' calls above pass "" as the last argument instead.
        Return RoundD(Kumak * returnValue, 0, True, "-")
    End Function

    ''' <summary>
    ''' trR is passed ByRef so that treatmentRecordInsert can change the caller's array. jrR, swR
    ''' and onStat are passed through unchanged to the conversion of each record.
    ''' </summary>
    Public Sub treatmentAdd(ByVal jrR As jrRecord, ByVal swR As swRecord, ByRef trR() As treatmentRecord, ByRef jyR() As jyRecord, Optional ByVal onStat As Boolean = False, Optional coronaIndex As String = "0")
        Dim Index As Long
        Dim trTemp As treatmentRecord

        ' Starts at 1, so element 0 of jyR is never read. An array whose upper bound is 0 adds
        ' nothing.
        For Index = 1 To UBound(jyR)
            ' Skips a record only when jrR.Weibgu is "2", coronaIndex is "1" and the record's
            ' isCorona is False. With Weibgu "2" and coronaIndex "1", only corona records are
            ' added; in all other cases every record is added.
            If Not ((Trim(jrR.Weibgu) = "2" AndAlso Trim(coronaIndex) = "1") And jyR(Index).isCorona = False) Then
                ' Each kept record is converted separately and inserted right away, so records
                ' reach trR in jyR order.
                trTemp = jyToTreadmentRecord(jrR, swR, jyR(Index), onStat)
                Call treatmentRecordInsert(trR, trTemp)
            End If
        Next Index
    End Sub

End Class
