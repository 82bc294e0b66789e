' Writes and reads order line items of tbldetpedidofood. Save dispatches on the entity's
' StatusType, inserting a line or updating its order's status. SearchById and ListDetPedidoFood
' rebuild detPedidoFood objects from rows by column position. Every method builds its own
' Conection, runs one command on its conexion and disposes the Conection afterwards. The reads
' swallow errors and return Nothing, whereas Save lets them reach the caller.
Imports Entities
Imports MySql.Data.MySqlClient

Public Class DALDetPedidoFood

    ''' <summary>
    ''' Writes one line item according to BEObj.StatusType; only Add and Update execute a statement.
    ''' Update sets the Estado of the line's order to the line's Estado. Errors reach the caller.
    ''' </summary>
    Sub Save(ByRef BEObj As detPedidoFood)
        Dim sql As String = ""
        If BEObj.StatusType = Enumerator.StatusType.Add Then
            ' The new line is sent with a null IdDetPedido, a fixed branch of 'CENTRAL' and Estado
            ' 1, whatever the entity holds for those fields.
            sql = "INSERT INTO tbldetpedidofood (IdDetPedido,IdPedido,IdProducto,IdSucursal,Descripcion,Cantidad,Precio,SubTotal,Estado)" _
            & "VALUES(null,@IdPedido, @IdProducto, 'CENTRAL',@Descripcion, @Cantidad, @Precio, @SubTotal, 1 )"
        ElseIf BEObj.StatusType = Enumerator.StatusType.Update Then
            sql = "UPDATE tblpedidofood SET Estado= @p0  WHERE IdPedido = @p1"
        ElseIf BEObj.StatusType = Enumerator.StatusType.Delete Then
            sql = "DELETE FROM Sale.PsOrder WHERE Id = @Id"
        End If

        Dim Conn = New Conection()
        Dim comando As MySqlCommand

        Try
            Dim adaptador As New MySqlDataAdapter
            comando = New MySqlCommand

            If BEObj.StatusType = Enumerator.StatusType.Update Then

                With comando
                    .Connection = Conn.conexion
                    .CommandText = sql
                    .Parameters.AddWithValue("@p0", BEObj.Estado)
                    .Parameters.AddWithValue("@p1", BEObj.IdPedido)
                End With
                adaptador.SelectCommand = comando

                ' StatusType is cleared before the command runs, so the caller sees NoAction, and
                ' the Add block below cannot also fire after an update.
                BEObj.StatusType = Enumerator.StatusType.NoAction
                ' ExecuteReader runs a statement that returns no rows, and the reader is disposed
                ' at once because nothing is read from it.
                Dim dr As MySqlDataReader = comando.ExecuteReader
                dr.Dispose()
                dr.Close()
            End If

            If BEObj.StatusType = Enumerator.StatusType.Add Then
                With comando
                    .Connection = Conn.conexion
                    .CommandText = sql
                    .Parameters.AddWithValue("@IdPedido", BEObj.IdPedido)
                    ' A Nothing IdProducto or Descripcion is sent as an empty string instead of
                    ' NULL.
                    .Parameters.AddWithValue("@IdProducto", If(BEObj.IdProducto, ""))
                    .Parameters.AddWithValue("@Descripcion", If(BEObj.Descripcion, ""))
                    .Parameters.AddWithValue("@Cantidad", BEObj.Cantidad)
                    .Parameters.AddWithValue("@Precio", BEObj.Precio)
                    .Parameters.AddWithValue("@SubTotal", BEObj.SubTotal)
                End With
                adaptador.SelectCommand = comando

                BEObj.StatusType = Enumerator.StatusType.NoAction
                Dim dr As MySqlDataReader = comando.ExecuteReader
                dr.Dispose()
                dr.Close()

            End If

        Catch ex As Exception
            ' Throw rethrows with the original stack trace, so the caller gets the database
            ' exception, and the Finally still disposes the connection.
            Throw
        Finally

            Conn.dispose()
        End Try
    End Sub


    ''' <summary>
    ''' The id is matched against IdPedido, so for an order with several lines this returns only the
    ''' first row the reader yields, with no ORDER BY fixing which one. It returns Nothing when no
    ''' row matches or on any exception.
    ''' </summary>
    Function SearchById(id As Long) As detPedidoFood
        Dim Conn = New Conection()
        Try
            Dim adaptador As New MySqlDataAdapter
#Region "QUERY"
            Dim retorno As New detPedidoFood
            Dim Sql As String
            Sql = " SELECT IdDetPedido,IdPedido,IdProducto,IdSucursal,descripcion,cantidad,precio,subtotal,Estado FROM tbldetpedidofood where IdPedido = @id"
#End Region

            Dim comando As New MySqlCommand
            With comando
                .Connection = Conn.conexion
                .CommandText = Sql
                .Parameters.AddWithValue("@id", id)
            End With
            adaptador.SelectCommand = comando
            Dim dr As MySqlDataReader = comando.ExecuteReader
            If dr.Read() Then

                ' IdDetPedido is read without a null check, so a NULL there throws and the method
                ' returns Nothing.
                retorno.IdDetPedido = dr.GetString(0)
                If Not dr.IsDBNull(1) Then retorno.IdPedido = dr.GetInt32(1)
                If Not dr.IsDBNull(2) Then retorno.IdProducto = dr.GetString(2)
                If Not dr.IsDBNull(3) Then retorno.IdSucursal = dr.GetString(3)
                If Not dr.IsDBNull(4) Then retorno.Descripcion = dr.GetString(4)
                If Not dr.IsDBNull(5) Then retorno.Cantidad = dr.GetDecimal(5)
                If Not dr.IsDBNull(6) Then retorno.Precio = dr.GetDecimal(6)
                If Not dr.IsDBNull(7) Then retorno.SubTotal = dr.GetDecimal(7)
                If Not dr.IsDBNull(8) Then retorno.Estado = dr.GetInt32(8)


            Else
                Return Nothing
            End If
            dr.Close()
            Conn.dispose()
            Return retorno
        Catch ex As Exception
            Return Nothing

        Finally
            Conn.dispose()
        End Try
    End Function


    ''' <summary>
    ''' Lists only the active lines (Estado = 1) of order id, adding the timing columns Inicio, Fin,
    ''' Entrega and Comanda that SearchById does not read. An order with no active lines gives an
    ''' empty list and an exception gives Nothing, so callers must tell the two apart.
    ''' </summary>
    Function ListDetPedidoFood(id As Long) As List(Of detPedidoFood)
        Try
            Dim Conn = New Conection()
            Dim adaptador As New MySqlDataAdapter
