' Examines one jyRecord against a calculateDateRecord and either updates running day counters and
' flags in adR.chkR and adR.swR or adjusts the record itself. One entry point filters records and
' sends those with hCode "03" to the herb and medication-day checks. The other dispatches by hCode
' to the consultation, facility and test routines, picking a routine variant for some codes by
' comparing Ymd with a cutoff. Every test is a text comparison on trimmed strings, so thresholds
' like < "1" also catch blank values.
Option Strict Off
Option Explicit On

Imports ixdeRelStructure.clsCalculateStructure

Partial Public Class clsCalculate

    Public Sub keySetting(ByRef jyR As jyRecord)
        ' Blank or anything that sorts before "1" becomes "0", so records that differ only by an
        ' empty or zero Giwang end up with the same key.
        If Trim(jyR.Giwang) < "1" Then jyR.Giwang = "0"
        ' Records whose listed fields all match get an identical key; bedGubun is included only
        ' when YONGSUTRUE is set.
        jyR.Key = (jyR.hCode & jyR.mCode & jyR.isTrust & jyR.Wecode & jyR.ysCode & jyR.yCode & jyR.Gu & jyR.TewonYak &
                   jyR.Danga & jyR.bedDay & jyR.dpGubun & jyR.dpCode & IIf(YONGSUTRUE, jyR.bedGubun, "") & jyR.bedIndex & jyR.Giwang)
    End Sub

    Private Function coronaSupportCheck(ByVal adR As calculateDateRecord, ByVal jyR As jyRecord) As Boolean
        coronaSupportCheck = False

        ' The first branch applies only to a range of Ymd values, Yuhyung 04/05, and hCode 09 with
        ' omCode 16; such records skip the general check below.
        If (Trim(adR.jrR.Ymd) >= "20210430" AndAlso Trim(adR.jrR.Ymd) < "20240101") Then
            If (Trim(adR.jrR.Yuhyung) = "04" OrElse Trim(adR.jrR.Yuhyung) = "05") Then
                If (Trim(jyR.hCode) = "09" AndAlso Trim(jyR.omCode) = "16") Then
                    ' In that special case support requires Giwang other than 1 or 5, which is the
                    ' opposite of the general rule at the next check.
                    If (Trim(adR.jrR.Weibgu) = "2" And (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And UCase(adR.swR.Sw21) = "5" And (Not (Trim(jyR.Giwang) = "1" Or Trim(jyR.Giwang) = "5"))) Then
                        coronaSupportCheck = True
                    End If
                    GoTo JUMPC1
                End If
            End If
        End If

        ' General rule: inpatient (Weibgu 2), Yuhyung 04/05, Sw21 "5", and Giwang 1 or 5.
        If (Trim(adR.jrR.Weibgu) = "2" And (Trim(adR.jrR.Yuhyung) = "04" Or Trim(adR.jrR.Yuhyung) = "05") And UCase(adR.swR.Sw21) = "5" And (Trim(jyR.Giwang) = "1" Or Trim(jyR.Giwang) = "5")) Then
            coronaSupportCheck = True
        End If

JUMPC1:
        ' Checked in every case, so it can set True even after the earlier checks gave False: any
        ' corona setting flag "Y", plus coronaTherapy "Y", with both Giwang and Gu blank or below
        ' "1".
        If ((UCase(adR.swR.coronaHomeTherapy) = "Y" Or UCase(adR.swR.coronaTherapyCenter) = "Y" Or UCase(adR.swR.coronaConfrontationTherapy) = "Y" Or UCase(adR.swR.coronaSisulVisit) = "Y" Or UCase(adR.swR.coronaPsySisulVisit) = "Y" Or UCase(adR.swR.coronaJangSisulVisit) = "Y") And
            Trim(jyR.Giwang) < "1" And Trim(jyR.Gu) < "1" And UCase(adR.swR.coronaTherapy) = "Y") Then
            coronaSupportCheck = True
        End If
    End Function

    Public Sub timesCalculateCheckH(ByRef adR As calculateDateRecord, ByRef ojyR As jyRecord)
        ' Only records that pass every part of this guard are processed: Jy1 blank or A/B/D/E, Gu
        ' not 2/8/9, no dpCode when dpGubun is "04" or higher, and Jy26 not "0".
        If ((Trim(ojyR.Jy1) < "1" Or UCase(ojyR.Jy1) = "A" Or UCase(ojyR.Jy1) = "B" Or UCase(ojyR.Jy1) = "D" Or UCase(ojyR.Jy1) = "E") _
                    And Trim(ojyR.Gu) <> "2" And Trim(ojyR.Gu) <> "8" And Trim(ojyR.Gu) <> "9" And Not ((Trim(ojyR.dpGubun) >= "04" And Trim(ojyR.dpCode) <> "")) And Trim(ojyR.Jy26) <> "0") Then
            Select Case ojyR.hCode
                Case "03"
                    If (UCase(adR.swR.herbsTestWork) = "Y" AndAlso Trim(ojyR.Kind) = "1") Then
                        herbsSuagAdd(adR, ojyR)
                    End If
                    If (UCase(adR.swR.herbsTestWork) = "Y" AndAlso Trim(ojyR.Kind) = "1") Then
                        ' When the herb test setting applies and obj.Gubun is "03", the jump skips
                        ' both the medication-day check and the Outyn step below.
                        If (Trim(ojyR.obj.Gubun) = "03") Then GoTo JUMPM1
                    End If
                    toyakCalculateCheckH(adR, ojyR)
            End Select
            ' After a cutoff Ymd, an hCode "03" record with Gasan not "2" and Yakgu above "2"
            ' marks the visit via Outyn, except when mCode is "22".
            If (Trim(adR.jrR.Ymd) > "20010630" And Trim(ojyR.hCode) = "03" And Trim(ojyR.Gasan) <> "2" And
                Trim(ojyR.Yakgu) > "2") Then
                If (Not (Trim(ojyR.hCode) = "03" And Trim(ojyR.mCode) = "22")) Then
                    If (Trim(ojyR.Gu) = "2" And Trim(ojyR.Wecode) = "") Then ojyR.Danga = 0
                    adR.swR.Outyn = "Y"
                End If
            End If
        End If
JUMPM1:
    End Sub

    Private Sub toyakCalculateCheckH(ByRef adR As calculateDateRecord, ByRef ojyR As jyRecord)
        ' Only records with Gu not "2", Gasan "1" and a non-empty Wecode feed the day counters.
        If (Trim(ojyR.Gu) <> "2" AndAlso Trim(ojyR.Gasan) = "1" AndAlso Trim(ojyR.Wecode) <> "") Then
            Select Case Trim(ojyR.mCode)
                Case "10"
                    adR.chkR.inMedExistH = True
                    ' Each counter keeps the largest Chongto seen so far rather than a sum.
                    If adR.chkR.medKeepDayH < ojyR.Chongto Then adR.chkR.medKeepDayH = ojyR.Chongto
                    If Trim(adR.jrR.Weibgu) = "1" Then
                        If adR.chkR.ibTotDayH < ojyR.Chongto Then adR.chkR.ibTotDayH = ojyR.Chongto
                        If adR.jrR.teChongto > 0 Then
                            ' Example: with teChongto 3 and Chongto 5, teImMedDayH is first raised
                            ' to 5, then reset to 1 because 3 < 5.
                            If (adR.jrR.teChongto = 1 And ojyR.Chongto > 0 And Trim(ojyR.TewonYak) = "1") Or (adR.jrR.teChongto > 1 And ojyR.Chongto > 1) Then
                                If ojyR.Chongto > adR.chkR.teImMedDayH Then adR.chkR.teImMedDayH = ojyR.Chongto
                                If adR.jrR.teChongto < ojyR.Chongto Then adR.chkR.teImMedDayH = 1
                                adR.chkR.teMedExistH = True
                            Else
                                adR.chkR.teIbMedDay = 1
                                If ojyR.Chongto > adR.chkR.ibImMedDayH Then adR.chkR.ibImMedDayH = ojyR.Chongto
                            End If
                        Else
                            If ojyR.Chongto > adR.chkR.ibImMedDayH Then adR.chkR.ibImMedDayH = ojyR.Chongto
                        End If
                    Else
                        If adR.chkR.weTotDayH < ojyR.Chongto Then adR.chkR.weTotDayH = ojyR.Chongto
                        ' Outpatient records raise both counters to the same maximum Chongto.
                        If ojyR.Chongto > adR.chkR.weImMedDayH Then adR.chkR.weImMedDayH = ojyR.Chongto
                    End If
                Case "11"
                    adR.chkR.herbsDay = If(ojyR.Chongto > adR.chkR.herbsDay, ojyR.Chongto, adR.chkR.herbsDay)
                Case "22"
                    Select Case Trim(ojyR.Gu)
                        Case "8", "9"
                        Case Else
                            ' The first nonzero Chongto fills teMedDayH, and every later one
                            ' overwrites teMedDay2H, so the last record wins there.
                            If adR.chkR.teMedDayH = 0 Then
                                adR.chkR.teMedDayH = ojyR.Chongto
                            Else
                                adR.chkR.teMedDay2H = ojyR.Chongto
                            End If
                    End Select
            End Select
            '관리료 약품 제외 (2005/11/15)
            If Trim(ojyR.Yakgu) = "3" And UCase(ojyR.Basis) = "S" Then ojyR.Danga = -ojyR.Danga
        End If
    End Sub

    Public Sub sugaCalculateCheckH(ByRef adR As calculateDateRecord, ByRef ojyR As jyRecord, ByRef itChojae As String)
        Dim calChojae As String

        Select Case ojyR.hCode
            Case "01"
                ' This is a text range check, so a Yakgu such as "15" also passes because it sorts
                ' between "1" and "2".
                If Trim(ojyR.Yakgu) >= "1" And Trim(ojyR.Yakgu) <= "2" Then
                    calChojae = itChojae
                    ' For inpatients the visit's own Chojae replaces the value passed in.
                    If Trim(adR.jrR.Weibgu) = "2" Then calChojae = Trim(adR.jrR.Chojae)
                    ' When Sahoiyn is "Y", no consultation fee is computed.
                    If UCase(Trim(adR.swR.Sahoiyn)) = "Y" Then Exit Sub
                    If Trim(adR.jrR.Ymd) < "20170701" Then
                        jinchalCalculateCheckH(adR, ojyR, calChojae)
                        Exit Sub
                    ElseIf Trim(adR.jrR.Ymd) >= "20170701" Then
                        jinchalCalculateCheck20200101H(adR, ojyR, calChojae)
                        Exit Sub
                    End If
                End If
            Case "04"
                ' Ymd selects between two facility routines; any hCode not listed leaves the
                ' record unchanged.
                If Trim(adR.jrR.Ymd) >= "20170701" Then
                    sisulCalculateCheck20170701(adR, ojyR)
                Else
                    sisulCalculateCheck(adR, ojyR)
                End If
            Case "05"
                gumsaCalculateCheckH(adR, ojyR)
        End Select
    End Sub
End Class
