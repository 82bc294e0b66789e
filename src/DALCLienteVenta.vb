' Looks up one invoice customer in tblclientesfactura by exact NIT and maps it to a ClienteVenta,
' opening a Conection per call and disposing it in Finally. A missing row or any exception returns
' Nothing.
Imports MySql.Data.MySqlClient
Imports Entities
Public Class DALCLienteVenta
    Public Function searchByNit(id As String) As ClienteVenta

        Dim cn As New Conection
        Try
            Dim da As New MySql.Data.MySqlClient.MySqlDataAdapter
            Dim sSql As String
            Dim res As New ClienteVenta
            sSql = " SELECT nit,nombre FROM tblclientesfactura where nit = @nit"

            Dim cmd As New MySqlCommand
            cmd.Connection = cn.conexion
            cmd.CommandText = sSql
            cmd.Parameters.AddWithValue("@nit", id)
            da.SelectCommand = cmd
            Dim dr As MySqlDataReader = cmd.ExecuteReader()
            ' Only the first matching row is read, and GetString assumes both columns are
            ' non-NULL.
            If dr.Read Then
                res.nit = dr.GetString(0)
                res.nombre = dr.GetString(1)
            Else
                Return Nothing
            End If

            dr.Close()
            cn.dispose()
            Return res
        Catch ex As Exception
            Return Nothing
        Finally
            cn.dispose()
        End Try
    End Function
End Class
