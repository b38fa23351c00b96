Imports MySql.Data.MySqlClient
Imports pelnodexModCommon

' The library keeps its connection and settings in modCommon's globals, so tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test support: settings and connection set the way the example sets them, and SQL with
''' parameters (@p0, @p1, ...) for the rows each test stores.
''' </summary>
Public Module Db

    ''' <summary>Loads example.settings as the example does; each test starts from it again.</summary>
    Public Sub Setup()
        If modCommon.myCon IsNot Nothing Then modCommon.myCon.Close()
        ixdeRelExample.Settings.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "example.settings"))
    End Sub

    Public Function Exec(ByVal sql As String, ByVal ParamArray args As Object()) As Integer
        Using cmd As MySqlCommand = Command(sql, args)
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    Public Function Scalar(ByVal sql As String, ByVal ParamArray args As Object()) As Object
        Using cmd As MySqlCommand = Command(sql, args)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Public Function Table(ByVal sql As String, ByVal ParamArray args As Object()) As DataTable
        Dim dt As New DataTable
        Using cmd As MySqlCommand = Command(sql, args), da As New MySqlDataAdapter(cmd)
            da.Fill(dt)
        End Using
        Return dt
    End Function

    Private Function Command(ByVal sql As String, ByVal args As Object()) As MySqlCommand
        Dim cmd As New MySqlCommand(sql, modCommon.myCon)
        For i As Integer = 0 To args.Length - 1
            cmd.Parameters.AddWithValue("@p" & i, args(i))
        Next
        Return cmd
    End Function

End Module
