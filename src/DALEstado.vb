' Reads the full list of states from tblestados into Estado objects, and returns Nothing instead
' of raising if the query fails.
Imports MySql.Data.MySqlClient
Imports Entities

Public Class DALEstado


    Function ListAll() As List(Of Estado)
        Dim connection As New Conection
        Try
                Dim dataAdapter As New MySqlDataAdapter
            Dim sql As String
            Dim lst As New List(Of Estado)
                Dim BEObj As Estado

                sql = " SELECT IdEstado,Estado FROM tblestados"
            Dim cmd As MySqlCommand = New MySqlCommand
            cmd.Connection = connection.conexion
            cmd.CommandText = sql
                dataAdapter.SelectCommand = cmd
            Dim reader As MySql.Data.MySqlClient.MySqlDataReader = cmd.ExecuteReader
            Do While reader.Read
                BEObj = New Estado
                ' IdEstado is read as a 64-bit integer with no null check. The Estado column feeds
                ' the Descripcion property, and a NULL there leaves Descripcion at its default.
                BEObj.IdEstado = reader.GetInt64(0)

                If Not reader.IsDBNull(1) Then
                    BEObj.Descripcion = reader.GetString(1)
                End If

               

                lst.Add(BEObj)
            Loop
                reader.Close()
            connection.dispose()

            Return lst
        Catch ex As Exception
            Return Nothing
        Finally
            connection.dispose()
        End Try
        End Function

End Class
