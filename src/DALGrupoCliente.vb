' Reads every client group from tblgrupoclientes into GrupoCliente objects, in whatever order the
' database returns them. Any failure yields Nothing rather than an exception.
Imports MySql.Data.MySqlClient
Imports Entities

Public Class DALGrupoCliente


    Function ListAll() As List(Of GrupoCliente)
        Dim connection As New Conection
        Try
            Dim dataAdapter As New MySqlDataAdapter
            Dim sql As String
            Dim lst As New List(Of GrupoCliente)
            Dim BEObj As GrupoCliente

            sql = " SELECT IdGrupoCliente,descripcion FROM tblgrupoclientes"
            Dim cmd As MySqlCommand = New MySqlCommand
            cmd.Connection = connection.conexion
            cmd.CommandText = sql
            dataAdapter.SelectCommand = cmd
            Dim reader As MySql.Data.MySqlClient.MySqlDataReader = cmd.ExecuteReader
            Do While reader.Read
                BEObj = New GrupoCliente
                ' The group id is read as a string with no null check, so a NULL id raises and the
                ' whole call returns Nothing. A NULL description is simply skipped.
                BEObj.IdGrupoCliente = reader.GetString(0)

                If Not reader.IsDBNull(1) Then
                    BEObj.descripcion = reader.GetString(1)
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
