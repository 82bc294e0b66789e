' Builds an availability report for one warehouse. For each product with pending mobile orders it
' returns the ordered units, the stock recorded in tblinventarioeditorial and what remains after
' those orders. All the arithmetic happens in one SQL statement, and the reader maps its six
' columns into ReporteDisponible objects.
Imports Entities
Imports MySql.Data.MySqlClient

Public Class DALReporteDisponible
    Public Function listAll(IdAlmacen As String) As List(Of ReporteDisponible)
        Dim conection As Conection = New Conection
        Dim data As List(Of ReporteDisponible) = New List(Of ReporteDisponible)
        ' The reader is declared before the Try so that Finally can close it even when the query
        ' fails partway through.
        Dim dtrd As MySqlDataReader = Nothing
        Try
            Dim dataAdapter As MySqlDataAdapter = New MySqlDataAdapter()

            Dim SQLString As String


            ' The derived table pp multiplies each order line's Cantidad by the Cantidad of its
            ' price type and sums the results per product, counting only orders with Estado 1 in
            ' the warehouse. For example, 3 units of a type with Cantidad 12 plus 2 units of a
            ' type with Cantidad 1 give Pedidos 38, and with Disponibilidad 50, Saldo is 12.
            ' Products without such orders, or without an inventory row, are not listed.
            SQLString = " Select pp.*,ie.Disponibilidad as Disponible,(ie.Disponibilidad - pp.Pedidos) as Saldo  from tblinventarioeditorial ie,  (Select p.IdProducto As IdProducto,p.Descripcion,pm.IdAlmacen,SUM(dp.Cantidad*tp.Cantidad) As Pedidos  from tblproductos p  inner Join tbldetpedidosmobil dp on dp.IdProducto = p.IdProducto  inner Join tbltipoprecios tp On tp.IdProducto = dp.IdProducto And dp.IdTipo = tp.IdTipo And p.idproducto = dp.idproducto  inner Join tblpedidosmobil pm on pm.IdPedido = dp.IdPedido And pm.IdAlmacen =@IdAlmacen   where  pm.Estado = 1 group by p.IdProducto, p.Descripcion, pm.IdAlmacen ) pp   where ie.IdProducto = pp.IdProducto And ie.IdAlmacen = pp.IdAlmacen "

            Dim cmd As MySqlCommand = New MySqlCommand()
            cmd.Connection = conection.conexion
            cmd.CommandText = SQLString
            cmd.Parameters.AddWithValue("@IdAlmacen", IdAlmacen)
            dataAdapter.SelectCommand = cmd

            dtrd = cmd.ExecuteReader()

            While dtrd.Read()
                Dim Obj As ReporteDisponible = New ReporteDisponible
                ' pp.* yields IdProducto, Descripcion, IdAlmacen and Pedidos, followed by
                ' Disponible and Saldo, which is the order in which the columns are read here.
                Obj.IdProducto = dtrd.GetString(0)
                If Not dtrd.IsDBNull(1) Then Obj.Descripcion = dtrd.GetString(1)
                If Not dtrd.IsDBNull(2) Then Obj.IdAlmacen = dtrd.GetString(2)
                If Not dtrd.IsDBNull(3) Then Obj.Pedidos = dtrd.GetDecimal(3)
                If Not dtrd.IsDBNull(4) Then Obj.Disponible = dtrd.GetDecimal(4)
                If Not dtrd.IsDBNull(5) Then Obj.Saldo = dtrd.GetDecimal(5)

                data.Add(Obj)

            End While
        Catch ex As Exception
            ' On failure, any rows already read are thrown away, and Nothing is returned after
            ' Finally has closed the reader and disposed the connection.
            data = Nothing
        Finally
            If dtrd IsNot Nothing Then
                dtrd.Dispose()
                dtrd.Close()
            End If

            conection.dispose()
        End Try
        Return data
    End Function

End Class
