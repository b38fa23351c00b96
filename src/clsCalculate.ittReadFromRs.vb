' Builds one ittRecord from a DataRow that carries columns prefixed it_ and ch_, trimming each
' text value and copying many of them into a second, paired field. Coded flags are checked against
' fixed sets of allowed values, and anything outside a set is replaced by "0". When a needed value
' is blank or has to be resolved, helper lookups fill it: nextLDRGSeek, wdrgFirstymdSeek,
' nGongsangSeek, bshJinchalSeek, reIbwonIndexSeek and prevIbwonIlsuSeek. prevIbwonIlsuSeek reads
' it_etc19 from the it table by chart and date. Steps depend on earlier ones, because later fields
' test values that were already cleaned.
Option Strict Off
Option Explicit On

Imports ixdeRelStructure.clsCalculateStructure
Imports System.Math
Imports MySql.Data.MySqlClient
Imports pelnodexModels.pelnodexModels.cspCommon.CodeName
Imports System.Windows.Forms
Imports pelnodexModels.pelnodexModels
Imports pelnodexModCommon

Partial Public Class clsCalculate
    ''' <summary>
    ''' Jumin and Suname are only passed on to nGongsangSeek. Ymd picks the date for the Jinchal
    ''' lookup and falls back to Startymd when blank. When checkTrue is True, It15 keeps sangKumak
    ''' even if Jaboyn is above "0".
    ''' </summary>
    Public Function ittReadFromRs(tdR As DataRow, Jumin As String, Suname As String, Optional Ymd As String = "", Optional checkTrue As Boolean = False) As ittRecord
        Dim nittRecord = New ittRecord
        nittRecord.Initialize()
        With nittRecord
            .itAuto = tdR!it_auto
            .chAuto = tdR!ch_auto
            .It30 = .itAuto
            ' Appending "" to the column value makes a DBNull value an empty string before Trim
            ' runs.
            .Chart = Trim(tdR!it_chart & "")
            .Ibymd = Trim(tdR!it_ibymd & "")
            .It10 = Trim(tdR!it_fymd & "")
            .FIbymd = .It10
            .Ibtime = Trim(tdR!it_ibtime & "")
            .Saup = Trim(tdR!ch_saup & "")
            .Jinchal = Trim(tdR!it_jinchal & "")
            .Chojae = Trim(tdR!it_chojae & "")
            .Toyakilsu = modCommon.myVal(Trim(tdR!ch_toyakilsu & ""))
            .itEtc1 = Trim(tdR!it_teymd & "")
            .itTeymd = .itEtc1
            .itTeTime = Trim(tdR!it_tetime & "")
            .Tetime = Trim(tdR!ch_tetime & "")
            .Bscode = Trim(tdR!it_bscode & "")
            .Chamoney = Trim(tdR!it_chamoney & "")
            .Sikdae = Trim(tdR!it_sikdae & "")
            .Doload = Trim(tdR!it_doload & "")
            .Ibload = Trim(tdR!it_ibload & "")
            .Chamgo = Trim(tdR!it_chamgo & "")
            .Gongsang = Trim(tdR!it_gongsang & "")
            .Gongjae = Trim(tdR!it_gongje & "")
            .sjHuhyu = .Gongjae
            .Drgcode = Trim(tdR!it_drgcode & "")
            .Yuhyung = Trim(tdR!ch_yuhyung & "")
            .Chungymd = Trim(tdR!ch_startymd & "")
            .Startymd = .Chungymd
            .Teymd = Trim(tdR!ch_endymd & "")
            .Endymd = .Teymd
            .Jaboyn = Trim(tdR!ch_jabo & "")
            ' A blank or non-numeric Jaboyn becomes 0, so the later checks against "3" and "0"
            ' always see a digit.
            If Not IsNumeric(.Jaboyn) Then .Jaboyn = 0
            .Kwamok = Trim(tdR!ch_kwamok & "")
            .Gubun = Trim(tdR!ch_gubun & "")
            .Byungsil = Trim(tdR!it_bscode & "")
            .It1 = modCommon.myVal(Trim(tdR!ch_etc1 & ""))
            .DaebulKumak = .It1
            .It2 = Trim(tdR!ch_etc3 & "")
            .dpCode = .It2
            .It3 = Left(Trim(tdR!ch_etc2 & ""), 1)
            .Jongbl = .It3
            .It4 = Trim(tdR!ch_sang & "")
            .Sang = .It4
            .It5 = Trim(tdR!it_etc2 & "")
            If Trim(.It5) <> "1" Then .It5 = "0"
            .It6 = Trim(tdR!ch_etc4 & "")
            ' The test compares strings, so "2" and "9" are kept while "5" or a blank becomes "0".
            If Not (Trim(.It6) >= "1" And Trim(.It6) <= "3" Or Trim(.It6) = "9") Then .It6 = "0"
            .It7 = Trim(tdR!ch_etc5 & "")
            ' When Jaboyn is "3", It7 keeps its raw column value. In every other case It7 is
            ' forced to "0" or "1", and it may then be set or looked up.
            Select Case Trim(.Jaboyn)
                Case "3"
                Case Else
                    If Trim(.It7) <> "1" Then .It7 = "0"
                    If Trim(.It6) = "3" And Trim(.Gubun) = "2" And Trim(.It7) <> "1" Then .It7 = "1"
                    ' LDRG End가 입력되지 않을 경우...
                    If Trim(.It5) = "1" And Trim(.Teymd) <> "" And Trim(.Gubun) = "1" And Trim(.It6) = "3" And Trim(.It7) = "0" Then
                        ' This lookup runs only when LDRG is "1", Teymd is filled, Gubun is "1",
                        ' It6 is "3" and It7 is still "0".
                        .It7 = nextLDRGSeek(.itAuto, .Chart, .Ibymd, .Yuhyung, .Teymd)
                    End If
            End Select
            ' These LDRG fields are copied only after It5, It6 and It7 have been cleaned, so they
            ' hold the checked values.
            .LDRG = Trim(.It5)
            .LDRGGubun = Trim(.It6)
            .LDRGEnd = Trim(.It7)
            .It8 = Trim(tdR!it_etc5 & "")
            ' sanjaeGubun keeps the column value only when Yuhyung is "08". Otherwise it is "0".
            If Trim(.Yuhyung) <> "08" Then .It8 = "0"
            .sanjaeGubun = .It8
            ' it_etc3 holds three one-character codes by position. For example, "129" gives
            ' IbYuhyung "1", TeYuhyung "2" and TeStay "9". Each Select below resets a code to "0"
            ' when it falls outside its allowed set.
            .IbYuhyung = Left(Trim(tdR!it_etc3 & ""), 1)
            .TeYuhyung = Mid(Trim(tdR!it_etc3 & ""), 2, 1)
            .TeStay = Mid(Trim(tdR!it_etc3 & ""), 3, 1)
            Select Case Trim(.IbYuhyung)
                Case "1", "2", "3", "4", "9"
                Case Else
                    .IbYuhyung = "0"
            End Select
            Select Case Trim(.TeYuhyung)
                Case "1", "2", "3", "9"
                Case Else
                    .TeYuhyung = "0"
            End Select
            Select Case Trim(.TeStay)
                Case "1", "2", "9"
                Case Else
                    .TeStay = "0"
            End Select
            .It14 = Trim(tdR!it_sanggubun & "")
            ' Any value that myVal turns into something below 1 becomes 0.
            If modCommon.myVal(.It14) < 1 Then .It14 = 0
            .sangGubun = .It14
            .sangKumak = tdR!it_sangkumak
            .It15 = .sangKumak
            ' sangKumak keeps the raw amount. Only It15 is zeroed here.
            If Trim(.Jaboyn) > "0" And (Not checkTrue) Then .It15 = 0
            .It16 = Trim(tdR!it_etc6 & "")
            .Duty = .It16
            .It17 = Trim(tdR!it_np & "")
            .Np = .It17
            .It18 = Trim(tdR!it_etc9 & "")
            .bohunGubun = .It18
            .It19 = Trim(tdR!it_etc10 & "")
            .ibGubun = .It19
            .It20 = Trim(tdR!it_etc11 & "")
            .teGubun = .It20
            .It21 = Trim(tdR!ch_etc7 & "")
            .vCode = .It21
            .It22 = Trim(tdR!ch_etc8 & "")
            If Trim(.It22) <> "1" Then .It22 = 0
            .Restrict = .It22
            .It25 = Trim(tdR!it_etc12 & "")
            ' The first date is looked up only when setup flag 238 is "Y", LDRG is "1", Ibymd is
            ' not before the yyyymmdd cutoff (compared as a string), and the column is blank.
            If UCase(modCommon.WSREC.Setup238) = "Y" And Trim(.It5) = "1" And Trim(.Ibymd) >= "20150715" And Trim(.It25) = "" Then
                .It25 = wdrgFirstymdSeek(.itAuto, .Chart, .Ibymd)
            End If
            .wdrgFirstDate = .It25
            .It26 = Trim(tdR!it_etc13 & "")
            .fwIbymd = .It26
            .It27 = Trim(tdR!it_etc14 & "")
            .wYKiho = .It27
            .It24 = Trim(tdR!it_highrisk & "")
            .highRisk = .It24
            .Pulv = Trim(tdR!it_etc18 & "")
            .pState = Trim(tdR!it_etc21 & "")
            .spyGubun = Trim(tdR!ch_etc9 & "")
            ' Under vCode Z002 or Z009, a lowercase "b" becomes "B". Under any other vCode,
            ' Val("b") is 0, so the value becomes "0".
            Select Case UCase(.It21)
                Case "Z002", "Z009"
                    Select Case UCase(.spyGubun)
                        Case "A", "B", "C", "D"
                            .spyGubun = UCase(.spyGubun)
                        Case Else
                            .spyGubun = "0"
                    End Select
                Case Else
                    If Val(.spyGubun) < 1 Then .spyGubun = "0"
            End Select
            ' This block runs before the Gongsang lookup below, so it decides whether that lookup
            ' uses mode "1".
            If Trim(.Jaboyn) = "3" Then
                Select Case UCase(.Gongsang)
                    Case "H"
                        Select Case UCase(.It21)
                            Case "Z002", "Z005", "Z007", "Z008", "Z009"
                            Case Else
                                .Gongsang = "0"
                        End Select
                    Case Else
                        If UCase(.It21) = "Z003" Then .Gongsang = "H"
                End Select
            End If
            '공상구분
            Select Case UCase(.Gongsang)
                Case "C", "E", "F" ' 공상구분
                    ' The value returned by nGongsangSeek replaces the code that was read from the
                    ' row.
                    .Gongsang = nGongsangSeek("3", .Gongsang, .Chungymd, Jumin, Suname)
                Case "H" ' 임시청구
                    .Gongsang = nGongsangSeek("1", .Gongsang, .Chungymd, Jumin, Suname)
            End Select
            .It9 = "0" ' 공단공상 E F
            ' This test uses Gongsang after the lookup, not the value read from the column.
            If Trim(.Kwamok) = "03" And (Trim(.Gongsang) = "E" Or UCase(.Gongsang) = "F") Then .It9 = "1"
            .prevIlsu = CInt(Val(Trim(tdR!it_etc19 & "")))
            ' When FIbymd differs from Ibymd, the stay count comes from the it row stored under
            ' FIbymd. Otherwise it is this row's own it_etc19.
            If Trim(.FIbymd) <> Trim(.Ibymd) Then
                .Ibwonilsu = prevIbwonIlsuSeek(.Chart, .FIbymd)
            Else
                .Ibwonilsu = .prevIlsu
            End If
            ' Ymd is a local copy, so filling it in here does not change the caller's value.
            If Trim(Ymd) = "" Then Ymd = .Startymd
            ' The lookup result overwrites the Jinchal value read from it_jinchal earlier.
            .Jinchal = modCommon.bshJinchalSeek(modCommon.myCon, .Chart, .Ibymd, Ymd, .Bscode)
            .sjTending = Trim(tdR!ch_etc11 & "")
            .Introducer = Trim(tdR!it_etc21 & "")
            .Result = Trim(tdR!it_etc15 & "")
            .lastRoom = Trim(tdR!ch_etc13 & "")
            .reInIndex = clsCalcModule.reIbwonIndexSeek(.Chart, .Ibymd, .itTeymd, .Chungymd, .Teymd, .Yuhyung, .reInExIndex)
        End With
        Return nittRecord
    End Function
    ''' <summary>
    ''' Returns 0 when no row matches. When several rows match, only the first one is used.
    ''' Non-numeric text also gives 0 through Val.
    ''' </summary>
    Private Function prevIbwonIlsuSeek(Chart As String, Ibymd As String) As Integer
        Dim mySql As String
        Dim MyRs As DataTable
        mySql = " SELECT it_etc19 FROM it "
        ' Chart and Ibymd are escaped with MySqlHelper.EscapeString because they are placed
        ' directly inside quoted SQL literals.
        mySql = mySql & " WHERE it_chart = '" & MySqlHelper.EscapeString(Chart & "") & "' "
        mySql = mySql & " AND it_ibymd = '" & MySqlHelper.EscapeString(Ibymd & "") & "' "
        MyRs = modCommon.My_SELECT(modCommon.myCon, mySql, modCommon.WSREC.DBDir)
        With MyRs
            If .Rows.Count < 1 Then
                prevIbwonIlsuSeek = 0
            Else
                prevIbwonIlsuSeek = CInt(Val(Trim(.Rows(0)!it_etc19 & "")))
            End If
            ' The DataTable is disposed once its one value has been read.
            .Dispose()
        End With
        MyRs = Nothing
    End Function
End Class
