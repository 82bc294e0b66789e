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
End Module
