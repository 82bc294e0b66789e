' Handles data access for order headers in tblpedidofood and their line items. Headers are written
' through Save's StatusType dispatch or through the INSERTAR_PEDIDOFOOD procedure, which hands
' back the new IdPedido. Lines go in through INSERTAR_DETPEDIDOFOOD, either as a stored-procedure
' command or as a CALL statement. The read methods map the same seven header columns by position
' into PedidoFood objects, filtered by id, an id list, active status or seller. Each method opens
' its own Conection and disposes it, and writes rethrow errors while reads return Nothing on
' failure.
Imports Entities
Imports MySql.Data.MySqlClient

Public Class DALPedidoFood

    ''' <summary>
    ''' Writes an order header according to BEObj.StatusType; only Add and Update execute. Errors
    ''' reach the caller. StatusType is reset to NoAction before executing, so it reads
    ''' NoAction even after a failed write.
    ''' </summary>
    Sub Save(ByRef BEObj As PedidoFood)
        Dim sql As String = ""
        If BEObj.StatusType = Enumerator.StatusType.Add Then
            ' Inserted headers always get IdTipo 1, Estado 1 and the database's current time in
            ' both Fecha and IdFecha. IdPedido is sent as null and Save never reads an id back, so
            ' InsertPedidoFood is the path that returns one.
            sql = "INSERT INTO tblpedidofood (IdPedido,IdTipo,IdCliente,IdVendedor,Nit,Nombre,Descripcion,Fecha,Monto,Estado,IdUsuario,IdFecha)" _
            & "VALUES(null,1, @IdCliente, @IdVendedor,@Nit, @Nombre, @Descripcion, Now(), @Monto, 1,@IdUsuario,Now() )"
        ElseIf BEObj.StatusType = Enumerator.StatusType.Update Then
            ' Update ignores every field but IdPedido and always sets the header's Estado to 30.
            sql = "Update tblpedidofood set Estado = 30 where IdPedido = @IdPedido"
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
                    .Parameters.AddWithValue("@IdPedido", BEObj.IdPedido)
                End With
                adaptador.SelectCommand = comando

                ' Clearing StatusType before executing also keeps the Add block below from running
                ' after an update.
                BEObj.StatusType = Enumerator.StatusType.NoAction
                Dim dr As MySqlDataReader = comando.ExecuteReader
                dr.Dispose()
                dr.Close()
            End If

            If BEObj.StatusType = Enumerator.StatusType.Add Then
                With comando
                    .Connection = Conn.conexion
                    .CommandText = sql
                    ' Nothing strings become empty strings rather than NULL, while Monto and
                    ' IdCliente are sent as they are.
                    .Parameters.AddWithValue("@Nit", If(BEObj.Nit, ""))
                    .Parameters.AddWithValue("@Nombre", If(BEObj.Nombre, ""))
                    .Parameters.AddWithValue("@Descripcion", If(BEObj.Descripcion, ""))
                    .Parameters.AddWithValue("@Monto", BEObj.Monto)
                    .Parameters.AddWithValue("@IdUsuario", If(BEObj.IdUsuario, ""))
                    .Parameters.AddWithValue("@IdCliente", BEObj.IdCliente)
                    .Parameters.AddWithValue("@IdVendedor", If(BEObj.IdVendedor, ""))
                End With
                adaptador.SelectCommand = comando

                BEObj.StatusType = Enumerator.StatusType.NoAction
                Dim dr As MySqlDataReader = comando.ExecuteReader
                dr.Dispose()
                dr.Close()

            End If

        Catch ex As Exception
            Throw
        Finally

            Conn.dispose()
        End Try
    End Sub


    ''' <summary>
    ''' Inserts the header through INSERTAR_PEDIDOFOOD and writes the id it returns back into
    ''' BEObj.IdPedido. As in Save, errors are rethrown to the caller. No amount is passed, and
    ''' IdTipo is fixed at 1 as in Save.
    ''' </summary>
    Sub InsertPedidoFood(ByRef BEObj As PedidoFood)
        Dim Conn = New Conection()
        Try

            Dim adaptador As New MySqlDataAdapter


            Dim comando As New MySqlCommand()
            comando.Connection = Conn.conexion
            comando.CommandType = CommandType.StoredProcedure
            comando.CommandText = "INSERTAR_PEDIDOFOOD"
            ' Parameters are matched to INSERTAR_PEDIDOFOOD by name, so each name here must equal
            ' the procedure's parameter name.
            comando.Parameters.AddWithValue("_IDPEDIDO", BEObj.IdPedido)
            comando.Parameters.AddWithValue("_NIT", BEObj.Nit)
            comando.Parameters.AddWithValue("_NOMBRE", BEObj.Nombre)
            comando.Parameters.AddWithValue("_DESCRIPCION", BEObj.Descripcion)
            comando.Parameters.AddWithValue("_IDUSUARIO", BEObj.IdUsuario)
            comando.Parameters.AddWithValue("_IDTIPO", 1)
            comando.Parameters.AddWithValue("_IDCLIENTE", BEObj.IdCliente)
            comando.Parameters.AddWithValue("_IDVENDEDOR", BEObj.IdVendedor)

            ' Direction must be set before ExecuteNonQuery. Otherwise the parameter is input only,
            ' and its Value after the call is still the value that was sent in.
            comando.Parameters("_IDPEDIDO").Direction = ParameterDirection.InputOutput
            comando.ExecuteNonQuery()
            BEObj.IdPedido = comando.Parameters("_IDPEDIDO").Value
            ' The connection is closed here on success. The Finally still calls Conn.dispose,
            ' which also covers the path where execution throws.
            comando.Connection.Close()
            comando.Connection.Dispose()


        Catch ex As Exception

            Throw ex

        Finally
            Conn.dispose()
        End Try
    End Sub


    ''' <summary>
    ''' Inserts one line through INSERTAR_DETPEDIDOFOOD with the branch fixed to 'CENTRAL' and
    ''' Estado 1. SubTotal and any line id are not passed, and BEObj is not changed. Its _IDPEDIDO
    ''' is BEObj.IdPedido, the field that InsertPedidoFood fills with the new header id. Errors
    ''' reach the caller.
    ''' </summary>
    Sub InsertDetPedidoFood(ByRef BEObj As detPedidoFood)
        Dim Conn = New Conection()
        Try

            Dim adaptador As New MySqlDataAdapter


            Dim comando As New MySqlCommand()
            comando.Connection = Conn.conexion
            comando.CommandType = CommandType.StoredProcedure
            comando.CommandText = "INSERTAR_DETPEDIDOFOOD"

            ' Parameter names follow the procedure's own, and the order here matches the
            ' positional argument list used by calldetpedidofood.
            comando.Parameters.AddWithValue("_IDPEDIDO", BEObj.IdPedido)
            comando.Parameters.AddWithValue("_IDPRODUCTO", BEObj.IdProducto)
            comando.Parameters.AddWithValue("_CANTIDAD", BEObj.Cantidad)
            comando.Parameters.AddWithValue("_PRECIO", BEObj.Precio)
            comando.Parameters.AddWithValue("_IDSUCURSAL", "CENTRAL")
            comando.Parameters.AddWithValue("_DESCRIPCION", BEObj.Descripcion)
            comando.Parameters.AddWithValue("_ESTADO", 1)


            comando.ExecuteNonQuery()
            comando.Connection.Close()
            comando.Connection.Dispose()


        Catch ex As Exception

            Throw ex

        Finally
            Conn.dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Performs the same insert as InsertDetPedidoFood, but through a CALL statement in the command
    ''' text. Errors reach the caller.
    ''' </summary>
    Sub calldetpedidofood(ByRef idPedidoFood As Long, idProducto As Long, cantidad As Decimal, precio As Decimal, descripcion As String)

        Dim query As String = ""
        ' Arguments are positional, so their order must match the procedure's parameter list.
        ' Branch and Estado are literals, as in InsertDetPedidoFood.
        query = "CALL INSERTAR_DETPEDIDOFOOD(@idPedidoFood,@idProducto,@cantidad,@precio,'CENTRAL',@descripcion,1);"

        Dim Conn = New Conection()
        Dim comando As MySqlCommand

        Try
            Dim adaptador As New MySqlDataAdapter
            comando = New MySqlCommand

            With comando
                .Connection = Conn.conexion
                .CommandText = query
                .Parameters.AddWithValue("@idPedidoFood", idPedidoFood)
                ' The product id is sent as text, so 42 becomes "42", and a Nothing descripcion
                ' becomes an empty string.
                .Parameters.AddWithValue("@idProducto", CStr(idProducto))
                .Parameters.AddWithValue("@cantidad", cantidad)
                .Parameters.AddWithValue("@precio", precio)
                .Parameters.AddWithValue("@descripcion", If(descripcion, ""))
            End With
            adaptador.SelectCommand = comando

            Dim dr As MySqlDataReader = comando.ExecuteReader
            dr.Dispose()
            dr.Close()
        Catch ex As Exception
            Throw
        Finally
            Conn.dispose()
        End Try
    End Sub


    ''' <summary>
    ''' Returns the header whose IdPedido equals id, or Nothing when no row matches or any exception
    ''' occurs. The seller, user and client columns are not read.
    ''' </summary>
    Function SearchById(id As Integer) As PedidoFood
        Dim Conn = New Conection()
        Try
            Dim adaptador As New MySqlDataAdapter
