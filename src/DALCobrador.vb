' Reads collector and seller records from MySQL into Entities objects for a branch, an IMEI or a
' collector id. Each method creates a Conection, attaches a parameterized MySqlCommand to its
' conexion, executes a reader, copies columns by ordinal into new entity instances, and then
' closes the reader and disposes the connection. Nullable columns are copied only when they are
' not DBNull, so missing values leave the property at its default. Any exception is caught and
' Nothing is returned, so callers must treat Nothing as a failure rather than as an empty result.
Imports MySql.Data.MySqlClient
Imports Entities

Public Class DALCobrador

    ''' <summary>
    ''' Lists the collectors of a branch that have at least one row in tblcobrospendientes, because
    ''' the inner join drops collectors with none. DISTINCT applies to the whole selected row, so a
    ''' collector with many pending rows still appears once. The collector id is aliased IdVendedor
    ''' and stored in CobradorWeb.IdVendedor.
    ''' </summary>
    Function listAll(idSucursal As String) As List(Of CobradorWeb)
        Try
            Dim cn As New Conection
            Dim da As New MySqlDataAdapter
            Dim _query As String
            Dim BECobradores As New List(Of CobradorWeb)

            _query = " SELECT DISTINCT(co.idcobrador) as IdVendedor,co.nombre,co.direccion,co.telefono,co.referencia,co.email FROM tblcobradores co inner join tblcobrospendientes c on c.IdCobrador = co.IdCobrador where co.idSucursal=@idSucursal"


            Dim cmd As New MySqlCommand
            cmd.Connection = cn.conexion
            cmd.CommandText = _query
            cmd.Parameters.AddWithValue("@idSucursal", idSucursal)
            da.SelectCommand = cmd
            Dim dr As MySqlDataReader


            dr = cmd.ExecuteReader()

            While (dr.Read() = True)
                Dim Item As New CobradorWeb

                ' Ordinals follow the SELECT list: 0 id, 1 nombre, 2 direccion, 3 telefono, 4
                ' referencia, 5 email. Reordering the query columns means changing these indexes.
                ' The id is read without a null check.
                Item.IdVendedor = dr.GetString(0)
                If (Not dr.IsDBNull(1)) Then Item.nombre = dr.GetString(1)
                If (Not dr.IsDBNull(2)) Then Item.direccion = dr.GetString(2)
                If (Not dr.IsDBNull(3)) Then Item.telefono = dr.GetString(3)
                If (Not dr.IsDBNull(4)) Then Item.referencia = dr.GetString(4)
                If (Not dr.IsDBNull(5)) Then Item.email = dr.GetString(5)
                BECobradores.Add(Item)

            End While
            dr.Close()
            cn.dispose()

            Return BECobradores

        Catch ex As Exception

            ' Nothing here means the query failed. A branch with no matching collectors returns an
            ' empty list instead.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same shape and result type as listAll, but it reads tblvendedores with no join, so every
    ''' seller of the branch is returned whether or not it has pending collections. DISTINCT over
    ''' the full row removes only rows that are exact duplicates.
    ''' </summary>
    Function listAllByVendedores(idSucursal As String) As List(Of CobradorWeb)
        Try
            Dim cn As New Conection
            Dim da As New MySqlDataAdapter
            Dim _query As String
            Dim BECobradores As New List(Of CobradorWeb)

            _query = " SELECT DISTINCT(co.IdVendedor) as IdVendedor,co.nombre,co.direccion,co.telefono,co.referencia,co.email FROM tblvendedores co where co.idSucursal=@idSucursal"


            Dim cmd As New MySqlCommand
            cmd.Connection = cn.conexion
            cmd.CommandText = _query
            cmd.Parameters.AddWithValue("@idSucursal", idSucursal)
            da.SelectCommand = cmd
            Dim dr As MySqlDataReader


            dr = cmd.ExecuteReader()

            While (dr.Read() = True)
                Dim Item As New CobradorWeb

                Item.IdVendedor = dr.GetString(0)
                If (Not dr.IsDBNull(1)) Then Item.nombre = dr.GetString(1)
                If (Not dr.IsDBNull(2)) Then Item.direccion = dr.GetString(2)
                If (Not dr.IsDBNull(3)) Then Item.telefono = dr.GetString(3)
                If (Not dr.IsDBNull(4)) Then Item.referencia = dr.GetString(4)
                If (Not dr.IsDBNull(5)) Then Item.email = dr.GetString(5)
                BECobradores.Add(Item)

            End While
            dr.Close()
            cn.dispose()

            Return BECobradores

        Catch ex As Exception

            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Looks up a portfolio assignment by device IMEI and joins it to its collector's name. Only
    ''' the first row the reader returns is used, so with several assignments for one IMEI the
    ''' choice depends on the server's row order. When there is no row the method returns Nothing,
    ''' and the Finally block disposes the connection on every exit path.
    ''' </summary>
    Function SearchById(imei As String) As Cobrador
        Dim cn As New Conection
        Try
            Dim da As New MySqlDataAdapter
            Dim _query As String
            Dim BECobrador As New Cobrador

            _query = " SELECT a.IdCobrador as idCobrador,a.IdSucursal as idSucursal,c.nombre,a.IdGestion as idGestion,a.estado as estado,a.imei as imei FROM tblasignacioncartera a inner join tblcobradores c on c.idCobrador = a.idCobrador where a.imei = @imei"


            Dim cmd As New MySqlCommand
            cmd.Connection = cn.conexion
            cmd.CommandText = _query
            cmd.Parameters.AddWithValue("@imei", imei)
            da.SelectCommand = cmd
            Dim dr As MySqlDataReader

            dr = cmd.ExecuteReader()

            If (dr.Read() = True) Then
                BECobrador.idCobrador = dr.GetString(0)
                If (Not dr.IsDBNull(1)) Then BECobrador.idSucursal = dr.GetString(1)
                If (Not dr.IsDBNull(2)) Then BECobrador.nombre = dr.GetString(2)
                ' idGestion and estado are read as 32-bit integers, so those columns must hold
                ' integer values.
                If (Not dr.IsDBNull(3)) Then BECobrador.idGestion = dr.GetInt32(3)
                If (Not dr.IsDBNull(4)) Then BECobrador.estado = dr.GetInt32(4)
                If (Not dr.IsDBNull(5)) Then BECobrador.imei = dr.GetString(5)
            Else
                Return Nothing
            End If

            dr.Close()
            cn.dispose()

            Return BECobrador

        Catch ex As Exception
            Return Nothing
        Finally
            cn.dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same query and mapping as SearchById, keyed on the collector id instead of the IMEI. A
    ''' collector with no tblasignacioncartera row is not found, and the method returns Nothing.
    ''' </summary>
    Function SearchByIdCobrador(id As String) As Cobrador
        Dim cn As New Conection
        Try
            Dim da As New MySqlDataAdapter
            Dim _query As String
            Dim BECobrador As New Cobrador

            _query = " SELECT a.IdCobrador as idCobrador,a.IdSucursal as idSucursal,c.nombre,a.IdGestion as idGestion,a.estado as estado,a.imei as imei FROM tblasignacioncartera a inner join tblcobradores c on c.idCobrador = a.idCobrador where c.IdCobrador = @id"


            Dim cmd As New MySqlCommand
            cmd.Connection = cn.conexion
            cmd.CommandText = _query
            cmd.Parameters.AddWithValue("@id", id)
            da.SelectCommand = cmd
            Dim dr As MySqlDataReader

            dr = cmd.ExecuteReader()

            If (dr.Read() = True) Then
                BECobrador.idCobrador = dr.GetString(0)
                If (Not dr.IsDBNull(1)) Then BECobrador.idSucursal = dr.GetString(1)
                If (Not dr.IsDBNull(2)) Then BECobrador.nombre = dr.GetString(2)
                If (Not dr.IsDBNull(3)) Then BECobrador.idGestion = dr.GetInt32(3)
                If (Not dr.IsDBNull(4)) Then BECobrador.estado = dr.GetInt32(4)
                If (Not dr.IsDBNull(5)) Then BECobrador.imei = dr.GetString(5)
            Else
                Return Nothing
            End If

            dr.Close()
            cn.dispose()

            Return BECobrador

        Catch ex As Exception
            Return Nothing
        Finally
            cn.dispose()
        End Try
    End Function

End Class
