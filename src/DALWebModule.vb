' Loads every row of tblwebmodulos, unfiltered, into a list of WebModulos, reading only ordinals 0
' and 1 of SELECT *.
Imports Entities
Imports MySql.Data.MySqlClient
Public Class DALWebModule
    Function searchAllofDefault() As List(Of WebModulos)
        Dim Conn = New Conection()
        Try
            Dim adaptador As New MySqlDataAdapter
#Region "QUERY"
            Dim llista As New List(Of WebModulos)
            Dim Sql As String

            Sql = " SELECT * FROM tblwebmodulos "
#End Region
            Dim comando As New MySqlCommand
            With comando
                .Connection = Conn.conexion
                .CommandText = Sql
            End With
            adaptador.SelectCommand = comando
            Dim dr As MySqlDataReader = comando.ExecuteReader
            While dr.Read
                Dim beObj As New WebModulos

                ' Both columns are read without null checks, so a NULL, like any other failure,
                ' makes the method return Nothing rather than a partial list.
                beObj.IdWebModulos = dr.GetInt32(0)
                beObj.Nombre = dr.GetString(1)

                llista.Add(beObj)
            End While
            dr.Close()
            Conn.dispose()
            Return llista
        Catch ex As Exception
            Return Nothing

        Finally
            Conn.dispose()
        End Try

    End Function
End Class
