' Adds claim line items to a date record's adR.jyR array from the current record's settings and
' dates. foodCodeAdd looks up one besikcode row by type, category, selection, optional
' sub-category and date range. It then picks one or two codes from that row's columns by Yuhyung,
' date, Jongbl and switch values. bigupIbwonAutoAdd adds a room code from ByungsilSeek on a
' discharge day, and safeSupervisionAdd adds a fixed code chosen by setup flags and date. Each
' item is built by ysAdd or AddHanbangClaimItem and appended by growing adR.jyR by one, so the
' array must already be allocated for UBound to work.
Option Strict Off
Option Explicit On

Imports pelnodexModels
Imports pelnodexRefInterface
Imports ixdeRelStructure.clsCalculateStructure
Imports pelnodexVarSetup.varSetupStructure
Imports pelnodexModCommon.modCommon
Imports MySql.Data.MySqlClient

Partial Public Class clsCalculate
    Sub foodCodeAdd(ByRef adR As calculateDateRecord, ByRef Jongbl As String, ByRef Chungymd As String,
                 ByRef Gubun As String, ByRef bSelect As String, ByRef sGubun As String, Optional ByRef onGumsaek As Boolean = False, Optional ByRef onChiryo As Boolean = False,
                 Optional ByRef yCheck As String = "", Optional ByVal tHanbang As Boolean = False, Optional ByVal otherIndex As String = "")

        Dim jyR As jyRecord = New jyRecord
        Dim ysR As DataTable
        Dim Sql As String
        Dim ysSql As String
        Dim M2 As Integer
        Dim rtnB As Boolean = False
        Dim yanghangStr As String = "1"
        ' The table's bc_yanghan column is '2' for Hanbang lookups and '1' otherwise.
        If tHanbang = True Then yanghangStr = "2"

        Sql = " SELECT * FROM besikcode "
        Sql &= " WHERE bc_yanghan = '" & yanghangStr & "' "
        Sql &= " AND bc_index = '0' "
        Sql &= " AND bc_yuhyung = '" & MySqlHelper.EscapeString(adR.jrR.Yuhyung & "") & "' "
        Sql &= " AND bc_gubun = '" & MySqlHelper.EscapeString(Gubun & "") & "' "
        Sql &= " AND bc_secode = '" & MySqlHelper.EscapeString(bSelect & "") & "' "

        ' Dates are fixed-width yyyymmdd strings, so string comparison orders them correctly; for
        ' example "20170313" >= "20151001" is True.
        Select Case Trim$(Gubun)
            Case "04"
                ' The bc_sgubun filter is added only for dates from 20151001 with Yuhyung other
                ' than "05" and a non-blank sGubun; otherwise the empty Then branch leaves the
                ' query unchanged.
                If Not (Trim$(adR.jrR.Ymd) >= "20151001" And Trim$(adR.jrR.Yuhyung) <> "05") OrElse
                    Trim$(sGubun) = "" Then
                Else
                    Sql &= " AND bc_sgubun = '" & MySqlHelper.EscapeString(sGubun & "") & "' "
                End If
            Case "06"
                ' For Yuhyung "05", the sub-category filter also applies, but only from 20170313.
                If Not ((Trim$(adR.jrR.Ymd) >= "20151001" And Trim$(adR.jrR.Yuhyung) <> "05") Or (Trim$(adR.jrR.Ymd) >= "20170313" And Trim$(adR.jrR.Yuhyung) = "05")) OrElse
                    Trim$(sGubun) = "" Then
                Else
                    Sql &= " AND bc_sgubun = '" & MySqlHelper.EscapeString(sGubun & "") & "' "
                End If
            Case "07", "08"
                Sql &= " AND bc_sgubun = '" & MySqlHelper.EscapeString(sGubun & "") & "' "
        End Select

        Sql &= " AND '" & MySqlHelper.EscapeString(adR.jrR.Ymd & "") & "' BETWEEN bc_startymd AND bc_endymd "

        ' Only the first returned row is used below; if there are no rows, nothing is added.
        ysR = My_SELECT(myCon, Sql, WSREC.DBDir)

        If ysR.Rows.Count = 0 Then
            ysR.Dispose()
            ysR = Nothing
            Exit Sub
        End If

        ysSql = ""
        Dim ysCode2 As String = ""
        ' ysSql gets the main code. ysCode2 is filled only for Yuhyung "05" before 20170313, where
        ' Sw6 "Y" or "S" selects the bc_syscode columns.
        If Trim$(adR.jrR.Yuhyung) <> "05" Then
            If Trim$(adR.jrR.Ymd) >= "20151001" Then
                Select Case Trim$(Gubun)
                    Case "07", "08"
                        ysSql = Trim$(ysR.Rows(0).Item("bc_yscode") & "")
                    Case Else
                        If UCase(WSREC.Local) = "M" Then
                            ysSql = Trim$(ysR.Rows(0).Item("bc_yscode") & "")
                        Else
                            ysSql = Trim$(ysR.Rows(0).Item("bc_yscode1") & "")
                        End If
                End Select
            Else
                ysSql = Trim$(ysR.Rows(0).Item("bc_yscode") & "")
            End If
        Else
            If (Trim$(adR.jrR.Ymd) >= "20170313") Then
                ysSql = Trim$(ysR.Rows(0).Item("bc_yscode") & "")
                ysCode2 = ""
            Else
                Select Case Trim$(Jongbl)
                    Case "4"
                        ysSql = Trim$(ysR.Rows(0).Item("bc_yscode") & "")
                    Case Else
                        If UCase(adR.swR.Sw6) = "Y" Or UCase(adR.swR.Sw6) = "S" Then
                            ysSql = Trim$(ysR.Rows(0).Item("bc_syscode1") & "")
                            ysCode2 = Trim$(ysR.Rows(0).Item("bc_syscode2") & "")
                        Else
                            ysSql = Trim$(ysR.Rows(0).Item("bc_yscode1") & "")
                            ysCode2 = Trim$(ysR.Rows(0).Item("bc_yscode2") & "")
                        End If
                End Select
            End If
            ' When Npyn is "Y", the second code is dropped.
            If UCase(adR.swR.Npyn) = "Y" Then ysCode2 = ""
        End If

        If Trim$(ysSql) <> "" Then
            ' With onGumsaek set, the main code is added only if ysGuSeek accepts it for this date
            ' and type.
            If onGumsaek = False OrElse ysGuSeek(ysSql, adR.jrR.Ymd, adR.jrR.Yuhyung, tHanbang) Then
                If tHanbang = True Then
                    rtnB = AddHanbangClaimItem(ysSql, adR.jrR, jyR)
                Else
                    rtnB = ysAdd(ysSql, adR.jrR, jyR)
                End If

                If rtnB Then
                    ' Grows adR.jyR by one slot and copies the built item into the new last slot.
                    M2 = UBound(adR.jyR) + 1

                    ReDim Preserve adR.jyR(M2)

                    adR.jyR(M2) = jyR

                    adR.jyR(M2).Jy10 = bSelect
                    adR.jyR(M2).Jy9 = adR.jyR(M2).Jkymd

                    If Trim(otherIndex) <> "" Then
                        adR.jyR(M2).Giwang = Trim(otherIndex)
                    End If

                    ' An extra check runs for items with hCode "02" and an mCode starting with "9"
                    ' other than "95", from 20060601.
                    If Trim$(adR.jyR(M2).hCode) = "02" And Left(adR.jyR(M2).mCode, 1) = "9" And Trim$(adR.jrR.Ymd) >= "20060601" And Trim$(adR.jyR(M2).mCode) <> "95" Then
                        sikdaeGasanCheck(adR, adR.jyR(M2), Chungymd, onChiryo, tHanbang, True, yCheck, otherIndex)
                    End If
                End If
            End If
        End If

        ' The second code bypasses ysGuSeek. Under onGumsaek, it is added only when Gongsang is
        ' "4" or "7", and then Bohoon is set to "1".
        If (onGumsaek = False Or (onGumsaek = True And (Trim$(adR.jrR.Gongsang) = "4" Or Trim$(adR.jrR.Gongsang) = "7"))) And Trim$(ysCode2) <> "" Then
            If tHanbang = True Then
                rtnB = AddHanbangClaimItem(ysCode2, adR.jrR, jyR)
            Else
                rtnB = ysAdd(ysCode2, adR.jrR, jyR)
            End If
            If rtnB Then
                M2 = UBound(adR.jyR) + 1

                ReDim Preserve adR.jyR(M2)

                adR.jyR(M2) = jyR
                If Trim$(adR.jrR.Gongsang) = "4" Or Trim$(adR.jrR.Gongsang) = "7" Then
                    adR.jyR(M2).Bohoon = "1"
                End If
                adR.jyR(M2).Jy9 = adR.jyR(M2).Jkymd
            End If
        End If

        ysR.Dispose()
        ysR = Nothing
    End Sub

    '입원빅웍
    Sub bigupIbwonAutoAdd(ByRef adR As calculateDateRecord, ByRef itR As ittRecord, Optional ByVal tHanbang As Boolean = False)
        Dim is1 As String = ""
        Dim is2 As String = ""
        Dim is3 As String = ""
        Dim isIbwon As String
        Dim jyR As jyRecord = New jyRecord
        Dim M3 As Integer
        Dim bForm As String = ""

        If adR.jrR.Toyak = 1 Then Exit Sub
        ' Continues only when Gubun is "2", the record date is the Teymd date, Ibymd differs from
        ' Teymd and Tetime is filled; otherwise it exits.
        If Not (Trim$(itR.Gubun) <> "2" OrElse Trim$(adR.jrR.Ymd) <> Trim$(itR.Teymd) OrElse
            Trim$(itR.Ibymd) = Trim$(itR.Teymd) OrElse Trim$(itR.Tetime) = "") Then Exit Sub

        Call ByungsilSeek(itR.Bscode, adR.jrR.Ymd, is1, is2, is3, bForm)

        ' For Yuhyung "07", a non-blank bForm replaces the is3 code from ByungsilSeek.
        If Trim$(adR.jrR.Yuhyung) = "07" And Trim$(bForm) <> "" Then is3 = bForm

        isIbwon = ""

        ' is1 and is2 are compared as strings, so for single characters the second test accepts
        ' "3" through "6".
        If Trim$(is1) > "0" And Trim$(is3) <> "" Then
            isIbwon = Trim$(is3)
        ElseIf Trim$(is2) > "2" And Trim$(is2) < "7" And Trim$(is3) <> "" Then
            isIbwon = Trim$(is3)
        End If

        If Trim$(isIbwon) = "" Then Exit Sub

        If tHanbang = True Then

            ' Hanbang codes are passed through NumFormat before being added.
            isIbwon = NumFormat(isIbwon)
            If AddHanbangClaimItem(isIbwon, adR.jrR, jyR) Then
                M3 = UBound(adR.jyR) + 1

                ReDim Preserve adR.jyR(M3)

                adR.jyR(M3) = jyR
                adR.jyR(M3).Jy9 = adR.jyR(M3).Jkymd
                Exit Sub
            End If

        Else
            If ysAdd(isIbwon, adR.jrR, jyR) Then
                M3 = UBound(adR.jyR) + 1

                ReDim Preserve adR.jyR(M3)

                adR.jyR(M3) = jyR
                adR.jyR(M3).Jy9 = adR.jyR(M3).Jkymd
                Exit Sub
            End If

        End If

    End Sub

    '안전감시인(추가)
    Sub safeSupervisionAdd(ByRef adR As calculateDateRecord, ByVal itR As ittRecord)
        Dim ysSql As String
        Dim jyR As jyRecord = New jyRecord
        Dim M3 As Integer
        Dim jeChoja As String

        ' Skips when kSetup4 is "Y" and any of three conditions holds: the date is before
        ' 20191101; Sw18 is "Y" and the date is before 20250601; or the date is from 20200101 and
        ' Etc15 is "1".
        If (UCase(WorkRecords(adR.jrR.Saup).kSetup4) = "Y" And Trim$(adR.jrR.Ymd) < "20191101") Or
            (UCase(WorkRecords(adR.jrR.Saup).kSetup4) = "Y" And UCase(adR.swR.Sw18) = "Y" And Trim$(adR.jrR.Ymd) < "20250601") Or
            (UCase(WorkRecords(adR.jrR.Saup).kSetup4) = "Y" And Trim$(adR.jrR.Ymd) >= "20200101" And Trim$(adR.jrR.Etc15) = "1") Then
            Exit Sub
        End If

        ' From 20201101 with Npyn "Y", records whose Chojae is "A" get no item.
        If UCase(adR.swR.Npyn) = "Y" And Trim$(adR.jrR.Ymd) >= "20201101" Then
            jeChoja = UCase(adR.jrR.Chojae)
            If jeChoja = "A" Then Exit Sub
        End If
        If UCase(UCase(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
            ' From 20220101, bedTime must evaluate to 1 through 6; a non-numeric value gives 0
            ' from Val and also exits.
            If Trim$(adR.jrR.Ymd) >= "20220101" AndAlso (Val(itR.bedTime) < 1 Or Val(itR.bedTime) > 6) Then
                Exit Sub
            End If
            ysSql = "AC500" '최신 보건보조원
        Else
            ' Before 20210329, a HanLocalYn workstation adds nothing.
            If Trim$(adR.jrR.Ymd) < "20210329" And WSREC.HanLocalYn = True Then Exit Sub
            If Trim$(adR.jrR.Ymd) >= "20200701" Then
                If WSREC.HanLocalYn = True Then
                    ysSql = "AC340" ' 지역한방일 경우
                Else
                    ' hinfoSecu "1" and "2" map to different codes; any other value falls back to
                    ' AC430, but only before 20201024.
                    Select Case Trim$(adR.hinfoR.hinfoSecu)
                        Case "1"
                            ysSql = "AC332"
                        Case "2"
                            ysSql = "AC331"
                        Case Else
                            If Trim$(adR.jrR.Ymd) >= "20201024" Then Exit Sub
                            ysSql = "AC430"
                    End Select
                End If
            Else
                ysSql = "AC430"
            End If
        End If

        If ysAdd(ysSql, adR.jrR, jyR) Then
            M3 = UBound(adR.jyR) + 1

            ReDim Preserve adR.jyR(M3)

            adR.jyR(M3) = jyR

            ' Jy9 and Jkymd end up equal, and Jy20 and notWDrg are both "1". After that, kSetup4
            ' "Y" records get NotLDRG and, from 20220101, the bed time, while Npyn records from
            ' 20201101 are flagged safeSupervision.
            With adR.jyR(M3)
                .Jy9 = adR.jyR(M3).Jkymd
                .Jkymd = .Jy9
                .Jy20 = "1"
                .notWDrg = .Jy20
                If UCase(UCase(WorkRecords(adR.jrR.Saup).kSetup4)) = "Y" Then
                    .NotLDRG = "1"
                    If Trim$(adR.jrR.Ymd) >= "20220101" Then .bedGubun = itR.bedTime
                ElseIf Trim$(adR.jrR.Ymd) >= "20201101" And UCase(adR.swR.Npyn) = "Y" Then
                    .safeSupervision = "1"
                End If
            End With
        End If

    End Sub

End Class
