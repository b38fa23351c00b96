' Two routines of clsCalculate post one daily room charge for a terminal-care room stay into the
' date record's adR.jyR array, and getTimes counts whole hours between two timestamps. Each
' routine first handles a discharge (Gubun "2") on the record's date before 18:00 by counting the
' day and posting nothing. Otherwise it picks a charge code, may mark it as reduced for a
' discharge at or after 18:00 or an admission before 06:01, fills jyR through ysAdd, and appends
' it with NotLDRG = "1". itR comes in ByRef, so the day counters it carries persist for the
' caller.
Imports pelnodexModCommon.clsCalcModule
Imports pelnodexVarSetup.ModuleFunc
Imports pelnodexVarSetup.ModuleVariables
Imports pelnodexModCommon.clsCommon
Imports pelnodexModCommon.clsString
Imports pelnodexModCommon.clsRuleResult
Imports ixdeRel.clsCalcFunc
Imports ixdeRelStructure
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient

Partial Public Class clsCalculate

    '요양병원임종실입원료
    Private Sub 요양병원임종실입원료(ByRef adR As clsCalculateStructure.calculateDateRecord, ByRef itR As clsCalculateStructure.ittRecord, Optional ByRef ibwonAdd As Boolean = False, Optional notIlsuPlus As Boolean = False)
        Dim LDRG As String
        Dim chbunho As String = ""
        Dim jyR As New clsCalculateStructure.jyRecord
        jyR = Nothing

        ' Dates and times are compared as trimmed strings, so this relies on zero-padded YYYYMMDD
        ' and HHMM values: Tetime "1730" < "1800" takes this early exit.
        If Trim(itR.Teymd) = Trim(adR.jrR.Ymd) And Trim(itR.Tetime) <> "" And Trim(itR.Tetime) < "1800" And Trim(itR.Gubun) = "2" Then
            itR.Ibwonilsu = itR.Ibwonilsu + 1
            Exit Sub
        End If

        Dim sulD As Integer
        ' The base code comes from LDRGGradeAdded for "A0300" on the record's date; the reduction
        ' branches below may rewrite its tail.
        LDRG = LDRGGradeAdded(adR.hinfoR, "A0300", adR.jrR.Ymd, "", False, "")

        ' Because chbunho starts as "000", Val gives 0 and the full-day branch leaves LDRG as it
        ' is; each reduction branch replaces only the first digit.
        chbunho = "000" 'fixbunho
        If Trim(itR.Gubun) = "2" And Trim(itR.Teymd) = Trim(adR.jrR.Ymd) And Trim(itR.Tetime) >= "1800" Then '퇴원감산입실
            itR.Ibwonilsu = itR.Ibwonilsu + 1
            ' "2" & Mid("000", 2, 2) gives "200", so Left(LDRG, 5) & "200" keeps the first five
            ' characters and puts the marker after them.
            chbunho = "2" & Mid(chbunho, 2, 2)
            If Val(chbunho) > 0 Then LDRG = Left(LDRG, 5) & Left(chbunho, 3)

            Dim yResult = ysAdd(LDRG, adR.jrR, jyR, False, 0, "000", 0, 0, "", itR.dpCode, False, "0", "", itR.Jinchal, False, 0, False, False, Nothing, 0, False, itR.It23, "", "", "", "", "", "")
            If yResult Then
                ' UBound needs adR.jyR to be allocated already; the ReDim Preserve grows it by one
                ' slot so the new charge goes at the end.
                sulD = UBound(adR.jyR) + 1
                ReDim Preserve adR.jyR(sulD)
                ' The flag is set on jyR before it is stored, so the entry in the array carries
                ' it.
                jyR.NotLDRG = "1"
                adR.jyR(sulD) = jyR
                Exit Sub
            End If
        ElseIf Trim(itR.Ibymd) = Trim(adR.jrR.Ymd) And Trim(itR.Ibtime) <> "" And Trim(itR.Ibtime) < "0601" And ibwonAdd = True Then '입원감산
            chbunho = "1" & Mid(chbunho, 2, 2)
            If Val(chbunho) > 0 Then LDRG = Left(LDRG, 5) & Left(chbunho, 3)

            Dim yResult = ysAdd(LDRG, adR.jrR, jyR, False, 0, "000", 0, 0, "", itR.dpCode, False, "0", "", itR.Jinchal, False, 0, False, False, Nothing, 0, False, itR.It23, "", "", "", "", "", "")
            If yResult Then
                sulD = UBound(adR.jyR) + 1
                ReDim Preserve adR.jyR(sulD)
                jyR.NotLDRG = "1"
                adR.jyR(sulD) = jyR
                Exit Sub
            End If
        Else
            itR.Ibwonilsu = itR.Ibwonilsu + 1
            ' chbunho is still "000" on this path, so this test never rewrites LDRG.
            If Val(chbunho) > 0 Then LDRG = Left(LDRG, 5) & Left(chbunho, 3)

            Dim yResult = ysAdd(LDRG, adR.jrR, jyR, False, 0, "000", 0, 0, "", itR.dpCode, False, "0", "", itR.Jinchal, False, 0, False, False, Nothing, 0, False, itR.It23, "", "", "", "", "", "")
            If yResult Then
                sulD = UBound(adR.jyR) + 1
                ReDim Preserve adR.jyR(sulD)
                jyR.NotLDRG = "1"
                adR.jyR(sulD) = jyR
            End If
        End If
    End Sub


    '급성기임종실입원료
    Private Sub 급성기임종실입원료(ByRef adR As clsCalculateStructure.calculateDateRecord, ByRef itR As clsCalculateStructure.ittRecord, Optional ByRef ibwonAdd As Boolean = False, Optional notIlsuPlus As Boolean = False)
        Dim LDRG As String
        Dim chbunho As String = ""
        Dim jyR As New clsCalculateStructure.jyRecord
        jyR = Nothing
        Dim sulD As Integer

        ' This routine also advances lastRoomIlsu on every path that counts a day, and that
        ' counter chooses the code below.
        If Trim(itR.Teymd) = Trim(adR.jrR.Ymd) And Trim(itR.Tetime) <> "" And Trim(itR.Tetime) < "1800" And Trim(itR.Gubun) = "2" Then
            itR.Ibwonilsu = itR.Ibwonilsu + 1
            itR.lastRoomIlsu = itR.lastRoomIlsu + 1
            Exit Sub
        End If

        ' lastRoomIlsu counts earlier counted days. If it starts at 0, days one to three see 0, 1
        ' and 2 and get AQ400, and day four sees 3 and gets an AB3 code.
        If itR.lastRoomIlsu >= 3 Then
            ' From the cutoff date onward, the AB3 code depends on getMaxBsGubun for the record's
            ' date; any value other than "2" to "5", including empty, falls to AB3A0.
            If Trim(adR.jrR.Ymd) >= "20250801" Then
                Select Case Trim(pelnodexModCommon.clsCalcModule.getMaxBsGubun(adR.jrR.Ymd))
                    Case "2"
                        LDRG = "AB3S0"
                    Case "3"
                        LDRG = "AB3N0"
                    Case "4"
                        LDRG = "AB3J0"
                    Case "5"
                        LDRG = "AB3E0"
                    Case Else
                        LDRG = "AB3A0"
                End Select
            Else
                LDRG = "AB3S0"
            End If
        Else
            LDRG = "AQ400"
        End If

        chbunho = "000" 'fixbunho
        If Trim(itR.Gubun) = "2" And Trim(itR.Teymd) = Trim(adR.jrR.Ymd) And Trim(itR.Tetime) >= "1800" Then '퇴원감산입실
            itR.Ibwonilsu = itR.Ibwonilsu + 1
            itR.lastRoomIlsu = itR.lastRoomIlsu + 1
            chbunho = "2" & Mid(chbunho, 2, 2)
            If Val(chbunho) > 0 Then LDRG = Left(LDRG, 5) & Left(chbunho, 3)

            Dim yResult = ysAdd(LDRG, adR.jrR, jyR, False, 0, "000", 0, 0, "", itR.dpCode, False, "0", "", itR.Jinchal, False, 0, False, False, Nothing, 0, False, itR.It23, "", "", "", "", "", "")
            If yResult Then
                sulD = UBound(adR.jyR) + 1
                ReDim Preserve adR.jyR(sulD)
                jyR.NotLDRG = "1"
                adR.jyR(sulD) = jyR
                Exit Sub
            End If
        ElseIf Trim(itR.Ibymd) = Trim(adR.jrR.Ymd) And Trim(itR.Ibtime) <> "" And Trim(itR.Ibtime) < "0601" And ibwonAdd = True Then '입원감산
            chbunho = "1" & Mid(chbunho, 2, 2)
            If Val(chbunho) > 0 Then LDRG = Left(LDRG, 5) & Left(chbunho, 3)

            Dim yResult = ysAdd(LDRG, adR.jrR, jyR, False, 0, "000", 0, 0, "", itR.dpCode, False, "0", "", itR.Jinchal, False, 0, False, False, Nothing, 0, False, itR.It23, "", "", "", "", "", "")
            If yResult Then
                sulD = UBound(adR.jyR) + 1
                ReDim Preserve adR.jyR(sulD)
                jyR.NotLDRG = "1"
                adR.jyR(sulD) = jyR
                Exit Sub
            End If
        Else
            ' Unlike the full-day path in 요양병원임종실입원료, this path has no chbunho check, so LDRG is
            ' posted exactly as chosen above.
            itR.Ibwonilsu = itR.Ibwonilsu + 1
            itR.lastRoomIlsu = itR.lastRoomIlsu + 1

            Dim yResult = ysAdd(LDRG, adR.jrR, jyR, False, 0, "000", 0, 0, "", itR.dpCode, False, "0", "", itR.Jinchal, False, 0, False, False, Nothing, 0, False, itR.It23, "", "", "", "", "", "")
            If yResult Then
                sulD = UBound(adR.jyR) + 1
                ReDim Preserve adR.jyR(sulD)
                jyR.NotLDRG = "1"
                adR.jyR(sulD) = jyR
            End If
        End If


    End Sub


    ''' <summary>
    ''' Val turns a 14-digit yyyyMMddHHmmss string into a number, and the format mask adds
    ''' separators before the implicit DateTime conversion. The difference in minutes is then
    ''' integer-divided by 60, which truncates toward zero: 90 minutes gives 1 and -90 gives -1. A
    ''' string that does not form a valid date makes the conversion throw.
    ''' </summary>
    Private Function getTimes(Symdhhmmss As String, Eymdhhmmss As String) As Integer
        Dim SDate As DateTime = Format(Val(Symdhhmmss), "0000-00-00 00:00:00")
        Dim eDate As DateTime = Format(Val(Eymdhhmmss), "0000-00-00 00:00:00")
        Return DateDiff("n", SDate, eDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) \ 60
    End Function

End Class
