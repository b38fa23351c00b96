' Turns flag characters in a day's record into code strings and appends each code that ysAdd
' accepts to adR.jyR. homeHospiceCodeInsert reads fixed positions of jrR.jrEtc7 when Chojae is B
' or C, and uses WSREC.Local and swR.Ghyn to choose between code variants. jinchalCodeInsert
' compares jrR.Ymd as text to pick one of several date-ranged routines, and jinchalCode19950101
' handles dates before 20000401. Each addition here follows one pattern: set Date1, call ysAdd
' with jrR and the local nJY, and on True grow jyR by one slot and store nJY in it.
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon.modCommon

Partial Public Class clsCalculate

    ''' <summary>
    ''' Up to three codes come from positions 1 to 3 of jrEtc7; then, for both B and C, position 5
    ''' and positions 21 and 22 can add more. Date1 is reset before each block, and a block only
    ''' calls ysAdd when its flag is "1", so an unset flag adds nothing.
    ''' </summary>
    Sub homeHospiceCodeInsert(ByRef adR As calculateDateRecord, ByRef Chojae As String)
        Dim k As Integer
        Dim Date1 As String
        Dim nJY As New jyRecord

        ' The outer test keeps the shared blocks after End Select from running for any other
        ' Chojae. The Select below then picks the B or C variant of the first three codes.
        If UCase(Chojae) = "B" Or UCase(Chojae) = "C" Then

            Select Case UCase(Chojae)

                Case "B"
                    Date1 = ""
                    ' jrEtc7 is a positional flag string read with 1-based Mid. If it is shorter
                    ' than the position, Mid returns an empty string, so the flag counts as unset.
                    If Mid(adR.jrR.jrEtc7, 1, 1) = "1" Then
                        ' Local "M" selects the AP38 family and anything else selects AP48. Ghyn
                        ' "Y" gives the 050/550 suffixes, otherwise 500 or none, and position 4
                        ' chooses the 5xx form. For example, jrEtc7 "1001" with Local "m" and Ghyn
                        ' "y" gives "AP380550", because both values are upper-cased.
                        If UCase(WSREC.Local) = "M" Then
                            If UCase(adR.swR.Ghyn) = "Y" Then
                                If (Mid(adR.jrR.jrEtc7, 4, 1) = "1") Then
                                    Date1 = "AP380550"
                                Else
                                    Date1 = "AP380050"
                                End If
                            Else
                                If (Mid(adR.jrR.jrEtc7, 4, 1) = "1") Then
                                    Date1 = "AP380500"
                                Else
                                    Date1 = "AP380"
                                End If
                            End If
                        Else
                            If UCase(adR.swR.Ghyn) = "Y" Then
                                If (Mid(adR.jrR.jrEtc7, 4, 1) = "1") Then
                                    Date1 = "AP480550"
                                Else
                                    Date1 = "AP480050"
                                End If
                            Else
                                If (Mid(adR.jrR.jrEtc7, 4, 1) = "1") Then
                                    Date1 = "AP480500"
                                Else
                                    Date1 = "AP480"
                                End If
                            End If
                        End If
                        ' The record is stored only when ysAdd returns True, so a rejected code
                        ' leaves jyR unchanged.
                        If ysAdd(Date1, adR.jrR, nJY) = True Then
                            ' If jyR's upper bound is 3, k becomes 4. ReDim Preserve keeps entries
                            ' 0 to 3, and nJY goes into the new slot 4.
                            k = UBound(adR.jyR) + 1
                            ReDim Preserve adR.jyR(k)
                            adR.jyR(k) = nJY
                        End If
                    End If

                    Date1 = ""
                    If Mid(adR.jrR.jrEtc7, 2, 1) = "1" Then
                        If UCase(WSREC.Local) = "M" Then
                            If UCase(adR.swR.Ghyn) = "Y" Then
                                If (Mid(adR.jrR.jrEtc7, 4, 1) = "1") Then
                                    Date1 = "AP381550"
                                Else
                                    Date1 = "AP381050"
                                End If
                            Else
                                If (Mid(adR.jrR.jrEtc7, 4, 1) = "1") Then
                                    Date1 = "AP381500"
                                Else
                                    Date1 = "AP381"
                                End If
                            End If
                        Else
                            If UCase(adR.swR.Ghyn) = "Y" Then
                                If (Mid(adR.jrR.jrEtc7, 4, 1) = "1") Then
                                    Date1 = "AP481550"
                                Else
                                    Date1 = "AP481050"
                                End If
                            Else
                                If (Mid(adR.jrR.jrEtc7, 4, 1) = "1") Then
                                    Date1 = "AP481500"
                                Else
                                    Date1 = "AP481"
                                End If
                            End If
                        End If
                        If ysAdd(Date1, adR.jrR, nJY) = True Then
                            k = UBound(adR.jyR) + 1
                            ReDim Preserve adR.jyR(k)
                            adR.jyR(k) = nJY
                        End If
                    End If

                    Date1 = ""
                    ' Position 3 gives the AP37/AP47 code, the only one of the first three that
                    ' also receives document fields below.
                    If Mid(adR.jrR.jrEtc7, 3, 1) = "1" Then
                        If UCase(WSREC.Local) = "M" Then
                            If UCase(adR.swR.Ghyn) = "Y" Then
                                If (Mid(adR.jrR.jrEtc7, 4, 1) = "1") Then
                                    Date1 = "AP370550"
                                Else
                                    Date1 = "AP370050"
                                End If
                            Else
                                If (Mid(adR.jrR.jrEtc7, 4, 1) = "1") Then
                                    Date1 = "AP370500"
                                Else
                                    Date1 = "AP370"
                                End If
                            End If
                        Else
                            If UCase(adR.swR.Ghyn) = "Y" Then
                                If (Mid(adR.jrR.jrEtc7, 4, 1) = "1") Then
                                    Date1 = "AP470550"
                                Else
                                    Date1 = "AP470050"
                                End If
                            Else
                                If (Mid(adR.jrR.jrEtc7, 4, 1) = "1") Then
                                    Date1 = "AP470500"
                                Else
                                    Date1 = "AP470"
                                End If
                            End If
                        End If
                        If ysAdd(Date1, adR.jrR, nJY) = True Then
                            k = UBound(adR.jyR) + 1
                            ReDim Preserve adR.jyR(k)
                            adR.jyR(k) = nJY
                            ' Ymd is compared as 8-digit text, which orders like a date.
                            ' "20200831" is less than "20200901", so records dated before that day
                            ' keep Etc10, docKind and docMeonheo as ysAdd left them.
                            If Trim(adR.jrR.Ymd) >= "20200901" Then
                                ' Etc10 is derived from the day's jrEtc9 together with the Etc9
                                ' that ysAdd just gave the new entry. docKind and docMeonheo then
                                ' mirror Etc9 and Etc10.
                                adR.jyR(k).Etc10 = meonheoSlice(adR.jrR.jrEtc9, adR.jyR(k).Etc9)
                                adR.jyR(k).docKind = adR.jyR(k).Etc9
                                adR.jyR(k).docMeonheo = adR.jyR(k).Etc10
                            End If

                        End If
                    End If

                ' Case C ignores swR.Ghyn entirely. Position 4 only chooses between the 510 and
                ' 010 suffixes.
                Case "C"

                    Date1 = ""
                    If Mid(adR.jrR.jrEtc7, 1, 1) = "1" Then
                        If UCase(WSREC.Local) = "M" Then
                            If (Mid(adR.jrR.jrEtc7, 4, 1) = "1") Then
                                Date1 = "AP380510"
                            Else
                                Date1 = "AP380010"
                            End If
                        Else
                            If (Mid(adR.jrR.jrEtc7, 4, 1) = "1") Then
                                Date1 = "AP480510"
                            Else
                                Date1 = "AP480010"
                            End If
                        End If
                        If ysAdd(Date1, adR.jrR, nJY) = True Then
                            k = UBound(adR.jyR) + 1
                            ReDim Preserve adR.jyR(k)
                            adR.jyR(k) = nJY
                        End If
                    End If

                    Date1 = ""
                    If Mid(adR.jrR.jrEtc7, 2, 1) = "1" Then
                        If UCase(WSREC.Local) = "M" Then
                            If (Mid(adR.jrR.jrEtc7, 4, 1) = "1") Then
                                Date1 = "AP381510"
                            Else
                                Date1 = "AP381010"
                            End If
                        Else
                            If (Mid(adR.jrR.jrEtc7, 4, 1) = "1") Then
                                Date1 = "AP481510"
                            Else
                                Date1 = "AP481010"
                            End If
                        End If
                        If ysAdd(Date1, adR.jrR, nJY) = True Then
                            k = UBound(adR.jyR) + 1
                            ReDim Preserve adR.jyR(k)
                            adR.jyR(k) = nJY
                        End If
                    End If

                    Date1 = ""
                    If Mid(adR.jrR.jrEtc7, 3, 1) = "1" Then
                        If UCase(WSREC.Local) = "M" Then
                            If (Mid(adR.jrR.jrEtc7, 4, 1) = "1") Then
                                Date1 = "AP370510"
                            Else
                                Date1 = "AP370010"
                            End If
                        Else
                            If (Mid(adR.jrR.jrEtc7, 4, 1) = "1") Then
                                Date1 = "AP470510"
                            Else
                                Date1 = "AP470010"
                            End If

                        End If
                        If ysAdd(Date1, adR.jrR, nJY) = True Then
                            k = UBound(adR.jyR) + 1
                            ReDim Preserve adR.jyR(k)
                            adR.jyR(k) = nJY
                            If Trim(adR.jrR.Ymd) >= "20200901" Then
                                adR.jyR(k).Etc10 = meonheoSlice(adR.jrR.jrEtc9, adR.jyR(k).Etc9)
                                adR.jyR(k).docKind = adR.jyR(k).Etc9
                                adR.jyR(k).docMeonheo = adR.jyR(k).Etc10
                            End If
                        End If
                    End If

            End Select

            ' From here on the blocks run for both B and C. Position 5 adds AP390 or AP490, with
            ' no suffix variants.
            Date1 = ""
            If Mid(adR.jrR.jrEtc7, 5, 1) = "1" Then
                If UCase(WSREC.Local) = "M" Then
                    Date1 = "AP390"
                Else
                    Date1 = "AP490"
                End If
                If ysAdd(Date1, adR.jrR, nJY) = True Then
                    k = UBound(adR.jyR) + 1
                    ReDim Preserve adR.jyR(k)
                    adR.jyR(k) = nJY
                    If Trim(adR.jrR.Ymd) >= "20200901" Then
                        ' This call passes an extra True to meonheoSlice, which the position 3
                        ' calls do not.
                        adR.jyR(k).Etc10 = meonheoSlice(adR.jrR.jrEtc9, adR.jyR(k).Etc9, True)
                        adR.jyR(k).docKind = adR.jyR(k).Etc9
                        adR.jyR(k).docMeonheo = adR.jyR(k).Etc10
                    End If
                End If
            End If

            Date1 = ""
            ' The date test here gates the code itself, not only its document fields, so before
            ' 20200901 no AP33/AP43 code is added even when position 21 is "1". Position 22
            ' selects the 400-suffixed form.
            If Mid(adR.jrR.jrEtc7, 21, 1) = "1" And Trim(adR.jrR.Ymd) >= "20200901" Then
                If UCase(WSREC.Local) = "M" Then
                    If Mid(adR.jrR.jrEtc7, 22, 1) = "1" Then
                        Date1 = "AP330400"
                    Else
                        Date1 = "AP330"
                    End If
                Else
                    If Mid(adR.jrR.jrEtc7, 22, 1) = "1" Then
                        Date1 = "AP430400"
                    Else
                        Date1 = "AP430"
                    End If
                End If
                If ysAdd(Date1, adR.jrR, nJY) = True Then
                    k = UBound(adR.jyR) + 1
                    ReDim Preserve adR.jyR(k)
                    adR.jyR(k) = nJY
                End If
            End If
        End If


    End Sub
    ''' <summary>
    ''' Exactly one routine runs, chosen by comparing the trimmed Ymd as text. For example,
    ''' "20150101" falls in the range from 20120401 up to 20170701 and goes to jinchalCode20120401.
    ''' An empty Ymd sorts below "20000401" and takes the first branch.
    ''' </summary>
    Sub jinchalCodeInsert(ByRef adR As calculateDateRecord, ByRef Chojae As String, ByRef Local As String)
        If Trim(adR.jrR.Ymd) < "20000401" Then
            Call jinchalCode19950101(adR, Chojae)
        ElseIf Trim(adR.jrR.Ymd) > "20000331" And Trim(adR.jrR.Ymd) < "20010701" Then
            Call jinchalCode20000401(adR, Chojae)
        ElseIf Trim(adR.jrR.Ymd) > "20010630" And Trim(adR.jrR.Ymd) < "20030301" Then
            Call jinchalCode20010701(adR, Chojae)
        ElseIf Trim(adR.jrR.Ymd) >= "20030301" And Trim(adR.jrR.Ymd) < "20101001" Then
            ' Local is only passed to the routines from 20030301 onward; the earlier ones receive
            ' only adR and Chojae.
            Call jinchalCode20030301(adR, Chojae, Local)
        ElseIf Trim(adR.jrR.Ymd) >= "20101001" And Trim(adR.jrR.Ymd) < "20120401" Then
            Call jinchalCode20101001(adR, Chojae, Local)
        ElseIf Trim(adR.jrR.Ymd) >= "20120401" And Trim(adR.jrR.Ymd) < "20170701" Then
            Call jinchalCode20120401(adR, Chojae, Local)
        ElseIf Trim(adR.jrR.Ymd) >= "20170701" Then
            Call jinchalCode20170701(adR, Chojae, Local)
        End If
    End Sub

    ''' <summary>
    ''' Adds at most one code for Chojae values 1 to 6, giving it the matching amount from
    ''' adR.kbysR.KiYs.
    ''' </summary>
    Private Sub jinchalCode19950101(ByRef adR As calculateDateRecord, ByRef Chojae As String)

        Dim Date1 As String
        Dim K As Integer
        Dim kiAmount As Double
        Dim nJY As New jyRecord

        Date1 = ""
        ' Chojae 7 or 8, after trimming, adds nothing here.
        If Not (Trim(Chojae) = "7" Or Trim(Chojae) = "8") Then
            ' Odd values 1, 3, 5 take index 15 and even values 2, 4, 6 take index 16. For any
            ' other value Date1 stays empty and kiAmount stays 0, and ysAdd is still called with
            ' those.
            Select Case UCase(Chojae)
                Case "1", "3", "5"
                    Date1 = "ZZZ99015"
                    kiAmount = adR.kbysR.KiYs(15)
                Case "2", "4", "6"
                    Date1 = "ZZZ99016"
                    kiAmount = adR.kbysR.KiYs(16)
            End Select

            ' Unlike the calls in homeHospiceCodeInsert, this one passes True and kiAmount as
            ' extra arguments. The result is appended to jyR the same way.
            If ysAdd(Date1, adR.jrR, nJY, True, kiAmount) Then
                K = UBound(adR.jyR) + 1
                ReDim Preserve adR.jyR(K)
                adR.jyR(K) = nJY
            End If
        End If


    End Sub

End Class
