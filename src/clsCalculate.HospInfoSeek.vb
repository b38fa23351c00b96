' Reads a hospital's settings from the foodstaff table as they stood on a given date, keyed by
' Saup and by category fs_gubun. hospitalInfoRead either hands a preloaded DataSet to
' hospitalInfoReadDS or queries the latest row per category and folds each row into one record
' through hinfoReadFromDr. HospInfoSeek fetches the latest row of a single category, fills its
' ByRef outputs and returns one field chosen by fieldName. Both methods log exceptions through
' ErrLog2 and return a default instead of throwing.
Imports MySql.Data.MySqlClient
Imports ixdeRelStructure
Imports pelnodexModCommon

Partial Public Class clsCalculate

    Public Function hospitalInfoRead(ByVal Saup As String, ByVal Ymd As String, Optional ByVal baseDS As DataSet = Nothing) As clsCalculateStructure.hospitalInfoDateRecord

        Dim rtnVal As clsCalculateStructure.hospitalInfoDateRecord

        rtnVal = New clsCalculateStructure.hospitalInfoDateRecord

        ' A DataSet with at least one table skips the database entirely, and Initialize is not
        ' called on that path, so hospitalInfoReadDS alone decides the record's contents.
        If baseDS Is Nothing = False AndAlso baseDS.Tables.Count <> 0 Then
            rtnVal = hospitalInfoReadDS(baseDS, Saup, Ymd)
            Return rtnVal
        Else
        End If

        ' Initializing before the query means an empty result or an exception still returns a
        ' record in its initialized state.
        rtnVal.Initialize()

        Dim FS_DT As DataTable = Nothing
        Try
            Dim SQL As String = " SELECT * FROM foodstaff a "
            SQL &= " WHERE a.fs_saup = '" & MySqlHelper.EscapeString(Saup & "") & "' "
            ' For each row's fs_gubun, the subquery keeps only the newest fs_ymd not after Ymd.
            ' For example, with category E rows dated 20230101 and 20240301 and Ymd 20240101, only
            ' the 20230101 row is kept. The comparison is textual, so it follows date order for
            ' same-width yyyyMMdd strings.
            SQL &= " AND a.fs_ymd = ( SELECT b.fs_ymd FROM foodstaff b WHERE b.fs_saup = '" & MySqlHelper.EscapeString(Saup & "") & "' AND b.fs_gubun = a.fs_gubun AND b.fs_ymd <= '" & MySqlHelper.EscapeString(Ymd & "") & "' ORDER BY b.fs_ymd DESC LIMIT 1 ) "
            SQL &= " ORDER BY a.fs_gubun ASC, a.fs_ymd DESC "
            FS_DT = modCommon.My_SELECT(modCommon.myCon, SQL, modCommon.WSREC.DBDir)


            If FS_DT.Rows.Count = 0 Then
                FS_DT.Dispose()
                FS_DT = Nothing

                Return rtnVal
            End If

            Dim fsGubun As String

            ' The accumulated record is passed back in on each pass, so categories build it up in
            ' ascending fs_gubun order.
            For Each dr As DataRow In FS_DT.Rows
                fsGubun = Trim(dr("fs_gubun") & "")
                rtnVal = hinfoReadFromDr(dr, rtnVal, fsGubun)
            Next

            FS_DT.Dispose()
            FS_DT = Nothing

            '# 요양정신병원 여부
            rtnVal.is요양정신병원 = clsCalcModule.get요양정신병원(Saup)

            Return rtnVal
        Catch ex As Exception
            ' The record is returned as far as it was filled before the failure.
            ErrLog2(ex.Message, True)
            Return rtnVal
        End Try
    End Function

    Public Function HospInfoSeek(ByVal myCon As MySqlConnection, ByVal fsGubun As String, ByVal Saup As String, ByVal Ymd As String, Optional ByRef GradeAdd As String = "", Optional ByRef Etc1 As String = "", Optional ByRef Etc2 As String = "", Optional ByRef Etc3 As String = "", Optional fieldName As String = "", Optional ByRef Inwon As Integer = 0, Optional ByRef Value1 As String = "", Optional ByRef Etc4 As String = "", Optional ByRef Etc5 As String = "") As String
        Dim dr As DataRow = Nothing
        Try
            Dim SQL As String = " SELECT fs_ymd, fs_grade, fs_inwon, fs_yes, fs_etc1, fs_etc2, fs_etc3, fs_etc4, fs_etc5, fs_value1 FROM foodstaff "
            SQL &= " WHERE fs_saup = '" & MySqlHelper.EscapeString(Saup & "") & "' "
            SQL &= " AND fs_gubun = '" & MySqlHelper.EscapeString(fsGubun & "") & "' "
            SQL &= " AND fs_ymd <= '" & MySqlHelper.EscapeString(Ymd & "") & "' "
            SQL &= " ORDER BY fs_ymd DESC "
            SQL &= " LIMIT 1 "

            Dim DT As DataTable = modCommon.My_SELECT(myCon, SQL, modCommon.WSREC.DBDir)
            If DT.Rows.Count = 0 Then
                ' With no matching row, the return value and four outputs get "0", while Inwon,
                ' Etc4, Etc5 and Value1 keep the caller's values.
                HospInfoSeek = 0
                GradeAdd = 0
                Etc1 = 0
                Etc2 = 0
                Etc3 = 0
            Else
                dr = DT.Rows(0)

                Dim fsYmd As String = Trim(dr("fs_ymd") & "")
                Dim grade As String = Trim(dr("fs_grade") & "")

                GradeAdd = Trim(dr("fs_yes") & "")
                ' A DBNull here throws, which lands in the Catch with some outputs already set.
                Inwon = dr("fs_inwon")
                Etc1 = Trim(dr("fs_etc1") & "")
                Etc2 = Trim(dr("fs_etc2") & "")
                Etc3 = Trim(dr("fs_etc3") & "")
                Etc4 = Trim(dr("fs_etc4") & "")
                Etc5 = Trim(dr("fs_etc5") & "")
                Value1 = Trim(dr("fs_value1") & "")


                Select Case UCase(fsGubun)
                    Case "E", "H"
                        '# 240101 이전은 그냥 등급을 리턴
                        If Trim(fsYmd) < "20240101" Then
                            Value1 = grade
                        End If
                End Select


                Select Case UCase(fieldName)
                    Case "YES"
                        HospInfoSeek = GradeAdd
                    Case "ETC1"
                        HospInfoSeek = Etc1
                    Case "ETC2"
                        HospInfoSeek = Etc2
                    Case "ETC3"
                        HospInfoSeek = Etc3
                    Case "ETC4"
                        HospInfoSeek = Etc4
                    Case "ETC5"
                        HospInfoSeek = Etc5
                    Case "VALUE1"
                        HospInfoSeek = Value1
                    Case Else
                        ' Any other fieldName, including the empty default, returns fs_grade.
                        HospInfoSeek = grade
                End Select

                dr = Nothing
            End If

            DT.Dispose()
            DT = Nothing

        Catch ex As Exception
            ErrLog2(ex.Message, True)
            ' On failure the function returns "0", but ByRef outputs assigned before the error
            ' keep their values.
            HospInfoSeek = 0
        End Try
    End Function


End Class
