' Reads product availability from tblinventarioeditorial joined to tblalmacenes and returns one
' Stock per inventory row. Two of the queries filter by a single warehouse id; the third follows a
' seller through tblalmacenvendedor to every warehouse linked to that seller. Each method opens
' its own Conection and maps columns by position. Any exception returns Nothing, and no matching
' rows return an empty list.
Imports MySql.Data.MySqlClient
Imports Entities
Public Class DALStock

    ''' <summary>
    ''' Lists each inventory row of one warehouse whose IdProducto is non-NULL, including rows with
    ''' zero or negative availability; the query filters on IdAlmacen alone.
    ''' </summary>
    Public Function ListByAlmacen(ByVal IdVendedor As String, ByVal IdAlmacen As String) As List(Of Stock)

        Dim cn As New Conection
        Try
            Dim da As New MySqlDataAdapter
            Dim dr As MySqlDataReader

            Dim sSql As String
            Dim res As New List(Of Stock)

            sSql = "  SELECT a.IdAlmacen as IdAlmacen,a.nombre as nombre,ie.IdProducto as IdProducto,    ie.disponibilidad as stock FROM  tblalmacenes a     inner join tblinventarioeditorial ie on ie.IdAlmacen = a.IdAlmacen    where ie.IdProducto is not null and a.IdAlmacen = @IdAlmacen"

            Dim cmd As New MySqlCommand
            cmd.Connection = cn.conexion
            cmd.CommandText = sSql
            cmd.Parameters.AddWithValue("@IdAlmacen", IdAlmacen)
            da.SelectCommand = cmd
            dr = cmd.ExecuteReader()

            While dr.Read()
                Dim resObj As New Entities.Stock
                ' IdAlmacen comes from the join key, so it is never NULL here. Stock is read with
                ' GetDouble, which needs disponibilidad to be numeric.
                resObj.IdAlmacen = dr.GetString(0)
                If Not dr.IsDBNull(1) Then resObj.nombre = dr.GetString(1)
                If Not dr.IsDBNull(2) Then resObj.IdProducto = dr.GetString(2)
                If Not dr.IsDBNull(3) Then resObj.stock = dr.GetDouble(3)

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
    ''' Runs the same warehouse query and mapping as the two-argument ListByAlmacen, so both return
    ''' the same rows for the same IdAlmacen.
    ''' </summary>
    Public Function ListByAlmacenVenta(ByVal IdVendedor As String, ByVal IdAlmacen As String) As List(Of Stock)

        Try
            Dim cn As New Conection
            Dim da As New MySqlDataAdapter
            Dim dr As MySqlDataReader

            Dim sSql As String
            Dim res As New List(Of Stock)

            sSql = "  SELECT a.IdAlmacen as IdAlmacen,a.nombre as nombre,ie.IdProducto as IdProducto,    ie.disponibilidad as stock FROM  tblalmacenes a     inner join tblinventarioeditorial ie on ie.IdAlmacen = a.IdAlmacen    where ie.IdProducto is not null and a.IdAlmacen = @IdAlmacen "

            Dim cmd As New MySqlCommand
            cmd.Connection = cn.conexion
            cmd.CommandText = sSql
            cmd.Parameters.AddWithValue("@IdAlmacen", IdAlmacen)
            da.SelectCommand = cmd
            dr = cmd.ExecuteReader()

            While dr.Read()
                Dim resObj As New Entities.Stock
                resObj.IdAlmacen = dr.GetString(0)
                If Not dr.IsDBNull(1) Then resObj.nombre = dr.GetString(1)
                If Not dr.IsDBNull(2) Then resObj.IdProducto = dr.GetString(2)
                If Not dr.IsDBNull(3) Then resObj.stock = dr.GetDouble(3)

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

    ''' <summary>
    ''' Returns stock from every warehouse linked to the seller in tblalmacenvendedor, keeping only
    ''' rows with disponibilidad above 0. A seller linked to two warehouses gets rows from both, so
    ''' one IdProducto can appear twice with different IdAlmacen values, and callers that need a
    ''' per-product total must add them up.
    ''' </summary>
    Public Function ListByAlmacen(ByVal IdVendedor As String) As List(Of Stock)

        Try
            Dim cn As New Conection
            Dim da As New MySqlDataAdapter
            Dim dr As MySqlDataReader

            Dim sSql As String
            Dim res As New List(Of Stock)

            sSql = " SELECT a.IdAlmacen as IdAlmacen,a.nombre as nombre,ie.IdProducto as IdProducto,  ie.disponibilidad as stock FROM tblvendedores v   inner join tblalmacenvendedor av on av.IdVendedor = v.IdVendedor  inner join tblalmacenes a on a.IdAlmacen = av.IdAlmacen  inner join tblinventarioeditorial ie on ie.IdAlmacen = a.IdAlmacen  where v.IdVendedor=@IdVendedor and ie.disponibilidad > 0 "

            Dim cmd As New MySqlCommand
            cmd.Connection = cn.conexion
            cmd.CommandText = sSql
            cmd.Parameters.AddWithValue("@IdVendedor", IdVendedor)
            da.SelectCommand = cmd
            dr = cmd.ExecuteReader()

            ' The mapping is the same as in the single-warehouse queries, so callers can handle
            ' all three lists the same way.
            While dr.Read()
                Dim resObj As New Entities.Stock
                resObj.IdAlmacen = dr.GetString(0)
                If Not dr.IsDBNull(1) Then resObj.nombre = dr.GetString(1)
                If Not dr.IsDBNull(2) Then resObj.IdProducto = dr.GetString(2)
                If Not dr.IsDBNull(3) Then resObj.stock = dr.GetDouble(3)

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
