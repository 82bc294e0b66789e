' Loads local products from tblproductoslocal. SearchById joins tblcomandalocal on IdComanda to
' fetch one product together with its Impresora value. lstProducts lists products that have an
' IdComanda and a given estado, and it includes the foto column as Base64 text. Both methods map
' columns by position and return Nothing on any error.
Imports Entities
Imports MySql.Data.MySqlClient
Imports MySql.Data
Public Class DALProductLocal
    Public Sub New()

    End Sub

    Public Function SearchById(id As String) As ProductLocal
        Dim oConectar As New Conection
        Try
            Dim adapter As New MySqlDataAdapter
            Dim sql As String
            Dim oProduct As New ProductLocal
            ' Because of the INNER JOIN, a product whose IdComanda is NULL or has no matching
            ' tblcomandalocal row gives Nothing, just like an unknown id.
            sql =
                " SELECT p.IdProducto,p.IdSucursal,p.IdGrupo,p.IdComanda,p.descripcion,p.PrecioVenta,p.PrecioCosto,p.estado,c.Impresora" +
                " FROM tblproductoslocal p" +
                " INNER JOIN tblcomandalocal c on c.IdComanda = p.IdComanda" +
                " where p.IdProducto = @id"

            Dim comando As New MySqlCommand
            comando.Connection = oConectar.conexion
            comando.CommandText = sql
            comando.Parameters.AddWithValue("@id", id)
            adapter.SelectCommand = comando
            Dim oReader As MySqlDataReader
            oReader = comando.ExecuteReader()
            If oReader.Read() Then

                oProduct.IdProducto = oReader.GetString(0)
                If oReader.IsDBNull(1) = False Then oProduct.IdSucursal = oReader.GetString(1)
                If oReader.IsDBNull(2) = False Then oProduct.IdGrupo = oReader.GetString(2)
                If oReader.IsDBNull(3) = False Then oProduct.IdComanda = oReader.GetString(3)
                If oReader.IsDBNull(4) = False Then oProduct.Descripcion = oReader.GetString(4)
                ' Prices are read as decimals and converted to Double.
                If oReader.IsDBNull(5) = False Then oProduct.PrecioVenta = Convert.ToDouble(oReader.GetDecimal(5))
                If oReader.IsDBNull(6) = False Then oProduct.PrecioCosto = Convert.ToDouble(oReader.GetDecimal(6))
                If oReader.IsDBNull(7) = False Then oProduct.Estado = oReader.GetInt32(7)
                If oReader.IsDBNull(8) = False Then oProduct.Impresora = oReader.GetString(8)
            Else
                ''NO EXISTE REGISTRO A ACTUALIZAR
                Return Nothing
            End If
            oReader.Close()
            oConectar.dispose()
            Return oProduct

        Catch ex As Exception
            Return Nothing
        Finally
            oConectar.dispose()
        End Try

    End Function

    ''' <summary>
    ''' The argument is compared with the estado column, not with IdGrupo; lstProducts(1) produces
    ''' "... AND estado = 1".
    ''' </summary>
    Public Function lstProducts(idGrupo As Integer) As List(Of ProductLocal)
        Try
            Dim oConectar As New Conection

            Dim adapter As New MySqlDataAdapter
            Dim sql As String
            Dim lstResult As New List(Of ProductLocal)
            ' The Integer value is concatenated into the SQL text, which works because it can only
            ' contribute digits and a sign.
            sql =
                " SELECT IdProducto,IdSucursal,IdGrupo,IdComanda,descripcion,precioventa,preciocosto,estado,foto" +
                " FROM tblproductoslocal where IdComanda IS NOT NULL AND estado = " & idGrupo


            Dim comando As New MySqlCommand
            comando.Connection = oConectar.conexion
            comando.CommandText = sql
            adapter.SelectCommand = comando
            Dim oReader As MySqlDataReader
            oReader = comando.ExecuteReader()
            While oReader.Read()

                Dim oProduct As New ProductLocal
                oProduct.IdProducto = oReader.GetString(0)
                If oReader.IsDBNull(1) = False Then oProduct.IdSucursal = oReader.GetString(1)
                If oReader.IsDBNull(2) = False Then oProduct.IdGrupo = oReader.GetString(2)
                If oReader.IsDBNull(3) = False Then oProduct.IdComanda = oReader.GetString(3)
                If oReader.IsDBNull(4) = False Then oProduct.Descripcion = oReader.GetString(4)
                If oReader.IsDBNull(5) = False Then oProduct.PrecioVenta = oReader.GetString(5)
                If oReader.IsDBNull(6) = False Then oProduct.PrecioCosto = Convert.ToDouble(oReader.GetDecimal(6))
                If oReader.IsDBNull(7) = False Then oProduct.Estado = oReader.GetInt32(7)
                ' foto is read as raw bytes and stored as Base64 text; the bytes 01 02 03 become
                ' "AQID".
                If oReader.IsDBNull(8) = False Then oProduct.Foto = Convert.ToBase64String(oReader(8))
                lstResult.Add(oProduct)
            End While
            oReader.Dispose()
            oReader.Close()

            oConectar.dispose()

            Return lstResult


        Catch ex As Exception
            ' Any failure returns Nothing instead of an empty list.
            Return Nothing
        End Try
    End Function


End Class
