' Loads the groups whose estado equals 2 from tblmsgrupos as MsGrupos objects, opening its own
' Conection for the call and closing the reader and connection once all rows are read.
Imports Entities
Imports MySql.Data.MySqlClient

Public Class DALMsGrupos


    Public Function ListAll() As List(Of MsGrupos)
        Try
            Dim oConection As New Conection
            Dim adapter As New MySqlDataAdapter
            Dim sql As String
            Dim listBEObj As New List(Of MsGrupos)
            sql = " SELECT IdRegistro,IdGrupo,Descripcion,Estado FROM tblmsgrupos where estado = 2"
            Dim command As New MySqlCommand
            command.Connection = oConection.conexion
            command.CommandText = sql
            adapter.SelectCommand = command
            Dim dr As MySqlDataReader = command.ExecuteReader()

            While dr.Read
                Dim BEObj As New MsGrupos
                ' IdRegistro is read without a null check, while the other three columns keep
                ' their defaults when NULL.
                BEObj.IdRegistro = dr.GetInt32(0)
                If Not dr.IsDBNull(1) Then
                    BEObj.IdGrupo = dr.GetString(1)
                End If

                If Not dr.IsDBNull(2) Then
                    BEObj.Descripcion = dr.GetString(2)
                End If

                If Not dr.IsDBNull(3) Then
                    BEObj.Estado = dr.GetInt32(3)
                End If
                listBEObj.Add(BEObj)
            End While
            dr.Close()
            oConection.dispose()

            Return listBEObj
        Catch ex As Exception
            ' Any failure yields Nothing rather than an empty list, so callers must test for both.
            Return Nothing
        End Try

    End Function

End Class
