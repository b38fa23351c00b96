' Picks one fixed code string for a Saturday case from Chojae, adR.jrR.examIndex and adR.swR.Nai,
' then hands it to ysAdd and appends the resulting jyRecord to adR.jyR when ysAdd returns True.
' Two variants share that flow: jinchalSaturdayCode20250101 also reads
' WorkRecords(adR.jrR.Saup).kSetup10, and a value of "M" swaps in a second code family. Both
' variants change the caller's adR in place, resetting examIndex in some cases and growing the jyR
' array. ibwonCodeInsert routes to one of the dated ibwonCode handlers by comparing adR.jrR.Ymd as
' text against fixed cut-off dates.
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon

Partial Public Class clsCalculate

    ''' <summary>
    ''' Chojae is upper-cased first, so "f" behaves like "F"; any Chojae other than "1", "2" or "F"
    ''' leaves without calling ysAdd. Example: Chojae "2", examIndex "1", Nai 2 gives "AA254632".
    ''' </summary>
    Sub jinchalSaturdayCode20170701(ByRef adR As calculateDateRecord, ByRef Chojae As String)
        Dim code As String = ""
        Dim jyR As New jyRecord
        Dim i As Integer

        ' A Weibgu of "1" forces examIndex to "0", so the Case Else branch below picks the code
        ' from Nai alone. The reset is written into adR.jrR and stays after the call because adR
        ' is ByRef.
        If Trim(adR.jrR.Weibgu) = "1" Then adR.jrR.examIndex = "0"
        Select Case UCase(Chojae)
            Case "1"
                Select Case Trim(adR.jrR.examIndex)
                    Case "1"
                        With adR
                            ' Nai 1 and Nai 2 or 3 get their own codes; any other Nai value,
                            ' including 0 or a negative number, takes the Case Else code.
                            Select Case .swR.Nai
                                Case 1
                                    code = "AA154132"
                                Case 2, 3
                                    code = "AA154632"
                                Case Else
                                    code = "AA154030"
                            End Select
                        End With
                    Case "2" : code = "AA154033"
                    Case "3" : code = "AA154034"
                    Case "4" : code = "AA154035"
                    Case Else
                        With adR
                            Select Case .swR.Nai
                                Case 1
                                    code = "AA154130"
                                Case 2, 3
                                    code = "AA154630"
                                Case Else
                                    code = "AA154030"
                            End Select
                        End With
                End Select
            Case "2"
                Select Case Trim(adR.jrR.examIndex)
                    Case "1"
                        With adR
                            Select Case .swR.Nai
                                Case 1
                                    code = "AA254132"
                                Case 2, 3
                                    code = "AA254632"
                                Case Else
                                    code = "AA254030"
                            End Select
                        End With
                    Case "2" : code = "AA254033"
                    Case "3" : code = "AA254034"
                    Case "4" : code = "AA254035"
                    Case Else
                        With adR
                            Select Case .swR.Nai
                                Case 1
                                    code = "AA254130"
                                Case 2, 3
                                    code = "AA254630"
                                Case Else
                                    code = "AA254030"
                            End Select
                        End With
                End Select
            Case "F"
                Select Case Trim(adR.jrR.examIndex)
                    Case "1"
                        With adR
                            Select Case .swR.Nai
                                Case 1
                                    code = "AA250132"
                                Case 2, 3
                                    code = "AA250632"
                                Case Else
                                    code = "AA250032"
                            End Select
                        End With
                    Case "2" : code = "AA250033"
                    Case "3" : code = "AA250034"
                    Case "4" : code = "AA250035"
                    Case Else
                        With adR
                            Select Case .swR.Nai
                                Case 1
                                    code = "AA250130"
                                Case 2, 3
                                    code = "AA250630"
                                Case Else
                                    code = "AA250030"
                            End Select
                        End With
                End Select
            ' Returning here skips ysAdd, so an unrecognised Chojae adds nothing to adR.jyR.
            Case Else
                Exit Sub
        End Select

        ' Only code and jrR vary between calls; every other argument is a fixed default. The new
        ' record is appended only when ysAdd returns True.
        If ysAdd(code, adR.jrR, jyR, False, 0, "000", 0, 0, "", "", False, "0", "", "", False, 0, False, False, Nothing, 0, False, "", "", "", "", "", "", "") Then
            ' UBound needs adR.jyR to be an allocated array, since UBound on Nothing throws. The
            ' caller must therefore set it up, even if it starts with a single slot. Each accepted
            ' code grows the array by exactly one element.
            i = UBound(adR.jyR) + 1
            ReDim Preserve adR.jyR(i)
            adR.jyR(i) = jyR
        End If
    End Sub

    ''' <summary>
    ''' Same mapping and append step as jinchalSaturdayCode20170701, except that a kSetup10 of "M"
    ''' for the current Saup selects the AA155/AA255 family instead of AA154/AA254. Example: Chojae
    ''' "1", examIndex "0", Nai 1 gives "AA155130" under "M" and "AA154130" otherwise.
    ''' </summary>
    Sub jinchalSaturdayCode20250101(ByRef adR As calculateDateRecord, ByRef Chojae As String)
        Dim code As String = ""
        Dim jyR As New jyRecord
        Dim i As Integer

        If Trim(adR.jrR.Weibgu) = "1" Then adR.jrR.examIndex = "0"
        Select Case UCase(Chojae)
            Case "1"
                With adR
                    ' WorkRecords is indexed by adR.jrR.Saup, so that entry must exist. The
                    ' comparison ignores case because of UCase.
                    If UCase(WorkRecords(adR.jrR.Saup).kSetup10) = "M" Then
                        Select Case Trim(adR.jrR.examIndex)
                            Case "1"
                                Select Case .swR.Nai
                                    Case 1
                                        code = "AA155132"
                                    Case 2, 3
                                        code = "AA155632"
                                    Case Else
                                        code = "AA155030"
                                End Select
                            Case "2" : code = "AA155033"
                            Case "3" : code = "AA155034"
                            Case "4" : code = "AA155035"
                            Case Else
                                Select Case .swR.Nai
                                    Case 1
                                        code = "AA155130"
                                    Case 2, 3
                                        code = "AA155630"
                                    Case Else
                                        code = "AA155030"
                                End Select
                        End Select
                    Else
                        Select Case Trim(adR.jrR.examIndex)
                            Case "1"
                                Select Case .swR.Nai
                                    Case 1
                                        code = "AA154132"
                                    Case 2, 3
                                        code = "AA154632"
                                    Case Else
                                        code = "AA154030"
                                End Select
                            Case "2" : code = "AA154033"
                            Case "3" : code = "AA154034"
                            Case "4" : code = "AA154035"
                            Case Else
                                Select Case .swR.Nai
                                    Case 1
                                        code = "AA154130"
                                    Case 2, 3
                                        code = "AA154630"
                                    Case Else
                                        code = "AA154030"
                                End Select
                        End Select
                    End If
                End With
            Case "2"
                With adR
                    ' The Chojae "2" branch mirrors Chojae "1", with AA255 codes under "M" and
                    ' AA254 codes otherwise.
                    If UCase(WorkRecords(adR.jrR.Saup).kSetup10) = "M" Then
                        Select Case Trim(adR.jrR.examIndex)
                            Case "1"
                                Select Case .swR.Nai
                                    Case 1
                                        code = "AA255132"
                                    Case 2, 3
                                        code = "AA255632"
                                    Case Else
                                        code = "AA255030"
                                End Select
                            Case "2" : code = "AA255033"
                            Case "3" : code = "AA255034"
                            Case "4" : code = "AA255035"
                            Case Else
                                Select Case .swR.Nai
                                    Case 1
                                        code = "AA255130"
                                    Case 2, 3
                                        code = "AA255630"
                                    Case Else
                                        code = "AA255030"
                                End Select
                        End Select
                    Else
                        Select Case Trim(adR.jrR.examIndex)
                            Case "1"
                                Select Case .swR.Nai
                                    Case 1
                                        code = "AA254132"
                                    Case 2, 3
                                        code = "AA254632"
                                    Case Else
                                        code = "AA254030"
                                End Select
                            Case "2" : code = "AA254033"
                            Case "3" : code = "AA254034"
                            Case "4" : code = "AA254035"
                            Case Else
                                Select Case .swR.Nai
                                    Case 1
                                        code = "AA254130"
                                    Case 2, 3
                                        code = "AA254630"
                                    Case Else
                                        code = "AA254030"
                                End Select
                        End Select
                    End If
                End With
            Case "F"
                With adR
                    ' The test here is reversed. For Chojae "F" a code is chosen only when
                    ' kSetup10 is not "M". With "M" no branch assigns code, so ysAdd below
                    ' receives its initial value.
                    If UCase(WorkRecords(adR.jrR.Saup).kSetup10) <> "M" Then
                        Select Case Trim(adR.jrR.examIndex)
                            Case "1"
                                Select Case .swR.Nai
                                    Case 1
                                        code = "AA250132"
                                    Case 2, 3
                                        code = "AA250632"
                                    Case Else
                                        code = "AA250032"
                                End Select
                            Case "2" : code = "AA250033"
                            Case "3" : code = "AA250034"
                            Case "4" : code = "AA250035"
                            Case Else
                                Select Case .swR.Nai
                                    Case 1
                                        code = "AA250130"
                                    Case 2, 3
                                        code = "AA250630"
                                    Case Else
                                        code = "AA250030"
                                End Select
                        End Select
                    End If
                End With
            ' As in the older variant, Chojae values outside "1", "2" and "F" return before ysAdd
            ' and leave adR.jyR unchanged.
            Case Else
                Exit Sub
        End Select

        ' The ysAdd call and array append are the same as in jinchalSaturdayCode20170701, so the
        ' same need for an allocated adR.jyR applies.
        If ysAdd(code, adR.jrR, jyR, False, 0, "000", 0, 0, "", "", False, "0", "", "", False, 0, False, False, Nothing, 0, False, "", "", "", "", "", "", "") Then
            i = UBound(adR.jyR) + 1
            ReDim Preserve adR.jyR(i)
            adR.jyR(i) = jyR
        End If
    End Sub

    ''' <summary>
    ''' The optional DRG strings and ibwonAdd are passed on ByRef, so a handler can change the
    ''' caller's variables. Older handlers receive fewer of them: 19950101 takes only ibwonAdd, and
    ''' 20000401 adds lDrg.
    ''' </summary>
    Sub ibwonCodeInsert(ByRef adR As calculateDateRecord _
                        , ByRef itR As ittRecord _
                        , Optional ByRef ibwonAdd As Boolean = False _
                        , Optional ByRef lDrg As String = "" _
                        , Optional ByRef wDrg As String = "" _
                        , Optional ByRef wDrgAdd As String = "" _
                        , Optional ByRef Drg As String = "" _
                        , Optional notIlsuPlus As Boolean = False)
        ' The flag is True only when the visit date is on or after 20240101, Sw1 is "Y", Ibymd
        ' starts with "2023" and Teymd's first four characters sort after "2023". Example: Ymd
        ' "20240103", Ibymd "20231215", Teymd "20240105" gives True. An empty Teymd yields "",
        ' which never sorts after "2023".
        Dim Is2024아동청소년특례치과적용 = Trim(adR.jrR.Ymd) >= "20240101" AndAlso UCase(adR.swR.Sw1) = "Y" AndAlso Left(itR.Ibymd, 4) = "2023" AndAlso Left(itR.Teymd, 4) > "2023"
        ' The dates are compared as strings, which matches date order only for fixed-width
        ' yyyyMMdd text. Trim removes padding spaces so they cannot shift that ordering.
        If Trim(adR.jrR.Ymd) < "20000401" Then
            ibwonCode19950101(adR, itR, ibwonAdd)
        ElseIf Trim(adR.jrR.Ymd) < "20070401" Then
            ibwonCode20000401(adR, itR, ibwonAdd, lDrg)
        ElseIf Trim(adR.jrR.Ymd) < "20140901" Then
            ibwonCode20070401(adR, itR, ibwonAdd, lDrg, wDrg)
        ElseIf Trim(adR.jrR.Ymd) < "20240101" Or Is2024아동청소년특례치과적용 Then
            ' Itr.Ibymd is passed as the last argument only when the flag is set, and ""
            ' otherwise. For example, Ymd "20200315" reaches this call with "" in that position.
            ibwonCode20140901(adR, itR, ibwonAdd, lDrg, wDrg, wDrgAdd, Drg, notIlsuPlus, If(Is2024아동청소년특례치과적용, itR.Ibymd, ""))
        Else
            ' Visits dated from 20240101 onward that do not meet the flag's conditions land here.
            ' No extra date argument is passed.
            ibwonCode20240101(adR, itR, ibwonAdd, lDrg, wDrg, wDrgAdd, Drg, notIlsuPlus)
        End If
    End Sub

End Class