#Region "QUERY"
            Dim llista As New List(Of detPedidoFood)
            Dim Sql As String
            Sql = " SELECT IdDetPedido,IdPedido,IdProducto,IdSucursal,descripcion,cantidad,precio,subtotal,Estado,Inicio,Fin,Entrega,Comanda FROM tbldetpedidofood where Estado = 1 and IdPedido = @id"
#End Region

            Dim comando As New MySqlCommand
            With comando
                .Connection = Conn.conexion
                .CommandText = Sql
                .Parameters.AddWithValue("@id", id)
            End With
            adaptador.SelectCommand = comando
            Dim dr As MySqlDataReader = comando.ExecuteReader
            ' Each row gets a new detPedidoFood, so list entries never share state, and a NULL
            ' column leaves that property at its default.
            While dr.Read
                Dim retorno As New detPedidoFood

                retorno.IdDetPedido = dr.GetString(0)
                If Not dr.IsDBNull(1) Then retorno.IdPedido = dr.GetInt32(1)
                If Not dr.IsDBNull(2) Then retorno.IdProducto = dr.GetString(2)
                If Not dr.IsDBNull(3) Then retorno.IdSucursal = dr.GetString(3)
                If Not dr.IsDBNull(4) Then retorno.Descripcion = dr.GetString(4)
                If Not dr.IsDBNull(5) Then retorno.Cantidad = dr.GetDecimal(5)
                If Not dr.IsDBNull(6) Then retorno.Precio = dr.GetDecimal(6)
                If Not dr.IsDBNull(7) Then retorno.SubTotal = dr.GetDecimal(7)
                If Not dr.IsDBNull(8) Then retorno.Estado = dr.GetInt32(8)
                If Not dr.IsDBNull(9) Then retorno.Inicio = dr.GetDateTime(9)
                If Not dr.IsDBNull(10) Then retorno.Fin = dr.GetDateTime(10)
                If Not dr.IsDBNull(11) Then retorno.Entrega = dr.GetDateTime(11)
                If Not dr.IsDBNull(12) Then retorno.Comanda = dr.GetInt32(12)

                llista.Add(retorno)
            End While

            dr.Dispose()
            dr.Close()
            Conn.dispose()
            Return llista
        Catch ex As Exception
            Return Nothing

        End Try
    End Function


End Class
