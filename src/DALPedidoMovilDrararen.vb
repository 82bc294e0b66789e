' Saves and loads mobile orders in tblpedidosmobil. Save picks an INSERT, UPDATE or DELETE from
' the object's StatusType, runs it once and marks the object getItem. SearchById reads one order
' back by IdPedido, and FindMaxId returns the highest IdPedido or 0. Each method opens its own
' connection and disposes it in a Finally block.
Imports MySql.Data.MySqlClient
Imports Entities
Imports System.Globalization

Public Class DALPedidoMovilDrararen


    Sub Save(ByRef BEObj As OrderMobile)
        Dim strCommand As String = ""

        If BEObj.StatusType = Enumerator.StatusType.NewItem Then
            ' String.Format fills {1}, {2}, {3}, {6}, {7} and {8} with both dates, the total,
            ' latitude, longitude and the constant 1 for Estado. The other columns use parameters,
            ' and IdFecha takes the server's now().
            strCommand = "INSERT INTO tblpedidosmobil (IdPedido,IdTipoPago,FechaPedido,FechaPago,Total,Cliente,Direccion,Latitud,Longitud,Estado,IdUsuario,IdFecha)VALUES(null,@tipoPago, '{1}', '{2}',{3}, @cliente, @direccion, {6}, {7}, {8}, @IdUsuario, now() )"
        ElseIf BEObj.StatusType = Enumerator.StatusType.UpdateItem Then
            ' The UPDATE and DELETE texts have no placeholders, so String.Format returns them
            ' unchanged and every value comes from parameters.
            strCommand = "UPDATE tblpedidosmobil SET IdTipoPago = @tipoPago, FechaPedido = @fechaPedido, FechaPago = @fechaPago, Total = @total, Cliente = @cliente, Direccion = @direccion, Latitud = @Latitud, Longitud = @Longitud, IdUsuario = @IdUsuario WHERE IdPedido = @Id"
        ElseIf BEObj.StatusType = Enumerator.StatusType.DeleteItem Then
            strCommand = "DELETE FROM tblpedidosmobil WHERE IdPedido = @Id"
        End If

        Dim objConnection As New Conection
        Try

            Dim data As New MySqlDataAdapter
            Dim comm As New MySqlCommand


            ' NewItem, UpdateItem and DeleteItem all pass this check; only getItem skips the
            ' database.
            If (BEObj.StatusType <> Enumerator.StatusType.getItem) Then

                ' InvariantCulture keeps a dot as the decimal sign whatever the machine's culture.
                ' For example, a total of 12.5 becomes 12.50 and a latitude of -17.78 stays
                ' -17.78.
                Dim str As String = String.Format(CultureInfo.InvariantCulture, strCommand, BEObj.tipoPago, Format(BEObj.fechaPedido, "yyyy/MM/dd HH:mm"), Format(BEObj.fechaPago, "yyyy/MM/dd HH:mm"),
                                                  String.Format(CultureInfo.InvariantCulture, "{0:0.00}", BEObj.total), BEObj.cliente, BEObj.direccion, BEObj.Latitud, BEObj.Longitud, 1, BEObj.IdUsuario)
                comm.Connection = objConnection.conexion
                comm.CommandText = str
                ' The full parameter set is added for every statement, and each SQL text refers
                ' only to the names it contains.
                comm.Parameters.AddWithValue("@tipoPago", BEObj.tipoPago)
                comm.Parameters.AddWithValue("@cliente", BEObj.cliente)
                comm.Parameters.AddWithValue("@direccion", BEObj.direccion)
                comm.Parameters.AddWithValue("@IdUsuario", BEObj.IdUsuario)
                comm.Parameters.AddWithValue("@fechaPedido", BEObj.fechaPedido)
                comm.Parameters.AddWithValue("@fechaPago", BEObj.fechaPago)
                comm.Parameters.AddWithValue("@total", BEObj.total)
                comm.Parameters.AddWithValue("@Latitud", BEObj.Latitud)
                comm.Parameters.AddWithValue("@Longitud", BEObj.Longitud)
                comm.Parameters.AddWithValue("@Id", BEObj.IdPedido)
                data.SelectCommand = comm
                ' Marked getItem before execution, so even a failed statement leaves the object at
                ' getItem.
                BEObj.StatusType = Enumerator.StatusType.getItem
                Dim dr As MySqlDataReader = comm.ExecuteReader
                dr.Dispose()
                dr.Close()

            End If

        Catch ex As Exception
            Throw
        Finally
            objConnection.dispose()
        End Try

    End Sub


    Public Function SearchById(ByVal id As String) As OrderMobile

        Dim objConnection As New Conection
        Try

            Dim data As New MySqlDataAdapter
            Dim str As String

            Dim bePedido As New OrderMobile

            str = " SELECT * FROM tblpedidosmobil where IdPedido = @id"
            Dim comm As New MySqlCommand
            comm.Connection = objConnection.conexion
            comm.CommandText = str
            comm.Parameters.AddWithValue("@id", id)
            data.SelectCommand = comm
            Dim dr As MySqlDataReader = comm.ExecuteReader

            If dr.Read() Then

                bePedido.IdPedido = dr.GetString(0)
                If Not dr.IsDBNull(1) Then bePedido.tipoPago = dr.GetString(1)
                If Not dr.IsDBNull(2) Then bePedido.fechaPedido = dr.GetDateTime(2)
                If Not dr.IsDBNull(3) Then bePedido.fechaPago = dr.GetDateTime(3)
                ' total, cliente, direccion and Estado are read without a NULL check. A NULL in
                ' any of them throws, and the catch returns Nothing.
                bePedido.total = dr.GetFloat(4)
                bePedido.cliente = dr.GetString(5)
                bePedido.direccion = dr.GetString(6)
                If Not dr.IsDBNull(7) Then bePedido.Latitud = dr.GetFloat(7)
                If Not dr.IsDBNull(8) Then bePedido.Longitud = dr.GetFloat(8)
                bePedido.Estado = dr.GetInt32(9)
                If Not dr.IsDBNull(10) Then bePedido.IdUsuario = dr.GetString(10)
                If Not dr.IsDBNull(11) Then bePedido.IdFecha = dr.GetString(11)

            Else
                Return Nothing
            End If

            dr.Close()
            objConnection.dispose()

            Return bePedido


        Catch ex As Exception

            Return Nothing
        Finally
            objConnection.dispose()
        End Try

    End Function

    Function FindMaxId() As Long

        Dim objConnection As New Conection
        Try

            Dim data As New MySqlDataAdapter
            Dim str As String


            ' On an empty table MAX yields one row holding NULL. GetInt32 then throws and the
            ' catch returns 0, the same value any other failure gives.
            str = " SELECT max(idPedido) FROM tblpedidosmobil "
            Dim comm As New MySqlCommand
            comm.Connection = objConnection.conexion
            comm.CommandText = str
            data.SelectCommand = comm
            Dim id As Long = 0
            Dim dr As MySqlDataReader = comm.ExecuteReader

            If dr.Read() Then

                ' The value is read as Int32 and widened to the Long result.
                id = dr.GetInt32(0)

            Else
                Return id
            End If

            dr.Close()
            objConnection.dispose()

            Return id


        Catch ex As Exception

            Return 0
        Finally
            objConnection.dispose()
        End Try

    End Function


End Class