#Region "QUERY"
            Dim retorno As New PedidoFood
            Dim Sql As String
            Sql = " SELECT IdPedido,nit,nombre,descripcion,fecha,monto,Estado FROM tblpedidofood where IdPedido = @id"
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

                ' IdPedido is read without a null check. NULLs in the other columns leave their
                ' properties at the defaults of a new PedidoFood.
                retorno.IdPedido = dr.GetString(0)
                If Not dr.IsDBNull(1) Then retorno.Nit = dr.GetString(1)
                If Not dr.IsDBNull(2) Then retorno.Nombre = dr.GetString(2)
                If Not dr.IsDBNull(3) Then retorno.Descripcion = dr.GetString(3)
                If Not dr.IsDBNull(4) Then retorno.Fecha = dr.GetDateTime(4)
                If Not dr.IsDBNull(5) Then retorno.Monto = dr.GetDecimal(5)
                If Not dr.IsDBNull(6) Then retorno.Estado = dr.GetInt32(6)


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
    ''' Returns the headers whose ids appear in the comma-separated values string, in whatever order
    ''' the database yields them. Unknown ids are simply absent, and any exception gives Nothing.
    ''' </summary>
    Function ListPedidoFood(values As String) As List(Of PedidoFood)
        Try
            Dim Conn = New Conection()
            Dim adaptador As New MySqlDataAdapter
#Region "QUERY"
            Dim llista As New List(Of PedidoFood)
            Dim Sql As String
            ' For example, "12, '15'" splits into "12" and " '15'", which produces the
            ' placeholders @id0,@id1 and the bound values "12" and "15" after spaces and then
            ' single quotes are trimmed. Nothing or an empty string still yields one empty id, so
            ' the IN list is never empty.
            Dim ids As String() = If(values, "").Split(","c)
            Dim nombresParametro As New List(Of String)
            For i As Integer = 0 To ids.Length - 1
                nombresParametro.Add("@id" & i)
            Next
            ' Only placeholder names are concatenated into the SQL, and the ids themselves reach
            ' the server as parameter values.
            Sql = " SELECT IdPedido,nit,nombre,descripcion,fecha,monto,Estado FROM tblpedidofood where idPedido in ( " & String.Join(",", nombresParametro) & ")"
#End Region

            Dim comando As New MySqlCommand
            With comando
                .Connection = Conn.conexion
                .CommandText = Sql
            End With
            For i As Integer = 0 To ids.Length - 1
                comando.Parameters.AddWithValue(nombresParametro(i), ids(i).Trim().Trim("'"c))
            Next
            adaptador.SelectCommand = comando
            Dim dr As MySqlDataReader = comando.ExecuteReader
            While dr.Read
                Dim retorno As New PedidoFood

                retorno.IdPedido = dr.GetString(0)
                If Not dr.IsDBNull(1) Then retorno.Nit = dr.GetString(1)
                If Not dr.IsDBNull(2) Then retorno.Nombre = dr.GetString(2)
                If Not dr.IsDBNull(3) Then retorno.Descripcion = dr.GetString(3)
                If Not dr.IsDBNull(4) Then retorno.Fecha = dr.GetDateTime(4)
                If Not dr.IsDBNull(5) Then retorno.Monto = dr.GetDecimal(5)
                If Not dr.IsDBNull(6) Then retorno.Estado = dr.GetInt32(6)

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


    ''' <summary>
    ''' Lists every active header (Estado = 1) with no other filter. The list is empty when there
    ''' are none, and Nothing is returned on any exception.
    ''' </summary>
    Function ListPedidoFood() As List(Of PedidoFood)
        Try
            Dim Conn = New Conection()
            Dim adaptador As New MySqlDataAdapter
#Region "QUERY"
            Dim llista As New List(Of PedidoFood)
            Dim Sql As String
            Sql = " SELECT IdPedido,nit,nombre,descripcion,fecha,monto,Estado FROM tblpedidofood where Estado = 1"
#End Region

            Dim comando As New MySqlCommand
            With comando
                .Connection = Conn.conexion
                .CommandText = Sql
            End With
            adaptador.SelectCommand = comando
            Dim dr As MySqlDataReader = comando.ExecuteReader
            While dr.Read
                Dim retorno As New PedidoFood

                retorno.IdPedido = dr.GetString(0)
                If Not dr.IsDBNull(1) Then retorno.Nit = dr.GetString(1)
                If Not dr.IsDBNull(2) Then retorno.Nombre = dr.GetString(2)
                If Not dr.IsDBNull(3) Then retorno.Descripcion = dr.GetString(3)
                If Not dr.IsDBNull(4) Then retorno.Fecha = dr.GetDateTime(4)
                If Not dr.IsDBNull(5) Then retorno.Monto = dr.GetDecimal(5)
                If Not dr.IsDBNull(6) Then retorno.Estado = dr.GetInt32(6)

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

    ''' <summary>
    ''' idUsuario is compared with IdVendedor, not IdUsuario, so this lists the active headers where
    ''' that user is the seller. A Nothing argument is sent as an empty string.
    ''' </summary>
    Function ListPedidoFoodByIdUsuario(idUsuario As String) As List(Of PedidoFood)
        Try
            Dim Conn = New Conection()
            Dim adaptador As New MySqlDataAdapter
#Region "QUERY"
            Dim llista As New List(Of PedidoFood)
            Dim Sql As String
            Sql = " SELECT IdPedido,nit,nombre,descripcion,fecha,monto,Estado,IdVendedor,IdUsuario FROM tblpedidofood where Estado = 1 and IdVendedor = @idUsuario"
#End Region

            Dim comando As New MySqlCommand
            With comando
                .Connection = Conn.conexion
                .CommandText = Sql
                .Parameters.AddWithValue("@idUsuario", If(idUsuario, ""))
            End With
            adaptador.SelectCommand = comando
            Dim dr As MySqlDataReader = comando.ExecuteReader
            While dr.Read
                Dim retorno As New PedidoFood

                retorno.IdPedido = dr.GetString(0)
                If Not dr.IsDBNull(1) Then retorno.Nit = dr.GetString(1)
                If Not dr.IsDBNull(2) Then retorno.Nombre = dr.GetString(2)
                If Not dr.IsDBNull(3) Then retorno.Descripcion = dr.GetString(3)
                If Not dr.IsDBNull(4) Then retorno.Fecha = dr.GetDateTime(4)
                If Not dr.IsDBNull(5) Then retorno.Monto = dr.GetDecimal(5)
                If Not dr.IsDBNull(6) Then retorno.Estado = dr.GetInt32(6)
                ' Only this list fills IdVendedor and IdUsuario, and the other reads leave them at
                ' their defaults.
                If Not dr.IsDBNull(7) Then retorno.IdVendedor = dr.GetString(7)
                If Not dr.IsDBNull(8) Then retorno.IdUsuario = dr.GetString(8)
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


    ''' <summary>
    ''' Returns the highest IdPedido in tblpedidofood, or 0 on failure, because Return Nothing in a
    ''' Long function yields 0.
    ''' </summary>
    Function FindMaxId() As Long
        Dim Conn = New Conection()
        Try
            Dim adaptador As New MySqlDataAdapter
#Region "QUERY"
            Dim Sql As String
            Sql = " SELECT max(IdPedido) FROM tblpedidofood "
#End Region

            Dim comando As New MySqlCommand
            With comando
                .Connection = Conn.conexion
                .CommandText = Sql
            End With
            adaptador.SelectCommand = comando
            Dim retorno As Long = 0
            Dim dr As MySqlDataReader = comando.ExecuteReader
            If dr.Read() Then
                ' MAX over the table always returns one row. On an empty table its value is NULL,
                ' so GetInt32 throws and the Catch turns that into 0.
                retorno = dr.GetInt32(0)

            Else
                Return retorno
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


End Class
