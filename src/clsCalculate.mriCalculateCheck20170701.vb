' Works out the unit price of an MRI-type charge line for a claim date. Each routine first filters
' the line, then uses its mCode to write digit codes into Sanjung slots 6, 7 and 8. Those codes
' come from the claim date, the Setup163 flag, the KiYs(59) count and the header's reading fields.
' The slots are then joined into one code: a code longer than five characters replaces Danga with
' the jkDangaSeek result, and a shorter one instead applies the line's own add or minus percentage
' to Danga. The two routines differ only in their entry filter: Gasan = "2" in one, and no
' xrayExCodeExist match on yCode in the other.
Option Strict Off
Option Explicit On

Imports ixdeRelStructure.clsCalculateStructure
Imports ixdeRelStructure.modCalc
Imports pelnodexModCommon.modCommon
Imports pelnodexVarSetup.clsVarSetup
Imports pelnodexRefInterface
Imports pelnodexModels.DbFind
Imports pelnodexModels.DbFind.clsDbFind
Imports pelnodexModels.Common

Partial Public Class clsCalculate

    ''' <summary>
    ''' Both records are passed ByRef, so the Sanjung and Danga values written here are what the
    ''' caller sees afterwards.
    ''' </summary>
    Private Sub mriCalculateCheck20170701(ByRef adR As calculateDateRecord, ByRef ojyR As jyRecord)
        Dim sJyCode As String
        Dim dAddPct As Double = 0

        If Trim(ojyR.Gasan) <> "2" Then '사용료코드가 2일 때만
            Exit Sub
        End If

        sJyCode = Trim(ojyR.mCode)
        Select Case sJyCode
            Case "11", "13", "21", "22", "23" 'MRI 일영
                '2007년 8월 1일부터 CD% 붙도록(Setup163)
                If Trim(adR.jrR.Ymd) >= "20070801" And UCase(WSREC.Setup163) = "Y" Then
                    ' Ymd is compared as an eight-digit yyyymmdd string, so string order matches
                    ' date order; for example, "20070915" >= "20070801" is true.
                    ojyR.Sanjung(8) = "7"
                End If

                '2008년 9월부터 영상의학집중 관리료 100분의 20가산 다시 적용
                If Trim(ojyR.naiChk) = "Y" Then
                    Select Case Trim(ojyR.mCode)
                        Case "11", "12", "13", "21", "22", "23"
                            Select Case adR.swR.Nai
                                Case 1, 2, 3
                                    ojyR.Sanjung(6) = "6"
                            End Select
                    End Select
                End If

                'MRI 가산부문
                '2008년 8월부터 또는 2007년 8월부터 사용여부(Setup163에서)
                If Not (Trim(adR.jrR.Ymd) >= "20070801" And UCase(WSREC.Setup163) = "Y") _
                    AndAlso (adR.kbysR.KiYs(59) > 0 And UCase(Trim(ojyR.xrayChk)) <> "N" And adR.jrR.Ymd >= "20050101") Then
                    ' The Not(...) guard makes this branch exclusive with the "7" assignment
                    ' above, so slot 8 gets 7 or 6 and neither overwrites the other. Lines dated
                    ' before 20050101, or with xrayChk "N", get neither value.
                    ojyR.Sanjung(8) = 6
                End If
            Case "12" 'MRI-CD, MRI-100분의 20가산
                If Trim(ojyR.naiChk) = "Y" Then
                    Select Case adR.swR.Nai
                        Case 1, 2, 3 '영상의학 전문의 초진일 때(관리료 100분의 20가산) 2
                            ojyR.Sanjung(6) = "6"
                    End Select
                End If
                'MRI건별판독료 영상의학 전문의 판독료
                If UCase(adR.hinfoR.readingCheck) <> "1" _
                AndAlso (adR.kbysR.KiYs(59) > 0 And UCase(Trim(ojyR.xrayChk)) = "Y") Then
                    ' This is set only when readingCheck is not "1", KiYs(59) is positive and
                    ' xrayChk is exactly "Y" after trimming and upper-casing.
                    ojyR.Sanjung(8) = 4 '영상의학 전문의 판독료(1/60/100 : 전산코드 11번째)
                End If

            Case "14" 'MRI-조영제
                If Trim(ojyR.naiChk) = "Y" Then
                    Select Case adR.swR.Nai
                        Case 1, 2, 3 '영상의학 전문의 초진일 때(관리료 100분의 20가산) 2
                            ojyR.Sanjung(6) = "6"
                    End Select
                End If
                'MRI(100분의5)
                Select Case Trim(adR.hinfoR.readingMRIType)
                    ' Any readingMRIType other than "1", "2" or "4" leaves slot 7 as it arrived.
                    Case "1" : ojyR.Sanjung(7) = "3" '1.2t이상 3과 같음 실수 때문임(2005.08.25. 전산과정보)
                    Case "2" : ojyR.Sanjung(7) = "2" '1.5t초과 2t
                    Case "4" : ojyR.Sanjung(7) = "1"
                End Select
                '미숙아의 경우(2017.7.1. CD% in 16, ~)
                If Trim(adR.hinfoR.readingMRITest) = "1" Then
                    ojyR.Sanjung(8) = "5"
                End If

            ' Any other mCode returns before the code string is built, so Danga is not touched.
            Case Else
                Exit Sub
        End Select
        Dim tmpSanjungCode As String
        ' Join concatenates the slots in array order with no separator, so the length of the code
        ' string depends on what the slots hold.
        tmpSanjungCode = Join(ojyR.Sanjung, "")
        '(1/6~10/100) 준용금액산정요강(임상병리/방사선과/해부병리)
        If Trim(Mid(tmpSanjungCode, 6, 4)) = "000" Then
            ' When the four characters from position 6 trim to "000", the code is cut to its first
            ' five characters, so it fails the length test below and takes the percentage path.
            tmpSanjungCode = Left(tmpSanjungCode, 5)
        End If
        If Len(tmpSanjungCode) > 5 Then
            '준용 금액산정(기준:조직병리학)
            ojyR.Danga = jkDangaSeek(tmpSanjungCode, adR.jrR.Ymd, adR.jrR.Yuhyung, ojyR.Gu, ojyR.Danga, ojyR.NotJumsu, ojyR.Myung, False, "", False, "", "1")
            ' The looked-up price replaces Danga outright, and the add or minus percentage is not
            ' applied on this path.
            Exit Sub
        End If

        '사용료 가감
        If ojyR.AddPct > 0 Then
            ' AddPct takes precedence when both percentages are positive. For example, Danga 10000
            ' with AddPct 10 gives an adjustment of 1000, so Danga becomes 11000.
            dAddPct = dAddPct + (ojyR.Danga * (ojyR.AddPct / 100))
        ElseIf ojyR.MinusPct > 0 Then
            ' With MinusPct 5 on Danga 10000 the adjustment is -500, giving 9500. If neither
            ' percentage is positive, the adjustment stays 0 and Danga is unchanged.
            dAddPct = dAddPct - (ojyR.Danga * (ojyR.MinusPct / 100))
        End If
        ' The adjustment goes through RoundD with 2 before it is added, so only the rounded amount
        ' changes Danga.
        ojyR.Danga = ojyR.Danga + pelnodexModCommon.modCommon.RoundD(dAddPct, 2, False, "")
    End Sub


    ''' <summary>
    ''' Follows the same pricing steps as mriCalculateCheck20170701; only the entry filter differs.
    ''' </summary>
    Private Sub mriCalculateCheck20240101(ByRef adR As calculateDateRecord, ByRef ojyR As jyRecord)
        Dim sJyCode As String
        Dim dAddPct As Double = 0

        ' Lines for which xrayExCodeExist(yCode) is true return unchanged, and unlike the 2017
        ' routine, Gasan is not checked here.
        If xrayExCodeExist(ojyR.yCode) Then
            Exit Sub
        End If

        sJyCode = Trim(ojyR.mCode)
        Select Case sJyCode
            Case "11", "13", "21", "22", "23" 'MRI 일영
                '2007년 8월 1일부터 CD% 붙도록(Setup163)
                If Trim(adR.jrR.Ymd) >= "20070801" And UCase(WSREC.Setup163) = "Y" Then
                    ojyR.Sanjung(8) = "7"
                End If

                '2008년 9월부터 영상의학집중 관리료 100분의 20가산 다시 적용
                If Trim(ojyR.naiChk) = "Y" Then
                    Select Case Trim(ojyR.mCode)
                        Case "11", "12", "13", "21", "22", "23"
                            Select Case adR.swR.Nai
                                Case 1, 2, 3
                                    ojyR.Sanjung(6) = "6"
                            End Select
                    End Select
                End If

                'MRI 가산부문
                '2008년 8월부터 또는 2007년 8월부터 사용여부(Setup163에서)
                If Not (Trim(adR.jrR.Ymd) >= "20070801" And UCase(WSREC.Setup163) = "Y") _
                    AndAlso (adR.kbysR.KiYs(59) > 0 And UCase(Trim(ojyR.xrayChk)) <> "N" And adR.jrR.Ymd >= "20050101") Then
                    ' As in the 2017 routine, the Not(...) guard keeps this value from replacing
                    ' the "7" written to slot 8 above.
                    ojyR.Sanjung(8) = 6
                End If
            Case "12" 'MRI-CD, MRI-100분의 20가산
                If Trim(ojyR.naiChk) = "Y" Then
                    Select Case adR.swR.Nai
                        Case 1, 2, 3 '영상의학 전문의 초진일 때(관리료 100분의 20가산) 2
                            ojyR.Sanjung(6) = "6"
                    End Select
                End If
                'MRI건별판독료 영상의학 전문의 판독료
                If UCase(adR.hinfoR.readingCheck) <> "1" _
                AndAlso (adR.kbysR.KiYs(59) > 0 And UCase(Trim(ojyR.xrayChk)) = "Y") Then
                    ojyR.Sanjung(8) = 4 '영상의학 전문의 판독료(1/60/100 : 전산코드 11번째)
                End If

            Case "14" 'MRI-조영제
                If Trim(ojyR.naiChk) = "Y" Then
                    Select Case adR.swR.Nai
                        Case 1, 2, 3 '영상의학 전문의 초진일 때(관리료 100분의 20가산) 2
                            ojyR.Sanjung(6) = "6"
                    End Select
                End If
                'MRI(100분의5)
                Select Case Trim(adR.hinfoR.readingMRIType)
                    Case "1" : ojyR.Sanjung(7) = "3" '1.2t이상 3과 같음 실수 때문임(2005.08.25. 전산과정보)
                    Case "2" : ojyR.Sanjung(7) = "2" '1.5t초과 2t
                    Case "4" : ojyR.Sanjung(7) = "1"
                End Select
                '미숙아의 경우(2017.7.1. CD% in 16, ~)
                If Trim(adR.hinfoR.readingMRITest) = "1" Then
                    ojyR.Sanjung(8) = "5"
                End If

            Case Else
                Exit Sub
        End Select
        Dim tmpSanjungCode As String
        tmpSanjungCode = Join(ojyR.Sanjung, "")
        '(1/6~10/100) 준용금액산정요강(임상병리/방사선과/해부병리)
        If Trim(Mid(tmpSanjungCode, 6, 4)) = "000" Then
            tmpSanjungCode = Left(tmpSanjungCode, 5)
        End If
        ' A code longer than five characters is priced by jkDangaSeek and skips the percentage
        ' adjustment below.
        If Len(tmpSanjungCode) > 5 Then
            '준용 금액산정(기준:조직병리학)
            ojyR.Danga = jkDangaSeek(tmpSanjungCode, adR.jrR.Ymd, adR.jrR.Yuhyung, ojyR.Gu, ojyR.Danga, ojyR.NotJumsu, ojyR.Myung, False, "", False, "", "1")
            Exit Sub
        End If

        '사용료 가감
        If ojyR.AddPct > 0 Then
            dAddPct = dAddPct + (ojyR.Danga * (ojyR.AddPct / 100))
        ElseIf ojyR.MinusPct > 0 Then
            dAddPct = dAddPct - (ojyR.Danga * (ojyR.MinusPct / 100))
        End If
        ' Adds the rounded percentage adjustment; for example, Danga 10000 with MinusPct 5 ends at
        ' 9500.
        ojyR.Danga = ojyR.Danga + pelnodexModCommon.modCommon.RoundD(dAddPct, 2, False, "")
    End Sub

End Class
