' Data access for customer records in MySQL: it inserts customers into tblclientes, updates them
' through a stored procedure, and reads them back one at a time, as full lists, or filtered by
' branch or by sets of zone, route, business, origin and group ids. Each public method creates its
' own Conection, runs a MySqlCommand on its conexion and maps reader rows onto Clientes or
' ClientesDistribucion objects by column position, so a SELECT column list and its reader indexes
' must change together. The write methods rethrow failures, while the read methods return Nothing
' on any exception. getHistPedidos returns a per-customer order count and amount total over a
' recent span of days.
Imports MySql.Data.MySqlClient
Imports Entities
Public Class DALCLientesDistribucion

    ''' <summary>
    ''' Only the Add status reaches the database: the INSERT runs with nine values bound as
    ''' parameters, tipo included. For any other status no command is executed, the connection is
    ''' still disposed, and StatusType keeps its value.
    ''' </summary>
    Public Sub Save(ByRef BEObj As ClientesDistribucion)
        Dim sqlquery_ As String = ""
        If BEObj.StatusType = ClientesDistribucion.Enumerator.StatusType.Add Then
            sqlquery_ = "INSERT INTO tblclientes (IdCliente,IdSucursal,IdTipoCliente,Nombre,Direccion,Telefono,Contacto,Nit,tipo) " + _
            "VALUES(@IdCliente,@IdSucursal,@IdTipoCliente,@Nombre,@Direccion,@Telefono,@Contacto,@Nit,@tipo)"
        ElseIf BEObj.StatusType = ClientesDistribucion.Enumerator.StatusType.Edit Then
            sqlquery_ = "UPDATE tblenviofood SET Estado= {0}  WHERE IdEnvio = {1}"
        ElseIf BEObj.StatusType = ClientesDistribucion.Enumerator.StatusType.Delete Then
            sqlquery_ = "DELETE FROM Sale.PsOrder WHERE Id = @Id"
        End If
        Dim conection = New Conection()

        Try

            Dim dataAdapter As MySqlDataAdapter = New MySqlDataAdapter()
            Dim cmd As MySqlCommand = New MySqlCommand
            Dim dr As MySqlDataReader


            If BEObj.StatusType = ClientesDistribucion.Enumerator.StatusType.Add Then

                cmd.Connection = conection.conexion
                cmd.CommandText = sqlquery_
                cmd.Parameters.AddWithValue("@IdCliente", BEObj.IdCliente)
                cmd.Parameters.AddWithValue("@IdSucursal", BEObj.IdSucursal)
                cmd.Parameters.AddWithValue("@IdTipoCliente", BEObj.IdTipoCliente)
                cmd.Parameters.AddWithValue("@Nombre", BEObj.nombre)
                cmd.Parameters.AddWithValue("@Direccion", BEObj.direccion)
                cmd.Parameters.AddWithValue("@Telefono", BEObj.telefono)
                cmd.Parameters.AddWithValue("@Contacto", BEObj.contacto)
                cmd.Parameters.AddWithValue("@Nit", BEObj.nit)
                cmd.Parameters.AddWithValue("@tipo", BEObj.tipo)
                dataAdapter.SelectCommand = cmd

                ' StatusType is cleared before the command runs. If ExecuteReader then throws, the
                ' exception reaches the caller and the object still reads as Nothing.
                BEObj.StatusType = ClientesDistribucion.Enumerator.StatusType.Nothing
                ' ExecuteReader runs the INSERT, which returns no rows, and the reader is released
                ' at once so nothing holds the connection before it is disposed.
                dr = cmd.ExecuteReader
                dr.Dispose()
                dr.Close()
            End If


        Catch ex As Exception
            ' Throw without an operand rethrows the same exception with its stack trace, and the
            ' Finally block then disposes the connection.
            Throw
        Finally
            ' This runs on success and after an exception, so the connection is released
            ' either way.
            conection.dispose()

        End Try
    End Sub

    ''' <summary>
    ''' Updates a customer through the ACTUALIZAR_CLIENTES_MOVIL stored procedure. As in Save, any
    ''' failure is rethrown to the caller.
    ''' </summary>
    Public Sub UpdateClientes(ByRef BEObj As ClientesDistribucion)
        Dim ConectionSql As Conection = New Conection()
        Dim sqlCommand As MySqlCommand = New MySqlCommand()

        Try
            Dim dataAdapter As MySqlDataAdapter = New MySqlDataAdapter()
            'Conection
            sqlCommand.Connection = ConectionSql.conexion

            'Crear parametros en registro
            sqlCommand.CommandType = CommandType.StoredProcedure
            ' With CommandType.StoredProcedure the connector binds these parameters by name to the
            ' procedure's declared parameters, so each name here, underscore prefix included, has
            ' to match the procedure definition.
            sqlCommand.CommandText = "ACTUALIZAR_CLIENTES_MOVIL"
            sqlCommand.Parameters.AddWithValue("_IDCLIENTE", BEObj.IdCliente)

            sqlCommand.Parameters.AddWithValue("_NOMBRE", BEObj.nombre)
            sqlCommand.Parameters.AddWithValue("_DIRECCION", BEObj.direccion)
            sqlCommand.Parameters.AddWithValue("_TELEFONO", BEObj.telefono)
            sqlCommand.Parameters.AddWithValue("_CONTACTO", BEObj.contacto)
            sqlCommand.Parameters.AddWithValue("_NIT", BEObj.nit)
            sqlCommand.Parameters.AddWithValue("_NOMBRENIT", BEObj.NombreNit)
            sqlCommand.Parameters.AddWithValue("_LATITUD", BEObj.Latitud)
            sqlCommand.Parameters.AddWithValue("_LONGITUD", BEObj.Longitud)
            sqlCommand.Parameters.AddWithValue("_IDZONA", BEObj.IdZona)
            sqlCommand.Parameters.AddWithValue("_IDRUTA", BEObj.IdRuta)
            sqlCommand.Parameters.AddWithValue("_IDNEGOCIO", BEObj.IdNegocio)
            sqlCommand.Parameters.AddWithValue("_IDTIPOCIUDAD", BEObj.IdTipoCiudad)
            'Ejecutar
            sqlCommand.ExecuteNonQuery()
        Catch ex As Exception
            Throw ex
        Finally
            ' The command's connection is closed and disposed, then the Conection wrapper is
            ' disposed as well, on both the success and the failure path.
            sqlCommand.Connection.Close()
            sqlCommand.Connection.Dispose()
            ConectionSql.dispose()

        End Try
    End Sub

    ''' <summary>
    ''' Same flow as Save but for a Clientes object: the INSERT leaves out the tipo column and binds
    ''' eight values, and again only the Add status executes anything.
    ''' </summary>
    Public Sub SaveWithOutPriceList(ByRef BEObj As Clientes)
        Dim sqlquery_ As String = ""
        If BEObj.StatusType = Clientes.Enumerator.StatusType.Add Then
            sqlquery_ = "INSERT INTO tblclientes (IdCliente,IdSucursal,IdTipoCliente,Nombre,Direccion,Telefono,Contacto,Nit) " + _
            "VALUES(@IdCliente,@IdSucursal,@IdTipoCliente,@Nombre,@Direccion,@Telefono,@Contacto,@Nit)"
        ElseIf BEObj.StatusType = Clientes.Enumerator.StatusType.Edit Then
            sqlquery_ = "UPDATE tblenviofood SET Estado= {0}  WHERE IdEnvio = {1}"
        ElseIf BEObj.StatusType = Clientes.Enumerator.StatusType.Delete Then
            sqlquery_ = "DELETE FROM Sale.PsOrder WHERE Id = @Id"
        End If
        Dim conection = New Conection()

        Try

            Dim dataAdapter As MySqlDataAdapter = New MySqlDataAdapter()
            Dim cmd As MySqlCommand = New MySqlCommand
            Dim dr As MySqlDataReader


            If BEObj.StatusType = Clientes.Enumerator.StatusType.Add Then

                cmd.Connection = conection.conexion
                cmd.CommandText = sqlquery_
                cmd.Parameters.AddWithValue("@IdCliente", BEObj.IdCliente)
                cmd.Parameters.AddWithValue("@IdSucursal", BEObj.IdSucursal)
                cmd.Parameters.AddWithValue("@IdTipoCliente", BEObj.IdTipoCliente)
                cmd.Parameters.AddWithValue("@Nombre", BEObj.nombre)
                cmd.Parameters.AddWithValue("@Direccion", BEObj.direccion)
                cmd.Parameters.AddWithValue("@Telefono", BEObj.telefono)
                cmd.Parameters.AddWithValue("@Contacto", BEObj.nombre)
                cmd.Parameters.AddWithValue("@Nit", BEObj.nit)
                dataAdapter.SelectCommand = cmd

                ' Cleared before execution, as in Save. A failure after this point leaves the
                ' status at Nothing and reaches the caller.
                BEObj.StatusType = Clientes.Enumerator.StatusType.Nothing
                dr = cmd.ExecuteReader
                dr.Dispose()
                dr.Close()
            End If


        Catch ex As Exception
            Throw
        Finally
            conection.dispose()

        End Try
    End Sub
    ''' <summary>
    ''' The given value is matched against the idCliente column, and only the six selected columns
    ''' are filled. The result is Nothing both when no row matches and when any exception occurs, so
    ''' callers cannot tell the two apart.
    ''' </summary>
    Public Function searchByNit(ByVal id As String) As Clientes
        Dim conection As Conection = New Conection()
        Try


            Dim dataAdapter As MySqlDataAdapter = New MySqlDataAdapter()
            Dim sqlquery_ As String
            Dim BEclie As Clientes = New Clientes()

            sqlquery_ = " SELECT IdCliente,IdSucursal,idTipoCliente,idgrupocliente,nombre,direccion FROM tblclientes where idCliente = @IdCliente"

            Dim cmd As MySqlCommand = New MySqlCommand
            Dim dr As MySqlDataReader

            cmd.Connection = conection.conexion
            cmd.CommandText = sqlquery_
            cmd.Parameters.AddWithValue("@IdCliente", id)
            dataAdapter.SelectCommand = cmd
            dr = cmd.ExecuteReader

            If dr.Read Then
                ' IdCliente is read without a null check; a NULL there makes GetString throw and
                ' the catch returns Nothing. Every other field keeps its Clientes default when its
                ' column is NULL.
                BEclie.IdCliente = dr.GetString(0)

                If (Not dr.IsDBNull(1)) Then
                    BEclie.IdSucursal = dr.GetString(1)
                End If
                If (Not dr.IsDBNull(2)) Then
                    BEclie.IdTipoCliente = dr.GetString(2)
                End If
                If (Not dr.IsDBNull(3)) Then
                    BEclie.IdGrupoCliente = dr.GetString(3)
                End If

                If (Not dr.IsDBNull(4)) Then
                    BEclie.nombre = dr.GetString(4)
                End If
                If (Not dr.IsDBNull(5)) Then
                    BEclie.direccion = dr.GetString(5)
                End If

            Else
                ' Returning inside Try still runs the Finally block, so the connection is disposed
                ' on this path too.
                Return Nothing
            End If
            dr.Close()
            conection.dispose()
            Return BEclie
        Catch ex As Exception
            Return Nothing
        Finally
            conection.dispose()
        End Try
    End Function
    ''' <summary>
    ''' Returns every customer with IdTipoCliente 'CLIENTE', a non-null nombre and estado 1, mapped
    ''' over 17 columns. No matching rows give an empty list, while any exception gives Nothing.
    ''' </summary>
    Public Function listAll() As List(Of ClientesDistribucion)
        Dim conection As Conection = New Conection()
        Try

            Dim dataAdapter As MySqlDataAdapter = New MySqlDataAdapter()
            Dim sqlquery_ As String
            Dim BEClient As List(Of ClientesDistribucion) = New List(Of ClientesDistribucion)

            ' Column positions drive the reader indexes below: tipo at 6 and IdZona, IdRuta,
            ' IdNegocio at 11 to 13 are read with GetInt32, the rest with GetString. Reordering
            ' this list means renumbering every Get call, here and in the other methods that share
            ' the same column list.
            sqlquery_ = " SELECT IdCliente,IdSucursal,idTipoCliente,idgrupocliente,nombre,direccion,tipo,telefono,latitud,longitud,IdTipoCiudad,IdZona,IdRuta,IdNegocio,nit,contacto,nombreNit FROM tblclientes where  IdTipoCliente = 'CLIENTE' and nombre is not null and estado =1 "

            Dim cmd As MySqlCommand = New MySqlCommand
            Dim dr As MySqlDataReader

            cmd.Connection = conection.conexion
            cmd.CommandText = sqlquery_
            dataAdapter.SelectCommand = cmd
            dr = cmd.ExecuteReader

            ' If reading any column of any row throws, no partial list comes back: the catch drops
            ' every row read so far and returns Nothing.
            While dr.Read
                Dim BEclie As ClientesDistribucion = New ClientesDistribucion()

                BEclie.IdCliente = dr.GetString(0)

                If (Not dr.IsDBNull(1)) Then
                    BEclie.IdSucursal = dr.GetString(1)
                End If
                If (Not dr.IsDBNull(2)) Then
                    BEclie.IdTipoCliente = dr.GetString(2)
                End If
                If (Not dr.IsDBNull(3)) Then
                    BEclie.IdGrupoCliente = dr.GetString(3)
                End If

                If (Not dr.IsDBNull(4)) Then
                    BEclie.nombre = dr.GetString(4)
                End If
                If (Not dr.IsDBNull(5)) Then
                    BEclie.direccion = dr.GetString(5)
                End If
                If (Not dr.IsDBNull(6)) Then
                    BEclie.tipo = dr.GetInt32(6)
                End If
                If (Not dr.IsDBNull(7)) Then
                    BEclie.telefono = dr.GetString(7)
                End If

                If (Not dr.IsDBNull(8)) Then
                    BEclie.Latitud = dr.GetString(8)
                End If

                If (Not dr.IsDBNull(9)) Then
                    BEclie.Longitud = dr.GetString(9)
                End If
                If (Not dr.IsDBNull(10)) Then
                    BEclie.IdTipoCiudad = dr.GetString(10)
                End If
                If (Not dr.IsDBNull(11)) Then
                    BEclie.IdZona = dr.GetInt32(11)
                End If
                If (Not dr.IsDBNull(12)) Then
                    BEclie.IdRuta = dr.GetInt32(12)
                End If
                If (Not dr.IsDBNull(13)) Then
                    BEclie.IdNegocio = dr.GetInt32(13)
                End If
                If (Not dr.IsDBNull(14)) Then
                    BEclie.nit = dr.GetString(14)
                End If
                If (Not dr.IsDBNull(15)) Then
                    BEclie.contacto = dr.GetString(15)
                End If
                If (Not dr.IsDBNull(16)) Then
                    BEclie.NombreNit = dr.GetString(16)
                End If


                BEClient.Add(BEclie)

            End While
            dr.Dispose()
            dr.Close()
            conection.dispose()
            Return BEClient
        Catch ex As Exception
            Return Nothing
        Finally
            conection.dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same query as listAll narrowed to one IdSucursal. The reader and the list are declared
    ''' before Try so the Finally block can close the reader on every path; on an exception the list
    ''' is replaced by Nothing before the single Return at the end.
    ''' </summary>
    Public Function listAllFilter(ByVal IdSucursal As String) As List(Of ClientesDistribucion)
        Dim conection As New Conection()
        Dim dr As MySqlDataReader = Nothing
        Dim BEClient As List(Of ClientesDistribucion) = New List(Of ClientesDistribucion)
        Try
            Dim dataAdapter As MySqlDataAdapter = New MySqlDataAdapter()
            Dim sqlquery_ As String

            sqlquery_ = " SELECT IdCliente,IdSucursal,idTipoCliente,idgrupocliente,nombre,direccion,tipo,telefono,latitud,longitud,IdTipoCiudad,IdZona,IdRuta,IdNegocio,nit,contacto,nombreNit FROM tblclientes where  IdTipoCliente = 'CLIENTE' and nombre is not null and estado =1 and IdSucursal = @IdSucursal "

            Dim cmd As MySqlCommand = New MySqlCommand
            cmd.Connection = conection.conexion
            cmd.CommandText = sqlquery_
            cmd.Parameters.AddWithValue("@IdSucursal", IdSucursal)
            dataAdapter.SelectCommand = cmd
            dr = cmd.ExecuteReader

            While dr.Read
                Dim BEclie As ClientesDistribucion = New ClientesDistribucion()

                BEclie.IdCliente = dr.GetString(0)

                If (Not dr.IsDBNull(1)) Then
                    BEclie.IdSucursal = dr.GetString(1)
                End If
                If (Not dr.IsDBNull(2)) Then
                    BEclie.IdTipoCliente = dr.GetString(2)
                End If
                If (Not dr.IsDBNull(3)) Then
                    BEclie.IdGrupoCliente = dr.GetString(3)
                End If

                If (Not dr.IsDBNull(4)) Then
                    BEclie.nombre = dr.GetString(4)
                End If
                If (Not dr.IsDBNull(5)) Then
                    BEclie.direccion = dr.GetString(5)
                End If
                If (Not dr.IsDBNull(6)) Then
                    BEclie.tipo = dr.GetInt32(6)
                End If
                If (Not dr.IsDBNull(7)) Then
                    BEclie.telefono = dr.GetString(7)
                End If

                If (Not dr.IsDBNull(8)) Then
                    BEclie.Latitud = dr.GetString(8)
                End If

                If (Not dr.IsDBNull(9)) Then
                    BEclie.Longitud = dr.GetString(9)
                End If
                If (Not dr.IsDBNull(10)) Then
                    BEclie.IdTipoCiudad = dr.GetString(10)
                End If
                If (Not dr.IsDBNull(11)) Then
                    BEclie.IdZona = dr.GetInt32(11)
                End If
                If (Not dr.IsDBNull(12)) Then
                    BEclie.IdRuta = dr.GetInt32(12)
                End If
                If (Not dr.IsDBNull(13)) Then
                    BEclie.IdNegocio = dr.GetInt32(13)
                End If
                If (Not dr.IsDBNull(14)) Then
                    BEclie.nit = dr.GetString(14)
                End If
                If (Not dr.IsDBNull(15)) Then
                    BEclie.contacto = dr.GetString(15)
                End If
                If (Not dr.IsDBNull(16)) Then
                    BEclie.NombreNit = dr.GetString(16)
                End If

                BEClient.Add(BEclie)
            End While

        Catch ex As Exception
            BEClient = Nothing
        Finally
            ' dr is still Nothing when ExecuteReader never returned, for example when the query
            ' fails, so the check keeps Dispose from being called on Nothing.
            If dr IsNot Nothing Then
                dr.Dispose()
                dr.Close()
            End If
            conection.dispose()
        End Try
        Return BEClient
    End Function

    Public Function ListClientesTracking(ByVal p_strTipoIds As String, ByVal p_strZonaIds As String, ByVal p_strRutaIds As String, ByVal p_strOrigenIds As String, ByVal p_strGrupoIds As String) As List(Of ClientesDistribucion)
        Try

            Dim conection As Conection = New Conection()
            Dim dataAdapter As MySqlDataAdapter = New MySqlDataAdapter()
            Dim sqlquery_ As String
            Dim BEClient As List(Of ClientesDistribucion) = New List(Of ClientesDistribucion)

            Dim condition = ""

            Dim cmd As MySqlCommand = New MySqlCommand
            Dim dr As MySqlDataReader

            ' Length is read directly, so a Nothing argument throws here and the method returns
            ' Nothing; an empty string is how a caller skips a filter.
            If p_strTipoIds.Length > 0 Then
                ' Each filter passes its own prefix so parameter names from different filters
                ' never collide on the shared command, for example @tipo0 next to @zona0.
                condition = " and IdNegocio in (" + AddInParameters(cmd, "tipo", SplitNumericList(p_strTipoIds)) + ")"
            End If
            If p_strZonaIds.Length > 0 Then
                condition = condition + "  and IdZona in (" + AddInParameters(cmd, "zona", SplitNumericList(p_strZonaIds)) + ")"
            End If
            If p_strRutaIds.Length > 0 Then
                condition = condition + "  and IdRuta in (" + AddInParameters(cmd, "ruta", SplitNumericList(p_strRutaIds)) + ")"
            End If
            If p_strOrigenIds.Length > 0 Then
                ' Origin and group lists go through SplitQuotedList, so they use a different
                ' separator from the numeric filters above.
                condition = condition + "  and IdTipoCiudad in (" + AddInParameters(cmd, "origen", SplitQuotedList(p_strOrigenIds)) + ")"
            End If

            If p_strGrupoIds.Length > 0 Then
                condition = condition + "  and IdGrupoCliente in (" + AddInParameters(cmd, "grupo", SplitQuotedList(p_strGrupoIds)) + ")"
            End If


            ' condition begins with and, so it follows estado =1 directly; its parameters were
            ' already attached to cmd while the text was built.
            sqlquery_ = " SELECT IdCliente,IdSucursal,idTipoCliente,idgrupocliente,nombre,direccion,tipo,telefono,latitud,longitud,IdTipoCiudad,IdZona,IdRuta,IdNegocio,nit,contacto,nombreNit FROM tblclientes where  IdTipoCliente = 'CLIENTE' and nombre is not null and estado =1 " + condition

            cmd.Connection = conection.conexion
            cmd.CommandText = sqlquery_
            dataAdapter.SelectCommand = cmd
            dr = cmd.ExecuteReader

            While dr.Read
                Dim BEclie As ClientesDistribucion = New ClientesDistribucion()

                BEclie.IdCliente = dr.GetString(0)

                If (Not dr.IsDBNull(1)) Then
                    BEclie.IdSucursal = dr.GetString(1)
                End If
                If (Not dr.IsDBNull(2)) Then
                    BEclie.IdTipoCliente = dr.GetString(2)
                End If
                If (Not dr.IsDBNull(3)) Then
                    BEclie.IdGrupoCliente = dr.GetString(3)
                End If

                If (Not dr.IsDBNull(4)) Then
                    BEclie.nombre = dr.GetString(4)
                End If
                If (Not dr.IsDBNull(5)) Then
                    BEclie.direccion = dr.GetString(5)
                End If
                If (Not dr.IsDBNull(6)) Then
                    BEclie.tipo = dr.GetInt32(6)
                End If
                If (Not dr.IsDBNull(7)) Then
                    BEclie.telefono = dr.GetString(7)
                End If

                If (Not dr.IsDBNull(8)) Then
                    BEclie.Latitud = dr.GetString(8)
                End If

                If (Not dr.IsDBNull(9)) Then
                    BEclie.Longitud = dr.GetString(9)
                End If
                If (Not dr.IsDBNull(10)) Then
                    BEclie.IdTipoCiudad = dr.GetString(10)
                End If
                If (Not dr.IsDBNull(11)) Then
                    BEclie.IdZona = dr.GetInt32(11)
                End If
                If (Not dr.IsDBNull(12)) Then
                    BEclie.IdRuta = dr.GetInt32(12)
                End If
                If (Not dr.IsDBNull(13)) Then
                    BEclie.IdNegocio = dr.GetInt32(13)
                End If
                If (Not dr.IsDBNull(14)) Then
                    BEclie.nit = dr.GetString(14)
                End If
                If (Not dr.IsDBNull(15)) Then
                    BEclie.contacto = dr.GetString(15)
                End If
                If (Not dr.IsDBNull(16)) Then
                    BEclie.NombreNit = dr.GetString(16)
                End If

                BEClient.Add(BEclie)
            End While
            dr.Close()
            conection.dispose()
            Return BEClient
        Catch ex As Exception
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Splits on commas and trims each piece, so "1, 2 ,3" gives "1", "2", "3". Empty entries are
    ''' kept, so "1,,2" gives a middle "" that becomes a parameter of its own.
    ''' </summary>
    Private Shared Function SplitNumericList(ByVal values As String) As String()
        Dim parts As String() = values.Split(","c)
        For i As Integer = 0 To parts.Length - 1
            parts(i) = parts(i).Trim()
        Next
        Return parts
    End Function

    ''' <summary>
    ''' Splits on the three-character sequence quote, comma, quote, so A','B gives A and B. Pieces
    ''' are not trimmed, and a quote before the first value or after the last stays part of that
    ''' value.
    ''' </summary>
    Private Shared Function SplitQuotedList(ByVal values As String) As String()
        Return values.Split(New String() {"','"}, StringSplitOptions.None)
    End Function

    Private Shared Function AddInParameters(ByVal cmd As MySqlCommand, ByVal prefix As String, ByVal values As String()) As String
        Dim names As New List(Of String)
        For i As Integer = 0 To values.Length - 1
            Dim name As String = "@" & prefix & i.ToString()
            cmd.Parameters.AddWithValue(name, values(i))
            names.Add(name)
        Next
        Return String.Join(",", names)
    End Function

    ''' <summary>
    ''' Looks up one customer by IdCliente with the nombre and estado conditions but without the
    ''' IdTipoCliente = 'CLIENTE' condition the list methods use. When no row matches it returns a
    ''' fresh ClientesDistribucion with default fields rather than Nothing; Nothing means an
    ''' exception occurred.
    ''' </summary>
    Public Function getByIdCliente(ByVal IdCliente As String) As ClientesDistribucion
        Try

            Dim conection As Conection = New Conection()
            Dim dataAdapter As MySqlDataAdapter = New MySqlDataAdapter()
            Dim sqlquery_ As String
            sqlquery_ = " SELECT IdCliente,IdSucursal,idTipoCliente,idgrupocliente,nombre,direccion,tipo,telefono,latitud,longitud,IdTipoCiudad,IdZona,IdRuta,IdNegocio,nit,contacto,nombreNit FROM tblclientes where  nombre is not null and estado =1 and IdCliente = @IdCliente "


            Dim cmd As MySqlCommand = New MySqlCommand
            Dim dr As MySqlDataReader

            cmd.Connection = conection.conexion
            cmd.CommandText = sqlquery_
            cmd.Parameters.AddWithValue("@IdCliente", IdCliente)
            dataAdapter.SelectCommand = cmd
            dr = cmd.ExecuteReader
            ' Created before Read so the not-found case still returns an object.
            Dim BEclie As ClientesDistribucion = New ClientesDistribucion()

            If dr.Read Then


                BEclie.IdCliente = dr.GetString(0)

                If (Not dr.IsDBNull(1)) Then
                    BEclie.IdSucursal = dr.GetString(1)
                End If
                If (Not dr.IsDBNull(2)) Then
                    BEclie.IdTipoCliente = dr.GetString(2)
                End If
                If (Not dr.IsDBNull(3)) Then
                    BEclie.IdGrupoCliente = dr.GetString(3)
                End If

                If (Not dr.IsDBNull(4)) Then
                    BEclie.nombre = dr.GetString(4)
                End If
                If (Not dr.IsDBNull(5)) Then
                    BEclie.direccion = dr.GetString(5)
                End If
                If (Not dr.IsDBNull(6)) Then
                    BEclie.tipo = dr.GetInt32(6)
                End If
                If (Not dr.IsDBNull(7)) Then
                    BEclie.telefono = dr.GetString(7)
                End If

                If (Not dr.IsDBNull(8)) Then
                    BEclie.Latitud = dr.GetString(8)
                End If

                If (Not dr.IsDBNull(9)) Then
                    BEclie.Longitud = dr.GetString(9)
                End If
                If (Not dr.IsDBNull(10)) Then
                    BEclie.IdTipoCiudad = dr.GetString(10)
                End If
                If (Not dr.IsDBNull(11)) Then
                    BEclie.IdZona = dr.GetInt32(11)
                End If
                If (Not dr.IsDBNull(12)) Then
                    BEclie.IdRuta = dr.GetInt32(12)
                End If
                If (Not dr.IsDBNull(13)) Then
                    BEclie.IdNegocio = dr.GetInt32(13)
                End If
                If (Not dr.IsDBNull(14)) Then
                    BEclie.nit = dr.GetString(14)
                End If
                If (Not dr.IsDBNull(15)) Then
                    BEclie.contacto = dr.GetString(15)
                End If
                If (Not dr.IsDBNull(16)) Then
                    BEclie.NombreNit = dr.GetString(16)
                End If
            End If
            dr.Dispose()
            dr.Close()
            conection.dispose()
            Return BEclie
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns at most 200 customers of one branch together with their price table id. The inner
    ''' join drops customers with no row in tbltablapreciocliente and repeats a customer once for
    ''' each price row it has, and estado is not filtered here.
    ''' </summary>
    Public Function listAllBySucursal(ByVal IdSucursal As String) As List(Of Clientes)
        Try

            Dim conection As Conection = New Conection()
            Dim dataAdapter As MySqlDataAdapter = New MySqlDataAdapter()
            Dim sqlquery_ As String
            Dim BEClient As List(Of Clientes) = New List(Of Clientes)

            sqlquery_ = " SELECT c.IdCliente,c.IdSucursal,c.idTipoCliente,c.idgrupocliente,c.nombre,c.direccion,tpc.IdTabla FROM tblclientes c inner join tbltablapreciocliente tpc on tpc.IdCliente = c.IdCliente where IdSucursal=@IdSucursal and nombre is not null limit 200 "

            Dim cmd As MySqlCommand = New MySqlCommand
            Dim dr As MySqlDataReader

            cmd.Connection = conection.conexion
            cmd.CommandText = sqlquery_
            cmd.Parameters.AddWithValue("@IdSucursal", IdSucursal)
            dataAdapter.SelectCommand = cmd
            dr = cmd.ExecuteReader

            While dr.Read
                Dim BEclie As Clientes = New Clientes()

                BEclie.IdCliente = dr.GetString(0)

                If (Not dr.IsDBNull(1)) Then
                    BEclie.IdSucursal = dr.GetString(1)
                End If
                If (Not dr.IsDBNull(2)) Then
                    BEclie.IdTipoCliente = dr.GetString(2)
                End If
                If (Not dr.IsDBNull(3)) Then
                    BEclie.IdGrupoCliente = dr.GetString(3)
                End If

                If (Not dr.IsDBNull(4)) Then
                    BEclie.nombre = dr.GetString(4)
                End If
                If (Not dr.IsDBNull(5)) Then
                    BEclie.direccion = dr.GetString(5)
                End If
                If (Not dr.IsDBNull(6)) Then
                    ' IdTabla comes from the joined price table; it is the only field here not
                    ' taken from tblclientes.
                    BEclie.IdTablaPrecio = dr.GetInt32(6)
                End If
                BEClient.Add(BEclie)
            End While
            dr.Dispose()
            dr.Close()
            conection.dispose()
            Return BEClient
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Counts the customer's orders with Estado 2 and sums their monto over the last tiempo days,
    ''' today included. With tiempo = "30", DATE(fecha) must fall between CURDATE() minus 30 days
    ''' and CURDATE(), a span of 31 calendar days. The aggregate always yields one row, so the loop
    ''' runs once; with no matching orders the count is 0 and IFNULL turns the NULL sum into 0.
    ''' </summary>
    Public Function getHistPedidos(ByVal tiempo As String, ByVal IdCliente As String) As HistPedidos
        Dim BEHist As HistPedidos


        Try
            Dim conection As Conection = New Conection()
            Dim dataAdapter As MySqlDataAdapter = New MySqlDataAdapter()
            Dim sqlquery_ As String
            BEHist = New HistPedidos()

            sqlquery_ = " select count(IdPedido) as TotalPedidos,IFNULL(sum(monto), 0) as TotalMonto  From tblpedidosmobil  Where Estado = 2 And IdCliente = @IdCliente  And DATE(fecha) BETWEEN DATE_SUB(CURDATE(),INTERVAL @tiempo DAY) and CURDATE() "

            Dim cmd As MySqlCommand = New MySqlCommand
            Dim dr As MySqlDataReader

            cmd.Connection = conection.conexion
            cmd.CommandText = sqlquery_
            cmd.Parameters.AddWithValue("@IdCliente", IdCliente)
            ' tiempo is bound as a parameter inside INTERVAL ... DAY, so it must be text MySQL can
            ' read as a day count.
            cmd.Parameters.AddWithValue("@tiempo", tiempo)
            dataAdapter.SelectCommand = cmd
            dr = cmd.ExecuteReader
            While dr.Read
                BEHist.TotalPedidos = dr.GetDouble(0)
                BEHist.TotalMonto = dr.GetDouble(1)
            End While
            dr.Dispose()
            dr.Close()
            conection.dispose()
            Return BEHist
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Class
