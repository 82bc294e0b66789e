' Returns all note types from tbltiponota as TipoNota objects, or Nothing if anything fails while
' reading.
Imports MySql.Data.MySqlClient
Imports Entities

Public Class DALTipoNota


    Function ListAll() As List(Of TipoNota)
        Try
            Dim connection As New Conection
            Dim dataAdapter As New MySqlDataAdapter
            Dim sql As String
            Dim lst As New List(Of TipoNota)
            Dim BEObj As TipoNota

            sql = " SELECT * FROM tbltiponota"
            Dim cmd As MySqlCommand = New MySqlCommand
            cmd.Connection = connection.conexion
            cmd.CommandText = sql
            dataAdapter.SelectCommand = cmd
            Dim reader As MySql.Data.MySqlClient.MySqlDataReader = cmd.ExecuteReader
            Do While reader.Read
                BEObj = New TipoNota
                ' With SELECT *, column 0 must be the id and column 1 the description. The id is
                ' read as a string without a null check, while a NULL description keeps its
                ' default.
                BEObj.IdTipo = reader.GetString(0)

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
        End Try
    End Function

End Class
