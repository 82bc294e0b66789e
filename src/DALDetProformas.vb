' Saves one proforma detail line by choosing an INSERT, UPDATE or DELETE from the entity's
' StatusType and running it with one shared set of named parameters. Rows are matched by the pair
' IdProforma and IdProducto, not by IdDetProforma. A Select status skips the database call. Any
' error is rethrown after the connection wrapper is disposed.
Imports Entities
Imports MySql.Data.MySqlClient

Public Class DALDetProformas


    Sub Save(ByRef BEObj As [Entities].DetProformas)

        Dim sql As String
        sql = ""

        If BEObj.StatusType = Enumerator.StatusType.New Then
            sql = "INSERT INTO tbldetproformas (IdDetProforma,IdProforma,IdProducto,Enviado,Recibido,Diferencia,Precio,Descuento,SubTotal)" &
                "VALUES(null,@IdProforma, @IdProducto,@Enviado,@Recibido,@Diferencia, @Precio, @Descuento, @SubTotal )"

        ElseIf BEObj.StatusType = Enumerator.StatusType.Update Then
            ' The update changes quantities and amounts but never the key pair. Every row sharing
            ' that IdProforma and IdProducto receives the same values.
            sql = "UPDATE tbldetproformas SET" &
                    " Enviado = @Enviado, Recibido = @Recibido, Diferencia = @Diferencia, Precio = @Precio, Descuento = @Descuento, SubTotal = @SubTotal" &
                    " WHERE IdProforma = @IdProforma AND IdProducto = @IdProducto"

        ElseIf BEObj.StatusType = Enumerator.StatusType.Delete Then

            ' Delete likewise removes every row for the pair. For example, proforma 10 with
            ' product A1 loses all of its A1 lines.
            sql = "DELETE FROM tbldetproformas" &
                    " WHERE IdProforma = @IdProforma AND IdProducto = @IdProducto"
        End If

        Dim connection As New Conection
        Try

            Dim dataAdapter As New MySqlDataAdapter
            Dim cmd As MySqlCommand = New MySqlCommand

            If BEObj.StatusType <> Enumerator.StatusType.Select Then

                cmd.Connection = connection.conexion
                cmd.CommandText = sql
                ' All eight parameters are bound for every statement, but the DELETE uses only the
                ' two key parameters.
                cmd.Parameters.AddWithValue("@IdProforma", BEObj.IdProforma)
                cmd.Parameters.AddWithValue("@IdProducto", BEObj.IdProducto)
                cmd.Parameters.AddWithValue("@Enviado", BEObj.Enviado)
                cmd.Parameters.AddWithValue("@Recibido", BEObj.Recibido)
                cmd.Parameters.AddWithValue("@Diferencia", BEObj.Diferencia)
                cmd.Parameters.AddWithValue("@Precio", BEObj.Precio)
                cmd.Parameters.AddWithValue("@Descuento", BEObj.Descuento)
                cmd.Parameters.AddWithValue("@SubTotal", BEObj.SubTotal)

                dataAdapter.SelectCommand = cmd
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
