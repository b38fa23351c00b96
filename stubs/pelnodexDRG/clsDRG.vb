' Stand-in for pelnodexDRG.dll, a separate program of the product (the long-term-care patient grouper). It has no grouping rules of its own: it only reads back the group stored for the stay.
Imports MySql.Data.MySqlClient
Imports pelnodexModCommon.modCommon

Public Class clsDRG

    ''' <summary>
    ''' Returns the stay's long-term-care group as clsCalculate.LTCDRGSeek combines it for older
    ''' dates: the adrg code (index 'C') followed by the ADL step whose min/max range holds the
    ''' total ADL score adllist stores for the chart, type, admission and start date. Returns ""
    ''' when no score or no range is stored; when several codes hold the score, the lowest code
    ''' is taken. The arguments the caller leaves out and the ones after Startymd are not read.
    ''' </summary>
    Public Function LtcDRGSeek(ByVal myCon As MySqlConnection, ByVal WSREC As SuRec, ByVal Ymd As String,
                               ByVal Saup As String, ByVal Chart As String, ByVal Yuhyung As String,
                               ByVal Ibymd As String, ByVal Startymd As String,
                               Optional ByVal notPassed9 As Object = Nothing,
                               Optional ByRef Insertymd As String = "",
                               Optional ByVal tHanbang As Boolean = False,
                               Optional ByVal notPassed12 As Object = Nothing,
                               Optional ByVal tappPath As String = "",
                               Optional ByRef Beginymd As String = "") As String
        Dim TotalAdl As Object

        Using cmd As New MySqlCommand(" SELECT adl_totaladl FROM " & WSREC.DBDir & ".adllist " &
                                      " WHERE adl_chart = @Chart AND adl_yuhyung = @Yuhyung " &
                                      " AND adl_ibymd = @Ibymd AND adl_startymd = @Startymd ", myCon)
            cmd.Parameters.AddWithValue("@Chart", Chart)
            cmd.Parameters.AddWithValue("@Yuhyung", Yuhyung)
            cmd.Parameters.AddWithValue("@Ibymd", Ibymd)
            cmd.Parameters.AddWithValue("@Startymd", Startymd)
            TotalAdl = cmd.ExecuteScalar()
        End Using
        If TotalAdl Is Nothing Then Return ""

        Using cmd As New MySqlCommand(" SELECT adrg_ldrgcode, adrg_adlstep FROM " & WSREC.DBDir & ".adrg " &
                                      " WHERE adrg_index = 'C' AND adrg_adlmin <= @TotalAdl AND adrg_adlmax >= @TotalAdl " &
                                      " ORDER BY adrg_ldrgcode ASC LIMIT 1 ", myCon)
            cmd.Parameters.AddWithValue("@TotalAdl", TotalAdl)
            Using rd As MySqlDataReader = cmd.ExecuteReader()
                If Not rd.Read() Then Return ""
                Return Trim(rd("adrg_ldrgcode") & "") & Trim(rd("adrg_adlstep") & "")
            End Using
        End Using
    End Function

End Class
