' Adds the automatic codes for the day held in adR by calling insert helpers in a fixed order:
' jinchalCodeInsertH and its Saturday variant, then ibwonCodeInsertH with LDRG extras, then
' per-stay additions for Weibgu "1", and last two additions driven by swR. The optional ByRef
' Booleans are flags the caller keeps across repeated calls. A block whose flag is already True is
' skipped, and several blocks set their flag once they run, so a later call does not add that
' group again. Each choice compares trimmed text from adR, itR, WSREC and WorkRecords against
' literal codes, and days are yyyymmdd strings compared as text.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports pelnodexModCommon.clsCalcModule
Imports pelnodexModCommon.modCommon
Imports ixdeRelStructure.clsCalculateStructure
Imports ixdeRel.clsCalculateCode

Partial Public Class clsCalculate

    Public Sub autoSugaInsertH(ByRef adR As calculateDateRecord, ByRef wjR As wjtRecord, ByRef itR As ittRecord, Optional ByRef ibwonInserted As Boolean = False, Optional ByRef onEat As Boolean = False, Optional ByRef onSafe As Boolean = False, Optional ByRef onGumsaek As Boolean = False, Optional ByRef onSpecial As Boolean = False, Optional ByRef jinchalInserted As Boolean = False)
        With adR
            ' Holds ibwonInserted as passed in, because the block below may set it to True. The
            ' later infection, night-nursing and night-only-nurse steps still need to see the
            ' caller's original value.
            Dim orgIbwonInserted As Boolean
            orgIbwonInserted = ibwonInserted
            If jinchalInserted = False Then
                ' Runs when Weibgu is "2", or when Weibgu is "1" and four things hold: itR.Ibymd
                ' equals jrR.Ymd, itR.Chojae is not blank, Jaboyn is not "1" to "5", and Jr2 is
                ' not "1" to "4". In both cases Npyn, Sw5 and Sw18 must not be "Y". Npyn is
                ' trimmed before UCase$, but Sw5 and Sw18 are not.
                If (Trim$(.jrR.Weibgu) = "2" Or (Trim$(.jrR.Weibgu) = "1" And Trim$(itR.Ibymd) = Trim$(.jrR.Ymd) And Trim$(itR.Chojae) <> "" And Not (Trim$(itR.Jaboyn) = "1" Or Trim$(itR.Jaboyn) = "2" Or Trim$(itR.Jaboyn) = "3" Or Trim$(itR.Jaboyn) = "4" Or Trim$(itR.Jaboyn) = "5") And Not (Trim$(.jrR.Jr2) = "1" Or Trim$(.jrR.Jr2) = "2" Or Trim$(.jrR.Jr2) = "3" Or Trim$(.jrR.Jr2) = "4"))) And UCase$(Trim$(.swR.Npyn)) <> "Y" And UCase$(.swR.Sw5) <> "Y" And UCase$(.swR.Sw18) <> "Y" Then
                    If Trim$(.jrR.Weibgu) = "2" Then
                        If UCase$(.jrR.Chojae) = "B" Or UCase$(.jrR.Chojae) = "C" Then .swR.Gajungyn = "Y"
                        ' For Weibgu "2", the Chojae passed on comes from jrR. The Weibgu "1"
                        ' branch passes itR.Chojae instead.
                        Call jinchalCodeInsertH(adR, .jrR.Chojae, WSREC.Local, WSREC.HanLocalYn)
                        ' Adds phoneCounselSupervisionAddH only for "2" entries at or after the
                        ' cutoff day, with Jr1 "1", when WSREC.Local is not "M".
                        If Trim$(WSREC.Local) <> "M" And Trim$(.jrR.Weibgu) = "2" And Trim$(.jrR.Ymd) >= "20200508" And Trim$(.jrR.Jr1) = "1" Then
                            Call phoneCounselSupervisionAddH(adR)
                        End If
                    Else
                        If UCase$(.jrR.Chojae) = "A" Then .swR.Noonyn = "Y"
                        Call jinchalCodeInsertH(adR, itR.Chojae, WSREC.Local, WSREC.HanLocalYn)
                        ' Only the Weibgu "1" path sets jinchalInserted. A "2" entry can therefore
                        ' insert again on each call.
                        jinchalInserted = True
                    End If
                    ' The Saturday code takes its Chojae from the same source used by the call
                    ' just above: jrR for "2" and itR for "1".
                    If isSaturdayJinchal(adR, itR) Then
                        If Trim$(.jrR.Weibgu) = "2" Then
                            Call jinchalSaturdayCodeInsertH(adR, .jrR.Chojae)
                        Else
                            Call jinchalSaturdayCodeInsertH(adR, itR.Chojae)
                        End If
                    End If
                End If
            End If
            If ibwonInserted = False Then
                ' Picks tKwamok. For Local "M", Setup154 decides the source: "1" uses itR.Kwamok
                ' and "2" uses jsR(1).Kwamok. A blank source, or any other setting, falls back to
                ' jrR.IKwamok, and in those cases Kwamok is left unchanged.
                If UCase$(Trim$(WSREC.Local)) = "M" Then
                    Select Case Trim$(WSREC.Setup154)
                        Case "1"
                            If Trim$(itR.Kwamok) = "" Then
                                .tKwamok = Trim$(.jrR.IKwamok)
                            Else
                                .tKwamok = Trim$(itR.Kwamok)
                                .Kwamok = Trim$(itR.Kwamok)
                            End If
                        Case "2"
                            If Trim$(.jsR(1).Kwamok) = "" Then
                                .tKwamok = Trim$(.jrR.IKwamok)
                            Else
                                .tKwamok = Trim$(.jsR(1).Kwamok)
                                .Kwamok = Trim$(.jsR(1).Kwamok)
                            End If
                        Case Else
                            .tKwamok = Trim$(.jrR.IKwamok)
                    End Select
                ElseIf UBound(.jsR) > 0 Then
                    .tKwamok = .jsR(1).Kwamok
                    .Kwamok = .jsR(1).Kwamok
                Else
                    .tKwamok = Trim$(.jrR.IKwamok)
                End If
                ' Chojae "8" entries get no ibwon code. Chojae "9" skips the Jaboyn and Jr2
                ' exclusions on the next line.
                If Trim$(.jrR.Weibgu) = "1" And Trim$(.jrR.Chojae) <> "8" Then
                    If Not ((Trim$(itR.Jaboyn) = "1" Or Trim$(itR.Jaboyn) = "3" Or Trim$(itR.Jaboyn) = "4" Or Trim$(itR.Jaboyn) = "5") And Trim$(.jrR.Chojae) <> "9") And Not ((Trim$(.jrR.Jr2) = "1" Or Trim$(.jrR.Jr2) = "3" Or Trim$(.jrR.Jr2) = "4") And Trim$(.jrR.Chojae) <> "9") Then
                        ' ibwonCodeInsertH still runs for Chojae "9", but the flag stays False, so
                        ' a later call can insert again.
                        If Trim$(.jrR.Chojae) <> "9" Then ibwonInserted = True
                        Call ibwonCodeInsertH(adR, itR, False, "", "", "", "", False)
                        ' Adds a second ibwon code, with the flag argument True, in one case only.
                        ' The admission must fall on this day with an Ibtime below "0601" compared
                        ' as text (for example "0530" passes and "0601" does not). Ibymd must be
                        ' after the cutoff and differ from Teymd.
                        If Trim$(itR.Ibymd) = .jrR.Ymd And (Trim$(itR.Ibtime) <> "" And Trim$(itR.Ibtime) < "0601") And Trim$(itR.Ibymd) > "19990507" And Trim$(itR.Ibymd) <> Trim$(itR.Teymd) Then
                            Call ibwonCodeInsertH(adR, itR, True, "", "", "", "", False)
                        End If
                        ' When onGumsaek is set, lastRoom is "1" and Sw5 is "Y", the same pair of
                        ' calls is repeated with the last argument True.
                        If onGumsaek AndAlso Trim$(itR.lastRoom) = "1" AndAlso UCase(.swR.Sw5) = "Y" Then
                            Call ibwonCodeInsertH(adR, itR, False, "", "", "", "", True)
                            If Trim$(itR.Ibymd) = .jrR.Ymd And (Trim$(itR.Ibtime) <> "" And Trim$(itR.Ibtime) < "0601") And Trim$(itR.Ibymd) > "19990507" And Trim$(itR.Ibymd) <> Trim$(itR.Teymd) Then
                                Call ibwonCodeInsertH(adR, itR, True, "", "", "", "", True)
                            End If
                        End If
                        If UCase$(WorkRecords(.jrR.Saup).kSetup4) = "Y" And Trim$(.hinfoR.nurseCheck1) = "1" And Trim$(.jrR.Ymd) >= "20080101" And (Trim$(.jrR.Chojae) = "1" Or Trim$(.jrR.Chojae) = "2" Or UCase$(.jrR.Chojae) = "A" Or UCase$(.jrR.Chojae) = "E") And Not (Trim$(itR.Gubun) = "2" And Trim$(.jrR.Ymd) = Trim$(itR.Teymd) And Trim$(itR.Tetime) <> "") And Trim$(.jrR.Etc15) <> "1" Then
                            ' From the later cutoff day, code 15001 also needs myVal(nurseGrade)
                            ' between 1 and 5. For example, a grade of 6 on such a day adds
                            ' nothing, while any grade passes before that day.
                            If Not (Trim$(.jrR.Ymd) >= "20100401" And Not (myVal(.hinfoR.nurseGrade) >= 1 And myVal(.hinfoR.nurseGrade) <= 5)) Then LDRGAddedCode(adR, "15001", True)
                        End If
                        If UCase$(WorkRecords(.jrR.Saup).kSetup4) = "Y" And Trim$(.hinfoR.pharmacistCheck3) = "1" And Trim$(.jrR.Ymd) >= "20100401" And (Trim$(.jrR.Chojae) = "1" Or Trim$(.jrR.Chojae) = "2" Or UCase$(.jrR.Chojae) = "A" Or UCase$(.jrR.Chojae) = "E") And Not (Trim$(itR.Gubun) = "2" And Trim$(.jrR.Ymd) = Trim$(itR.Teymd) And Trim$(itR.Tetime) <> "") And Trim$(.jrR.Etc15) <> "1" Then
                            LDRGAddedCode(adR, "15002", True)
                        End If
                        If Trim$(.jrR.Ymd) >= "20080701" And (Trim$(.jrR.Chojae) = "3" Or Trim$(.jrR.Chojae) = "4" Or UCase$(.jrR.Chojae) = "C" Or UCase$(.jrR.Chojae) = "D") And UCase$(WorkRecords(.jrR.Saup).kSetup10) = "M" And Not (Trim$(itR.Gubun) = "2" And Trim$(.jrR.Ymd) = Trim$(itR.Teymd) And Trim$(itR.Tetime) <> "") Then
                            Dim strTempCode As String
                            strTempCode = ""
                            Dim strIcu As String
                            strIcu = ""
                            ' From the cutoff day, Chojae "D" reads icuChildCheck and other values
                            ' read icuCheck. "C" leaves strIcu blank, so nothing is added below.
                            If Trim$(.jrR.Ymd) >= "20240101" Then
                                Select Case UCase$(.jrR.Chojae)
                                    Case "C"
                                    Case "D"
                                        strIcu = .hinfoR.icuChildCheck
                                    Case Else
                                        strIcu = .hinfoR.icuCheck
                                End Select
                            Else
                                strIcu = .hinfoR.icuCheck
                            End If
                            If Trim$(strIcu) = "1" Then
                                Select Case UCase$(.jrR.Chojae)
                                    Case "D"
                                        strTempCode = "19004"
                                    Case Else
                                        ' IIf picks "19002" when the workplace's kSetup4 is "Y"
                                        ' and "19001" otherwise. Chojae "D" always uses "19004".
                                        strTempCode = IIf(UCase$(WorkRecords(.jrR.Saup).kSetup4) = "Y", "19002", "19001")
                                End Select
                                If Trim$(strTempCode) <> "" Then LDRGAddedCode(adR, strTempCode, True)
                            End If
                        End If
                        ' ldrgQualityAddH runs for every workplace with kSetup4 "Y" from the
                        ' cutoff day, whatever the Chojae is.
                        If UCase$(WorkRecords(.jrR.Saup).kSetup4) = "Y" And Trim$(.jrR.Ymd) >= "20230701" Then
                            Call ldrgQualityAddH(adR, itR)
                        End If
                        ' Applies only where kSetup4 is not "Y", so it never adds alongside the
                        ' 19001 choice above. The 19002 and 19004 codes can still come with it.
                        If Trim$(.jrR.Ymd) >= "20240101" And (Trim$(.jrR.Chojae) = "3" Or Trim$(.jrR.Chojae) = "4" Or UCase$(.jrR.Chojae) = "C" Or UCase$(.jrR.Chojae) = "D") And UCase$(WorkRecords(.jrR.Saup).kSetup10) = "M" And UCase(WorkRecords(.jrR.Saup).kSetup4) <> "Y" And Not (Trim$(itR.Gubun) = "2" And Trim$(.jrR.Ymd) = Trim$(itR.Teymd) And Trim$(itR.Tetime) <> "") Then
                            Dim strTempCode As String
                            strTempCode = ""
                            Dim strIcu As String
                            strIcu = ""
                            Select Case UCase$(.jrR.Chojae)
                                Case "C"
                                    strIcu = .hinfoR.icuBabyDoctors
                                    strTempCode = "19070"
                                Case "D"
                                    strIcu = .hinfoR.icuChildDoctors
                                    strTempCode = "19080"
                                Case Else
                                    strIcu = .hinfoR.icuDoctors
                                    strTempCode = "19060"
                            End Select
                            Select Case Trim$(strIcu)
                                Case "1", "2", "3", "4"
                                    ' Keeps the first four characters of the base code and appends
                                    ' the count. For example, "19060" with icuDoctors "3" becomes
                                    ' "19063". Values other than "1" to "4" add nothing.
                                    strTempCode = Left$(strTempCode, 4) & strIcu
                                    If Trim$(strTempCode) <> "" Then Call LDRGAddedCode(adR, strTempCode, True)
                            End Select
                        End If
                    End If
                End If
                If Trim$(.jrR.Ymd) >= "20190101" And UCase$(WSREC.Local) = "M" And (Trim$(.hinfoR.hinfoSpecialGrade) >= "1" And Trim$(.hinfoR.hinfoSpecialGrade) <= "3") Then
                    ' And binds tighter than Or here. A Weibgu "2" entry therefore calls
                    ' specialGradeAddH even when onSpecial is already True. Only "1" entries check
                    ' onSpecial and Jaboyn.
                    If Trim$(.jrR.Weibgu) = "2" Or Trim$(.jrR.Weibgu) = "1" And Not onSpecial And Trim$(itR.Jaboyn) < "1" Then
                        Call specialGradeAddH(adR)
                        onSpecial = True
                    End If
                End If
                ' Jaboyn below "1" as text is true for a blank value or "0", which limits these
                ' stay additions to such entries.
                If Trim$(.jrR.Weibgu) = "1" And Trim$(itR.Jaboyn) < "1" Then
                    If Not onEat Then
                        ' Setup203 is a start day kept as text and compared as text. foodAutoAdd
                        ' receives wjR.Jongbl, itR.Chungymd and the current onGumsaek.
                        If UCase$(WSREC.Setup202) = "Y" And Trim$(.jrR.Ymd) >= Trim$(WSREC.Setup203) Then Call foodAutoAdd(adR, itR, wjR.Jongbl, itR.Chungymd, onGumsaek, True, "")
                        ' bigupIbwonAutoAdd is skipped while onGumsaek is set.
                        If UCase$(WSREC.Setup208) = "Y" And Trim$(.jrR.Ymd) >= Trim$(WSREC.Setup209) And Not onGumsaek Then Call bigupIbwonAutoAdd(adR, itR, True)
                    End If
                    If Trim$(.jrR.Ymd) >= "20171001" And UCase$(WSREC.Local) = "M" And Trim$(.jrR.Chojae) <> "7" And Trim$(.jrR.Chojae) <> "8" And Not onSafe Then
                        If Trim$(.hinfoR.hinfoCheck) = "1" Then
                            ' onSafe is set only when hinfoCheck is "1", so a later call is still
                            ' allowed when that setting was off.
                            Call safeSupervisionAddH(adR, itR)
                            onSafe = True
                        End If
                    End If
                    If Trim$(.jrR.Ymd) >= "20220117" Then
                        If Trim$(.jrR.Chojae) <> "7" And Trim$(.jrR.Chojae) <> "8" Then
                            ' Checks the value ibwonInserted had on entry. This call still runs
                            ' even after the block above has just inserted the ibwon code.
                            If Not orgIbwonInserted Then
                                Call infectSupervisionAddH(adR, itR)
                            End If
                        End If
                    End If
                    If Trim$(.jrR.Ymd) >= "20191001" Then
                        If UCase$(WorkRecords(.jrR.Saup).kSetup10) = "M" Then
                            If UCase$(WorkRecords(.jrR.Saup).kSetup4) <> "Y" Then
                                ' Limited to Chojae values other than "3" to "8" at workplaces
                                ' with kSetup10 "M" and kSetup4 not "Y".
                                If Trim$(.jrR.Chojae) <> "3" And Trim$(.jrR.Chojae) <> "4" And Trim$(.jrR.Chojae) <> "5" And Trim$(.jrR.Chojae) <> "6" And Trim$(.jrR.Chojae) <> "7" And Trim$(.jrR.Chojae) <> "8" Then
                                    If Not orgIbwonInserted Then
                                        Call nightOnlyNurseAddH(adR, itR)
                                        Call nightNursingAddH(adR, itR)
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' Set even when none of the additions above actually ran, so the food and
                    ' bigup group is tried once per flag lifetime.
                    onEat = True
                End If
            End If
            ' Outside every flag check, so it runs on each call that meets the day, Weibgu "2" and
            ' swR conditions.
            If Trim$(.jrR.Ymd) >= "20230101" And UCase$(.jrR.Weibgu) = "2" And UCase$(.swR.coronaConfrontationTherapy) = "Y" Then
                Call coronaConfrontationTherapyAddH(adR)
            End If
            ' Also unguarded by any flag. It runs on every call whenever the swR switch is "Y",
            ' whatever the Weibgu is.
            If UCase(.swR.비대면진료시범사업) = "Y" Then
                Call nonConfrontTherapyAddH(adR)
            End If
        End With
    End Sub
End Class
