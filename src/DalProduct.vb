Imports Entities
Imports MySql.Data.MySqlClient
Imports MySql.Data
''' <summary>
''' Reads products from tblproductos, alone or joined with their warehouse rows in
''' tblinventarioeditorial.
''' </summary>
Public Class DALProduct
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Returns Nothing when no product matches or on any error. Prices here come from tblproductos
    ''' itself, not from any warehouse.
    ''' </summary>
    Public Function SearchById(id As String) As Product
        ' The connection wrapper is created outside the Try so that the Finally block can reach
        ' it. Finally runs after the normal Return, the not-found Return and the Catch Return, so
        ' dispose is reached on every exit from the Try.
        Dim oConectar As New Conection
        Try
            Dim adapter As New MySqlDataAdapter
            Dim sql As String
            Dim oProduct As New Product
            ' The value of @id is bound as a parameter rather than spliced into the SQL text. The
            ' order of this select list fixes ordinals 0 to 8 used by the getters below.
            sql = " SELECT IdProducto,IdGrupo,IdMedida,IdSubGrupo,descripcion,descripcion2,preciocosto,precioventa,estado FROM tblproductos where IdProducto = @id"

            Dim comando As New MySqlCommand
            ' Nothing here opens the connection, and ExecuteReader needs an open one. So conexion
            ' must already be open when Conection hands it out.
            comando.Connection = oConectar.conexion
            comando.CommandText = sql
            comando.Parameters.AddWithValue("@id", id)
            adapter.SelectCommand = comando
            Dim oReader As MySqlDataReader
            oReader = comando.ExecuteReader()
            ' Only one Read is done, so if several rows share the id, the first row the server
            ' returns becomes the result.
            If oReader.Read() Then

                ' IdProducto is read without a null check.
                oProduct.IdProducto = oReader.GetString(0)
                ' Each nullable column is checked with IsDBNull before its typed getter, because
                ' GetString, GetDecimal and GetInt32 throw on DBNull. A null column leaves the
                ' property at whatever New Product gave it.
                If oReader.IsDBNull(1) = False Then oProduct.IdGrupo = oReader.GetString(1)
                If oReader.IsDBNull(2) = False Then oProduct.IdMedida = oReader.GetString(2)
                If oReader.IsDBNull(3) = False Then oProduct.IdSubGrupo = oReader.GetString(3)
                If oReader.IsDBNull(4) = False Then oProduct.descripcion = oReader.GetString(4)
                If oReader.IsDBNull(5) = False Then oProduct.descripcion2 = oReader.GetString(5)
                If oReader.IsDBNull(6) = False Then oProduct.precioCosto = oReader.GetDecimal(6)
                If oReader.IsDBNull(7) = False Then oProduct.precioVenta = oReader.GetDecimal(7)
                ' estado is returned whatever its value, so a product with estado 0 is still found
                ' here. The list methods below exclude those products.
                If oReader.IsDBNull(8) = False Then oProduct.estado = oReader.GetInt32(8)
            Else
                ''NO EXISTE REGISTRO A ACTUALIZAR
                Return Nothing
            End If
            ' On the found path the reader is closed before the connection wrapper is released.
            oReader.Close()
            oConectar.dispose()
            Return oProduct

        Catch ex As Exception
            ' Any exception becomes Nothing, whether from a closed connection or from a column
            ' type a getter cannot convert. Callers therefore see errors the same way as a missing
            ' id.
            Return Nothing
        Finally
            oConectar.dispose()
        End Try

    End Function

    ''' <summary>
    ''' The idGrupo argument is matched against inve.IdAlmacen. Only products with estado &lt;&gt; 0
    ''' that have an inventory row in that warehouse are returned.
    ''' </summary>
    Public Function lstProducts(idGrupo As String) As List(Of Product)
        Try
            ' Here the wrapper is created inside the Try and there is no Finally. Its dispose call
            ' is reached only after every row has been read without an exception.
            Dim oConectar As New Conection

            Dim adapter As New MySqlDataAdapter
            Dim sql As String
            Dim lstResult As New List(Of Product)
            ' Cost comes from the product row, but sale price and availability come from the
            ' warehouse row. So precioVenta here can differ from what SearchById returns for the
            ' same product. For example, with idGrupo "A" only joined rows whose IdAlmacen is "A"
            ' remain.
            sql =
                " SELECT p.IdProducto,p.IdGrupo,p.IdMedida,p.IdSubGrupo,p.descripcion,p.descripcion2,p.preciocosto,inve.precioventa,inve.disponibilidad,p.estado" +
                " FROM tblproductos p" +
                " inner join tblinventarioeditorial inve on inve.IdProducto = p.IdProducto where p.estado <> 0 and inve.IdAlmacen=@idGrupo "


            Dim comando As New MySqlCommand
            comando.Connection = oConectar.conexion
            comando.CommandText = sql
            comando.Parameters.AddWithValue("@idGrupo", idGrupo)
            adapter.SelectCommand = comando
            Dim oReader As MySqlDataReader
            oReader = comando.ExecuteReader()
            ' One Product is built per joined row. A product with two inventory rows in the same
            ' warehouse would therefore appear twice.
            While oReader.Read()

                Dim oProduct As New Product
                oProduct.IdProducto = oReader.GetString(0)
                If oReader.IsDBNull(1) = False Then oProduct.IdGrupo = oReader.GetString(1)
                If oReader.IsDBNull(2) = False Then oProduct.IdMedida = oReader.GetString(2)
                If oReader.IsDBNull(3) = False Then oProduct.IdSubGrupo = oReader.GetString(3)
                If oReader.IsDBNull(4) = False Then oProduct.descripcion = oReader.GetString(4)
                If oReader.IsDBNull(5) = False Then oProduct.descripcion2 = oReader.GetString(5)
                If oReader.IsDBNull(6) = False Then oProduct.precioCosto = oReader.GetDecimal(6)
                If oReader.IsDBNull(7) = False Then oProduct.precioVenta = oReader.GetDecimal(7)
                ' disponibilidad is read as Decimal, so fractional stock quantities come through
                ' unchanged.
                If oReader.IsDBNull(8) = False Then oProduct.disponibilidad = oReader.GetDecimal(8)
                If oReader.IsDBNull(9) = False Then oProduct.estado = oReader.GetInt32(9)
                ' When nothing matches, the loop never runs and an empty list is returned. Nothing
                ' is returned only from the Catch.
                lstResult.Add(oProduct)
            End While
            oReader.Dispose()
            oReader.Close()

            oConectar.dispose()

            Return lstResult

        Catch ex As Exception
            ' Callers must check for Nothing before iterating, since it is the only sign of a
            ' failure.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' There is no warehouse filter. Because of the inner join, a product with inventory rows in
    ''' several warehouses appears once per row.
    ''' </summary>
    Public Function listAll() As List(Of Product)
        Try
            Dim oConectar As New Conection

            Dim adapter As New MySqlDataAdapter
            Dim sql As String
            Dim lstProducts As New List(Of Product)
            ' Unlike lstProducts, rows with a null descripcion are excluded here.
            sql =
                " SELECT p.IdProducto,p.IdGrupo,p.IdMedida,p.IdSubGrupo,p.descripcion,p.descripcion2,p.preciocosto,inve.precioventa,inve.disponibilidad,p.estado,p.foto,inve.precioCosto" +
                " FROM tblproductos p" +
                " inner join tblinventarioeditorial inve on inve.IdProducto = p.IdProducto where p.estado <> 0 and p.descripcion is not null  "


            ' No parameters are added because this query has no placeholders.
            Dim comando As New MySqlCommand
            comando.Connection = oConectar.conexion
            comando.CommandText = sql
            adapter.SelectCommand = comando
            Dim oReader As MySqlDataReader
            oReader = comando.ExecuteReader()
            ' The query has no ORDER BY, so list order is whatever MySQL returns.
            While oReader.Read()

                Dim oProduct As New Product
                ' The ordinals match the twelve-column select list. Adding or reordering a column
                ' means shifting every index from that point on.
                oProduct.IdProducto = oReader.GetString(0)
                If oReader.IsDBNull(1) = False Then oProduct.IdGrupo = oReader.GetString(1)
                If oReader.IsDBNull(2) = False Then oProduct.IdMedida = oReader.GetString(2)
                If oReader.IsDBNull(3) = False Then oProduct.IdSubGrupo = oReader.GetString(3)
                If oReader.IsDBNull(4) = False Then oProduct.descripcion = oReader.GetString(4)
                If oReader.IsDBNull(5) = False Then oProduct.descripcion2 = oReader.GetString(5)
                If oReader.IsDBNull(6) = False Then oProduct.precioCosto = oReader.GetDecimal(6)
                If oReader.IsDBNull(7) = False Then oProduct.precioVenta = oReader.GetDecimal(7)
                If oReader.IsDBNull(8) = False Then oProduct.disponibilidad = oReader.GetDecimal(8)
                If oReader.IsDBNull(9) = False Then oProduct.estado = oReader.GetInt32(9)
                ' The photo column is read as raw bytes and Base64-encoded. For example, bytes 1,
                ' 2, 3 become "AQID". The column must hold binary data for Convert to accept it.
                If oReader.IsDBNull(10) = False Then oProduct.Foto = Convert.ToBase64String(oReader(10))
                ' There are two costs per product. precioCosto is the product's own value
                ' (Decimal), and Costo is the warehouse's precioCosto read as Double.
                If oReader.IsDBNull(11) = False Then oProduct.Costo = oReader.GetDouble(11)
                lstProducts.Add(oProduct)
            End While
            oReader.Dispose()
            oReader.Close()
            oConectar.dispose()
            ' A product stocked in three warehouses yields three Product objects with the same
            ' IdProducto. Each carries that warehouse's precioVenta, disponibilidad and Costo.
            Return lstProducts

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same filters and columns as listAll, limited to the warehouse given by IdAlmacen.
    ''' </summary>
    Public Function listAllByAlmacenPrincipal(IdAlmacen As String) As List(Of Product)
        Try
            Dim oConectar As New Conection

            Dim adapter As New MySqlDataAdapter
            Dim sql As String
            Dim lstProducts As New List(Of Product)
            ' For example, IdAlmacen "01" keeps only inventory rows of warehouse "01". Each
            ' product then carries that warehouse's sale price, stock and cost.
            sql =
                " SELECT p.IdProducto,p.IdGrupo,p.IdMedida,p.IdSubGrupo,p.descripcion,p.descripcion2,p.preciocosto,inve.precioventa,inve.disponibilidad,p.estado,p.foto,inve.precioCosto" +
                " FROM tblproductos p" +
                " inner join tblinventarioeditorial inve on inve.IdProducto = p.IdProducto where p.estado <> 0 and p.descripcion is not null and inve.IdAlmacen=@IdAlmacen"


            Dim comando As New MySqlCommand
            comando.Connection = oConectar.conexion
            comando.CommandText = sql
            ' The parameter is bound by name, so this string must match @IdAlmacen in the SQL text
            ' exactly.
            comando.Parameters.AddWithValue("@IdAlmacen", IdAlmacen)
            adapter.SelectCommand = comando
            Dim oReader As MySqlDataReader
            oReader = comando.ExecuteReader()
            While oReader.Read()

                Dim oProduct As New Product
                oProduct.IdProducto = oReader.GetString(0)
                If oReader.IsDBNull(1) = False Then oProduct.IdGrupo = oReader.GetString(1)
                If oReader.IsDBNull(2) = False Then oProduct.IdMedida = oReader.GetString(2)
                If oReader.IsDBNull(3) = False Then oProduct.IdSubGrupo = oReader.GetString(3)
                If oReader.IsDBNull(4) = False Then oProduct.descripcion = oReader.GetString(4)
                If oReader.IsDBNull(5) = False Then oProduct.descripcion2 = oReader.GetString(5)
                If oReader.IsDBNull(6) = False Then oProduct.precioCosto = oReader.GetDecimal(6)
                If oReader.IsDBNull(7) = False Then oProduct.precioVenta = oReader.GetDecimal(7)
                If oReader.IsDBNull(8) = False Then oProduct.disponibilidad = oReader.GetDecimal(8)
                If oReader.IsDBNull(9) = False Then oProduct.estado = oReader.GetInt32(9)
                ' The photo is encoded to Base64 the same way as in listAll, so both methods give
                ' callers the same Foto format.
                If oReader.IsDBNull(10) = False Then oProduct.Foto = Convert.ToBase64String(oReader(10))
                ' Costo is read with GetDouble while precioCosto uses GetDecimal, so the two costs
                ' on one Product have different numeric types.
                If oReader.IsDBNull(11) = False Then oProduct.Costo = oReader.GetDouble(11)
                lstProducts.Add(oProduct)
            End While
            oReader.Dispose()
            oReader.Close()

            oConectar.dispose()

            ' An unknown warehouse gives an empty list rather than Nothing.
            Return lstProducts

        Catch ex As Exception
            ' As in the other list methods, Nothing signals an exception during connection, query
            ' or reading, not an empty result.
            Return Nothing
        End Try
    End Function

End Class
