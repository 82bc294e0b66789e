Imports MySql.Data
Imports MySql.Data.MySqlClient
Imports System.Text
Imports Entities

''' <summary>
''' Data access for rows of tblpedidosmobil. Each public method creates its own Conection, runs one
''' statement or stored procedure, and then disposes it, so no state is kept between calls. Writes
''' choose their statement from the PedidoMovil StatusType. Reads copy columns into PedidoMovil by
''' fixed ordinal position.
''' </summary>
Public Class DALPedidoMovil
#Region "Public Methods"

    ''' <summary>
    ''' Writes one PedidoMovil according to its StatusType. Create inserts a new row with bound
    ''' parameters. Update rewrites the amounts, delivery time and coordinates of the row whose
    ''' IdPedido matches, and always sets Estado to 30. Exceptions are rethrown after cleanup.
    ''' objParametro only supplies IdUsuario, for the insert.
    ''' </summary>
    Public Sub Save(ByRef BEObj As PedidoMovil, ByRef objParametro As ParametroMobil)

        Dim StrSql As String = ""

        ' Only the SQL text is chosen here. Which block below actually runs is decided again from
        ' StatusType once the command exists.
        If BEObj.StatusType = Enumerator.StatusType.Create Then
            ' IdPedido is given NULL and IdFecha the server's now(), so neither comes from BEObj.
            ' The key the database assigns is not read back here. SaveProcedure returns it through
            ' _IDPEDIDO.
            StrSql = "INSERT INTO tblpedidosmobil (IdPedido,IdAlmacen,IdCliente,IdVendedor,IdSucursal," &
            "Nit,Nombre,fecha,NroDoc,Monto,Latitud,Longitud,Estado,IdUsuario,IdFecha,IdFactura,IdDosificacion,Tipo,Anticipo,Descuento,Saldo,IdMotivo,Descripcion,FecEnt,IdTipoVenta,Costo,Volumen,Peso,Bulto)" &
            "VALUES(null,@IdAlmacen,@IdCliente,@IdVendedor,@IdSucursal,@Nit,@Nombre,@fecha,@NroDoc,@Monto,@Latitud,@Longitud,@Estado,@IdUsuario,now(),@IdFactura,@IdDosificacion,@Tipo,@Anticipo,@Descuento,@Saldo,@IdMotivo,@Descripcion,@FecEnt,@IdTipoVenta,@Costo,@Volumen,@Peso,@Bulto )"

        ElseIf BEObj.StatusType = Enumerator.StatusType.Update Then

            ' String.Format fills these placeholders below. {0} to {2} go in unquoted as numbers
            ' and {3} to {5} go inside quotes. The row's IdPedido is appended directly in its
            ' string form.
            StrSql = "Update tblpedidosmobil set Estado = 30, " &
            "Monto= {0},Saldo = {1},Descuento = {2},Entregado = '{3}',Latitud = '{4}',Longitud = '{5}' " &
            " where IdPedido =" & BEObj.IdPedido

        ElseIf BEObj.StatusType = Enumerator.StatusType.Delete Then
            StrSql = "DELETE FROM Sale.PsOrder WHERE Id = @Id"
        End If

        ' The command in whichever branch runs takes its connection from conx.conexion, and
        ' conx.dispose in Finally ends it.
        Dim conx As Conection = New Conection()

        Dim readerT As MySqlDataReader

        'abrimos la conexio
        Try
            Dim dad As MySqlDataAdapter = New MySqlDataAdapter()
            Dim cmd As MySqlCommand = New MySqlCommand()


            ' Amounts are turned into text and any comma becomes a dot. For example, a Monto of
            ' 12.5 printed as "12,5" under a comma-decimal culture becomes 12.5 in the SQL. Under
            ' a dot culture the text passes through unchanged.
            If BEObj.StatusType = Enumerator.StatusType.Update Then
                ' Latitud and Longitud go inside the quoted '{4}' and '{5}', so they are escaped
                ' with MySqlHelper.EscapeString after Nothing is replaced by an empty string.
                ' Entregado is formatted as yyyy/MM/dd HH:mm, which drops seconds.
                Dim sql As String = String.Format(StrSql,
                                                  Replace(BEObj.Monto, ",", "."),
                                                  Replace(BEObj.Saldo, ",", "."),
                                                  Replace(BEObj.Descuento, ",", "."),
                                                  Format(BEObj.Entregado, "yyyy/MM/dd HH:mm"),
                                                  MySqlHelper.EscapeString(If(BEObj.latitud, "")),
                                                  MySqlHelper.EscapeString(If(BEObj.longitud, ""))
                                                 )

                cmd.Connection = conx.conexion
                cmd.CommandText = sql
                dad.SelectCommand = cmd
                ' StatusType is cleared before the command runs, so the Create block below cannot
                ' also fire for this object. It stays None even if ExecuteReader throws.
                BEObj.StatusType = Enumerator.StatusType.None
                ' The UPDATE runs through ExecuteReader. The reader yields no rows and is only
                ' disposed in Finally.
                readerT = cmd.ExecuteReader()
            End If

            'solo para pedidos nuevos
            If BEObj.StatusType = Enumerator.StatusType.Create Then


                'estado = 1 ok - 2 anulado session
                cmd.Parameters.AddWithValue("@IdAlmacen", BEObj.IdAlmacen)
                cmd.Parameters.AddWithValue("@IdCliente", BEObj.IdCliente)
                cmd.Parameters.AddWithValue("@IdVendedor", BEObj.IdVendedor)
                cmd.Parameters.AddWithValue("@IdSucursal", BEObj.IdSucursal)
                ' String fields that are Nothing are bound as empty strings, so this path never
                ' writes NULL into Nit, Nombre, Latitud, Longitud or Descripcion.
                cmd.Parameters.AddWithValue("@Nit", If(BEObj.Nit, ""))
                cmd.Parameters.AddWithValue("@Nombre", If(BEObj.nombre, ""))
                ' Dates are bound as text in yyyy/MM/dd HH:mm form, so seconds and fractions are
                ' lost. FecEnt below is treated the same way.
                cmd.Parameters.AddWithValue("@fecha", Format(BEObj.fecha, "yyyy/MM/dd HH:mm"))
                cmd.Parameters.AddWithValue("@NroDoc", BEObj.NroDoc)
                ' Numeric values are bound as strings after the same comma-to-dot swap as the
                ' Update path. This gives the server dot decimals whatever the client culture.
                cmd.Parameters.AddWithValue("@Monto", Replace(BEObj.Monto, ",", "."))
                cmd.Parameters.AddWithValue("@Latitud", If(BEObj.latitud, ""))
                cmd.Parameters.AddWithValue("@Longitud", If(BEObj.longitud, ""))
                cmd.Parameters.AddWithValue("@Estado", BEObj.estado)
                cmd.Parameters.AddWithValue("@IdUsuario", objParametro.IdUsuario) 'reservado 1 disponible para hora local
                cmd.Parameters.AddWithValue("@IdFactura", BEObj.IdFactura)
                cmd.Parameters.AddWithValue("@IdDosificacion", BEObj.IdDosificacion)
                cmd.Parameters.AddWithValue("@Tipo", BEObj.tipo)
                cmd.Parameters.AddWithValue("@Anticipo", Replace(BEObj.Anticipo, ",", "."))
                cmd.Parameters.AddWithValue("@Descuento", Replace(BEObj.Descuento, ",", "."))
                cmd.Parameters.AddWithValue("@Saldo", Replace(BEObj.Saldo, ",", "."))
                ' An IdMotivo of zero or less is stored as NULL. IIf evaluates both branches,
                ' which has no effect here because neither branch has side effects.
                cmd.Parameters.AddWithValue("@IdMotivo", IIf(BEObj.IdMotivo > 0, BEObj.IdMotivo, DBNull.Value))
                cmd.Parameters.AddWithValue("@Descripcion", If(BEObj.Descripcion, ""))
                cmd.Parameters.AddWithValue("@FecEnt", Format(BEObj.FecEnt, "yyyy/MM/dd HH:mm"))
                cmd.Parameters.AddWithValue("@IdTipoVenta", BEObj.IdTipoVenta)
                cmd.Parameters.AddWithValue("@Costo", Replace(BEObj.Costo, ",", "."))
                cmd.Parameters.AddWithValue("@Volumen", Replace(BEObj.Volumen, ",", "."))
                cmd.Parameters.AddWithValue("@Peso", Replace(BEObj.Peso, ",", "."))
                cmd.Parameters.AddWithValue("@Bulto", Replace(BEObj.Bulto, ",", "."))

                cmd.Connection = conx.conexion
                ' StrSql is the INSERT text chosen above. All parameters are added before the text
                ' and connection are attached and the command executes.
                cmd.CommandText = StrSql
                dad.SelectCommand = cmd
                readerT = cmd.ExecuteReader()
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' readerT starts as Nothing and is only set when one of the two branches executed.
            ' This guard covers the other statuses and any failure before execution.
            If readerT IsNot Nothing Then
                readerT.Dispose()
                readerT.Close()
            End If
            ' conx.dispose runs on every exit, including after a rethrown exception.
            conx.dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Inserts through the INSERTAR_PEDIDOMOBIL stored procedure and copies the id it returns into
    ''' BEObj.IdPedido. Unlike Save, values are bound as they are, without comma-to-dot or
    ''' empty-string normalisation. It also sends IdEnvio and IdTipoNota, which Save does not.
    ''' </summary>
    Public Sub SaveProcedure(ByRef BEObj As PedidoMovil, ByRef objParametro As ParametroMobil)
        Dim conx As Conection = New Conection()
        Dim cmd As MySqlCommand = New MySqlCommand()
        Try
            Dim dad As MySqlDataAdapter = New MySqlDataAdapter()
            cmd.Connection = conx.conexion
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "INSERTAR_PEDIDOMOBIL"
            ' _IDPEDIDO is sent as 0 and made InputOutput below, so the procedure can hand the new
            ' id back in the same parameter.
            cmd.Parameters.AddWithValue("_IDPEDIDO", 0)
            cmd.Parameters.AddWithValue("_NIT", BEObj.Nit)
            cmd.Parameters.AddWithValue("_NOMBRE", BEObj.nombre)
            cmd.Parameters.AddWithValue("_IDUSUARIO", objParametro.IdUsuario)
            cmd.Parameters.AddWithValue("_IDCLIENTE", BEObj.IdCliente)
            cmd.Parameters.AddWithValue("_IDVENDEDOR", BEObj.IdVendedor)
            ' fecha and FecEnt are bound as DateTime values here, so seconds are kept, unlike the
            ' text formatting in Save.
            cmd.Parameters.AddWithValue("_FECHA", BEObj.fecha)
            cmd.Parameters.AddWithValue("_IDENVIO", BEObj.IdEnvio)
            cmd.Parameters.AddWithValue("_DESCRIPCION", BEObj.Descripcion)
            cmd.Parameters.AddWithValue("_IDALMACEN", BEObj.IdAlmacen)
            cmd.Parameters.AddWithValue("_FECENT", BEObj.FecEnt)
            cmd.Parameters.AddWithValue("_IDTIPOVENTA", BEObj.IdTipoVenta)
            cmd.Parameters.AddWithValue("_DESCUENTO", BEObj.Descuento)
            cmd.Parameters.AddWithValue("_ANTICIPO", BEObj.Anticipo)
            cmd.Parameters.AddWithValue("_NRODOC", BEObj.NroDoc)
            cmd.Parameters.AddWithValue("_LATITUD", BEObj.latitud)
            cmd.Parameters.AddWithValue("_LONGITUD", BEObj.longitud)
            cmd.Parameters.AddWithValue("_ESTADO", BEObj.estado)
            cmd.Parameters.AddWithValue("_IDFACTURA", BEObj.IdFactura)
            cmd.Parameters.AddWithValue("_IDDOSIFICACION", BEObj.IdDosificacion)
            cmd.Parameters.AddWithValue("_IDMOTIVO", BEObj.IdMotivo)
            cmd.Parameters.AddWithValue("_TIPO", BEObj.tipo)
            cmd.Parameters.AddWithValue("_TIPONOTA", BEObj.IdTipoNota)
            ' The direction has to be set before ExecuteNonQuery. Without it, the Value read
            ' afterwards would just be the 0 that was sent.
            cmd.Parameters("_IDPEDIDO").Direction = ParameterDirection.InputOutput

            cmd.ExecuteNonQuery()



            ' The output Value arrives as Object and is converted implicitly to the type of
            ' IdPedido. BEObj is a reference type, so the caller sees the new id on the same
            ' object.
            BEObj.IdPedido = cmd.Parameters("_IDPEDIDO").Value

        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed and disposed through cmd.Connection, and then conx.dispose
            ' is called too, on success and on error alike.
            cmd.Connection.Close()
            cmd.Connection.Dispose()
            conx.dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Sets IdFactura and IdDosificacion on the row whose IdPedido equals BEObj.IdPedidoServer, not
    ''' BEObj.IdPedido. Nothing is sent unless StatusType is Update, and after a call that sends it
    ''' the status is None.
    ''' </summary>
    Public Sub UpdateOnlyPedido(ByRef BEObj As PedidoMovil)

        Dim StrSql As String = ""
        ' Both ids go in unquoted through String.Format. For example, IdFactura 15, IdDosificacion
        ' 3 and IdPedidoServer 40 give "set IdFactura = 15, IdDosificacion = 3 where IdPedido
        ' =40".
        StrSql = "Update tblpedidosmobil set IdFactura =  {0}, " &
               "IdDosificacion = {1} where IdPedido =" & BEObj.IdPedidoServer
        Dim conx As Conection = New Conection()


        'abrimos la conexio
        Try
            Dim dad As MySqlDataAdapter = New MySqlDataAdapter()
            Dim cmd As MySqlCommand = New MySqlCommand()
            If BEObj.StatusType = Enumerator.StatusType.Update Then
                Dim sql As String = String.Format(StrSql, BEObj.IdFactura, BEObj.IdDosificacion)

                cmd.Connection = conx.conexion
                cmd.CommandText = sql
                dad.SelectCommand = cmd

                ' Clearing the status before execution means a second call with the same object
                ' sends nothing.
                BEObj.StatusType = Enumerator.StatusType.None
                ' The UPDATE runs through ExecuteReader and its empty reader is released
                ' immediately, inside the same branch.
                Dim readerT As MySqlDataReader = cmd.ExecuteReader()
                readerT.Dispose()
                readerT.Close()
            End If
        Catch ex As Exception
            Throw ex
        Finally
            conx.dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Calls INSERTAR_FACPUNTOPEDIDOMOBILDESDE as a text CALL statement built with String.Format.
    ''' The arguments are the server-side order id, the user and seller from BEObjUser, the control
    ''' code, the Imei and the invoice id. Their order must match the procedure's parameter list.
    ''' </summary>
    Public Sub InsertFactura(ByRef BEObj As PedidoMovil, ByRef BEObjUser As ParametroMobil)

        Dim StrSql As String = ""

        ' {0} and {5} are unquoted numbers. {1} to {4} are wrapped in quotes, so IdUsuario and
        ' IdVendedor reach the procedure as string literals that the server converts.
        StrSql = "CALL INSERTAR_FACPUNTOPEDIDOMOBILDESDE({0},'{1}','{2}','{3}','{4}',{5})"

        Dim conx As Conection = New Conection()

        Dim read As MySqlDataReader

        'abrimos la conexio
        Try
            Dim dad As MySqlDataAdapter = New MySqlDataAdapter()
            Dim cmd As MySqlCommand = New MySqlCommand()


            ' ControlCode and Imei are the free-text values, so only they are escaped, after
            ' Nothing is replaced by an empty string. IdPedidoServer, IdUsuario, IdVendedor and
            ' IdFactura go in as their string form.
            Dim sql As String = String.Format(StrSql, BEObj.IdPedidoServer, BEObjUser.IdUsuario,
                                              MySqlHelper.EscapeString(If(BEObj.ControlCode, "")), BEObjUser.IdVendedor,
                                              MySqlHelper.EscapeString(If(BEObjUser.Imei, "")),
                                              BEObj.IdFactura)

            cmd.Connection = conx.conexion
            cmd.CommandText = sql
            dad.SelectCommand = cmd
            ' Any rows the procedure returns are not read. The reader is only closed in Finally.
            read = cmd.ExecuteReader()

        Catch ex As Exception
            Throw ex
        Finally
            If read IsNot Nothing Then
                read.Dispose()
                read.Close()
            End If
            conx.dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Lists orders whose fecha lies between initDate and finalDate, both ends included as with SQL
    ''' BETWEEN. The list can be narrowed to comma-separated seller ids and estado values, and rows
    ''' with estado 0 are always left out in this overload. It returns an empty list when nothing
    ''' matches and Nothing when anything throws, including reading Length on a Nothing argument.
    ''' </summary>
    Public Function ListPedidoMobil(vendedoresIds As String, initDate As String, finalDate As String, estados As String) As List(Of PedidoMovil)
        Try
            Dim conx As Conection = New Conection()
            Dim dad As MySqlDataAdapter = New MySqlDataAdapter()
            Dim SqlStr As String
            Dim rows As New List(Of PedidoMovil)
            Dim sqlEstados As String = ""
            Dim oCmd As MySqlCommand = New MySqlCommand()

            Dim sqlVenIds As String = ""
            ' An empty string skips the filter altogether rather than matching nothing. For
            ' example, "4,9" adds "and IdVendedor in (@ven0,@ven1)".
            If vendedoresIds.Length > 0 Then
                sqlVenIds = "and IdVendedor in (" & AddInParameters(oCmd, "ven", vendedoresIds) & ")"
            End If
            ' The different prefixes, ven and est, keep the generated parameter names from
            ' colliding on the same command.
            If estados.Length > 0 Then
                sqlEstados = "and Estado in (" & AddInParameters(oCmd, "est", estados) & ")"
            End If

            ' Each optional fragment starts with "and" and the base text ends with a space, so the
            ' fragments can be appended directly. The date bounds are bound as strings and
            ' compared by the server.
            SqlStr = " SELECT IdPedido,IdSucursal,IdAlmacen,IdVendedor,IdCliente,IdFactura,IdDosificacion,Tipo,Nit,Nombre,fecha,NroDoc,Monto,Anticipo,Descuento,Saldo,Latitud,Longitud,Estado,IdMotivo,Descripcion,FecEnt" &
            " FROM tblpedidosmobil where estado <> 0 and fecha between @initDate and @finalDate " & sqlVenIds & sqlEstados
            oCmd.Connection = conx.conexion
            oCmd.CommandText = SqlStr
            oCmd.Parameters.AddWithValue("@initDate", initDate)
            oCmd.Parameters.AddWithValue("@finalDate", finalDate)
            dad.SelectCommand = oCmd
            Dim reader As MySqlDataReader = oCmd.ExecuteReader()

            ' Columns are read by ordinal, so these indexes must follow the SELECT list exactly.
            ' Inserting a column into the list shifts every later index. Null columns leave the
            ' PedidoMovil defaults in place, while IdPedido is read with no null check.
            While reader.Read()
                Dim oE As PedidoMovil = New PedidoMovil()
                oE.IdPedido = reader.GetString(0)
                If Not reader.IsDBNull(1) Then oE.IdSucursal = reader.GetString(1)
                If Not reader.IsDBNull(2) Then oE.IdAlmacen = reader.GetString(2)
                If Not reader.IsDBNull(3) Then oE.IdVendedor = reader.GetString(3)
                If Not reader.IsDBNull(4) Then oE.IdCliente = reader.GetString(4)
                If Not reader.IsDBNull(5) Then oE.IdFactura = reader.GetInt64(5)
                If Not reader.IsDBNull(6) Then oE.IdDosificacion = reader.GetInt64(6)
                If Not reader.IsDBNull(7) Then oE.tipo = reader.GetInt64(7)
                If Not reader.IsDBNull(8) Then oE.Nit = reader.GetString(8)
                If Not reader.IsDBNull(9) Then oE.nombre = reader.GetString(9)
                If Not reader.IsDBNull(10) Then oE.fecha = reader.GetDateTime(10)
                If Not reader.IsDBNull(11) Then oE.NroDoc = reader.GetInt64(11)
                ' Each typed getter must suit its column type. Monto, Anticipo and Saldo are read
                ' as Double, while Descuento is read as Decimal. A mismatch throws, and the Catch
                ' then returns Nothing for the whole call instead of a partial list.
                If Not reader.IsDBNull(12) Then oE.Monto = reader.GetDouble(12)
                If Not reader.IsDBNull(13) Then oE.Anticipo = reader.GetDouble(13)
                If Not reader.IsDBNull(14) Then oE.Descuento = reader.GetDecimal(14)
                If Not reader.IsDBNull(15) Then oE.Saldo = reader.GetDouble(15)
                If Not reader.IsDBNull(16) Then oE.latitud = reader.GetString(16)
                If Not reader.IsDBNull(17) Then oE.longitud = reader.GetString(17)
                If Not reader.IsDBNull(18) Then oE.estado = reader.GetInt64(18)
                If Not reader.IsDBNull(19) Then oE.IdMotivo = reader.GetInt64(19)
                If Not reader.IsDBNull(20) Then oE.Descripcion = reader.GetString(20)
                If Not reader.IsDBNull(21) Then oE.FecEnt = reader.GetDateTime(21)


                rows.Add(oE)
            End While
            ' The reader is closed before the connection is disposed, since the connection stays
            ' busy with an open reader.
            reader.Close()
            conx.dispose()
            Return rows
        Catch
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Works like the four-argument overload but has no estado filter and does not exclude estado
    ''' 0. Every row in the date range, and in the seller list if one is given, is returned.
    ''' </summary>
    Public Function ListPedidoMobil(vendedoresIds As String, initDate As String, finalDate As String) As List(Of PedidoMovil)
        Try
            Dim conx As Conection = New Conection()
            Dim dad As MySqlDataAdapter = New MySqlDataAdapter()
            Dim SqlStr As String
            Dim rows As New List(Of PedidoMovil)
            Dim oCmd As MySqlCommand = New MySqlCommand()
            Dim sqlVenIds As String = ""
            If vendedoresIds.Length > 0 Then
                sqlVenIds = "and IdVendedor in (" & AddInParameters(oCmd, "ven", vendedoresIds) & ")"
            End If

            SqlStr = " SELECT IdPedido,IdSucursal,IdAlmacen,IdVendedor,IdCliente,IdFactura,IdDosificacion,Tipo,Nit,Nombre,fecha,NroDoc,Monto,Anticipo,Descuento,Saldo,Latitud,Longitud,Estado,IdMotivo,Descripcion,FecEnt" &
            " FROM tblpedidosmobil where fecha between @initDate and @finalDate " & sqlVenIds
            oCmd.Connection = conx.conexion
            oCmd.CommandText = SqlStr
            oCmd.Parameters.AddWithValue("@initDate", initDate)
            oCmd.Parameters.AddWithValue("@finalDate", finalDate)
            dad.SelectCommand = oCmd
            Dim reader As MySqlDataReader = oCmd.ExecuteReader()

            While reader.Read()
                Dim oE As PedidoMovil = New PedidoMovil()
                oE.IdPedido = reader.GetString(0)
                If Not reader.IsDBNull(1) Then oE.IdSucursal = reader.GetString(1)
                If Not reader.IsDBNull(2) Then oE.IdAlmacen = reader.GetString(2)
                If Not reader.IsDBNull(3) Then oE.IdVendedor = reader.GetString(3)
                If Not reader.IsDBNull(4) Then oE.IdCliente = reader.GetString(4)
                If Not reader.IsDBNull(5) Then oE.IdFactura = reader.GetInt64(5)
                If Not reader.IsDBNull(6) Then oE.IdDosificacion = reader.GetInt64(6)
                If Not reader.IsDBNull(7) Then oE.tipo = reader.GetInt64(7)
                If Not reader.IsDBNull(8) Then oE.Nit = reader.GetString(8)
                If Not reader.IsDBNull(9) Then oE.nombre = reader.GetString(9)
                If Not reader.IsDBNull(10) Then oE.fecha = reader.GetDateTime(10)
                If Not reader.IsDBNull(11) Then oE.NroDoc = reader.GetInt64(11)
                If Not reader.IsDBNull(12) Then oE.Monto = reader.GetDouble(12)
                If Not reader.IsDBNull(13) Then oE.Anticipo = reader.GetDouble(13)
                If Not reader.IsDBNull(14) Then oE.Descuento = reader.GetDecimal(14)
                If Not reader.IsDBNull(15) Then oE.Saldo = reader.GetDouble(15)
                If Not reader.IsDBNull(16) Then oE.latitud = reader.GetString(16)
                If Not reader.IsDBNull(17) Then oE.longitud = reader.GetString(17)
                If Not reader.IsDBNull(18) Then oE.estado = reader.GetInt64(18)
                If Not reader.IsDBNull(19) Then oE.IdMotivo = reader.GetInt64(19)
                If Not reader.IsDBNull(20) Then oE.Descripcion = reader.GetString(20)
                If Not reader.IsDBNull(21) Then oE.FecEnt = reader.GetDateTime(21)


                rows.Add(oE)
            End While
            reader.Close()
            conx.dispose()
            Return rows
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists estado 32 orders in the date range. The ids in vendedoresIds are matched against
    ''' IdEnvio, not IdVendedor. IdEnvio, Peso and Bulto are added to the columns read, so indexes
    ''' from 20 onward differ from ListPedidoMobil.
    ''' </summary>
    Public Function ListPedidoMobilByTransportista(vendedoresIds As String, initDate As String, finalDate As String) As List(Of PedidoMovil)
        Try
            Dim conx As Conection = New Conection()
            Dim dad As MySqlDataAdapter = New MySqlDataAdapter()
            Dim SqlStr As String
            Dim rows As New List(Of PedidoMovil)
            Dim oCmd As MySqlCommand = New MySqlCommand()
            Dim sqlVenIds As String = ""
            If vendedoresIds.Length > 0 Then
                ' Parameters are named @env0, @env1 and so on, in the order the ids appear in the
                ' string.
                sqlVenIds = " and IdEnvio in (" & AddInParameters(oCmd, "env", vendedoresIds) & ")"
            End If

            SqlStr = " SELECT IdPedido,IdSucursal,IdAlmacen,IdVendedor,IdCliente,IdFactura,IdDosificacion,Tipo,Nit,Nombre,fecha,NroDoc,Monto,Anticipo,Descuento,Saldo,Latitud,Longitud,Estado,IdMotivo,IdEnvio,Descripcion,FecEnt,peso,bulto" &
            " FROM tblpedidosmobil where estado = 32 and fecha between @initDate and @finalDate " & sqlVenIds
            oCmd.Connection = conx.conexion
            oCmd.CommandText = SqlStr
            oCmd.Parameters.AddWithValue("@initDate", initDate)
            oCmd.Parameters.AddWithValue("@finalDate", finalDate)
            dad.SelectCommand = oCmd
            Dim reader As MySqlDataReader = oCmd.ExecuteReader()

            While reader.Read()
                Dim oE As PedidoMovil = New PedidoMovil()
                ' The indexes match ListPedidoMobil up to IdMotivo at 19.
                oE.IdPedido = reader.GetString(0)
                If Not reader.IsDBNull(1) Then oE.IdSucursal = reader.GetString(1)
                If Not reader.IsDBNull(2) Then oE.IdAlmacen = reader.GetString(2)
                If Not reader.IsDBNull(3) Then oE.IdVendedor = reader.GetString(3)
                If Not reader.IsDBNull(4) Then oE.IdCliente = reader.GetString(4)
                If Not reader.IsDBNull(5) Then oE.IdFactura = reader.GetInt64(5)
                If Not reader.IsDBNull(6) Then oE.IdDosificacion = reader.GetInt64(6)
                If Not reader.IsDBNull(7) Then oE.tipo = reader.GetInt64(7)
                If Not reader.IsDBNull(8) Then oE.Nit = reader.GetString(8)
                If Not reader.IsDBNull(9) Then oE.nombre = reader.GetString(9)
                If Not reader.IsDBNull(10) Then oE.fecha = reader.GetDateTime(10)
                If Not reader.IsDBNull(11) Then oE.NroDoc = reader.GetInt64(11)
                If Not reader.IsDBNull(12) Then oE.Monto = reader.GetDouble(12)
                If Not reader.IsDBNull(13) Then oE.Anticipo = reader.GetDouble(13)
                If Not reader.IsDBNull(14) Then oE.Descuento = reader.GetDecimal(14)
                If Not reader.IsDBNull(15) Then oE.Saldo = reader.GetDouble(15)
                If Not reader.IsDBNull(16) Then oE.latitud = reader.GetString(16)
                If Not reader.IsDBNull(17) Then oE.longitud = reader.GetString(17)
                If Not reader.IsDBNull(18) Then oE.estado = reader.GetInt64(18)
                If Not reader.IsDBNull(19) Then oE.IdMotivo = reader.GetInt64(19)
                ' IdEnvio sits at 20, which pushes Descripcion and FecEnt to 21 and 22. Peso and
                ' Bulto follow as Decimal at 23 and 24.
                If Not reader.IsDBNull(20) Then oE.IdEnvio = reader.GetString(20)
                If Not reader.IsDBNull(21) Then oE.Descripcion = reader.GetString(21)
                If Not reader.IsDBNull(22) Then oE.FecEnt = reader.GetDateTime(22)
                If Not reader.IsDBNull(23) Then oE.Peso = reader.GetDecimal(23)
                If Not reader.IsDBNull(24) Then oE.Bulto = reader.GetDecimal(24)


                rows.Add(oE)
            End While
            reader.Close()
            conx.dispose()
            Return rows
        Catch
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns every estado 32 order of one IdVendedor, with no date limit. IdEntrega is also read,
    ''' so Descripcion through Bulto sit at indexes 22 to 25.
    ''' </summary>
    Public Function ListByUser(id As String) As List(Of PedidoMovil)
        Try
            Dim conx As Conection = New Conection()
            Dim dad As MySqlDataAdapter = New MySqlDataAdapter()
            Dim SqlStr As String
            Dim rows As New List(Of PedidoMovil)
            'es ponderado y equivalente
            SqlStr = " SELECT  IdPedido,IdSucursal,IdAlmacen,IdVendedor,IdCliente,IdFactura,IdDosificacion,Tipo,Nit,Nombre,fecha,NroDoc,Monto,Anticipo,Descuento,Saldo,Latitud,Longitud,Estado,IdMotivo,IdEnvio,IdEntrega,Descripcion,FecEnt,peso,bulto" &
            " FROM tblpedidosmobil where Estado = 32 and IdVendedor = @id"
            Dim oCmd As MySqlCommand = New MySqlCommand()
            oCmd.Connection = conx.conexion
            oCmd.CommandText = SqlStr
            oCmd.Parameters.AddWithValue("@id", id)
            dad.SelectCommand = oCmd
            Dim reader As MySqlDataReader = oCmd.ExecuteReader()
            While reader.Read()
                Dim oE As PedidoMovil = New PedidoMovil()
                ' Only IdPedido is assumed non-null. Every other column keeps the PedidoMovil
                ' default when it is NULL.
                oE.IdPedido = reader.GetString(0)
                If Not reader.IsDBNull(1) Then oE.IdSucursal = reader.GetString(1)
                If Not reader.IsDBNull(2) Then oE.IdAlmacen = reader.GetString(2)
                If Not reader.IsDBNull(3) Then oE.IdVendedor = reader.GetString(3)
                If Not reader.IsDBNull(4) Then oE.IdCliente = reader.GetString(4)
                If Not reader.IsDBNull(5) Then oE.IdFactura = reader.GetInt64(5)
                If Not reader.IsDBNull(6) Then oE.IdDosificacion = reader.GetInt64(6)
                If Not reader.IsDBNull(7) Then oE.tipo = reader.GetInt64(7)
                If Not reader.IsDBNull(8) Then oE.Nit = reader.GetString(8)
                If Not reader.IsDBNull(9) Then oE.nombre = reader.GetString(9)
                If Not reader.IsDBNull(10) Then oE.fecha = reader.GetDateTime(10)
                If Not reader.IsDBNull(11) Then oE.NroDoc = reader.GetInt64(11)
                If Not reader.IsDBNull(12) Then oE.Monto = reader.GetDouble(12)
                If Not reader.IsDBNull(13) Then oE.Anticipo = reader.GetDouble(13)
                If Not reader.IsDBNull(14) Then oE.Descuento = reader.GetDecimal(14)
                If Not reader.IsDBNull(15) Then oE.Saldo = reader.GetDouble(15)
                If Not reader.IsDBNull(16) Then oE.latitud = reader.GetString(16)
                If Not reader.IsDBNull(17) Then oE.longitud = reader.GetString(17)
                If Not reader.IsDBNull(18) Then oE.estado = reader.GetInt64(18)
                If Not reader.IsDBNull(19) Then oE.IdMotivo = reader.GetInt64(19)
                If Not reader.IsDBNull(20) Then oE.IdEnvio = reader.GetString(20)
                If Not reader.IsDBNull(21) Then oE.IdEntrega = reader.GetString(21)
                If Not reader.IsDBNull(22) Then oE.Descripcion = reader.GetString(22)
                If Not reader.IsDBNull(23) Then oE.FecEnt = reader.GetDateTime(23)
                If Not reader.IsDBNull(24) Then oE.Peso = reader.GetDecimal(24)
                If Not reader.IsDBNull(25) Then oE.Bulto = reader.GetDecimal(25)


                rows.Add(oE)
            End While
            reader.Close()
            conx.dispose()
            Return rows
        Catch
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Uses the same columns as ListByUser but selects estado 32 orders by IdEnvio. reader and conx
    ''' are declared outside Try so that Finally can close them on both the normal path and the
    ''' error path.
    ''' </summary>
    Public Function ListByUserTransportista(id As String) As List(Of PedidoMovil)
        Dim reader As MySqlDataReader
        Dim conx As Conection = New Conection()
        Dim rows As New List(Of PedidoMovil)
        Try

            Dim dad As MySqlDataAdapter = New MySqlDataAdapter()
            Dim SqlStr As String

            'es ponderado y equivalente
            SqlStr = " SELECT  IdPedido,IdSucursal,IdAlmacen,IdVendedor,IdCliente,IdFactura,IdDosificacion,Tipo,Nit,Nombre,fecha,NroDoc,Monto,Anticipo,Descuento,Saldo,Latitud,Longitud,Estado,IdMotivo,IdEnvio,IdEntrega,Descripcion,FecEnt,peso,bulto" &
            " FROM tblpedidosmobil where Estado = 32 and IdEnvio = @id"
            Dim oCmd As MySqlCommand = New MySqlCommand()
            oCmd.Connection = conx.conexion
            oCmd.CommandText = SqlStr
            oCmd.Parameters.AddWithValue("@id", id)
            dad.SelectCommand = oCmd
            reader = oCmd.ExecuteReader()
            While reader.Read()
                Dim oE As PedidoMovil = New PedidoMovil()
                oE.IdPedido = reader.GetString(0)
                If Not reader.IsDBNull(1) Then oE.IdSucursal = reader.GetString(1)
                If Not reader.IsDBNull(2) Then oE.IdAlmacen = reader.GetString(2)
                If Not reader.IsDBNull(3) Then oE.IdVendedor = reader.GetString(3)
                If Not reader.IsDBNull(4) Then oE.IdCliente = reader.GetString(4)
                If Not reader.IsDBNull(5) Then oE.IdFactura = reader.GetInt64(5)
                If Not reader.IsDBNull(6) Then oE.IdDosificacion = reader.GetInt64(6)
                If Not reader.IsDBNull(7) Then oE.tipo = reader.GetInt64(7)
                If Not reader.IsDBNull(8) Then oE.Nit = reader.GetString(8)
                If Not reader.IsDBNull(9) Then oE.nombre = reader.GetString(9)
                If Not reader.IsDBNull(10) Then oE.fecha = reader.GetDateTime(10)
                If Not reader.IsDBNull(11) Then oE.NroDoc = reader.GetInt64(11)
                If Not reader.IsDBNull(12) Then oE.Monto = reader.GetDouble(12)
                If Not reader.IsDBNull(13) Then oE.Anticipo = reader.GetDouble(13)
                If Not reader.IsDBNull(14) Then oE.Descuento = reader.GetDecimal(14)
                If Not reader.IsDBNull(15) Then oE.Saldo = reader.GetDouble(15)
                If Not reader.IsDBNull(16) Then oE.latitud = reader.GetString(16)
                If Not reader.IsDBNull(17) Then oE.longitud = reader.GetString(17)
                If Not reader.IsDBNull(18) Then oE.estado = reader.GetInt64(18)
                If Not reader.IsDBNull(19) Then oE.IdMotivo = reader.GetInt64(19)
                If Not reader.IsDBNull(20) Then oE.IdEnvio = reader.GetString(20)
                If Not reader.IsDBNull(21) Then oE.IdEntrega = reader.GetString(21)
                If Not reader.IsDBNull(22) Then oE.Descripcion = reader.GetString(22)
                ' FecEnt is fetched as a string and converted with CType, which parses it using
                ' the current culture. A value that does not parse throws, and the method then
                ' returns Nothing.
                If Not reader.IsDBNull(23) Then oE.FecEnt = CType(reader.GetString(23), DateTime)
                If Not reader.IsDBNull(24) Then oE.Peso = reader.GetDecimal(24)
                If Not reader.IsDBNull(25) Then oE.Bulto = reader.GetDecimal(25)

                rows.Add(oE)
            End While
        Catch
            ' Finally still runs after this Return, closing the reader if one was opened and
            ' disposing the connection.
            Return Nothing
        Finally
            If reader IsNot Nothing Then reader.Close()
            conx.dispose()
        End Try
        ' This is reached only when no exception occurred. An empty result gives an empty list.
        Return rows
    End Function

    ''' <summary>
    ''' Returns at most five orders of one seller that have Saldo above zero and Estado 2, oldest
    ''' first by fecha. Only 22 columns are read, so Descripcion, FecEnt, Peso and Bulto stay at
    ''' their defaults.
    ''' </summary>
    Public Function ListByUserSaldos(id As String) As List(Of PedidoMovil)
        Try

            Dim conx As Conection = New Conection()
            Dim dad As MySqlDataAdapter = New MySqlDataAdapter()
            Dim SqlStr As String
            Dim rows As New List(Of PedidoMovil)

            ' The literal 2 is concatenated into the text, producing "Estado =2". Only id is a
            ' bound parameter.
            SqlStr = " SELECT  IdPedido,IdSucursal,IdAlmacen,IdVendedor,IdCliente,IdFactura,IdDosificacion,Tipo,Nit,Nombre,fecha,NroDoc,Monto,Anticipo,Descuento,Saldo,Latitud,Longitud,Estado,IdMotivo,IdEnvio,IdEntrega" &
            " FROM tblpedidosmobil where Saldo > 0 and IdVendedor = @id and Estado =" & 2 & " order by fecha limit 5"
            Dim oCmd As MySqlCommand = New MySqlCommand()
            oCmd.Connection = conx.conexion
            oCmd.CommandText = SqlStr
            oCmd.Parameters.AddWithValue("@id", id)
            dad.SelectCommand = oCmd
            Dim reader As MySqlDataReader = oCmd.ExecuteReader()
            While reader.Read()
                Dim oE As PedidoMovil = New PedidoMovil()
                oE.IdPedido = reader.GetString(0)
                If Not reader.IsDBNull(1) Then oE.IdSucursal = reader.GetString(1)
                If Not reader.IsDBNull(2) Then oE.IdAlmacen = reader.GetString(2)
                If Not reader.IsDBNull(3) Then oE.IdVendedor = reader.GetString(3)
                If Not reader.IsDBNull(4) Then oE.IdCliente = reader.GetString(4)
                If Not reader.IsDBNull(5) Then oE.IdFactura = reader.GetInt64(5)
                If Not reader.IsDBNull(6) Then oE.IdDosificacion = reader.GetInt64(6)
                If Not reader.IsDBNull(7) Then oE.tipo = reader.GetInt64(7)
                If Not reader.IsDBNull(8) Then oE.Nit = reader.GetString(8)
                If Not reader.IsDBNull(9) Then oE.nombre = reader.GetString(9)
                If Not reader.IsDBNull(10) Then oE.fecha = reader.GetDateTime(10)
                If Not reader.IsDBNull(11) Then oE.NroDoc = reader.GetInt64(11)
                If Not reader.IsDBNull(12) Then oE.Monto = reader.GetDouble(12)
                If Not reader.IsDBNull(13) Then oE.Anticipo = reader.GetDouble(13)
                If Not reader.IsDBNull(14) Then oE.Descuento = reader.GetDecimal(14)
                If Not reader.IsDBNull(15) Then oE.Saldo = reader.GetDouble(15)
                If Not reader.IsDBNull(16) Then oE.latitud = reader.GetString(16)
                If Not reader.IsDBNull(17) Then oE.longitud = reader.GetString(17)
                If Not reader.IsDBNull(18) Then oE.estado = reader.GetInt64(18)
                If Not reader.IsDBNull(19) Then oE.IdMotivo = reader.GetInt64(19)
                If Not reader.IsDBNull(20) Then oE.IdEnvio = reader.GetString(20)
                If Not reader.IsDBNull(21) Then oE.IdEntrega = reader.GetString(21)

                rows.Add(oE)
            End While
            reader.Close()
            conx.dispose()
            Return rows
        Catch
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Works like ListByUserSaldos but covers all sellers, has no row limit, and joins tblclientes.
    ''' strFiltro is placed verbatim after the ON condition and before WHERE, so it must be text
    ''' that is valid in that position. One example is further conditions starting with "and" that
    ''' extend the join. An empty string leaves the plain join.
    ''' </summary>
    Public Function ListByUserSaldosFiltrado(strFiltro As String) As List(Of PedidoMovil)
        Dim reader As MySqlDataReader
        Dim conx As Conection = New Conection()
        Dim rows As New List(Of PedidoMovil)
        Try

            Dim dad As MySqlDataAdapter = New MySqlDataAdapter()
            Dim SqlStr As String

            ' Column names carry the p alias because the join also brings in tblclientes, which
            ' has its own IdCliente.
            SqlStr = " SELECT  p.IdPedido,p.IdSucursal,p.IdAlmacen,p.IdVendedor,p.IdCliente,p.IdFactura,p.IdDosificacion,p.Tipo,p.Nit,p.Nombre,p.fecha,p.NroDoc,p.Monto,p.Anticipo,p.Descuento,p.Saldo,p.Latitud,p.Longitud,p.Estado,p.IdMotivo,p.IdEnvio,p.IdEntrega,p.Descripcion,p.FecEnt  " &
            " FROM tblpedidosmobil p inner join tblclientes c on p.IdCliente = c.IdCliente " & strFiltro & " where p.Saldo > 0  and p.Estado =" & 2 & " order by p.fecha"
            Dim oCmd As MySqlCommand = New MySqlCommand()
            oCmd.Connection = conx.conexion
            oCmd.CommandText = SqlStr
            dad.SelectCommand = oCmd
            reader = oCmd.ExecuteReader()
            While reader.Read()
                Dim oE As PedidoMovil = New PedidoMovil()
                oE.IdPedido = reader.GetString(0)
                If Not reader.IsDBNull(1) Then oE.IdSucursal = reader.GetString(1)
                If Not reader.IsDBNull(2) Then oE.IdAlmacen = reader.GetString(2)
                If Not reader.IsDBNull(3) Then oE.IdVendedor = reader.GetString(3)
                If Not reader.IsDBNull(4) Then oE.IdCliente = reader.GetString(4)
                If Not reader.IsDBNull(5) Then oE.IdFactura = reader.GetInt64(5)
                If Not reader.IsDBNull(6) Then oE.IdDosificacion = reader.GetInt64(6)
                If Not reader.IsDBNull(7) Then oE.tipo = reader.GetInt64(7)
                If Not reader.IsDBNull(8) Then oE.Nit = reader.GetString(8)
                If Not reader.IsDBNull(9) Then oE.nombre = reader.GetString(9)
                If Not reader.IsDBNull(10) Then oE.fecha = reader.GetDateTime(10)
                If Not reader.IsDBNull(11) Then oE.NroDoc = reader.GetInt64(11)
                If Not reader.IsDBNull(12) Then oE.Monto = reader.GetDouble(12)
                If Not reader.IsDBNull(13) Then oE.Anticipo = reader.GetDouble(13)
                If Not reader.IsDBNull(14) Then oE.Descuento = reader.GetDecimal(14)
                If Not reader.IsDBNull(15) Then oE.Saldo = reader.GetDouble(15)
                If Not reader.IsDBNull(16) Then oE.latitud = reader.GetString(16)
                If Not reader.IsDBNull(17) Then oE.longitud = reader.GetString(17)
                If Not reader.IsDBNull(18) Then oE.estado = reader.GetInt64(18)
                If Not reader.IsDBNull(19) Then oE.IdMotivo = reader.GetInt64(19)
                If Not reader.IsDBNull(20) Then oE.IdEnvio = reader.GetString(20)
                If Not reader.IsDBNull(21) Then oE.IdEntrega = reader.GetString(21)
                If Not reader.IsDBNull(22) Then oE.Descripcion = reader.GetString(22)
                If Not reader.IsDBNull(23) Then oE.FecEnt = reader.GetDateTime(23)

                rows.Add(oE)
            End While
        Catch
            ' Finally still closes the reader and disposes the connection after this Return.
            Return Nothing
        Finally
            If reader IsNot Nothing Then reader.Close()
            conx.dispose()
        End Try
        Return rows
    End Function

    ''' <summary>
    ''' Loads one order by IdPedido. When no row matches, the result is a new, empty PedidoMovil
    ''' rather than Nothing. Nothing is returned only when an exception occurs, so callers detect
    ''' "not found" from the fields, such as IdPedido left at its default.
    ''' </summary>
    Public Function getByIdPedido(idPedido As Int64) As PedidoMovil
        Dim reader As MySqlDataReader
        Dim conx As Conection = New Conection()
        Dim row As New PedidoMovil
        Try

            Dim dad As MySqlDataAdapter = New MySqlDataAdapter()
            Dim SqlStr As String

            SqlStr = " SELECT  IdPedido,IdSucursal,IdAlmacen,IdVendedor,IdCliente,IdFactura,IdDosificacion,Tipo,Nit,Nombre,fecha,NroDoc,Monto,Anticipo,Descuento,Saldo,Latitud,Longitud,Estado,IdMotivo,IdEnvio,IdEntrega,Descripcion,FecEnt,Peso,Bulto" &
            " FROM tblpedidosmobil where IdPedido = " & idPedido
            Dim oCmd As MySqlCommand = New MySqlCommand()
            oCmd.Connection = conx.conexion
            oCmd.CommandText = SqlStr
            dad.SelectCommand = oCmd
            reader = oCmd.ExecuteReader()
            ' Only the first row is read. Any further rows would be ignored.
            If reader.Read() Then
                row.IdPedido = reader.GetString(0)
                If Not reader.IsDBNull(1) Then row.IdSucursal = reader.GetString(1)
                If Not reader.IsDBNull(2) Then row.IdAlmacen = reader.GetString(2)
                If Not reader.IsDBNull(3) Then row.IdVendedor = reader.GetString(3)
                If Not reader.IsDBNull(4) Then row.IdCliente = reader.GetString(4)
                If Not reader.IsDBNull(5) Then row.IdFactura = reader.GetInt64(5)
                If Not reader.IsDBNull(6) Then row.IdDosificacion = reader.GetInt64(6)
                If Not reader.IsDBNull(7) Then row.tipo = reader.GetInt64(7)
                If Not reader.IsDBNull(8) Then row.Nit = reader.GetString(8)
                If Not reader.IsDBNull(9) Then row.nombre = reader.GetString(9)
                If Not reader.IsDBNull(10) Then row.fecha = reader.GetDateTime(10)
                If Not reader.IsDBNull(11) Then row.NroDoc = reader.GetInt64(11)
                If Not reader.IsDBNull(12) Then row.Monto = reader.GetDouble(12)
                If Not reader.IsDBNull(13) Then row.Anticipo = reader.GetDouble(13)
                If Not reader.IsDBNull(14) Then row.Descuento = reader.GetDecimal(14)
                If Not reader.IsDBNull(15) Then row.Saldo = reader.GetDouble(15)
                If Not reader.IsDBNull(16) Then row.latitud = reader.GetString(16)
                If Not reader.IsDBNull(17) Then row.longitud = reader.GetString(17)
                If Not reader.IsDBNull(18) Then row.estado = reader.GetInt64(18)
                If Not reader.IsDBNull(19) Then row.IdMotivo = reader.GetInt64(19)
                If Not reader.IsDBNull(20) Then row.IdEnvio = reader.GetString(20)
                If Not reader.IsDBNull(21) Then row.IdEntrega = reader.GetString(21)
                If Not reader.IsDBNull(22) Then row.Descripcion = reader.GetString(22)
                If Not reader.IsDBNull(23) Then row.FecEnt = reader.GetDateTime(23)
                If Not reader.IsDBNull(24) Then row.Peso = reader.GetDecimal(24)
                If Not reader.IsDBNull(25) Then row.Bulto = reader.GetDecimal(25)
            End If
        Catch
            Return Nothing
        Finally
            ' Close and then Dispose run on every exit, followed by conx.dispose.
            If reader IsNot Nothing Then
                reader.Close()
                reader.Dispose()
            End If
            conx.dispose()
        End Try
        Return row
    End Function
    ''' <summary>
    ''' Returns the single most recent order, by fecha descending, with Estado 2 and the given tipo
    ''' among the comma-separated client ids. Nothing comes back both when no row matches and when
    ''' an error occurs. This is the only reader here that also loads Costo, Volumen and
    ''' IdTipoVenta.
    ''' </summary>
    Public Function ListUltPedidosByCliente(ids As String, tipo As String) As PedidoMovil
        Dim reader As MySqlDataReader
        Dim conx As Conection = New Conection()
        Dim row As New PedidoMovil
        Try
            Dim dad As MySqlDataAdapter = New MySqlDataAdapter()
            Dim SqlStr As String
            Dim oCmd As MySqlCommand = New MySqlCommand()

            ' ids is not checked for emptiness, so an empty string becomes one parameter, @ids0,
            ' bound to an empty string. Items have spaces and single quotes trimmed, so "'12',
            ' '15'" binds 12 and 15 as strings.
            SqlStr = " SELECT  IdPedido,IdSucursal,IdAlmacen,IdVendedor,IdCliente,IdFactura,IdDosificacion,Tipo,Nit,Nombre,fecha,NroDoc,Monto,Anticipo,Descuento,Saldo,Latitud,Longitud,Estado,IdMotivo,IdEnvio,IdEntrega,Descripcion,FecEnt,Costo,Volumen,IdTipoVenta,peso,bulto" &
            " FROM tblpedidosmobil where IdCliente in (" & AddInParameters(oCmd, "ids", ids) & ")  and Estado =" & 2 & " and tipo = @tipo order by fecha desc limit 1"

            oCmd.Connection = conx.conexion
            oCmd.CommandText = SqlStr
            oCmd.Parameters.AddWithValue("@tipo", tipo)
            dad.SelectCommand = oCmd
            reader = oCmd.ExecuteReader()

            If reader.Read() Then
                row.IdPedido = reader.GetString(0)
                If Not reader.IsDBNull(1) Then row.IdSucursal = reader.GetString(1)
                If Not reader.IsDBNull(2) Then row.IdAlmacen = reader.GetString(2)
                If Not reader.IsDBNull(3) Then row.IdVendedor = reader.GetString(3)
                If Not reader.IsDBNull(4) Then row.IdCliente = reader.GetString(4)
                If Not reader.IsDBNull(5) Then row.IdFactura = reader.GetInt64(5)
                If Not reader.IsDBNull(6) Then row.IdDosificacion = reader.GetInt64(6)
                If Not reader.IsDBNull(7) Then row.tipo = reader.GetInt64(7)
                If Not reader.IsDBNull(8) Then row.Nit = reader.GetString(8)
                If Not reader.IsDBNull(9) Then row.nombre = reader.GetString(9)
                If Not reader.IsDBNull(10) Then row.fecha = reader.GetDateTime(10)
                If Not reader.IsDBNull(11) Then row.NroDoc = reader.GetInt64(11)
                If Not reader.IsDBNull(12) Then row.Monto = reader.GetDouble(12)
                If Not reader.IsDBNull(13) Then row.Anticipo = reader.GetDouble(13)
                If Not reader.IsDBNull(14) Then row.Descuento = reader.GetDecimal(14)
                If Not reader.IsDBNull(15) Then row.Saldo = reader.GetDouble(15)
                If Not reader.IsDBNull(16) Then row.latitud = reader.GetString(16)
                If Not reader.IsDBNull(17) Then row.longitud = reader.GetString(17)
                If Not reader.IsDBNull(18) Then row.estado = reader.GetInt64(18)
                If Not reader.IsDBNull(19) Then row.IdMotivo = reader.GetInt64(19)
                If Not reader.IsDBNull(20) Then row.IdEnvio = reader.GetString(20)
                If Not reader.IsDBNull(21) Then row.IdEntrega = reader.GetString(21)
                If Not reader.IsDBNull(22) Then row.Descripcion = reader.GetString(22)
                If Not reader.IsDBNull(23) Then row.FecEnt = reader.GetDateTime(23)
                If Not reader.IsDBNull(24) Then row.Costo = reader.GetDecimal(24)
                If Not reader.IsDBNull(25) Then row.Volumen = reader.GetDecimal(25)
                If Not reader.IsDBNull(26) Then row.IdTipoVenta = reader.GetString(26)
                If Not reader.IsDBNull(27) Then row.Peso = reader.GetDecimal(27)
                If Not reader.IsDBNull(28) Then row.Bulto = reader.GetDecimal(28)
            Else
                ' With no matching row, the caller gets Nothing for "not found", unlike
                ' getByIdPedido, which returns an empty object.
                row = Nothing
            End If

        Catch
            Return Nothing
        Finally
            If reader IsNot Nothing Then reader.Close()
            conx.dispose()
        End Try
        Return row
    End Function


    ''' <summary>
    ''' Returns the largest IdPedido, or 0. On an empty table, max() yields one row holding NULL, so
    ''' GetInt32 throws and the Catch returns 0. Values beyond the Int32 range throw in the same way
    ''' and also give 0.
    ''' </summary>
    Public Function FindMaxId() As Long
        Try

            Dim conx As Conection = New Conection()
            Dim dad As MySqlDataAdapter = New MySqlDataAdapter()
            Dim SqlStr As String

            SqlStr = " SELECT max(idPedido) FROM tblpedidosmobil "
            Dim oCmd As MySqlCommand = New MySqlCommand()
            oCmd.Connection = conx.conexion
            oCmd.CommandText = SqlStr
            dad.SelectCommand = oCmd
            Dim oE As Long = 0
            Dim reader As MySqlDataReader = oCmd.ExecuteReader()
            If reader.Read() Then
                ' The value is read as Int32 and widened to Long when it is assigned.
                oE = reader.GetInt32(0)
            Else
                ' If Read returns False, oE is still 0 and that is returned.
                Return oE
            End If
            reader.Close()
            conx.dispose()
            Return oE
        Catch
            Return 0
        End Try
    End Function

    Private Shared Function AddInParameters(cmd As MySqlCommand, prefix As String, values As String) As String
        Dim names As New List(Of String)
        For Each item As String In values.Split(","c)
            ' names.Count supplies a zero-based index, so names are unique within one call.
            ' Callers pass a different prefix for each call on the same command to keep them
            ' unique there too.
            Dim name As String = "@" & prefix & names.Count
            ' Spaces are trimmed before quotes. For " '7' ", the outer spaces go first, the quotes
            ' become the ends, and they are then removed.
            cmd.Parameters.AddWithValue(name, item.Trim().Trim("'"c))
            names.Add(name)
        Next
        Return String.Join(",", names)
    End Function

#End Region

End Class
