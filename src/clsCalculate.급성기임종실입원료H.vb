' Adds at most one daily room-fee claim line per call for a patient staying in a final-care room,
' with one routine for a long-term-care hospital and one for an acute-care hospital. Each routine
' reads the day from adR.jrR and the stay from itR, and sorts the day into one of four cases: an
' early discharge, a late discharge, an early-morning admission or an ordinary day. It then builds
' a fee code in adrgGroup and passes it to AddHanbangClaimItem, which fills a fresh jyRecord. When
' that call succeeds, the record is appended to adR.jyR and flagged NotLDRG. Day counters on itR
' are updated as a side effect, and the acute routine's code choice depends on how many earlier
' calls already counted a day.
Imports System.Data.OleDb
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.clsCalcModule
Imports pelnodexVarSetup.varSetup
Imports pelnodexRefInterface.Interface1

Partial Public Class clsCalculate


    ''' <summary>
    ''' Long-term-care variant: the base code comes from LDRGGradeAdded for 85300 with this
    ''' patient's info, and lastRoomIlsu is left untouched.
    ''' </summary>
    Private Sub 요양병원임종실입원료H(ByRef adR As calculateDateRecord, ByRef itR As ittRecord, Optional ByRef ibwonAdd As Boolean = False)

        Dim adrgGroup As String
        Dim chbunho As String = ""
        Dim jyR2 As jyRecord = New jyRecord ' 다른줄만들기

        ' Dates are YYYYMMDD text and times are HHMM text compared as strings, so they must be
        ' zero-padded; for example "1745" sorts below "1800". Such a discharge day still counts in
        ' Ibwonilsu but gets no claim line.
        If Trim(itR.Teymd) = Trim(adR.jrR.Ymd) And (Trim(itR.Tetime) <> "" And Trim(itR.Tetime) < "1800") And Trim(itR.Gubun) = "2" Then
            itR.Ibwonilsu += 1
            Exit Sub
        End If

        adrgGroup = LDRGGradeAdded(adR.hinfoR, "85300", adR.jrR.Ymd)

        chbunho = "000"
        Dim j As Integer

        ' Discharge at 18:00 or later: chbunho becomes "200", and because Val("200") > 0, that
        ' suffix is appended to the first five characters of the code.
        If Trim(itR.Gubun) = "2" And Trim(itR.Teymd) = Trim(adR.jrR.Ymd) And Trim(itR.Tetime) >= "1800" Then
            itR.Ibwonilsu += 1

            chbunho = "2" & Mid(chbunho, 2, 2)
            If Val(chbunho) > 0 Then adrgGroup = Left(adrgGroup, 5) & Left(chbunho, 3)

            If AddHanbangClaimItem(adrgGroup, adR.jrR, jyR2, False, 0, "000", 0, 0, "", itR.dpCode, False, "0", "", adR.jrR.Jinchal) Then
                ' UBound needs adR.jyR to be an allocated array; the array grows by one slot and
                ' the new record goes into that last slot.
                j = UBound(adR.jyR) + 1
                ReDim Preserve adR.jyR(j)
                jyR2.NotLDRG = "1" '20240715 임시로 건강보험 면별원때문에 작업함.
                adR.jyR(j) = jyR2
                Exit Sub
            End If

        Else
            ' Admission before 06:01 on this day, only when the caller passes ibwonAdd: the code
            ' gets suffix "100", and unlike the other claimed branches, Ibwonilsu is not
            ' incremented.
            If Trim(itR.Ibymd) = Trim(adR.jrR.Ymd) And (Trim(itR.Ibtime) <> "" And Trim(itR.Ibtime) < "0601") And ibwonAdd = True Then
                chbunho = "1" & Mid(chbunho, 2, 2)
                If Val(chbunho) > 0 Then adrgGroup = Left(adrgGroup, 5) & Left(chbunho, 3)

                If AddHanbangClaimItem(adrgGroup, adR.jrR, jyR2, False, 0, "000", 0, 0, "", itR.dpCode, False, "0", "", adR.jrR.Jinchal, False) Then
                    j = UBound(adR.jyR) + 1
                    ReDim Preserve adR.jyR(j)
                    jyR2.NotLDRG = "1" '20240715 임시로 건강보험 면별원때문에 작업함.
                    adR.jyR(j) = jyR2
                    Exit Sub
                End If

            Else
                ' Ordinary day: chbunho is still "000", Val gives 0, so the code stays unsuffixed.
                itR.Ibwonilsu += 1
                If Val(chbunho) > 0 Then
                    adrgGroup = Left(adrgGroup, 5) & Left(chbunho, 3)
                End If

                If AddHanbangClaimItem(adrgGroup, adR.jrR, jyR2, , 0, "000", 0, 0, "", itR.dpCode, , "0", "", adR.jrR.Jinchal) Then
                    j = UBound(adR.jyR) + 1
                    ReDim Preserve adR.jyR(j)
                    jyR2.NotLDRG = "1" '20240715 임시로 건강보험 면별원때문에 작업함.
                    adR.jyR(j) = jyR2
                End If
            End If
        End If


    End Sub
    ''' <summary>
    ''' Acute-care variant: lastRoomIlsu is incremented alongside Ibwonilsu wherever a day is
    ''' counted, and its value picks the base code.
    ''' </summary>
    Private Sub 급성기임종실입원료H(ByRef adR As calculateDateRecord, ByRef itR As ittRecord, Optional ByRef ibwonAdd As Boolean = False)
        Dim adrgGroup As String
        Dim chbunho As String = ""
        Dim jyR2 As jyRecord = New jyRecord ' 다른줄만들기
        '2022.11.01
        If Trim(itR.Teymd) = Trim(adR.jrR.Ymd) And (Trim(itR.Tetime) <> "" And Trim(itR.Tetime) < "1800") And Trim(itR.Gubun) = "2" Then
            itR.Ibwonilsu += 1
            itR.lastRoomIlsu += 1

            Exit Sub
        End If

        ' Once earlier calls have brought lastRoomIlsu to 3, a 153 code replaces 17400. From the
        ' cutoff date onward, its letter follows getMaxBsGubun's value for the day, and any
        ' unmatched value falls back to 153A0.
        If itR.lastRoomIlsu >= 3 Then
            If Trim(adR.jrR.Ymd) >= "20250801" Then
                Dim bsGubun As String
                bsGubun = Trim(getMaxBsGubun(adR.jrR.Ymd))
                Select Case bsGubun
                    Case "2"
                        adrgGroup = "153S0"
                    Case "3"
                        adrgGroup = "153N0"
                    Case "4"
                        adrgGroup = "153J0"
                    Case "5"
                        adrgGroup = "153E0"
                    Case Else
                        adrgGroup = "153A0"
                End Select

            Else
                adrgGroup = "153S0"
            End If
        Else
            adrgGroup = "17400"
        End If

        chbunho = "000"
        Dim j As Integer


        If Trim(itR.Gubun) = "2" And Trim(itR.Teymd) = Trim(adR.jrR.Ymd) And Trim(itR.Tetime) >= "1800" Then
            itR.Ibwonilsu += 1
            itR.lastRoomIlsu += 1
            ' Example: base "17400" becomes "17400200".
            chbunho = "2" & Mid(chbunho, 2, 2)
            If Val(chbunho) > 0 Then adrgGroup = Left(adrgGroup, 5) & Left(chbunho, 3)


            If AddHanbangClaimItem(adrgGroup, adR.jrR, jyR2, False, 0, "000", 0, 0, "", itR.dpCode, False, "0", "", adR.jrR.Jinchal) Then
                j = UBound(adR.jyR) + 1
                ReDim Preserve adR.jyR(j)
                jyR2.NotLDRG = "1" '20240715 임시로 건강보험 면별원때문에 작업함.
                adR.jyR(j) = jyR2

                Exit Sub
            End If
        Else
            If Trim(itR.Ibymd) = Trim(adR.jrR.Ymd) And (Trim(itR.Ibtime) <> "" And Trim(itR.Ibtime) < "0601") And ibwonAdd = True Then
                chbunho = "1" & Mid(chbunho, 2, 2)
                If Val(chbunho) > 0 Then adrgGroup = Left(adrgGroup, 5) & Left(chbunho, 3)

                If AddHanbangClaimItem(adrgGroup, adR.jrR, jyR2, False, 0, "000", 0, 0, "", itR.dpCode, False, "0", "", adR.jrR.Jinchal, False) Then
                    j = UBound(adR.jyR) + 1
                    ReDim Preserve adR.jyR(j)
                    jyR2.NotLDRG = "1" '20240715 임시로 건강보험 면별원때문에 작업함.
                    adR.jyR(j) = jyR2
                    Exit Sub
                End If
            Else
                itR.Ibwonilsu += 1
                itR.lastRoomIlsu += 1
                ' No suffix test is made here, so the base code chosen above is claimed as is.
                If AddHanbangClaimItem(adrgGroup, adR.jrR, jyR2, , 0, "000", 0, 0, "", itR.dpCode, , "0", "", adR.jrR.Jinchal) Then
                    j = UBound(adR.jyR) + 1
                    ReDim Preserve adR.jyR(j)
                    jyR2.NotLDRG = "1" '20240715 임시로 건강보험 면별원때문에 작업함.
                    adR.jyR(j) = jyR2
                End If
            End If
        End If
    End Sub





End Class
