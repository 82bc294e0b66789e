Imports MySql.Data.MySqlClient
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Writes and reads the rows a test needs, through the library's own Conection; values bind as @0, @1, ...</summary>
Module Db
    Function Command(cn As Conection, sql As String, values As Object()) As MySqlCommand
        Dim cmd As New MySqlCommand(sql, cn.conexion)
        For i = 0 To values.Length - 1
            cmd.Parameters.AddWithValue("@" & i, values(i))
        Next
        Return cmd
    End Function

    Sub Exec(sql As String, ParamArray values As Object())
        Using cn As New Conection
            Command(cn, sql, values).ExecuteNonQuery()
        End Using
    End Sub

    Function Scalar(sql As String, ParamArray values As Object()) As String
        Using cn As New Conection
            Return Convert.ToString(Command(cn, sql, values).ExecuteScalar())
        End Using
    End Function

    ''' <summary>Runs the calls while the setting points at a closed port, as when the server is gone.</summary>
    Sub WithServerDown(ParamArray calls As Action())
        Dim setting = Environment.GetEnvironmentVariable("DAL_CONNECTION_STRING")
        Environment.SetEnvironmentVariable("DAL_CONNECTION_STRING", "Server=127.0.0.1;Port=1;Uid=dal;Pwd=dal;SslMode=None;Connection Timeout=2")
        Try
            For Each run In calls
                run()
            Next
        Finally
            Environment.SetEnvironmentVariable("DAL_CONNECTION_STRING", setting)
        End Try
    End Sub

    ''' <summary>Runs each call three times and fails when the server then holds more connections than before.</summary>
    Sub AssertReleasesConnections(ParamArray calls As Action())
        MySqlConnection.ClearAllPools()
        Dim sql = "SELECT count(*) FROM information_schema.PROCESSLIST WHERE USER = 'dal'"
        Dim before = CInt(Scalar(sql))
        For Each run In calls
            For i = 1 To 3
                run()
            Next
        Next
        Assert.InRange(CInt(Scalar(sql)), 0, before)
    End Sub
End Module
