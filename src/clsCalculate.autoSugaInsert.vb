' Adds the automatic fee codes for one calculation record by calling the many insert and add
' helpers in a fixed order. It starts with registration, then the jinchalCodeInsert family, then
' the ibwonCodeInsert family with ward and ICU add-ons, then special grade, food and once-per-stay
' services, and ends with the clinic and Z-code add-ons. All helpers share the ByRef adR record,
' so fields set early (Gajungyn, Noonyn, tKwamok, Kwamok, adrgCode, coronaOhterIndex) can be read
' by later helpers. The optional ByRef flags carry state across repeated calls: once a step sets
' its flag, later calls that pass the same variables skip that step.
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon
Imports pelnodexModCommon.clsCalcModule

Partial Public Class clsCalculate
    '급여 자동 입력 루틴
    Public Sub autoSugaInsert(ByRef adR As calculateDateRecord,
                              ByRef wjR As wjtRecord,
                              ByRef itR As ittRecord,
                              Optional ByRef ibwonInserted As Boolean = False,
                              Optional ByRef onEat As Boolean = False,
                              Optional ByRef onSafe As Boolean = False,
                              Optional ByRef onGumsaek As Boolean = False,
                              Optional ByRef onSpecial As Boolean = False,
                              Optional ByRef onInfect As Boolean = False,
                              Optional ByRef onNightNurse As Boolean = False,
                              Optional ByRef jinchalInserted As Boolean = False)


        ' Snapshot of ibwonInserted at entry. The branches below may set the ByRef flag, but the
        ' bigupIbwonAutoAdd check near the end must see whether an insert happened on an earlier
        ' call, not on this one.
        Dim oldIbwon As Boolean = ibwonInserted
        ' These two flags let the registration branch suppress the later jinchal and ibwon blocks
        ' without repeating their long conditions.
        Dim skipJinchal As Boolean = False
        Dim skipIbwon As Boolean = False


        '접수
        If UCase(adR.swR.Sw1) = "Y" Then
            ' When Sw1 is "Y", the ibwon flag is set for every Chojae except "9". With Sw1 "Y",
            ' the ibwon block below never runs: either skipIbwon is set here, or the guard at its
            ' top excludes Sw1 "Y" with onGumsaek.
            If Trim(adR.jrR.Chojae) <> "9" Then
                ibwonInserted = True
            End If

            ' Only rows with Weibgu "1" whose Ibymd sorts on or after the cutoff get an
            ' ibwonCodeInsert here, with Sw1 passed as the seventh argument. All dates are
            ' fixed-width yyyymmdd strings, so string comparison orders them chronologically.
            If Trim(adR.jrR.Weibgu) = "1" And Trim(itR.Ibymd) >= "20140901" Then
                ibwonCodeInsert(adR, itR, False, "", "", "", adR.swR.Sw1, False)
            End If

            ' Without onGumsaek, registration stands alone and both the jinchal and ibwon blocks
            ' are skipped.
            If Not onGumsaek Then
                skipJinchal = True
                skipIbwon = True
            End If
        Else

            ' jinchalInserted is set below only on the Weibgu "1" path, so a second call with the
            ' same flag does not insert the jinchal code twice.
            If jinchalInserted Then skipJinchal = True

        End If

        '진찰
        '외래에서 응급실 거친후 수납 입력하면 진찰료 부분 초재진 구분코드 적용시키도록 m17.9.20
        If Not skipJinchal AndAlso (Trim(adR.jrR.Weibgu) = "2" _
            Or (Trim(adR.jrR.Weibgu) = "1" And Trim(itR.Ibymd) = Trim(adR.jrR.Ymd) And Trim(itR.Chojae) <> "" And Not (Trim(itR.Jaboyn) = "1" Or Trim(itR.Jaboyn) = "2" Or Trim(itR.Jaboyn) = "3" Or Trim(itR.Jaboyn) = "4" Or Trim(itR.Jaboyn) = "5") _
            And Not (Trim(adR.jrR.Jr2) = "1" Or Trim(adR.jrR.Jr2) = "2" Or Trim(adR.jrR.Jr2) = "3" Or Trim(adR.jrR.Jr2) = "4"))) Then

            ' Jinchal codes are skipped when Npyn is "Y", unless onGumsaek is set and the visit
            ' date is at or after the cutoff.
            If Not (UCase(Trim(adR.swR.Npyn)) = "Y" And (Not onGumsaek Or Trim(adR.jrR.Ymd) < "20090101")) Then

                ' Jinchal codes are also skipped for Sw5 "Y" inside a date window that ends later
                ' for Yuhyung "08" than for other types, and for Sw18 "Y" without onGumsaek. The
                ' ibwon block later adds its extra "extension" inserts outside the Sw5 window.
                If Not ((UCase(adR.swR.Sw5) = "Y" And Trim(adR.jrR.Ymd) > "20080101" And ((Trim(adR.jrR.Yuhyung) = "08" And Trim(adR.jrR.Ymd) < "20220401") Or (Trim(adR.jrR.Yuhyung) <> "08" And Trim(adR.jrR.Ymd) < "20191101"))) Or (UCase(adR.swR.Sw18) = "Y" And Not onGumsaek)) Then

                    If Trim(adR.jrR.Weibgu) = "2" Then

                        If UCase(adR.swR.Sw51) = "Y" Then
                            ' With Sw51 "Y", homeHospiceCodeInsert replaces the normal jinchal
                            ' insert, and Gajungyn is left as it is.
                            homeHospiceCodeInsert(adR, adR.jrR.Chojae)
                        Else
                            ' Gajungyn is written into adR before jinchalCodeInsert runs, so the
                            ' insert receives the flag through the shared record.
                            If UCase(adR.jrR.Chojae) = "B" Or UCase(adR.jrR.Chojae) = "C" Then
                                adR.swR.Gajungyn = "Y"
                            End If

                            jinchalCodeInsert(adR, adR.jrR.Chojae, WSREC.Local)
                            ' Phone counsel supervision follows the jinchal insert only when Local
                            ' is not "M", the date is at or after the cutoff and Jr1 is "1".
                            If Trim(WSREC.Local) <> "M" And Trim(adR.jrR.Weibgu) = "2" And Trim(adR.jrR.Ymd) >= "20200508" And Trim(adR.jrR.Jr1) = "1" Then
                                phoneCounselSupervisionAdd(adR)
                            End If

                        End If

                        ' The night treatment fee requires hiIINightTreat to sort above "0" and an
                        ' Age of 18 or below. It is checked whether or not the hospice path was
                        ' taken.
                        If Trim(adR.jrR.Ymd) >= "20231101" And Trim(adR.hinfoR.hiIINightTreat) > "0" And adR.jrR.Age <= 18 Then
                            nightTreatMangementFeeAdd(adR)
                        End If


                    Else

                        If UCase(adR.jrR.Chojae) = "A" Then
                            adR.swR.Noonyn = "Y"
                        End If

                        ' On the Weibgu "1" path the Chojae comes from itR, not from jrR. Setting
                        ' jinchalInserted here is what later calls test to skip a repeat.
                        jinchalCodeInsert(adR, itR.Chojae, WSREC.Local)
                        jinchalInserted = True

                    End If

                    '소아 진료시 정책 추가코드 입력-24.01.참조
                    If Trim(adR.jrR.Ymd) >= "20240101" And adR.jrR.Age < 6 And Trim(adR.jrR.Kwamok) = "11" Then
                        ' The same Chojae choice is used for the Saturday code below: itR.Chojae
                        ' for Weibgu "1", jrR.Chojae otherwise.
                        childTreatPolicyAdd(adR, If(Trim(adR.jrR.Weibgu) = "1", Trim(itR.Chojae), Trim(adR.jrR.Chojae)))
                    End If

                    '토요 가산대상자이면 추가
                    If isSaturdayJinchal(adR, itR) Then
                        If Trim(adR.jrR.Weibgu) = "2" Then
                            jinchalSaturdayCodeInsert(adR, adR.jrR.Chojae)
                        Else
                            jinchalSaturdayCodeInsert(adR, itR.Chojae)
                        End If
                    End If


                End If
            End If

        End If


        ' This ibwon block runs unless registration suppressed it or Sw1 is "Y" with onGumsaek.
        If Not skipIbwon AndAlso Not (UCase(adR.swR.Sw1) = "Y" And onGumsaek) Then

            If UCase(Trim(WSREC.Local)) = "M" Then

                ' When Local is "M", Setup154 picks the source of the department: "1" uses itR,
                ' "2" uses the first jsR entry, and any other value uses itR only when Setup72 is
                ' "Y". tKwamok is always assigned, falling back to jrR.IKwamok; Kwamok changes
                ' only when a non-blank source value is found.
                Select Case Trim(WSREC.Setup154)
                    Case "1"
                        If Trim(itR.Kwamok) = "" Then
                            adR.tKwamok = Trim(adR.jrR.IKwamok)
                        Else
                            adR.tKwamok = Trim(itR.Kwamok)
                            adR.Kwamok = Trim(itR.Kwamok)
                        End If

                    Case "2"
                        ' OrElse short-circuits, so jsR(1) is read only when the array has an
                        ' upper bound of at least 1. Element 0 is never used as a department
                        ' source.
                        If UBound(adR.jsR) < 1 OrElse Trim(adR.jsR(1).Kwamok) = "" Then
                            adR.tKwamok = Trim(adR.jrR.IKwamok)
                        Else
                            adR.tKwamok = Trim(adR.jsR(1).Kwamok)
                            adR.Kwamok = Trim(adR.jsR(1).Kwamok)
                        End If

                    Case Else
                        If UCase(Trim(WSREC.Setup72)) = "Y" Then
                            If Trim(itR.Kwamok) = "" Then
                                adR.tKwamok = Trim(adR.jrR.IKwamok)
                            Else
                                adR.tKwamok = Trim(itR.Kwamok)
                                adR.Kwamok = Trim(itR.Kwamok)
                            End If

                        Else
                            adR.tKwamok = Trim(adR.jrR.IKwamok)
                        End If
                End Select

            Else
                ' For a non-"M" Local, the first jsR entry is copied untrimmed into both fields,
                ' even when it is blank.
                If UBound(adR.jsR) > 0 Then
                    adR.tKwamok = adR.jsR(1).Kwamok
                    adR.Kwamok = adR.jsR(1).Kwamok
                Else
                    adR.tKwamok = Trim(adR.jrR.IKwamok)
                End If
            End If

            ' A Chojae of "9" bypasses the ibwonInserted, Jaboyn and Jr2 exclusions. A Chojae of
            ' "8" never enters. Note that the tKwamok/Kwamok assignment above has already happened
            ' even when this test fails.
            If Trim(adR.jrR.Weibgu) = "1" And Trim(adR.jrR.Chojae) <> "8" And (Not ibwonInserted Or Trim(adR.jrR.Chojae) = "9") And Not ((Trim(itR.Jaboyn) = "1" Or Trim(itR.Jaboyn) = "3" Or Trim(itR.Jaboyn) = "4" Or Trim(itR.Jaboyn) = "5") And Trim(adR.jrR.Chojae) <> "9") And Not ((Trim(adR.jrR.Jr2) = "1" Or Trim(adR.jrR.Jr2) = "3" Or Trim(adR.jrR.Jr2) = "4") And Trim(adR.jrR.Chojae) <> "9") Then


                '수진
                If Trim(itR.Jaboyn) = "3" Then
                    ' This Exit Sub leaves the whole routine, so food, special grade, Z-code and
                    ' all later add-ons are also skipped for these vCode values.
                    Select Case UCase(itR.vCode)
                        Case "Z000", "Z001", "Z002", "Z007", "Z008", "Z009"
                            Exit Sub
                    End Select
                End If

                '입원
                If UCase(Trim(adR.swR.Npyn)) = "Y" Then
                    ' The flag is raised before the Chojae "B" check. A "B" row therefore counts
                    ' as inserted even though no ibwonCodeInsert runs for it. The same pattern
                    ' repeats in every branch below.
                    If Trim(adR.jrR.Chojae) <> "9" Then
                        ibwonInserted = True
                    End If

                    If Trim(adR.jrR.Chojae) <> "B" Then
                        If Trim(adR.jrR.Ymd) >= "20090101" And onGumsaek Then
                            ibwonCodeInsert(adR, itR, False, "", "", "", "", False)

                            ' A second insert, with the fourth argument True, follows when the
                            ' admission day equals the visit day, Ibtime is non-blank and sorts
                            ' before "0601", Ibymd is after the cutoff and Teymd differs from
                            ' Ibymd. The same test repeats after each ibwonCodeInsert below.
                            If Trim(itR.Ibymd) = adR.jrR.Ymd And (Trim(itR.Ibtime) <> "" And Trim(itR.Ibtime) < "0601") And Trim(itR.Ibymd) > "19990507" And Trim(itR.Ibymd) <> Trim(itR.Teymd) Then
                                ibwonCodeInsert(adR, itR, True, "", "", "", "", False)
                            End If

                        End If

                        ' npIbwonCodeInsert runs for every non-"B" Npyn row, whether or not the
                        ' date and onGumsaek test allowed the ibwonCodeInsert above.
                        npIbwonCodeInsert(adR, itR, onGumsaek)

                    End If

                Else

                    If UCase(adR.swR.Sw5) = "Y" Then

                        If Trim(adR.jrR.Chojae) = "7" Then

                            If Trim(adR.jrR.Ymd) >= "20080101" Then
                                ' adrgCode is derived by text from ldrgCode. For example, "XY123"
                                ' becomes "XY900" at or after the cutoff, and "XY124" before it
                                ' via Left 4 plus "4".
                                adR.adrgCode = Left(adR.ldrgCode, 2) & "900"
                            Else
                                adR.adrgCode = Left(adR.ldrgCode, 4) & "4"
                            End If
                        Else

                            '<--J09.7.8.입원주사료입력은 진료부문에 따라 코드입력하여 달라라고 요청
                            adR.adrgCode = LDRGGradeAdded(adR.hinfoR, adR.ldrgCode, adR.jrR.Ymd, adR.swR.Sw11, True, adR.swR.Sw15)
                            '-->
                        End If
                        '<--2016.09.07
                        If Trim(adR.jrR.Chojae) <> "9" Then
                            ' adrgCode must be set before ibwonCodeInsert, which receives adR
                            ' together with Sw5 as the fifth argument.
                            ibwonInserted = True
                        End If
                        '-->
                        If Trim(adR.jrR.Chojae) <> "B" Then
                            ibwonCodeInsert(adR, itR, False, adR.swR.Sw5, "", "", "", False)


                            If Trim(itR.Ibymd) = adR.jrR.Ymd And (Trim(itR.Ibtime) <> "" And Trim(itR.Ibtime) < "0601") And Trim(itR.Ibymd) > "19990507" And Trim(itR.Ibymd) <> Trim(itR.Teymd) Then
                                ibwonCodeInsert(adR, itR, True, adR.swR.Sw5, "", "", "", False)
                            End If


                            '연장(09, 08)
                            If ((Trim(adR.jrR.Yuhyung) = "08" And Trim(adR.jrR.Ymd) >= "20220401") Or Trim(adR.jrR.Yuhyung) <> "08" And (Trim(adR.jrR.Ymd) < "20080101" Or Trim(adR.jrR.Ymd) >= "20191101")) And onGumsaek Then
                                ' The last argument True marks the extra insert. It applies only
                                ' with onGumsaek and only outside the Sw5 date window that
                                ' suppressed the jinchal codes.
                                ibwonCodeInsert(adR, itR, False, "", "", "", "", True)

                                If Trim(itR.Ibymd) = adR.jrR.Ymd And (Trim(itR.Ibtime) <> "" And Trim(itR.Ibtime) < "0601") And Trim(itR.Ibymd) > "19990507" And Trim(itR.Ibymd) <> Trim(itR.Teymd) Then
                                    ibwonCodeInsert(adR, itR, True, "", "", "", "", True)
                                End If

                            End If

                        End If

                    Else

                        '입원 연장..
                        If UCase(adR.swR.Sw18) = "Y" And Trim(adR.jrR.Ymd) >= "20091228" Then


                            ' With Sw18 "Y" from the cutoff, Sw18 is passed first as the fifth
                            ' argument and then, under onGumsaek, as the sixth argument.
                            If Trim(adR.jrR.Chojae) <> "9" Then
                                ibwonInserted = True
                            End If

                            If Trim(adR.jrR.Chojae) <> "B" Then
                                ibwonCodeInsert(adR, itR, False, "", adR.swR.Sw18, "", "", False)

                                If Trim(itR.Ibymd) = adR.jrR.Ymd And (Trim(itR.Ibtime) <> "" And Trim(itR.Ibtime) < "0601") And Trim(itR.Ibymd) > "19990507" And Trim(itR.Ibymd) <> Trim(itR.Teymd) Then
                                    ibwonCodeInsert(adR, itR, True, "", adR.swR.Sw18, "", "", False)
                                End If

                                '연장(09)
                                If onGumsaek Then
                                    ' Each of these calls is paired with the same early-admission
                                    ' second insert used above.
                                    ibwonCodeInsert(adR, itR, False, "", "", adR.swR.Sw18, "", False)
                                    If Trim(itR.Ibymd) = adR.jrR.Ymd And (Trim(itR.Ibtime) <> "" And Trim(itR.Ibtime) < "0601") And Trim(itR.Ibymd) > "19990507" And Trim(itR.Ibymd) <> Trim(itR.Teymd) Then
                                        ibwonCodeInsert(adR, itR, True, "", "", adR.swR.Sw18, "", False)
                                    End If

                                End If
                            End If

                        Else
                            ' This default path passes no Sw value and is the plain insert used
                            ' when neither Sw5 nor the dated Sw18 case applies.
                            If Trim(adR.jrR.Chojae) <> "9" Then
                                ibwonInserted = True
                            End If

                            If Trim(adR.jrR.Chojae) <> "B" Then
                                ibwonCodeInsert(adR, itR, False, "", "", "", "", False)


                                If Trim(itR.Ibymd) = adR.jrR.Ymd And (Trim(itR.Ibtime) <> "" And Trim(itR.Ibtime) < "0601") And Trim(itR.Ibymd) > "19990507" And Trim(itR.Ibymd) <> Trim(itR.Teymd) Then
                                    ibwonCodeInsert(adR, itR, True, "", "", "", "", False)
                                End If
                            End If
                        End If

                    End If

                    '간호관리종합서비스료 추가
                    If UCase(WorkRecords(adR.jrR.Saup).kSetup4) = "Y" And Trim(adR.hinfoR.nurseCheck1) = "1" And Trim(adR.jrR.Ymd) >= "20080101" And (Trim(adR.jrR.Chojae) = "1" Or Trim(adR.jrR.Chojae) = "2" Or UCase(adR.jrR.Chojae) = "A" Or UCase(adR.jrR.Chojae) = "E") And Not ((Trim(itR.Gubun) = "2" And Trim(adR.jrR.Ymd) = Trim(itR.Teymd)) And Trim(itR.Tetime) <> "") And Trim(adR.jrR.Etc15) <> "1" Then

                        ' AB001 requires kSetup4 "Y" for the site, nurseCheck1 "1", Chojae 1, 2, A
                        ' or E, Etc15 not "1", and the row must not be a Gubun "2" discharge on
                        ' the visit day with a Tetime. From the later cutoff, nurseGrade must also
                        ' be numerically between 1 and 5. Like the ICU codes below, it applies
                        ' only on the non-Npyn path.
                        If Not (Trim(adR.jrR.Ymd) >= "20100401" And (myVal(adR.hinfoR.nurseGrade) < 1 Or myVal(adR.hinfoR.nurseGrade) > 5)) Then
                            LDRGAddedCode(adR, "AB001", False)
                        End If
                    End If


                    ' AB002 follows the same eligibility as AB001, but keys on pharmacistCheck3
                    ' and has its own cutoff, with no grade test.
                    If UCase(WorkRecords(adR.jrR.Saup).kSetup4) = "Y" And Trim(adR.hinfoR.pharmacistCheck3) = "1" And Trim(adR.jrR.Ymd) >= "20100401" And (Trim(adR.jrR.Chojae) = "1" Or Trim(adR.jrR.Chojae) = "2" Or UCase(adR.jrR.Chojae) = "A" Or UCase(adR.jrR.Chojae) = "E") And Not ((Trim(itR.Gubun) = "2" And Trim(adR.jrR.Ymd) = Trim(itR.Teymd)) And Trim(itR.Tetime) <> "") And Trim(adR.jrR.Etc15) <> "1" Then
                        LDRGAddedCode(adR, "AB002", False)
                    End If

                    '집중ICU관리료
                    Dim sIcuCode$, sICU$
                    ' ICU codes need Chojae 3, 4, C or D, a site whose kSetup10 is "M", and no
                    ' same-day discharge with a Tetime.
                    If (Trim(adR.jrR.Ymd) >= "20080701" And (Trim(adR.jrR.Chojae) = "3" Or Trim(adR.jrR.Chojae) = "4" Or UCase(adR.jrR.Chojae) = "C" Or UCase(adR.jrR.Chojae) = "D")) And (UCase(WorkRecords(adR.jrR.Saup).kSetup10) = "M") And Not ((Trim(itR.Gubun) = "2" And Trim(adR.jrR.Ymd) = Trim(itR.Teymd)) And Trim(itR.Tetime) <> "") Then

                        sIcuCode = "" : sICU = ""

                        ' From this cutoff, Chojae "C" leaves sICU blank, so no code is added for
                        ' it in this block. "D" reads the child flag and the others read icuCheck.
                        If Trim(adR.jrR.Ymd) >= "20240101" Then
                            Select Case UCase(adR.jrR.Chojae)
                                Case "C"
                                Case "D"
                                    sICU = adR.hinfoR.icuChildCheck
                                Case Else
                                    sICU = adR.hinfoR.icuCheck
                            End Select
                        Else
                            sICU = adR.hinfoR.icuCheck
                        End If

                        If Trim(sICU) = "1" Then
                            Select Case UCase(adR.jrR.Chojae)
                                Case "D"
                                    sIcuCode = "AJ004"
                                Case Else
                                    ' If the site has kSetup4 "Y", "AJ002" is used, otherwise
                                    ' "AJ001". Chojae "D" always gets "AJ004".
                                    sIcuCode = IIf(UCase(WorkRecords(adR.jrR.Saup).kSetup4) = "Y", "AJ002", "AJ001")
                            End Select

                            If Trim(sIcuCode) <> "" Then LDRGAddedCode(adR, sIcuCode, False)
                        End If

                    End If

                    If UCase(WorkRecords(adR.jrR.Saup).kSetup4) = "Y" And Trim(adR.jrR.Ymd) >= "20230701" Then
                        ' ldrgQualityAdd receives both records and runs only for kSetup4 "Y"
                        ' sites.
                        ldrgQualityAdd(adR, itR)
                    End If

                    ' This second ICU scheme applies only to sites whose kSetup4 is not "Y", so it
                    ' never overlaps ldrgQualityAdd.
                    If Trim(adR.jrR.Ymd) >= "20240101" And (Trim(adR.jrR.Chojae) = "3" Or Trim(adR.jrR.Chojae) = "4" Or UCase(adR.jrR.Chojae) = "C" Or UCase(adR.jrR.Chojae) = "D") And UCase(WorkRecords(adR.jrR.Saup).kSetup10) = "M" And UCase(WorkRecords(adR.jrR.Saup).kSetup4) <> "Y" And Not (Trim(itR.Gubun) = "2" And Trim(adR.jrR.Ymd) = Trim(itR.Teymd) And Trim(itR.Tetime) <> "") Then

                        sIcuCode = "" : sICU = ""

                        Select Case UCase(adR.jrR.Chojae)
                            Case "C"
                                sICU = adR.hinfoR.icuBabyDoctors
                                sIcuCode = "AJ070"
                            Case "D"
                                sICU = adR.hinfoR.icuChildDoctors
                                sIcuCode = "AJ080"
                            Case Else
                                sICU = adR.hinfoR.icuDoctors
                                sIcuCode = "AJ060"
                        End Select

                        Select Case Trim(sICU)
                            Case "1", "2", "3", "4"
                                ' The doctor-staffing value replaces the last character of the
                                ' base code. For example, Chojae "3" with icuDoctors "2" turns
                                ' "AJ060" into "AJ062". Values outside 1 to 4 add nothing.
                                sIcuCode = Left(sIcuCode, 4) & Trim(sICU)
                                If Trim(sIcuCode) <> "" Then LDRGAddedCode(adR, sIcuCode, False)
                        End Select

                    End If

                End If

                If UCase(WorkRecords(adR.jrR.Saup).kSetup4) <> "Y" Then
                    ' lockWardManagementFeeAdd sits outside the Npyn branch. It still needs Npyn
                    ' not "Y" unless onGumsaek is set, and it also needs Chojae 1 or 2, bsYewe "6"
                    ' and a Jaboyn sorting below "1".
                    If Trim(adR.jrR.Ymd) >= "20240101" _
                And Trim(adR.hinfoR.hinfoLockWardManage) = "1" And (Trim(adR.jrR.Chojae) = "1" Or Trim(adR.jrR.Chojae) = "2") And Trim(adR.swR.bsYewe) = "6" And Trim(itR.Jaboyn) < "1" _
                And (UCase(Trim(adR.swR.Npyn)) <> "Y" Or onGumsaek) Then

                        lockWardManagementFeeAdd(adR, itR)

                    End If


                End If

            End If
        End If

        ' Special grade must be "1", "2" or "3" as a trimmed string. Weibgu "2" rows are not
        ' guarded by onSpecial, but Weibgu "1" rows are added once per flag.
        If Trim(adR.jrR.Ymd) >= "20190101" _
        AndAlso UCase(WSREC.Local) = "M" _
        AndAlso Not (Trim(adR.hinfoR.hinfoSpecialGrade) < "1" OrElse Trim(adR.hinfoR.hinfoSpecialGrade) > "3") _
        AndAlso (Trim(adR.jrR.Weibgu) = "2" Or (Trim(adR.jrR.Weibgu) = "1" _
        And Not onSpecial _
        And Trim(itR.Jaboyn) < "1")) Then


            specialGradeAdd(adR)
            ' The flag is set for Weibgu "2" as well, which only affects later Weibgu "1" calls.
            onSpecial = True


        End If

        'Z09행위 추가
        adR.swR.coronaFoodAdd = ""
        ' Both fields are cleared on every call, so a value found for an earlier row cannot leak
        ' into this row's food and index logic.
        adR.swR.coronaOhterIndex = ""

        If Trim(adR.jrR.Weibgu) = "1" _
       And Trim(itR.Ibymd) <> "" Then

            '코로나 식대 시범사업 Z009 코드 seek
            adR.swR.coronaFoodAdd = ichOtherSeek(itR.Chart, itR.Ibymd, adR.jrR.Ymd, "Z009", Nothing)

            '수진 && Z09행위면
            If Trim(itR.Jaboyn) = "3" And UCase(adR.swR.coronaFoodAdd) = "Y" Then
                ' The index passed to foodAutoAdd is It7 when present, otherwise "1".
                adR.swR.coronaOhterIndex = IIf(Trim(itR.It7) <> "", itR.It7, "1")
            End If

        End If

        '식대 auto add
        If Trim(adR.jrR.Weibgu) = "1" And ((Trim(itR.Jaboyn) < "1" And UCase(adR.swR.coronaFoodAdd) <> "Y") Or (Trim(itR.Jaboyn) = "3" And UCase(adR.swR.coronaFoodAdd) = "Y")) Then

            ' Food is added once per onEat flag. A row with Jaboyn "3" qualifies only when the
            ' Z009 lookup returned "Y", and a lower Jaboyn row qualifies only when it did not.
            If Not onEat Then
                If UCase(WSREC.Setup202) = "Y" And Trim(adR.jrR.Ymd) >= Trim(WSREC.Setup203) Then
                    foodAutoAdd(adR, itR, wjR.Jongbl, itR.Chungymd, onGumsaek, False, adR.swR.coronaOhterIndex)
                End If

                ' onEat is raised even when Setup202 or the Setup203 start date blocked the add,
                ' so the step counts as handled either way.
                onEat = True

            End If

        End If

        '급/신 치료재료
        If Trim(adR.jrR.Weibgu) = "1" Then

            '수진
            If Trim(itR.Jaboyn) < "1" Then

                ' The entry snapshot is used here so that an ibwon insert made earlier in this
                ' same call does not block bigupIbwonAutoAdd.
                If Not oldIbwon Then
                    If UCase(WSREC.Setup208) = "Y" And Trim(adR.jrR.Ymd) >= Trim(WSREC.Setup209) And Not onGumsaek Then
                        bigupIbwonAutoAdd(adR, itR, False)
                    End If
                End If

                '안전예방서비스 추가
                If Trim(adR.jrR.Ymd) >= "20171001" AndAlso UCase(WSREC.Local) = "M" AndAlso Trim(adR.jrR.Chojae) <> "7" AndAlso Trim(adR.jrR.Chojae) <> "8" AndAlso Not onSafe Then
                    ' Npyn "Y" rows qualify only from the later cutoff. The service also needs
                    ' hinfoCheck "1", and onSafe is set only when the add actually runs.
                    If UCase(adR.swR.Npyn) <> "Y" OrElse (UCase(adR.swR.Npyn) = "Y" AndAlso Trim(adR.jrR.Ymd) >= "20201101") Then

                        If Trim(adR.hinfoR.hinfoCheck) = "1" Then

                            safeSupervisionAdd(adR, itR)
                            onSafe = True

                        End If

                    End If
                End If


                '감염환자자문료 & 감염예방서비스료 추가
                If Trim(adR.jrR.Ymd) >= "20200324" AndAlso Trim(adR.jrR.Chojae) <> "7" AndAlso Trim(adR.jrR.Chojae) <> "8" AndAlso Not onInfect Then
                    ' onGumsaek is passed through so infectSupervisionAdd can apply its own rule.
                    ' The flag then blocks repeats.
                    infectSupervisionAdd(adR, itR, onGumsaek)
                    onInfect = True
                End If

                '야간간호가산료 추가
                If Not onNightNurse _
                    And Trim(adR.jrR.Ymd) >= "20191001" _
                    AndAlso UCase(WorkRecords(adR.jrR.Saup).kSetup10) = "M" _
                    AndAlso UCase(WorkRecords(adR.jrR.Saup).kSetup4) <> "Y" _
                    AndAlso (Trim(adR.jrR.Chojae) = "1" Or Trim(adR.jrR.Chojae) = "2") _
                Then
                    ' Both night nurse adds run together under one flag, only for Chojae 1 or 2 at
                    ' "M" sites whose kSetup4 is not "Y".
                    nightOnlyNurseAdd(adR, itR)
                    nightNursingAdd(adR, itR)
                    onNightNurse = True
                End If

            End If
        End If


        'resClinic 대면/비대면 가산료
        '≥2020 .06.13(원내,원외), 2020 .7.13(병원)
        If Trim(adR.swR.resClinic) = "1" _
       And UCase(WorkRecords(adR.jrR.Saup).kSetup4) <> "Y" _
       And Trim(adR.jrR.Ymd) >= "20200713" _
       And Trim(adR.jrR.Weibgu) = "2" _
       And (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") Then

            ' Jr1 selects at most one of the phone or infect supervision adds, while Jr2 "A" or
            ' "B" adds the isolation fee independently.
            If Trim(adR.jrR.Jr1) = "2" Then
                resClinicPhoneCounselSupervisionAdd(adR)
            End If

            If Trim(adR.jrR.Jr1) = "3" Then
                resClinicInfectSupervisionAdd(adR)
            End If

            If Trim(adR.jrR.Jr2) = "A" Or Trim(adR.jrR.Jr2) = "B" Then
                resClinicIsolationSupervisionAdd(adR)
            End If

        End If

        'coronaHomeTherapy 코로나 재택치료 가산료(대면) Z047
        If Trim(adR.jrR.Ymd) >= "20220210" _
      And Trim(adR.jrR.Weibgu) = "2" _
      And UCase(adR.swR.coronaHomeTherapy) = "Y" Then

            'Z코드 급여자동추가
            homePhoneCounselSupervisionAdd(adR)

        End If
        '재택치료 비대면 Z048
        If Trim(adR.jrR.Ymd) >= "20220727" _
      And Trim(adR.jrR.Weibgu) = "2" _
      And UCase(adR.swR.coronaOneStopTherapy) = "Y" Then

            '재택 비대면 Z048
            coronaOneStopTherapyAdd(adR)

        End If

        '<--m22.12.23-코로나 재택치료 대면진료 Z032
        If Trim(adR.jrR.Ymd) >= "20230101" _
            And UCase(adR.jrR.Weibgu) = "2" _
            And UCase(adR.swR.coronaConfrontationTherapy) = "Y" Then
            ' Like the two home therapy adds above, this step has no once-only flag here, so each
            ' qualifying call invokes it.
            coronaConfrontationTherapyAdd(adR)
        End If
        '-->

        '<--m23.6.21-비대면진료 시범사업
        If UCase(adR.swR.비대면진료시범사업) = "Y" Then
            ' The only gate is the 비대면진료시범사업 field itself, with no date, Weibgu or site test.
            nonConfrontTherapyAdd(adR)
        End If
        '-->

    End Sub

End Class
