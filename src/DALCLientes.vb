' Reads and writes customer rows in tblclientes through MySQL, and each method creates its own
' Conection and disposes it when done. Save and SaveWithOutPriceList insert a new customer when
' the entity's StatusType is Insert and then mark it Obtain; Save also records a weekday row. The
' lookup and list methods map reader columns by position onto Clientes and skip NULL columns so
' the entity keeps its defaults. They turn any exception into Nothing, while UpdateClientePosicion
' passes failures on to the caller.
Imports MySql.Data.MySqlClient
Imports Entities
Public Class DALCLientes
    Public Sub Save(ByRef BEObj As ClientesDistribucion)
        Dim query = ""
        If BEObj.StatusType = Enumerator.StatusType.Insert Then
            ' Two statements go in one command: the customer row with estado fixed at 1, then a
            ' TBLCLIENTEDIAMES row that pairs MySQL's DAYOFWEEK(NOW()) on the server clock (1 =
            ' Sunday to 7 = Saturday) with the new customer id. The second insert names no
            ' columns, so it relies on that table having exactly those two columns in that order.
            query = "INSERT INTO tblclientes (IdCliente,IdSucursal,IdTipoCliente,Nombre,Direccion,Telefono,Contacto,Nit,Tipo,estado,latitud,longitud,IdZona,IdRuta,IdNegocio,IdTipoCiudad,NombreNit,IdFecha) VALUES(@IdCliente,@IdSucursal, @IdTipoCliente, @Nombre,@Direccion,@Telefono, @Contacto,@Nit,@Tipo,1,@Latitud,@Longitud,@IdZona,@IdRuta,@IdNegocio,@IdTipoCiudad,@NombreNit,@IdFecha);  INSERT INTO TBLCLIENTEDIAMES VALUES (dayofweek(now()),@IdClienteDia) ;"
        ElseIf BEObj.StatusType = Enumerator.StatusType.Update Then
            query = "UPDATE tblenviofood SET Estado= {0}  WHERE IdEnvio = {1}"
        ElseIf BEObj.StatusType = Enumerator.StatusType.Delete Then
            query = "DELETE FROM Sale.PsOrder WHERE Id = @Id"
        End If
        Dim cn As New Conection

        Try
            Dim da As New MySqlDataAdapter
            Dim cmd As New MySqlCommand

            If BEObj.StatusType = Enumerator.StatusType.Insert Then
                cmd.Connection = cn.conexion
                cmd.CommandText = query
                cmd.Parameters.AddWithValue("@IdCliente", BEObj.IdCliente)
                cmd.Parameters.AddWithValue("@IdSucursal", BEObj.IdSucursal)
                cmd.Parameters.AddWithValue("@IdTipoCliente", BEObj.IdTipoCliente)
                cmd.Parameters.AddWithValue("@Nombre", BEObj.nombre)
                cmd.Parameters.AddWithValue("@Direccion", BEObj.direccion)
                cmd.Parameters.AddWithValue("@Telefono", BEObj.telefono)
                cmd.Parameters.AddWithValue("@Contacto", BEObj.contacto)
                cmd.Parameters.AddWithValue("@Nit", BEObj.nit)
                cmd.Parameters.AddWithValue("@Tipo", BEObj.tipo)
                cmd.Parameters.AddWithValue("@Latitud", BEObj.Latitud)
                cmd.Parameters.AddWithValue("@Longitud", BEObj.Longitud)
                cmd.Parameters.AddWithValue("@IdZona", BEObj.IdZona)
                cmd.Parameters.AddWithValue("@IdRuta", BEObj.IdRuta)
                cmd.Parameters.AddWithValue("@IdNegocio", BEObj.IdNegocio)
                cmd.Parameters.AddWithValue("@IdTipoCiudad", BEObj.IdTipoCiudad)
                cmd.Parameters.AddWithValue("@NombreNit", BEObj.NombreNit)
                ' @IdClienteDia repeats IdCliente so the weekday row refers to the customer
                ' inserted just before it.
                cmd.Parameters.AddWithValue("@IdClienteDia", BEObj.IdCliente)
                ' IdFecha is the local time of the machine running this code, formatted to the
                ' minute, so a save at 14:05:59 is stored as 14:05. The weekday above comes from
                ' the database server's clock instead.
                cmd.Parameters.AddWithValue("@IdFecha", Format(Date.Now, "yyyy-MM-dd HH:mm"))
                da.SelectCommand = cmd
                ' The status becomes Obtain before the command runs. Because BEObj is ByRef, the
                ' caller sees Obtain whether or not the insert succeeds; a failure is rethrown.
                BEObj.StatusType = Enumerator.StatusType.Obtain
                ' ExecuteReader runs both inserts; the reader returns no rows and is released at
                ' once so the connection can be disposed in Finally.
                Dim rd As MySqlDataReader = cmd.ExecuteReader()
                rd.Dispose()
                rd.Close()
            End If

        Catch ex As Exception
            ' The exception is written to the console and rethrown to the caller.
            Console.WriteLine(ex.ToString)
            Throw
        Finally
            cn.dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Inserts a customer using only eight basic columns; estado, coordinates, zone, route and the
    ''' weekday row are not written here.
    ''' </summary>
    Public Sub SaveWithOutPriceList(ByRef BEObj As Clientes)

        Dim query = ""
        If BEObj.StatusType = Enumerator.StatusType.Insert Then
            query = "INSERT INTO tblclientes (IdCliente,IdSucursal,IdTipoCliente,Nombre,Direccion,Telefono,Contacto,Nit) VALUES(@IdCliente,@IdSucursal, @IdTipoCliente, @Nombre,@Direccion,@Telefono, @Contacto,@Nit)"
        ElseIf BEObj.StatusType = Enumerator.StatusType.Update Then
            query = "UPDATE tblenviofood SET Estado= {0}  WHERE IdEnvio = {1}"
        ElseIf BEObj.StatusType = Enumerator.StatusType.Delete Then
            query = "DELETE FROM Sale.PsOrder WHERE Id = @Id"
        End If
        Dim cn As New Conection

        Try
            Dim da As New MySqlDataAdapter
            Dim cmd As New MySqlCommand

            If BEObj.StatusType = Enumerator.StatusType.Insert Then
                cmd.Connection = cn.conexion
                cmd.CommandText = query
                cmd.Parameters.AddWithValue("@IdCliente", BEObj.IdCliente)
                cmd.Parameters.AddWithValue("@IdSucursal", BEObj.IdSucursal)
                cmd.Parameters.AddWithValue("@IdTipoCliente", BEObj.IdTipoCliente)
                cmd.Parameters.AddWithValue("@Nombre", BEObj.nombre)
                cmd.Parameters.AddWithValue("@Direccion", BEObj.direccion)
                cmd.Parameters.AddWithValue("@Telefono", BEObj.telefono)
                cmd.Parameters.AddWithValue("@Contacto", BEObj.nombre)
                cmd.Parameters.AddWithValue("@Nit", BEObj.nit)
                da.SelectCommand = cmd
                ' As in Save, the status becomes Obtain before the command runs. Because the Catch
                ' below is empty, an exception from the insert does not reach the caller, who
                ' still sees Obtain.
                BEObj.StatusType = Enumerator.StatusType.Obtain
                Dim rd As MySqlDataReader = cmd.ExecuteReader()
                rd.Dispose()
                rd.Close()
            End If

        Catch ex As Exception
        Finally
            cn.dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The query matches idCliente, whatever the method name says. A missing row returns an empty
    ''' new Clientes rather than Nothing, while any exception returns Nothing, so callers must
    ''' handle both results.
    ''' </summary>
    Public Function searchByNit(id As String) As Clientes
        Dim rd As MySqlDataReader
        Dim cn As New Conection
        Dim cmd As New MySqlCommand
        Dim res As New Clientes
        Try
            Dim da As New MySql.Data.MySqlClient.MySqlDataAdapter
            Dim sSql As String

            sSql = " SELECT IdCliente,IdSucursal,idTipoCliente,idgrupocliente,nombre,direccion,latitud,longitud FROM tblclientes where idCliente = @id"

            cmd.Connection = cn.conexion
            cmd.CommandText = sSql
            cmd.Parameters.AddWithValue("@id", id)
            da.SelectCommand = cmd
            rd = cmd.ExecuteReader()

            ' Column 0 is read without a NULL check, so idCliente is assumed non-NULL; the other
            ' columns are assigned only when present. Latitud and Longitud are read as strings.
            If rd.Read Then
                res.IdCliente = rd.GetString(0)
                If Not rd.IsDBNull(1) Then res.IdSucursal = rd.GetString(1)
                If Not rd.IsDBNull(2) Then res.IdTipoCliente = rd.GetString(2)
                If Not rd.IsDBNull(3) Then res.IdGrupoCliente = rd.GetString(3)
                If Not rd.IsDBNull(4) Then res.nombre = rd.GetString(4)
                If Not rd.IsDBNull(5) Then res.direccion = rd.GetString(5)
                If Not rd.IsDBNull(6) Then res.Latitud = rd.GetString(6)
                If Not rd.IsDBNull(7) Then res.Longitud = rd.GetString(7)
            End If
        Catch ex As Exception
            Return Nothing
        Finally
            ' rd is still Nothing if the failure came before ExecuteReader, and the check avoids a
            ' NullReferenceException inside Finally. A Return Nothing from Catch still applies
            ' after this block runs.
            If rd IsNot Nothing Then
                rd.Close()
                rd.Dispose()
            End If
            cn.dispose()
        End Try
        Return res
    End Function

    ''' <summary>
    ''' Returns rows where idTipoCliente is 'CLIENTE', ESTADO is 1, and IdSucursal and nombre are
    ''' both non-NULL. If no rows match, the list is empty; any exception returns Nothing.
    ''' </summary>
    Public Function listAll() As List(Of Clientes)

        Dim cn As New Conection
        Try
            Dim da As New MySql.Data.MySqlClient.MySqlDataAdapter
            Dim sSql As String
            Dim res As New List(Of Clientes)
            sSql = " SELECT IdCliente,IdSucursal,idTipoCliente,idgrupocliente,nombre,direccion,latitud,longitud,nit FROM tblclientes where  IdSucursal is not null and nombre is not null and idTipoCliente = 'CLIENTE' AND ESTADO = 1"

            Dim cmd As New MySqlCommand
            cmd.Connection = cn.conexion
            cmd.CommandText = sSql
            da.SelectCommand = cmd
            Dim dr As MySqlDataReader = cmd.ExecuteReader()

            ' Each row gets a fresh Clientes. The WHERE clause already excludes NULL IdSucursal
            ' and nombre, so those two checks always pass here, while the remaining columns may
            ' keep their defaults.
            While dr.Read()
                Dim resObj As New Clientes
                resObj.IdCliente = dr.GetString(0)
                If Not dr.IsDBNull(1) Then resObj.IdSucursal = dr.GetString(1)
                If Not dr.IsDBNull(2) Then resObj.IdTipoCliente = dr.GetString(2)
                If Not dr.IsDBNull(3) Then resObj.IdGrupoCliente = dr.GetString(3)
                If Not dr.IsDBNull(4) Then resObj.nombre = dr.GetString(4)
                If Not dr.IsDBNull(5) Then resObj.direccion = dr.GetString(5)
                If Not dr.IsDBNull(6) Then resObj.Latitud = dr.GetString(6)
                If Not dr.IsDBNull(7) Then resObj.Longitud = dr.GetString(7)
                If Not dr.IsDBNull(8) Then resObj.nit = dr.GetString(8)
                res.Add(resObj)
            End While
            dr.Dispose()
            dr.Close()
            cn.dispose()
            Return res
        Catch ex As Exception
            Return Nothing
        Finally
            cn.dispose()
        End Try
    End Function
    ''' <summary>
    ''' Uses the same columns, filters and mapping as listAll, but selects rows whose idTipoCliente
    ''' is 'PROVEEDOR'.
    ''' </summary>
    Public Function listProveedores() As List(Of Clientes)

        Dim cn As New Conection
        Try
            Dim da As New MySql.Data.MySqlClient.MySqlDataAdapter
            Dim sSql As String
            Dim res As New List(Of Clientes)
            sSql = " SELECT IdCliente,IdSucursal,idTipoCliente,idgrupocliente,nombre,direccion,latitud,longitud,nit FROM tblclientes where  IdSucursal is not null and nombre is not null and idTipoCliente = 'PROVEEDOR' AND ESTADO = 1"

            Dim cmd As New MySqlCommand
            cmd.Connection = cn.conexion
            cmd.CommandText = sSql
            da.SelectCommand = cmd
            Dim dr As MySqlDataReader = cmd.ExecuteReader()

            While dr.Read()
                Dim resObj As New Clientes
                resObj.IdCliente = dr.GetString(0)
                If Not dr.IsDBNull(1) Then resObj.IdSucursal = dr.GetString(1)
                If Not dr.IsDBNull(2) Then resObj.IdTipoCliente = dr.GetString(2)
                If Not dr.IsDBNull(3) Then resObj.IdGrupoCliente = dr.GetString(3)
                If Not dr.IsDBNull(4) Then resObj.nombre = dr.GetString(4)
                If Not dr.IsDBNull(5) Then resObj.direccion = dr.GetString(5)
                If Not dr.IsDBNull(6) Then resObj.Latitud = dr.GetString(6)
                If Not dr.IsDBNull(7) Then resObj.Longitud = dr.GetString(7)
                If Not dr.IsDBNull(8) Then resObj.nit = dr.GetString(8)
                res.Add(resObj)
            End While
            dr.Dispose()
            dr.Close()
            cn.dispose()
            Return res
        Catch ex As Exception
            Return Nothing
        Finally
            cn.dispose()
        End Try
    End Function
    ''' <summary>
    ''' Writes only LATITUD and LONGITUD of the row matching IdCliente, and BEObj itself is not
    ''' modified despite ByRef. An unknown IdCliente updates nothing and raises no error.
    ''' </summary>
    Public Sub UpdateClientePosicion(ByRef BEObj As Clientes)

        Dim query = ""
        query = "UPDATE TBLCLIENTES SET LATITUD = @Latitud , LONGITUD = @Longitud WHERE IDCLIENTE = @IdCliente ;"
        Dim cn As New Conection

        Dim rd As MySqlDataReader
        Try
            Dim da As New MySqlDataAdapter
            Dim cmd As New MySqlCommand

            cmd.Connection = cn.conexion
            cmd.CommandText = query
            cmd.Parameters.AddWithValue("@Latitud", BEObj.Latitud)
            cmd.Parameters.AddWithValue("@Longitud", BEObj.Longitud)
            cmd.Parameters.AddWithValue("@IdCliente", BEObj.IdCliente)
            da.SelectCommand = cmd
            ' The UPDATE runs through ExecuteReader. The reader it returns is closed in Finally
            ' before the connection is disposed.
            rd = cmd.ExecuteReader()


        Catch ex As Exception
            ' Failures are passed on to the caller, unlike the lookup and list methods, which
            ' return Nothing.
            Throw ex
        Finally
            If rd IsNot Nothing Then
                rd.Dispose()
                rd.Close()
            End If
            cn.dispose()
        End Try

    End Sub
    ''' <summary>
    ''' Returns at most 200 customers of one branch together with their price table id. The inner
    ''' join drops customers without a tbltablapreciocliente row, and a customer with several such
    ''' rows appears once for each. Any exception returns Nothing.
    ''' </summary>
    Public Function listAllBySucursal(IdSucursal As String) As List(Of Clientes)

        Try
            Dim cn As New Conection
            Dim da As New MySql.Data.MySqlClient.MySqlDataAdapter
            Dim sSql As String
            Dim res As New List(Of Clientes)
            sSql = " SELECT c.IdCliente,c.IdSucursal,c.idTipoCliente,c.idgrupocliente,c.nombre,c.direccion,tpc.IdTabla FROM tblclientes c inner join tbltablapreciocliente tpc on tpc.IdCliente = c.IdCliente where IdSucursal=@IdSucursal and nombre is not null limit 200 "

            Dim cmd As New MySqlCommand
            cmd.Connection = cn.conexion
            cmd.CommandText = sSql
            cmd.Parameters.AddWithValue("@IdSucursal", IdSucursal)
            da.SelectCommand = cmd
            Dim dr As MySqlDataReader = cmd.ExecuteReader()

            While dr.Read()
                Dim resObj As New Clientes
                resObj.IdCliente = dr.GetString(0)
                If Not dr.IsDBNull(1) Then resObj.IdSucursal = dr.GetString(1)
                If Not dr.IsDBNull(2) Then resObj.IdTipoCliente = dr.GetString(2)
                If Not dr.IsDBNull(3) Then resObj.IdGrupoCliente = dr.GetString(3)
                If Not dr.IsDBNull(4) Then resObj.nombre = dr.GetString(4)
                If Not dr.IsDBNull(5) Then resObj.direccion = dr.GetString(5)
                ' IdTablaPrecio is read as Int32, unlike the id columns above, which are read as
                ' strings.
                If Not dr.IsDBNull(6) Then resObj.IdTablaPrecio = dr.GetInt32(6)
                res.Add(resObj)
            End While
            dr.Dispose()
            dr.Close()
            cn.dispose()
            Return res
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Class
