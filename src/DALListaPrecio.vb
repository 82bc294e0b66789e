' Loads every row of tbltipotabla as ListaPrecio objects and returns Nothing if anything fails.
Imports MySql.Data.MySqlClient
Imports Entities

Public Class DALListaPrecio

    Function listAll() As List(Of ListaPrecio)
        Try
            Dim cn As New Conection
            Dim da As New MySqlDataAdapter
            Dim _query As String
            Dim BEListas As New List(Of ListaPrecio)

            ' SELECT * makes the mapping below depend on the table's column order: ordinal 0 must
            ' be the integer id, 1 the description and 2 an integer estado.
            _query = " SELECT * FROM tbltipotabla "


            Dim cmd As New MySqlCommand
            cmd.Connection = cn.conexion
            cmd.CommandText = _query
            da.SelectCommand = cmd
            Dim dr As MySqlDataReader

            dr = cmd.ExecuteReader()

            While (dr.Read() = True)
                Dim Item As New ListaPrecio

                Item.idTabla = dr.GetInt32(0)
                If (Not dr.IsDBNull(1)) Then Item.descripcion = dr.GetString(1)
                If (Not dr.IsDBNull(2)) Then Item.estado = dr.GetInt32(2)

                BEListas.Add(Item)
            End While
            dr.Dispose()
            dr.Close()
            cn.dispose()

            Return BEListas

        Catch ex As Exception
            ' Nothing signals an error, while an empty table gives an empty list.
            Return Nothing
        End Try
    End Function

End Class
