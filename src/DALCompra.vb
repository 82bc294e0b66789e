' Inserts a purchase through the INSERTAR_COMPRAEDITORIAL stored procedure and hands back the
' purchase id that the procedure sets.
Imports MySql.Data.MySqlClient
Imports Entities

Public Class DALCompra
    ''' <summary>
    ''' A StoredProcedure command binds its arguments by name, so each parameter name must match the
    ''' procedure's argument names. _FECHA comes from this machine's clock at call time rather than
    ''' from BEObj, and _IDCUENTA is always the string "0".
    ''' </summary>
    Public Sub Insert(ByRef BEObj As Compras)
        Dim BD As New Conection
        Dim cmd As MySqlCommand
        Try
            Dim da As New MySqlDataAdapter
            cmd = New MySqlCommand
            cmd.Connection = BD.conexion
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "INSERTAR_COMPRAEDITORIAL"

            cmd.Parameters.AddWithValue("_IDCOMPRA", BEObj.IdCompra)
            cmd.Parameters.AddWithValue("_IDEMPRESA", BEObj.IdEmpresa)
            cmd.Parameters.AddWithValue("_IDCLIENTE", BEObj.IdCliente)
            cmd.Parameters.AddWithValue("_IDSUCURSAL", BEObj.IdSucursal)
            cmd.Parameters.AddWithValue("_DESCRIPCION", BEObj.Descripcion)
            cmd.Parameters.AddWithValue("_TC", BEObj.Tc)
            cmd.Parameters.AddWithValue("_MONTO", BEObj.MontoCompra)
            cmd.Parameters.AddWithValue("_IDUSUARIO", BEObj.IdUsuario)
            cmd.Parameters.AddWithValue("_IDTIPOCOMPRA", BEObj.IdTipoCompra)
            cmd.Parameters.AddWithValue("_IDGESTION", BEObj.IdGestion)
            cmd.Parameters.AddWithValue("_IDALMACEN", BEObj.IdAlmacen)
            cmd.Parameters.AddWithValue("_MONTOPAGADO", BEObj.MontoPagado)
            cmd.Parameters.AddWithValue("_ESTADO", BEObj.Estado)
            cmd.Parameters.AddWithValue("_FECHA", Now)
            cmd.Parameters.AddWithValue("_NRODOC", BEObj.NroDoc)
            cmd.Parameters.AddWithValue("_DOC", BEObj.Doc)
            cmd.Parameters.AddWithValue("_IDCUENTA", "0")

            ' _IDCOMPRA is both sent and read back. After ExecuteNonQuery its Value replaces
            ' BEObj.IdCompra, and because BEObj is ByRef the caller sees the new id.
            cmd.Parameters("_IDCOMPRA").Direction = ParameterDirection.InputOutput
            cmd.ExecuteNonQuery()

            BEObj.IdCompra = cmd.Parameters("_IDCOMPRA").Value

            cmd.Connection.Close()
            cmd.Connection.Dispose()
        Catch ex As Exception
            ' Errors propagate to the caller, unlike the read methods that return Nothing. The
            ' Finally block still disposes the Conection.
            Throw (ex)
        Finally
            BD.dispose()
        End Try
    End Sub
End Class
