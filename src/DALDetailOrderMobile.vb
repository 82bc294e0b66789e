' Persists and loads the detail lines of mobile orders in tbldetpedidosmobil over MySQL. Save
' picks an INSERT, UPDATE or DELETE text from the entity's StatusType. It fills that text through
' both String.Format placeholders and named parameters, runs it, and marks the entity NoChanged.
' SearchById maps one row back into a DetOrderMobile. Each call creates its own Conection and
' disposes it before returning, so calls share no connection state.
Option Strict On
Imports System.Data.SqlClient
Imports Entities
Imports MySql.Data.MySqlClient
Imports SytaTra.Helper.HDatas

Public Class DALDetailOrderMobile

    ''' <summary>
    ''' NewRegister inserts the line; Modify and Delete change or remove the line whose Id is
    ''' IdDetPedidoMobil. A state of NoChanged skips the database entirely.
    ''' </summary>
    Public Sub Save(ByRef BEObj As DetOrderMobile)
        Dim sql As String = ""

        If (BEObj.StatusType = Enumerator.StatusType.NewRegister) Then
            ' Only this text uses {n} placeholders. {0}, {2}, {3} and {4} take IdPedido and the
            ' formatted quantity, price and subtotal, while the product goes in through
            ' @IdProducto, so index {1} has no slot here.
            sql = "INSERT INTO tbldetpedidosmobil VALUES(default,{0}, @IdProducto, '{2}',{3}, {4} )"
        ElseIf (BEObj.StatusType = Enumerator.StatusType.Modify) Then

            sql = "UPDATE tbldetpedidosmobil" &
                  " SET IdPedido = @IdPedido, IdProducto = @IdProducto, Cantidad = @Cantidad, Precio = @Precio, SubTotal = @SubTotal " &
                  " WHERE Id = @Id"
        ElseIf (BEObj.StatusType = Enumerator.StatusType.Delete) Then

            sql = "DELETE FROM tbldetpedidosmobil WHERE Id = @Id"
        End If

        Dim conexion As New Conection
        Try

            Dim da As New MySqlDataAdapter
            Dim cmd As New MySqlCommand
            If (BEObj.StatusType <> Enumerator.StatusType.NoChanged) Then

                ' Decimals are rendered with two places and a dot separator in every culture, e.g.
                ' a quantity of 3.456 becomes "3.46" and 12.5 becomes "12.50". The UPDATE and
                ' DELETE texts contain no braces, so Format returns them unchanged and only the @
                ' parameters apply.
                Dim strcmd As String = String.Format(sql, BEObj.IdPedido, BEObj.IdProducto,
                                                     String.Format(Globalization.CultureInfo.InvariantCulture, "{0:0.00}", BEObj.Cantidad),
                                                      String.Format(Globalization.CultureInfo.InvariantCulture, "{0:0.00}", BEObj.Precio),
                                                      String.Format(Globalization.CultureInfo.InvariantCulture, "{0:0.00}", BEObj.SubTotal)
                                                      )
                cmd.Parameters.AddWithValue("@IdProducto", BEObj.IdProducto)
                cmd.Parameters.AddWithValue("@IdPedido", BEObj.IdPedido)
                cmd.Parameters.AddWithValue("@Cantidad", BEObj.Cantidad)
                cmd.Parameters.AddWithValue("@Precio", BEObj.Precio)
                cmd.Parameters.AddWithValue("@SubTotal", BEObj.SubTotal)
                cmd.Parameters.AddWithValue("@Id", BEObj.IdDetPedidoMobil)
                cmd.Connection = conexion.conexion


                cmd.CommandText = strcmd

                da.SelectCommand = cmd
                ' The state is reset before the command runs, so if ExecuteReader throws, the
                ' entity already reads NoChanged when the exception reaches the caller.
                BEObj.StatusType = Enumerator.StatusType.NoChanged
                Dim dr As MySqlDataReader = cmd.ExecuteReader
                dr.Dispose()
                dr.Close()
            End If
            conexion.dispose()



        Catch ex As Exception
            Throw
        Finally
            ' Runs on both paths, so the connection is released even when the statement fails; on
            ' success it is disposed a second time after the call above.
            conexion.dispose()
        End Try
    End Sub

    
    ''' <summary>
    ''' Returns Nothing both when no row has the given Id and when any exception occurs, so callers
    ''' see a missing row and a database error the same way.
    ''' </summary>
    Public Function SearchById(ByVal id As String) As DetOrderMobile
        Dim conexion As New Conection
        Try
            Dim da As New MySqlDataAdapter
            Dim sql As String
            Dim Be As New Entities.DetOrderMobile
            sql = " SELECT * FROM tbldetpedidosmobil where Id = @id"
            Dim cmd As New MySqlCommand
            cmd.Connection = conexion.conexion
            cmd.CommandText = sql
            cmd.Parameters.AddWithValue("@id", id)
            da.SelectCommand = cmd
            Dim dr As MySqlDataReader = cmd.ExecuteReader
            If dr.Read() Then
                ' Columns are read by position as Id, IdPedido, IdProducto, Cantidad, Precio,
                ' SubTotal, so this depends on the table's column order behind SELECT *. The two
                ' keys come back as strings and are converted to Long.
                Be.IdDetPedidoMobil = CType(dr.GetString(0), Long)
                Be.IdPedido = CType(dr.GetString(1), Long)
                Be.IdProducto = dr.GetString(2)
                Be.Cantidad = dr.GetDecimal(3)
                Be.Precio = dr.GetDecimal(4)
                Be.SubTotal = dr.GetDecimal(5)
            Else
                Return Nothing
            End If
            dr.Close()
            conexion.dispose()
            Return Be
        Catch ex As Exception
            Return Nothing
        Finally
            conexion.dispose()
        End Try

    End Function

   

End Class
