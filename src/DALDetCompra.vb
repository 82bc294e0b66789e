' Writes one purchase detail line by passing the fields of a DetailCompras object to a stored
' procedure. It closes the connection afterward and rethrows any failure to the caller.
Imports Entities
Imports MySql.Data.MySqlClient

Public Class DALDetCompra


    Sub Insert(ByRef BEObj As [Entities].DetailCompras)
        Dim conexion As New Conection
        Try
            Dim da As New MySqlDataAdapter
            Dim cmd As MySqlCommand


            cmd = New MySqlCommand
            cmd.Connection = conexion.conexion
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "INSERTAR_DETCOMPRAFOOD"

            cmd.Parameters.AddWithValue("_IDCOMPRA", BEObj.IdCompra)
            cmd.Parameters.AddWithValue("_IDPRODUCTO", BEObj.IdProducto)
            ' The procedure's cost parameter receives the line subtotal and its sale parameter
            ' receives the price, so entity and parameter names do not match one to one.
            cmd.Parameters.AddWithValue("_COSTO", BEObj.SubTotal)
            cmd.Parameters.AddWithValue("_CANTIDAD", BEObj.Cantidad)
            cmd.Parameters.AddWithValue("_VENTA", BEObj.Precio)
            cmd.Parameters.AddWithValue("_DESCRIPCION", BEObj.Descripcion)

            cmd.ExecuteNonQuery()

            cmd.Connection.Close()
            cmd.Connection.Dispose()

        Catch ex As Exception
            Throw ex
        Finally
            conexion.dispose()
        End Try

    End Sub

End Class
