' Sets codes in the record's Sanjung array from flags on ojyR and adR, then derives its unit price
' Danga. Both routines act only when Gasan is "2" and join Sanjung into one code string. If the
' part from position 6 trims to "000", the string is cut to five characters. A code still longer
' than five characters gets Danga from jkDangaSeek. Changes go back to the caller through the
' ByRef ojyR.
Option Strict Off
Option Explicit On

Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexModCommon
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient

Partial Public Class clsCalculate

    Private Sub machuiCalculateCheck20170701(ByRef adR As calculateDateRecord, ByRef ojyR As jyRecord)
        Dim appendJongsin As String
        Dim myAddJumsu As Double = 0

        If Trim(ojyR.Gasan) <> "2" Then Exit Sub

        Select Case Trim(ojyR.mCode)
            Case "11" _
, "12" _
, "17"
                myAddJumsu = 0
                ' Sw22 = "1" takes precedence over Nai. A Nai outside 1, 2, 3 and 7, or 7 without
                ' noinChk "Y", leaves Sanjung(6) unchanged.
                If Trim(ojyR.naiChk) = "Y" And UCase(ojyR.Sanjung(8)) <> "Z" Then
                    If Trim(adR.swR.Sw22) = "1" Then
                        ojyR.Sanjung(6) = "1"
                    Else
                        Select Case adR.swR.Nai
                            Case 1
                                ojyR.Sanjung(6) = "A"

                            Case 2, 3
                                ojyR.Sanjung(6) = "B"

                            Case 7
                                If Trim(ojyR.noinChk) = "Y" Then
                                    ojyR.Sanjung(6) = "4"
                                End If
                        End Select
                    End If

                End If

                ' Later branches can overwrite this "2". With Jy6 and Jy37 both "1", they set "4"
                ' or "3", and the satChk branch sets "8".
                If Trim(ojyR.Jy6) = "1" And Trim(ojyR.Jy37) = "1" Then ojyR.Sanjung(7) = "2"

                If UCase(Trim(adR.swR.Ghyn)) = "Y" And Trim(ojyR.Jy7) = "1" Then
                    If Trim(ojyR.Jy6) = "1" And Trim(ojyR.Jy37) = "1" Then
                        ojyR.Sanjung(7) = "4"
                    ElseIf UCase(WSREC.Local) = "M" And WSREC.HanLocalYn = False AndAlso Trim(adR.jrR.Ymd) >= "20250101" Then
                        ojyR.Sanjung(7) = "M"
                    Else
                        ojyR.Sanjung(7) = "5"
                    End If
                ElseIf UCase(Trim(ojyR.Simya)) = "Y" Or UCase(Trim(ojyR.Simya)) = "S" Then
                    If Trim(ojyR.Jy6) = "1" And Trim(ojyR.Jy37) = "1" Then
                        ojyR.Sanjung(7) = "3"
                    ElseIf UCase(WSREC.Local) = "M" And WSREC.HanLocalYn = False AndAlso Trim(adR.jrR.Ymd) >= "20250101" Then
                        ojyR.Sanjung(7) = "L"
                    Else
                        ojyR.Sanjung(7) = "1"
                    End If
                ElseIf UCase(WSREC.Local) <> "M" And Trim(adR.jrR.Weibgu) = "2" And Trim(ojyR.satChk) = "1" AndAlso (UCase(Trim(adR.swR.Ghyn)) = "Y" Or Weekday(CDate(Format(myVal(adR.jrR.Ymd), "0000-00-00")), FirstDayOfWeek.Sunday) = 7 Or UCase(adR.jrR.Chojae) = "3" Or UCase(adR.jrR.Chojae) = "4" Or UCase(adR.jrR.Chojae) = "C" Or UCase(adR.jrR.Chojae) = "G") Then
                    ojyR.Sanjung(7) = "8"
                End If

                appendJongsin = Join(ojyR.Sanjung, "")
                If Trim(Mid(appendJongsin, 6, 4)) = "000" Then
                    appendJongsin = Left(appendJongsin, 5)
                End If

                ' A code that was cut to five characters fails this test, so Danga is adjusted by
                ' percentage instead.
                If Len(appendJongsin) > 5 Then
                    '단가 
                    ojyR.Danga = jkDangaSeek(appendJongsin, adR.jrR.Ymd, adR.jrR.Yuhyung, ojyR.Gu, ojyR.Danga, ojyR.NotJumsu, ojyR.Myung, False, "", False, "", "1")
                    ' Exiting here keeps a looked-up price from also being scaled by AddPct or
                    ' MinusPct.
                    Exit Sub
                End If

                ' MinusPct applies only when AddPct is not positive. For example, Danga 100 with
                ' AddPct 20 becomes 120, and with MinusPct 30 it becomes 70.
                If ojyR.AddPct > 0 Then
                    myAddJumsu += ojyR.Danga * (ojyR.AddPct / 100)
                ElseIf ojyR.MinusPct > 0 Then
                    myAddJumsu -= ojyR.Danga * (ojyR.MinusPct / 100)
                End If

                ojyR.Danga = ojyR.Danga + RoundD(myAddJumsu, 2, False, "")

            ' Other mCode values leave the record unchanged.
            Case Else

        End Select
    End Sub


    Private Sub jongsinCalculateCheck20160101(ByRef adR As calculateDateRecord, ByRef ojyR As jyRecord)
        Dim appendJongsin As String

        ' This routine has no percentage step. Danga stays as passed when the code has five
        ' characters or fewer.
        If Trim(ojyR.mCode) = "11" And Trim(ojyR.Gasan) = "2" Then
            If Trim(ojyR.Jy6) = "1" And Trim(ojyR.Jy37) = "1" Then
                ojyR.Sanjung(7) = "2"
            End If

            appendJongsin = Join(ojyR.Sanjung, "")
            If Trim(Mid(appendJongsin, 6, 4)) = "000" Then
                appendJongsin = Left(appendJongsin, 5)
            End If

            If Len(appendJongsin) > 5 Then
                '단가 
                ojyR.Danga = jkDangaSeek(appendJongsin, adR.jrR.Ymd, adR.jrR.Yuhyung, ojyR.Gu, ojyR.Danga, ojyR.NotJumsu, ojyR.Myung, False, "", False, "", "1")
            End If
        End If
    End Sub


End Class
