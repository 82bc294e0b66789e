' Inserts one mobile inventory detail row when the entity is marked New, binding each field as a
' named parameter. The SQL text is chosen first from StatusType and then run on a new Conection. A
' Select status skips execution entirely. Errors are rethrown to the caller after the connection
' wrapper is disposed in Finally.
Imports Entities
Imports MySql.Data.MySqlClient

Public Class DALDetInventarioMobil


    Sub Save(ByRef BEObj As [Entities].DetInventarioMobil)

        Dim sql As String
        sql = ""

        ' Only the New status produces SQL here. IdDetRegistro is given a literal null rather than
        ' a parameter.
        If BEObj.StatusType = Enumerator.StatusType.New Then
            sql = "INSERT INTO tbldetinventariomobil (IdDetRegistro,IdRegistro,Pos1,Pos2,Pos3,Pos4,Pos5,IdProducto,Descripcion,Costo,Cantidad,Precio,SubTotal,Estado,Tipo)" &
                "VALUES(null,@IdRegistro, @Pos1,@Pos2,@Pos3,@Pos4, @Pos5, @IdProducto, @Descripcion,@Costo,@Cantidad,@Precio,@SubTotal,@Estado,@Tipo )"
        End If

        Dim connection As New Conection
        Try

            Dim dataAdapter As New MySqlDataAdapter
            Dim cmd As MySqlCommand = New MySqlCommand

            If BEObj.StatusType <> Enumerator.StatusType.Select Then

                cmd.Connection = connection.conexion
                cmd.CommandText = sql
                ' Fourteen parameters are bound, one for each of the fourteen @ placeholders in
                ' the INSERT, and Pos1 to Pos5 are passed as they are.
                cmd.Parameters.AddWithValue("@IdRegistro", BEObj.IdRegistro)
                cmd.Parameters.AddWithValue("@Pos1", BEObj.Pos1)
                cmd.Parameters.AddWithValue("@Pos2", BEObj.Pos2)
                cmd.Parameters.AddWithValue("@Pos3", BEObj.Pos3)
                cmd.Parameters.AddWithValue("@Pos4", BEObj.Pos4)
                cmd.Parameters.AddWithValue("@Pos5", BEObj.Pos5)
                cmd.Parameters.AddWithValue("@IdProducto", BEObj.IdProducto)
                cmd.Parameters.AddWithValue("@Descripcion", BEObj.Descripcion)
                cmd.Parameters.AddWithValue("@Costo", BEObj.Costo)
                cmd.Parameters.AddWithValue("@Cantidad", BEObj.Cantidad)
                cmd.Parameters.AddWithValue("@Precio", BEObj.Precio)
                cmd.Parameters.AddWithValue("@SubTotal", BEObj.SubTotal)
                cmd.Parameters.AddWithValue("@Estado", BEObj.Estado)
                cmd.Parameters.AddWithValue("@Tipo", BEObj.Tipo)

                dataAdapter.SelectCommand = cmd
                ' An INSERT returns no result set, so the reader is released at once, before the
                ' connection is disposed.
                Dim reader As MySql.Data.MySqlClient.MySqlDataReader = cmd.ExecuteReader

                reader.Dispose()
                reader.Close()

            End If

        Catch ex As Exception
            Throw ex
        Finally
            connection.dispose()
        End Try

    End Sub

End Class
