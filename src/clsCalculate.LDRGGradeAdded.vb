' Builds a short code string from an LDRG code and a hospital staffing record, picking the mapping
' rules by the date in Ymd. Ymd is compared as text, so it must be an eight-digit yyyymmdd string
' for the three date bands to split correctly. From 2010-04-01 on, the result is the first two
' characters of LDRGCode, then a times digit, a doctor digit and a nurse digit. Earlier dates keep
' three characters of LDRGCode and add only the two grade digits.
Option Strict Off
Option Explicit On

Imports ixdeRelStructure.clsCalculateStructure
Imports Microsoft.VisualBasic.FileIO

Partial Public Class clsCalculate

    '2021年4月追加 人員配置によるDPC点数の加算
#Region "人員配置による加算"
    Function LDRGGradeAdded(ByVal hinfoR As hospitalInfoDateRecord, ByVal LDRGCode As String, ByRef Ymd As String, Optional ByRef LGradeAdd As String = "", Optional ByRef LDRG As Boolean = False, Optional ByRef Sw15 As String = "") As String '基本料　DPC加算率


        ' Sw15 and LGradeAdd are set before the blank-code check, so callers get them even when
        ' the result is empty.
        Sw15 = hinfoR.nurseGrade
        LGradeAdd = hinfoR.nurseCheck1


        ' A blank or all-space code returns an empty string. Left and Mid do not fail on short
        ' codes; they just give a shorter result.
        If Trim(LDRGCode) = "" Then
            LDRGGradeAdded = ""
            Exit Function
        End If

        Dim W_InpSw As String
        Dim wLDRGGrade As String
        Dim wLDRGTimes As String

        Dim WSw15 As String = hinfoR.nurseGrade
        Dim WInpSw As String

        If Trim(Ymd) >= "20200101" Then


            ' In this band, nurse grade 6 is recoded to 8, and any grade other than 1–4 or 6
            ' becomes 0.
            Select Case Trim(hinfoR.nurseGrade)
                Case "1", "2", "3", "4"
                    W_InpSw = Trim(hinfoR.nurseGrade)
                Case "6"
                    W_InpSw = "8"
                Case Else
                    W_InpSw = "0"
            End Select

            WInpSw = hinfoR.nurseCheck2

            ' When the nurse digit is 8 and nurseCheck2 is "1", the times override below is
            ' skipped.
            If Trim(W_InpSw) = "8" And Trim(hinfoR.nurseCheck2) = "1" Then
                WInpSw = "0"
            End If


            ' From 2021, doctor grades are remapped (1→9, 2→1, 4→5). Before 2021, grade 1 becomes
            ' 9 only when doctorCheck is "1", and grades 3–5 pass through unchanged.
            If Trim(Ymd) >= "20210101" Then
                Select Case Trim(hinfoR.doctorGrade)
                    Case "1"
                        wLDRGGrade = "9"
                    Case "2"
                        wLDRGGrade = "1"
                    Case "4"
                        wLDRGGrade = "5"
                    Case Else
                        wLDRGGrade = "0"
                End Select
            Else
                Select Case Trim(hinfoR.doctorGrade)
                    Case "1"
                        wLDRGGrade = Trim(hinfoR.doctorGrade)
                        If Trim(hinfoR.doctorCheck) = "1" Then
                            wLDRGGrade = "9"
                        End If
                    Case "3", "4", "5"
                        wLDRGGrade = Trim(hinfoR.doctorGrade)
                    Case Else
                        wLDRGGrade = "0"
                End Select
            End If

            wLDRGTimes = Mid(LDRGCode, 3, 1)
            ' Here the LDRG flag forces the times digit to 5 or 6, and a nurse digit of 1–5 is
            ' then zeroed, while 8 and 0 are kept. Example: LDRGCode "AB3", nurseGrade "6",
            ' doctorGrade "2", nurseCheck2 "0" and Ymd "20210401" give "AB" + "3" + "1" + "8" =
            ' "AB318".
            If Trim(WInpSw) = "1" Then
                If LDRG = True Then
                    wLDRGTimes = "5"
                Else
                    wLDRGTimes = "6"
                End If

                Select Case Trim(W_InpSw)
                    Case "1", "2", "3", "4", "5"
                        W_InpSw = "0"
                End Select
            End If

            LDRGGradeAdded = Left(LDRGCode, 2) & wLDRGTimes & wLDRGGrade & W_InpSw

        ElseIf Trim(Ymd) >= "20100401" Then   '2010.04.01 - 2019.12.31
            Select Case Trim(hinfoR.nurseGrade)
                Case "1", "2", "3", "4", "6", "7", "8"
                    W_InpSw = Trim(hinfoR.nurseGrade)
                Case Else
                    W_InpSw = "0"
            End Select

            WInpSw = hinfoR.nurseCheck2

            If Trim(W_InpSw) = "8" And Trim(hinfoR.nurseCheck2) = "1" Then
                WInpSw = "0"
            End If

            Select Case Trim(hinfoR.doctorGrade)
                Case "1"
                    wLDRGGrade = Trim(hinfoR.doctorGrade)
                    If Trim(hinfoR.doctorCheck) = "1" Then
                        wLDRGGrade = "9"
                    End If
                Case "3", "4", "5"
                    wLDRGGrade = Trim(hinfoR.doctorGrade)
                Case Else
                    wLDRGGrade = "0"
            End Select

            wLDRGTimes = Mid(LDRGCode, 3, 1)
            ' Before 2014-04-01, nurse grade 6 with readingCheck "1" takes precedence over the
            ' nurseCheck2 branch and sets the nurse digit to 5. With LDRG, times 1, 2 and 3 shift
            ' to 5, 6 and 7, and any other value stays unchanged.
            If Trim(W_InpSw) = "6" And Trim(hinfoR.readingCheck) = "1" And Trim(Ymd) < "20140401" Then
                If LDRG = True Then
                    Select Case Trim(wLDRGTimes)
                        Case "1"
                            wLDRGTimes = "5"
                        Case "2"
                            wLDRGTimes = "6"
                        Case "3"
                            wLDRGTimes = "7"
                    End Select
                Else
                    wLDRGTimes = "6"
                End If

                W_InpSw = "5"

            ElseIf Trim(WInpSw) = "1" Then
                If LDRG = True Then
                    Select Case Trim(wLDRGTimes)
                        Case "1"
                            wLDRGTimes = "5"
                        Case "2"
                            wLDRGTimes = "6"
                        Case "3"
                            wLDRGTimes = "7"
                    End Select
                Else
                    wLDRGTimes = "6"
                End If

                ' Nurse digits 6–8 survive this zeroing.
                Select Case Trim(W_InpSw)
                    Case "1", "2", "3", "4", "5"
                        W_InpSw = "0"
                End Select
            End If


            LDRGGradeAdded = Left(LDRGCode, 2) & wLDRGTimes & wLDRGGrade & W_InpSw
        Else
            Select Case Trim(hinfoR.nurseGrade)
                Case "1", "2", "3", "4", "6", "7", "8", "9"
                    W_InpSw = Trim(hinfoR.nurseGrade)
                Case Else
                    W_InpSw = "0"
            End Select
            Select Case Trim(hinfoR.doctorGrade)
                Case "1", "3", "4", "5"
                    wLDRGGrade = Trim(hinfoR.doctorGrade)
                Case Else
                    wLDRGGrade = "0"
            End Select
            ' Before 2010-04-01 there is no times override, so the third character of LDRGCode is
            ' kept, and nurse grade 9 is also accepted.
            LDRGGradeAdded = Left(LDRGCode, 3) & wLDRGGrade & W_InpSw
        End If

    End Function
#End Region

End Class
