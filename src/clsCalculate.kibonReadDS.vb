' Looks up unit prices from price tables in two ways. jkDangaSeek queries the database for one
' code's most recent row on or before a date, picks a price column by Yuhyung and Gu, and passes
' side values back through ByRef parameters. kibonReadDS scans a DataSet table for a base-code
' range and fills the kibonRecord arrays, indexed by the code's last three digits. baseCodeMake
' builds a single base code with the same prefix rules as kibonReadDS, both driven by WSREC.Local
' and WSREC.CityYn. bigupHMCodeSeek maps an hCode/mCode pair to "10", "20" or "30".
Imports ixdeRelStructure.clsCalculateStructure
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports pelnodexModCommon
Imports pelnodexModCommon.modCommon
Imports pelnodexModels

Partial Public Class clsCalculate


    ''' <summary>
    ''' 코드와 기준일자로 해당 코드의 단가를 구함
    ''' </summary>
    ''' <param name="yCode">코드</param>
    ''' <param name="Ymd">기준이되는 YYYYMMDD</param>
    ''' <param name="Yuhyung">진료형태 06일경우 jk_ildanga, 07일경우 jk_jbdanga, 나머지는 구분에 따라 처리</param>
    ''' <param name="Gu">2일경우 jk_ildanga, 8 또는 9일경우 0, 나머지는 jk_bodanga</param>
    ''' <param name="jyDanga">찾을 데이타가 없다면 돌려줄 단가</param>
    ''' <param name="notJumsu">ys_notjumsu 값</param>
    Public Function jkDangaSeek(yCode As String, Ymd As String, Yuhyung As String, Gu As String, jyDanga As Double, Optional ByRef notJumsu As String = "", Optional ByRef ysMyung As String = "", Optional tHanbang As Boolean = False, Optional ByRef Yakgu As String = "", Optional onlyCode As Boolean = False, Optional nyCode As String = "", Optional ByRef Gasan As String = "1") As Double
        Dim reVal As Double

        Dim sqlstring As String
        Dim oRs As DataTable

        Dim bogosanga As Double

        Dim pChar As String
        Dim yn As String
        Dim bCode As String = ""

        ' Table names default to ys/jk, and tHanbang switches them to hys/hjk.
        yn = "ys"
        pChar = "jk"
        If tHanbang Then
            yn = "hys"
            pChar = "hjk"
        End If

        ' jk_code is matched against bCode, the NumFormat of yCode, while jk_ycode is matched
        ' against the raw yCode.
        bCode = NumFormat(yCode)

        Try
            ' The notjumsu value comes from ys_notjumsu for tHanbang and from ys_etc4 otherwise,
            ' aliased so the read further down uses one column name.
            sqlstring = " SELECT ys_yakgu, " & If(tHanbang, "ys_notjumsu", "ys_etc4") & " AS ys_notjumsu, jk_bodanga, jk_jbdanga, jk_ildanga, jk_kormyung, jk_engmyung, jk_bogasan, jk_jbgasan, jk_sjgasan" & " "
            sqlstring = sqlstring & " FROM " & yn & ", " & pChar & " "
            sqlstring = sqlstring & " WHERE ys_code = jk_code "
            ' A non-blank nyCode filters on jk_ycode alone and ignores yCode and onlyCode.
            ' Otherwise jk_code must equal bCode, and jk_ycode must also equal yCode unless
            ' onlyCode is set. Single quotes are doubled in every literal.
            If Trim(nyCode) <> "" Then
                sqlstring = sqlstring & " AND jk_ycode = '" & Replace(nyCode, "'", "''") & "' "
            Else
                sqlstring = sqlstring & " And jk_code = '" & Replace(bCode, "'", "''") & "' "
                If onlyCode = False Then
                    sqlstring = sqlstring & " AND jk_ycode = '" & Replace(yCode, "'", "''") & "' "
                End If
            End If

            ' Dates are YYYYMMDD strings, so text comparison orders them correctly. Sorting
            ' descending makes row 0 the latest price in effect on Ymd. For example, with rows
            ' 20240101 and 20250101 and Ymd 20241231, row 0 is 20240101.
            sqlstring = sqlstring & " AND jk_ymd <= '" & Replace(Ymd, "'", "''") & "' "
            sqlstring = sqlstring & " ORDER BY jk_ymd DESC "

            oRs = My_SELECT(myCon, sqlstring, WSREC.DBDir)

            ' With no matching row, jyDanga is returned and notJumsu, ysMyung, Yakgu and Gasan
            ' keep the values the caller passed in.
            If oRs.Rows.Count = 0 Then
                bogosanga = jyDanga
            Else
                ' Once a row exists, a blank or non-numeric price column gives 0, not jyDanga.
                bogosanga = 0
                ' Yuhyung 06 reads jk_ildanga and jk_bogasan, and 07 reads jk_jbdanga and
                ' jk_jbgasan. Any other Yuhyung uses Gu: 2 reads jk_ildanga, 8 or 9 gives 0, and
                ' anything else reads jk_bodanga, with Gasan from jk_sjgasan when Yuhyung is 08.
                Select Case Trim(Yuhyung)
                    Case "06"
                        If IsNumeric(Trim(oRs.Rows(0).Item("jk_ildanga") & "")) = True Then
                            bogosanga = CDec(Trim(oRs.Rows(0).Item("jk_ildanga") & ""))
                        End If
                        Gasan = Trim(oRs.Rows(0).Item("jk_bogasan") & "")
                    Case "07"
                        If IsNumeric(Trim(oRs.Rows(0).Item("jk_jbdanga") & "")) = True Then
                            bogosanga = CDec(Trim(oRs.Rows(0).Item("jk_jbdanga") & ""))
                        End If
                        Gasan = Trim(oRs.Rows(0).Item("jk_jbgasan") & "")
                    Case Else
                        Select Case Trim(Gu)
                            Case "2"
                                If IsNumeric(Trim(oRs.Rows(0).Item("jk_ildanga") & "")) = True Then
                                    bogosanga = CDec(Trim(oRs.Rows(0).Item("jk_ildanga") & ""))
                                End If
                            Case "8", "9"
                                bogosanga = 0
                            Case Else
                                If IsNumeric(Trim(oRs.Rows(0).Item("jk_bodanga") & "")) = True Then
                                    bogosanga = CDec(Trim(oRs.Rows(0).Item("jk_bodanga") & ""))
                                End If

                        End Select
                        Gasan = If(Trim(Yuhyung) = "08", Trim(oRs.Rows(0).Item("jk_sjgasan") & ""), Trim(oRs.Rows(0).Item("jk_bogasan") & ""))

                End Select
                notJumsu = Trim(oRs.Rows(0).Item("ys_notjumsu") & "")
                ' The English name is preferred, and the Korean name is used when it is blank.
                ysMyung = Trim(oRs.Rows(0).Item("jk_engmyung") & "")
                If Trim(ysMyung) = "" Then
                    ysMyung = Trim(oRs.Rows(0).Item("jk_kormyung") & "")
                End If
                Yakgu = Trim(oRs.Rows(0).Item("ys_yakgu") & "")

            End If
            oRs.Dispose()
            oRs = Nothing

            reVal = bogosanga
        Catch ex As Exception
            ErrLog2(ex.Message, True)
            reVal = jyDanga
        End Try
        Return reVal
    End Function

    ''' <summary>
    ''' Returns "30" when mCode is in the list for its hCode. Otherwise it returns "10" for hCode 03
    ''' and 04, and "20" for every other hCode, including unlisted ones. For example, 03/22 gives
    ''' "30" while 04/22 gives "10". The ByRef arguments are only read.
    ''' </summary>
    Private Function bigupHMCodeSeek(ByRef hCode As String, ByRef mCode As String) As String
        Dim reVal As String

        Select Case Trim(hCode)
            Case "02"
                reVal = "20"
            Case "03"
                Select Case Trim(mCode)
                    Case "15", "22", "25", "35"
                        reVal = "30"
                    Case Else
                        reVal = "10"
                End Select
            Case "04"
                Select Case Trim(mCode)
                    Case "15", "25", "35", "41"
                        reVal = "30"
                    Case Else
                        reVal = "10"
                End Select
            Case "05", "06", "07"
                Select Case Trim(mCode)
                    Case "11", "12", "13", "14", "15", "16", "17"
                        reVal = "30"
                    Case Else
                        reVal = "20"

                End Select
            Case "08"
                Select Case Trim(mCode)
                    Case "11", "21", "31", "41"
                        reVal = "30"
                    Case Else
                        reVal = "20"

                End Select
            Case "09"
                Select Case Trim(mCode)
                    Case "11", "23"
                        reVal = "30"
                    Case Else
                        reVal = "20"

                End Select
            Case "10"
                Select Case Trim(mCode)
                    Case "11", "12", "13", "14", "20", "21", "22"
                        reVal = "30"
                    Case Else
                        reVal = "20"

                End Select
            Case "11"
                Select Case Trim(mCode)
                    Case "11", "12", "13", "14"
                        reVal = "30"
                    Case Else
                        reVal = "20"

                End Select
            Case "12"
                Select Case Trim(mCode)
                    Case "11", "12", "13"
                        reVal = "30"
                    Case Else
                        reVal = "20"

                End Select
            Case Else
                reVal = "20"

        End Select

        Return reVal
    End Function

    ''' <summary>
    ''' oCode 를 기본 처리코드(ZZZ9x + oCode)로 변환해줌
    ''' 예) '072'
    ''' </summary>
    Public Function baseCodeMake(oCode As String, Optional phamTrue As Boolean = False) As String
        Dim re As String

        ' The prefix is ZZZ90 for pharmacy, ZZZ92 or ZZZ93 when Local is "M" in any case
        ' (depending on CityYn), and ZZZ91 otherwise. oCode is appended unchanged, so "072" with a
        ' non-"M" Local gives "ZZZ91072".
        If phamTrue Then
            re = "ZZZ90" & oCode
        Else
            If UCase(WSREC.Local) = "M" Then
                If WSREC.CityYn Then
                    re = "ZZZ92" & oCode
                Else
                    re = "ZZZ93" & oCode
                End If
            Else
                re = "ZZZ91" & oCode
            End If
        End If

        Return re
    End Function

    ''' <summary>
    ''' Builds a kibonRecord from the jkbase table, or hjkbase for tHanbang, in baseDS, using the
    ''' price rows in effect on Ymd.
    ''' </summary>
    Public Function kibonReadDS(baseDS As DataSet, Saup As String, Ymd As String, Yuhyung As String, Optional tHanbang As Boolean = False, Optional phamTrue As Boolean = False) As kibonRecord
        Dim reVal As kibonRecord
        Dim tempKibon As kibonRecord


        Dim jkCode1 As String
        Dim jkCode2 As String

        Dim nu As Integer = 0
        Dim bCode As String = ""

        Dim OldCode As String = ""

        Dim x1 As String

        x1 = "jkbase"
        If tHanbang Then
            x1 = "hjkbase"
        End If
        tempKibon = New kibonRecord

        ' These ranges use the same prefix rules as baseCodeMake, and span suffixes 001 through
        ' 999.
        If phamTrue Then
            jkCode1 = "ZZZ90001"
            jkCode2 = "ZZZ90999"
        Else
            If UCase(WSREC.Local) = "M" Then
                If WSREC.CityYn Then
                    jkCode1 = "ZZZ92001"
                    jkCode2 = "ZZZ92999"
                Else
                    jkCode1 = "ZZZ93001"
                    jkCode2 = "ZZZ93999"
                End If
            Else
                jkCode1 = "ZZZ91001"
                jkCode2 = "ZZZ91999"
            End If
        End If

        tempKibon.Initialize()


        ' Code and date bounds are compared as text. Sorting by code, then date descending, puts
        ' each code's latest row on or before Ymd first in its group.
        Dim jkRow = From jk As DataRow In baseDS.Tables(x1).AsEnumerable()
                    Where jk.Item("jk_code") >= jkCode1 AndAlso jk.Item("jk_code") <= jkCode2 AndAlso jk.Item("jk_ymd") <= Ymd
                    Select jk_code = jk.Item("jk_code"), jk_ymd = jk.Item("jk_ymd"), jk_bodanga = jk.Item("jk_bodanga"), jk_jbdanga = jk.Item("jk_jbdanga"), jk_ildanga = jk.Item("jk_ildanga")
                    Order By jk_code, jk_ymd Descending

        Dim jkRowTable As DataTable = LINQToDataTable(jkRow)

        ' With no rows, the freshly initialized record is returned and the jumDanga fields are
        ' left unset.
        If jkRowTable.Rows.Count < 1 Then
            jkRowTable.Dispose()
            jkRowTable = Nothing
            Return tempKibon
        End If
        For Each Row As DataRow In jkRowTable.Rows
            bCode = Trim(Row.Item("jk_code") & "")
            ' OldCode tracks the previous code, so only the first, latest row of each code is used
            ' and its older rows are skipped.
            If Trim(OldCode) <> Trim(bCode) Then
                OldCode = Trim(bCode)
                ' The slot number is the code's last three digits, so ZZZ91114 fills slot 114. A
                ' non-numeric suffix gives 0.
                nu = CInt(Val(Right(Trim(Row.Item("jk_code") & ""), 3)))

                ' Rows are sorted by code, so the first suffix above 300 ends the loop and
                ' suffixes 301–999 are never loaded.
                If nu > 300 Then
                    Exit For
                End If
                ' KiYs takes jk_ildanga for 06, jk_jbdanga for 07 and jk_bodanga otherwise, and Gu
                ' plays no part here, unlike in jkDangaSeek. A non-numeric value leaves 0.
                Select Case Trim(Yuhyung)
                    Case "06"
                        tempKibon.KiYs(nu) = 0
                        If IsNumeric(Trim(Row.Item("jk_ildanga") & "")) = True Then
                            tempKibon.KiYs(nu) = CDec(Trim(Row.Item("jk_ildanga") & ""))
                        End If
                    Case "07"
                        tempKibon.KiYs(nu) = 0
                        If IsNumeric(Trim(Row.Item("jk_jbdanga") & "")) = True Then
                            tempKibon.KiYs(nu) = CDec(Trim(Row.Item("jk_jbdanga") & ""))
                        End If
                    Case Else
                        tempKibon.KiYs(nu) = 0
                        If IsNumeric(Trim(Row.Item("jk_bodanga") & "")) = True Then
                            tempKibon.KiYs(nu) = CDec(Trim(Row.Item("jk_bodanga") & ""))
                        End If
                End Select
                ' YsKi always holds jk_ildanga, whatever Yuhyung is.
                tempKibon.YsKi(nu) = 0
                If IsNumeric(Trim(Row.Item("jk_ildanga") & "")) = True Then
                    tempKibon.YsKi(nu) = CDec(Trim(Row.Item("jk_ildanga") & ""))
                End If
            End If
        Next
        jkRowTable.Dispose()
        jkRowTable = Nothing

        ' These three are captured before the overrides below, so jumDanga keeps the table's
        ' slot-114 value even if KiYs(114) is replaced.
        tempKibon.jumDanga = tempKibon.KiYs(114)
        tempKibon.yjumDanga = tempKibon.KiYs(282)
        tempKibon.bjumDanga = tempKibon.KiYs(251)
        If phamTrue = False Then
            If tHanbang Then
                ' For tHanbang outside pharmacy, slot 249 takes slot 221's value.
                tempKibon.KiYs(249) = tempKibon.KiYs(221)
            End If
            ' The date check is a text comparison on YYYYMMDD, and it applies only when phamTrue
            ' is False.
            If Trim(Ymd) >= "20250101" Then '외래점수 요양정신병원 일경우 입원점수로
                If clsCalcModule.get요양정신병원(Saup) Then
                    tempKibon.KiYs(114) = tempKibon.KiYs(282)
                End If
            End If
        End If
        reVal = tempKibon
        Return reVal
    End Function

End Class
