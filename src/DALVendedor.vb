' Reads sellers from MySQL into Vendedor objects, by seller id, by IMEI or for a whole branch.
' Each method attaches a parameterized command to a new Conection and copies the columns by
' ordinal. Each returns Nothing both when nothing is found and when an exception occurs. The two
' lookups take the warehouse id from tblalmacenvendedor, while listAll reads idalmacen directly
' from tblvendedores. The same seller can therefore carry a different idAlmacen depending on which
' method is used.
Imports MySql.Data.MySqlClient
Imports Entities

Public Class DALVendedor

    ''' <summary>
    ''' The inner join with tblalmacenvendedor means a seller without a warehouse link is not found,
    ''' and Nothing comes back. If a seller has several links, only the first row read is used, and
    ''' that row depends on the server's row order.
    ''' </summary>
    Function SearchByIdVendedor(IdVendedor As String) As Vendedor
        Dim cn As New Conection
        Try
            Dim da As New MySqlDataAdapter
            Dim _query As String
            Dim BEVendedor As New Vendedor

            _query = " SELECT v.IdVendedor,v.nombre,v.direccion,v.telefono,v.referencia,v.email,a.idAlmacen,v.idSucursal FROM tblvendedores v inner join tblalmacenvendedor a on a.IdVendedor = v.IdVendedor where v.IdVendedor=@IdVendedor"


            Dim cmd As New MySqlCommand
            cmd.Connection = cn.conexion
            cmd.CommandText = _query
            cmd.Parameters.AddWithValue("@IdVendedor", IdVendedor)
            da.SelectCommand = cmd
            Dim dr As MySqlDataReader

            dr = cmd.ExecuteReader()

            ' Ordinals follow the SELECT list: 0 IdVendedor, 1 to 5 the contact fields, 6
            ' idAlmacen and 7 idSucursal.
            If (dr.Read() = True) Then
                BEVendedor.idVendedor = dr.GetString(0)
                If (Not dr.IsDBNull(1)) Then BEVendedor.nombre = dr.GetString(1)
                If (Not dr.IsDBNull(2)) Then BEVendedor.direccion = dr.GetString(2)
                If (Not dr.IsDBNull(3)) Then BEVendedor.telefono = dr.GetString(3)
                If (Not dr.IsDBNull(4)) Then BEVendedor.referencia = dr.GetString(4)
                If (Not dr.IsDBNull(5)) Then BEVendedor.email = dr.GetString(5)
                If (Not dr.IsDBNull(6)) Then BEVendedor.idAlmacen = dr.GetString(6)
                If (Not dr.IsDBNull(7)) Then BEVendedor.idSucursal = dr.GetString(7)

            Else
                Return Nothing
            End If

            dr.Close()
            cn.dispose()

            Return BEVendedor

        Catch ex As Exception
            Return Nothing
        Finally
            ' Finally disposes the connection on every exit, including the early Return Nothing
            ' when no row matches.
            cn.dispose()
        End Try
    End Function


    ''' <summary>
    ''' Same columns and mapping as SearchByIdVendedor, filtered on an unqualified imei column. That
    ''' column must exist in exactly one of the two joined tables; otherwise the query fails and the
    ''' method returns Nothing.
    ''' </summary>
    Function SearchById(imei As String) As Vendedor
        Dim cn As New Conection
        Try
            Dim da As New MySqlDataAdapter
            Dim _query As String
            Dim BEVendedor As New Vendedor

            _query = " SELECT v.IdVendedor,v.nombre,v.direccion,v.telefono,v.referencia,v.email,a.idAlmacen,v.idSucursal FROM tblvendedores v inner join tblalmacenvendedor a on a.IdVendedor = v.IdVendedor where imei=@imei"


            Dim cmd As New MySqlCommand
            cmd.Connection = cn.conexion
            cmd.CommandText = _query
            cmd.Parameters.AddWithValue("@imei", imei)
            da.SelectCommand = cmd
            Dim dr As MySqlDataReader

            dr = cmd.ExecuteReader()

            If (dr.Read() = True) Then
                BEVendedor.idVendedor = dr.GetString(0)
                If (Not dr.IsDBNull(1)) Then BEVendedor.nombre = dr.GetString(1)
                If (Not dr.IsDBNull(2)) Then BEVendedor.direccion = dr.GetString(2)
                If (Not dr.IsDBNull(3)) Then BEVendedor.telefono = dr.GetString(3)
                If (Not dr.IsDBNull(4)) Then BEVendedor.referencia = dr.GetString(4)
                If (Not dr.IsDBNull(5)) Then BEVendedor.email = dr.GetString(5)
                If (Not dr.IsDBNull(6)) Then BEVendedor.idAlmacen = dr.GetString(6)
                If (Not dr.IsDBNull(7)) Then BEVendedor.idSucursal = dr.GetString(7)
            Else
                Return Nothing
            End If

            dr.Close()
            cn.dispose()

            Return BEVendedor

        Catch ex As Exception
            Return Nothing
        Finally
            cn.dispose()
        End Try
    End Function

    ''' <summary>
    ''' Lists every seller of the branch with no join. Sellers that lack a tblalmacenvendedor link
    ''' are included here, although the lookups above cannot find them.
    ''' </summary>
    Function listAll(idSucursal As String) As List(Of Vendedor)
        Try
            Dim cn As New Conection
            Dim da As New MySqlDataAdapter
            Dim _query As String
            Dim BEVendedores As New List(Of Vendedor)

            _query = " SELECT IdVendedor,nombre,direccion,telefono,referencia,email,idalmacen,idSucursal FROM tblvendedores where idSucursal=@idSucursal"


            Dim cmd As New MySqlCommand
            cmd.Connection = cn.conexion
            cmd.CommandText = _query
            cmd.Parameters.AddWithValue("@idSucursal", idSucursal)
            da.SelectCommand = cmd
            Dim dr As MySqlDataReader


            dr = cmd.ExecuteReader()

            While (dr.Read() = True)
                Dim Item As New Vendedor

                Item.idVendedor = dr.GetString(0)
                If (Not dr.IsDBNull(1)) Then Item.nombre = dr.GetString(1)
                If (Not dr.IsDBNull(2)) Then Item.direccion = dr.GetString(2)
                If (Not dr.IsDBNull(3)) Then Item.telefono = dr.GetString(3)
                If (Not dr.IsDBNull(4)) Then Item.referencia = dr.GetString(4)
                If (Not dr.IsDBNull(5)) Then Item.email = dr.GetString(5)
                If (Not dr.IsDBNull(6)) Then Item.idAlmacen = dr.GetString(6)
                If (Not dr.IsDBNull(7)) Then Item.idSucursal = dr.GetString(7)
                BEVendedores.Add(Item)

            End While
            dr.Close()
            cn.dispose()

            Return BEVendedores

        Catch ex As Exception

            ' Nothing means failure, while a branch with no sellers gives an empty list.
            Return Nothing
        End Try
    End Function

End Class
