' Loads every row of tblwebopcion, active or not, into a list of WebOption, mapping the first five
' columns of SELECT * by position.
Imports Entities
Imports MySql.Data.MySqlClient
Public Class DALWebOption
    Function searchAllofDefault() As List(Of WebOption)
        Dim Conn = New Conection()
        Dim adaptador As New MySqlDataAdapter
#Region "QUERY"
        Dim llista As New List(Of WebOption)
        Dim Sql As String
        Sql = " SELECT * FROM tblwebopcion "
#End Region
        Dim comando As New MySqlCommand
        With comando
            .Connection = Conn.conexion
            .CommandText = Sql
        End With
        adaptador.SelectCommand = comando
        ' The command runs before the Try, so connection or query errors reach the caller. A
        ' failure while reading rows, such as a NULL column, returns Nothing instead.
        Dim dr As MySqlDataReader = comando.ExecuteReader
        Try
            While dr.Read
                Dim beObj As New WebOption

                beObj.IdWebOpcion = dr.GetInt32(0)
                beObj.IdWebModulo = dr.GetInt32(1)
                beObj.nombre = dr.GetString(2)
                beObj.url = dr.GetString(3)
                beObj.estado = dr.GetInt32(4)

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
