' Prepares each detail row of a calculation record for pricing, in one pass over adR.jyR. For each
' row it fills in the split code array, normalises flags, applies exclusion and capping rules, and
' then computes the unit price and the amount. It routes that amount into one of the Kumak
' buckets, sometimes remapping hCode and mCode. The rules read shared settings from adR.jrR,
' adR.swR and adR.kbysR, from wjR and itR, and from the globals WSREC, BaseListR and STATTRUE.
' They also write back to adR.swR and adR.kbysR, so results can depend on which rows came earlier.
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon
Imports pelnodexModCommon.clsCalcModule
Imports System.Runtime.InteropServices
Imports ixdeRelStructure

Partial Public Class clsCalculate

    ''' <summary>
    ''' Walks the rows of adR.jyR and changes them in place, along with a few flags on adR.swR and
    ''' adR.kbysR. It returns True whenever the loop completes.
    ''' </summary>
    Public Function calculateReadyH(ByRef adR As calculateDateRecord,
                                    ByRef wjR As wjtRecord,
                                    ByRef itR As ittRecord,
                                    Optional ByRef ibwonInserted As Boolean = False) As Boolean
        Dim jyrCount As Integer

        With adR
            ' The loop starts at index 1, so element 0 of jyR is never prepared or keyed.
            For jyrCount = 1 To UBound(.jyR)
                With .jyR(jyrCount)
                    ' Rows with a blank ysCode or with Gu "M" jump to jump00. That skips all
                    ' calculation, but keySetting below still runs for them.
                    If Trim(.ysCode) = "" Then GoTo jump00
                    If UCase(.Gu) = "M" Then GoTo jump00

                    ' The original hCode and mCode are kept before the amount routing further down
                    ' can overwrite them with 17 or 18 and a looked-up mCode.
                    .ohCode = .hCode
                    .omCode = .mCode

                    .jyEtc1 = .hCode
                    .Jy40 = .mCode

                    '-------------------------------------------------------------------------------------------------
                    '-------------------------------------------------------------------------------------------------
                    If Trim(.Yakgu) = "1" Then
                        ' When Sanjung is Nothing or has an upper bound below 1, a fresh ten-slot
                        ' array (indexes 0 to 9) is made, so Sanjung(1) through Sanjung(9) can be
                        ' addressed safely.
                        If .Sanjung Is Nothing Then
                            .Sanjung = Nothing
                            ReDim Preserve .Sanjung(9)
                        Else
                            If UBound(.Sanjung) < 1 Then
                                .Sanjung = Nothing
                                ReDim Preserve .Sanjung(9)
                            End If
                        End If
                        ' Slots are filled only when slot 1 is blank, so any values already there
                        ' are kept. Slot n takes character n of yCode, and slots 6 to 8 fall back
                        ' to "0" when yCode is too short. For example, "12345" gives "1" to "5" in
                        ' slots 1 to 5, "0" in slots 6 to 8, and an empty slot 9.
                        If Trim(.Sanjung(1)) = "" Then
                            .Sanjung(1) = Left(.yCode, 1)
                            .Sanjung(2) = Mid(.yCode, 2, 1)
                            .Sanjung(3) = Mid(.yCode, 3, 1)
                            .Sanjung(4) = Mid(.yCode, 4, 1)
                            .Sanjung(5) = Mid(.yCode, 5, 1)
                            If Mid(.yCode, 6, 1) = "" Then
                                .Sanjung(6) = "0"
                            Else
                                .Sanjung(6) = Mid(.yCode, 6, 1)
                            End If
                            If Mid(.yCode, 7, 1) = "" Then
                                .Sanjung(7) = "0"
                            Else
                                .Sanjung(7) = Mid(.yCode, 7, 1)
                            End If
                            If Mid(.yCode, 8, 1) = "" Then
                                .Sanjung(8) = "0"
                            Else
                                .Sanjung(8) = Mid(.yCode, 8, 1)
                            End If
                            .Sanjung(9) = Mid(.yCode, 9, 1)
                        End If
                    End If
                    '-------------------------------------------------------------------------------------------------
                    '-------------------------------------------------------------------------------------------------
                    .Jy26 = "1"
                    ' A blank, "00" or non-numeric dpGubun becomes "0", so the comparisons below
                    ' see a known value.
                    If Trim(.dpGubun) = "" Or Trim(.dpGubun) = "00" Or Not IsNumeric(.dpGubun) Then .dpGubun = "0"
                    ' For dpGubun "01", "04", "05" or "06", Gasan is forced to "1" and SutakKiho
                    ' is looked up from dpGubun and dpCode. Later steps, such as dangaCalculate
                    ' and the bucket choice by Gasan, rely on these two fields.
                    If Trim(.dpGubun) = "01" Or Trim(.dpGubun) = "04" Or Trim(.dpGubun) = "05" Or Trim(.dpGubun) = "06" Then
                        .Gasan = "1"
                        .SutakKiho = dpYoyangkihoSeek(.dpGubun, .dpCode)
                    End If
                    '입원로직
                    If Trim(.hCode) = "01" And Trim(.mCode) = "50" And Trim(adR.jrR.Weibgu) = "2" Then
                        ' These swR flags are only ever set to "Y" here and never cleared. One
                        ' matching row is enough to flag the whole record.
                        adR.swR.Gajungyn = "Y"
                    End If

                    If Trim(.hCode) = "02" And Trim(.mCode) = "10" And Trim(adR.jrR.Weibgu) = "2" Then
                        adR.swR.Noonyn = "Y"
                    End If

                    ' The rule applies only when Weibgu is "1", Setup123 is "Y", and Setup124
                    ' formats as a valid date. Setup124 must also be no later than Ymd, compared
                    ' as trimmed strings, and hCode must be "05" or "06". Rows with dpGubun "04",
                    ' "05" or "06" are left untouched.
                    If Trim(adR.jrR.Weibgu) = "1" And UCase(WSREC.Setup123) = "Y" And
                        IsDate(Format(myVal(WSREC.Setup124), "0000-00-00")) And
                        Trim(WSREC.Setup124) <= Trim(adR.jrR.Ymd) And
                        (Trim(.hCode) = "05" Or Trim(.hCode) = "06") Then

                        Select Case Trim(.dpGubun)
                            Case "04", "05", "06"
                            Case Else
                                If Trim(.bCode) = "05" And UCase(.gsChk) <> "Y" Then
                                    ' Zeroing both Ilto and Danga makes the Kumak computed later
                                    ' come out as 0.
                                    .Ilto = 0
                                    .Danga = 0
                                Else
                                    If Trim(.bCode) = "06" And UCase(.gsChk) = "Y" Then
                                        'a형아닌경우에만 일투 적용 2005-08-01
                                        If .Ilto > 1 Then .Ilto = JiwonIltoSeek(adR.jrR, adR.jrR.Ymd, .ysCode, .Ilto, .Jinchal, True)
                                        ' JiwonIltoSeek may return 0, and the unit price is then
                                        ' cleared as well.
                                        If .Ilto = 0 Then .Danga = 0
                                    End If
                                End If
                        End Select
                    End If

                    ' Jy1 is compared as a string, so blank and "0" pass the < "1" test. Rows with
                    ' Gu "2", "8" or "9" are excluded, as are rows whose dpGubun is "04" or above
                    ' and whose dpCode is filled. Jy26 was set to "1" just above.
                    If (Trim(.Jy1) < "1" Or UCase(.Jy1) = "A" Or UCase(.Jy1) = "B" Or UCase(.Jy1) = "D" Or UCase(.Jy1) = "E") And Trim(.Gu) <> "2" And Trim(.Gu) <> "8" And Trim(.Gu) <> "9" And Not (Trim(.dpGubun) >= "04" And Trim(.dpCode) <> "") And Trim(.Jy26) <> "0" Then
                        sugaCalculateCheckH(adR, adR.jyR(jyrCount), itR.Chojae)
                    End If

                    ' zjumDanga is recalculated for every row from that row's onlyMedicalJumsu. It
                    ' is stored on the shared kbysR, so the value left there after the loop
                    ' belongs to the last row processed.
                    adR.kbysR.zjumDanga = getJumdangaFromCode(adR.jrR.Ymd, adR.hinfoR.is요양정신병원, .onlyMedicalJumsu, adR.kbysR.KiYs(114), adR.kbysR.jumDanga)

                    ' Danga is replaced here, before the zeroing and surcharge rules below. Those
                    ' rules therefore act on the recalculated price.
                    .Danga = dangaCalculate(.Danga, adR.jrR.Ymd, .Yakgu, .NotJumsu, .hCode, .mCode, .Gasan, adR.kbysR.zjumDanga, adR.kbysR.KiYs(251), .dpGubun, .dpCode, .SutakKiho, .jumDanga, "", 0)

                    'herbs_test
                    If UCase(adR.swR.herbsTestWork) = "Y" Then
                        If Trim(.Kind) = "1" Then
                            If Trim(.hCode) = "03" And Trim(.mCode) = "11" Then
                                If Trim(.obj.Gubun) = "03" Then
                                    ' With the herbs test switch on, Kind "1" rows with hCode
                                    ' "03", mCode "11" and obj.Gubun "03" get a zero unit price.
                                    .Danga = 0
                                End If
                            End If
                        End If
                    End If

                    ' The limit applies once maxIlto exceeds 0 when 최대일투.사용 is set, and exceeds 1
                    ' otherwise. The dp types that set Gasan above are never capped.
                    If Trim(.Yakgu) = "1" And .maxIlto > If(BaseListR.최대일투.사용, 0, 1) Then
                        If Not (Trim(.dpGubun) = "01" Or Trim(.dpGubun) = "04" Or Trim(.dpGubun) = "05" Or Trim(.dpGubun) = "06") Then
                            If .Ilto > .maxIlto Then .Ilto = .maxIlto
                        End If
                    End If


                    .Htoyak = RoundD(.Htoyak, 4, False, "")

                    ' Trim(.Gu) < "1" holds for a blank Gu or "0". Every other Gu goes to the Else
                    ' branch.
                    If Trim(.Gu) < "1" Then
                        '20240801 수가통합 본인부담 조제료 급식료 할인 중증 조정
                        If (Trim(adR.jrR.Ymd) >= "20240801" AndAlso UCase(adR.swR.Sw5) = "Y" AndAlso Trim(.NotLDRG) <> "1" AndAlso Trim(.hCode) <> "14") And Trim(itR.lastRoom) = "1" Then
                            .Danga = 0
                            .Kumak = 0
                            .Kumak1 = 0
                            .Kumak2 = 0
                            .Kumak3 = 0
                            .Kumak4 = 0

                            .Etc15 = "1"
                        Else
                            ' And binds tighter than Or. So Jy1 "5" always zeroes the price, while
                            ' Jy1 "6" zeroes it only when Gongsang is "0".
                            If Trim(.Jy1) = "5" Or Trim(.Jy1) = "6" And Trim(adR.jrR.Gongsang) = "0" Then
                                .Danga = 0
                            End If

                            If Not STATTRUE And Trim(.Gasan) = "2" And (Trim(.Yakgu) = "1" Or Trim(.Yakgu) = "2") Then
                                ' The surcharge applies only when STATTRUE is off, Gasan is "2"
                                ' and Yakgu is "1" or "2".
                                .Danga = gasanCalculate(adR.kbysR, .Danga, adR.jrR.Yuhyung, adR.jrR.Gongsang, adR.swR.ug100, 0)
                            End If

                            ' The amount is unit price times Ilto times Chongto, passed through
                            ' RoundD with 0 digits. For example, 1234.5 × 3 × 2 = 7407 before
                            ' rounding. The Gu branch below skips RoundD.
                            .Kumak = RoundD(.Danga * .Ilto * .Chongto, 0, True, "")

                            ' Each Jy1 sends the amount to exactly one bucket. The remap condition
                            ' reads as (Yuhyung "05" and Jongbl "9") or Gongsang "4" or "7". On a
                            ' match, hCode becomes 18 for Jy1 "1"/"3" and 17 for "4". An mCode of
                            ' "30" then goes to Kumak2 and tKumak2, and any other mCode goes to
                            ' Kumak1.
                            Select Case Trim(.Jy1)
                                Case "1", "3"
                                    If Trim(adR.jrR.Yuhyung) = "05" And Trim(wjR.Jongbl) = "9" Or _
                                       Trim(adR.jrR.Gongsang) = "4" Or Trim(adR.jrR.Gongsang) = "7" Then
                                        .mCode = bigupHMCodeSeek(.ohCode, .omCode)
                                        .hCode = 18
                                        If Trim(.mCode) = "30" Then
                                            .Kumak2 = .Kumak
                                            .tKumak2 = .Kumak
                                        Else
                                            .Kumak1 = .Kumak
                                        End If
                                    Else
                                        .Kumak4 = .Kumak
                                    End If
                                Case "4"
                                    If Trim(adR.jrR.Yuhyung) = "05" And Trim(wjR.Jongbl) = "9" Or _
                                       Trim(adR.jrR.Gongsang) = "4" Or Trim(adR.jrR.Gongsang) = "7" Then
                                        .mCode = bigupHMCodeSeek(.hCode, .mCode)
                                        .hCode = 17
                                        If Trim(.mCode) = "30" Then
                                            .Kumak2 = .Kumak
                                            .tKumak2 = .Kumak
                                        Else
                                            .Kumak1 = .Kumak
                                        End If
                                    Else
                                        .Kumak3 = .Kumak
                                    End If
                                Case "5", "6"
                                    .Kumak4 = .Kumak
                                ' Other Jy1 values fall back to Gasan: "1" goes to Kumak1, and
                                ' anything else goes to Kumak2 and tKumak2.
                                Case Else
                                    If Trim(.Gasan) = "1" Then
                                        .Kumak1 = .Kumak
                                    Else
                                        .Kumak2 = .Kumak
                                        .tKumak2 = .Kumak
                                    End If
                            End Select
                        End If
                    Else
                        ' Rows reaching here that have a blank Gu and a Jy1 not above "0" get no
                        ' amount at all.
                        If Trim(.Gu) <> "" Or Trim(.Jy1) > "0" Then
                            ' After the cutoff, a surcharged (Gasan "1") hCode "03" row with Yakgu
                            ' above 1 and no Wecode is priced at zero. Yakgu is converted to a
                            ' number for the > 1 test.
                            If Trim(adR.jrR.Ymd) > "20000630" And
                                Trim(.hCode) = "03" And
                                Trim(.Gasan) = "1" And Trim(.Yakgu) > 1 And Trim(.Wecode) = "" Then
                                .Danga = 0
                            End If

                            ' Same precedence as the Jy1 rule: Gu "5" always zeroes the price,
                            ' while Gu "6" zeroes it only with Gongsang "0".
                            If Trim(.Gu) = "5" Or Trim(.Gu) = "6" And Trim(adR.jrR.Gongsang) = "0" Then
                                .Danga = 0
                            End If

                            Select Case UCase(.Gu)
                                Case "2"
                                Case Else
                                    If Not STATTRUE And Trim(.Gasan) = "2" And (Trim(.Yakgu) = "1" Or Trim(.Yakgu) = "2") Then
                                        .Danga = gasanCalculate(adR.kbysR, .Danga, adR.jrR.Yuhyung, adR.jrR.Gongsang, adR.swR.ug100, 0)
                                    End If
                            End Select

                            ' Unlike the Jy1 branch, this amount is not rounded.
                            .Kumak = .Danga * .Ilto * .Chongto

                            ' For Gu "1" and "2", the remap to hCode 18 needs Bigup "1" on the
                            ' Yuhyung/Jongbl path and Bohoon "1" on the Gongsang path. Gu "3"
                            ' remaps to 17 without the Bigup check on the Gongsang path. Gu values
                            ' not listed keep Kumak but fill no bucket.
                            Select Case UCase(.Gu)
                                Case "1"
                                    '진료과목 코드 전환-----------------------------------------------------------------------
                                    '2010-01-18
                                    If Trim(adR.jrR.Yuhyung) = "05" And Trim(wjR.Jongbl) = "9" And Trim(.Bigup) = "1" Or _
                                       (Trim(adR.jrR.Gongsang) = "4" Or Trim(adR.jrR.Gongsang) = "7") And Trim(.Bohoon) = "1" Then
                                        .mCode = bigupHMCodeSeek(.hCode, .mCode)
                                        .hCode = 18
                                        If Trim(.mCode) = "30" Then
                                            .Kumak2 = .Kumak
                                            .tKumak2 = .Kumak
                                        Else
                                            .Kumak1 = .Kumak
                                        End If
                                    Else
                                        .Kumak4 = .Kumak
                                    End If
                                Case "2"
                                    '진료과목 코드 전환-----------------------------------------------------------------------
                                    '2010-01-18
                                    If Trim(adR.jrR.Yuhyung) = "05" And Trim(wjR.Jongbl) = "9" And Trim(.Bigup) = "1" Or _
                                       (Trim(adR.jrR.Gongsang) = "4" Or Trim(adR.jrR.Gongsang) = "7") And Trim(.Bohoon) = "1" Then
                                        .mCode = bigupHMCodeSeek(.hCode, .mCode)
                                        .hCode = 18
                                        If Trim(.mCode) = "30" Then
                                            .Kumak2 = .Kumak
                                            .tKumak2 = .Kumak
                                        Else
                                            .Kumak1 = .Kumak
                                        End If
                                    Else
                                        .Kumak4 = .Kumak
                                    End If

                                Case "3"
                                    If Trim(adR.jrR.Yuhyung) = "05" And Trim(wjR.Jongbl) = "9" And Trim(.Bigup) = "1" Or _
                                       Trim(adR.jrR.Gongsang) = "4" Or Trim(adR.jrR.Gongsang) = "7" Then
                                        .mCode = bigupHMCodeSeek(.hCode, .mCode)
                                        .hCode = 17
                                        If Trim(.mCode) = "30" Then
                                            .Kumak2 = .Kumak
                                            .tKumak2 = .Kumak
                                        Else
                                            .Kumak1 = .Kumak
                                        End If
                                    Else
                                        .Kumak3 = .Kumak
                                    End If
                                Case "7"
                                    If Trim(.Gasan) = "1" Then
                                        .Kumak1 = .Kumak
                                    Else
                                        .Kumak2 = .Kumak
                                        .tKumak2 = .Kumak
                                    End If
                                Case "A", "B", "D", "E"
                                    If Trim(.Gasan) = "1" Then
                                        .Kumak1 = .Kumak
                                    Else
                                        .Kumak2 = .Kumak
                                        .tKumak2 = .Kumak
                                    End If
                            End Select
                        End If
                    End If

                    If Trim(.Yakgu) = "1" Then
                        ' yCode is rebuilt from the slots, so edits made to Sanjung flow back into
                        ' it. The unused slot 0 adds nothing.
                        .yCode = Join(.Sanjung, "")

                        ' When characters 6 to 9 trim to "000", meaning only zero padding follows,
                        ' yCode is cut back to its first 5 characters unless the row's own
                        ' Gongsang is "1".
                        If Trim(Mid(.yCode, 6, 4)) = "000" Then
                            If Trim(.Gongsang) <> "1" Then
                                .yCode = Left(.yCode, 5)
                            End If
                        End If
                    End If

                    'hmCodeResetH 계산용
                    hmCodeResetH(adR.jyR(jyrCount), adR.jrR.Ymd)
jump00:
                End With
                ' This is outside the row With, so it also runs for rows skipped at jump00.
                keySetting(.jyR(jyrCount))
            Next jyrCount

        End With

        ' No path returns False. Failures inside the helpers are not turned into a return value
        ' here.
        calculateReadyH = True

    End Function

End Class
