' Records deliveries in tblenviofood and reads them back. Save chooses by StatusType: it either
' inserts a delivery with named parameters or updates only its Estado by IdEnvio, then marks the
' entity NoChanged. SearchById loads a single delivery, and ListEnvioFood loads the ones with
' Estado 1 for one seller. Each method creates its own Conection, and its Finally disposes it.
Option Strict On
Imports System.Data.SqlClient
Imports Entities
Imports MySql.Data.MySqlClient

Public Class DALEnvioFood


    Public Sub Save(ByRef BEObj As EnvioFood)
        Dim sql As String = ""

        If (BEObj.StatusType = Enumerator.StatusType.NewRegister) Then
            ' IdEnvio is given as NULL and the key the database stores is not read back, so
            ' BEObj.IdEnvio keeps whatever value it had.
            sql = "INSERT INTO tblenviofood " &
                    "(IdEnvio,IdPedido,IdSucursal,IdCliente,IdVendedor,fecha,pagar,pagado,devuelto,Estado)" &
                    "VALUES(null,@IdPedido, @IdSucursal, @IdCliente,@IdVendedor, @fecha, @pagar, @pagado, @devuelto, @Estado )"
        ElseIf (BEObj.StatusType = Enumerator.StatusType.Modify) Then

            ' An update changes nothing but Estado. String.Format fills {0} with Estado and {1}
            ' with IdEnvio, e.g. Estado 2 and IdEnvio 15 give SET Estado= 2 WHERE IdEnvio = 15.
            sql = "UPDATE tblenviofood" &
                  " SET Estado= {0} " &
                  " WHERE IdEnvio = {1}"
        ElseIf (BEObj.StatusType = Enumerator.StatusType.Delete) Then

            sql = "DELETE FROM Sale.PsOrder WHERE Id = @Id"
        End If



        Dim conexion As New Conection

        Try
            Dim da As New MySqlDataAdapter
            Dim cmd As New MySqlCommand

            ' Only the Modify and NewRegister states reach the database; any other state leaves
            ' both the table and the entity untouched.
            If (BEObj.StatusType = Enumerator.StatusType.Modify) Then

                Dim strcmd As String = String.Format(sql, BEObj.Estado, BEObj.IdEnvio)
                cmd.Connection = conexion.conexion


                cmd.CommandText = strcmd

                da.SelectCommand = cmd
                ' Setting NoChanged here also makes the NewRegister check below false, so the two
                ' blocks never both run in one call.
                BEObj.StatusType = Enumerator.StatusType.NoChanged
                Dim dr As MySqlDataReader = cmd.ExecuteReader
                dr.Dispose()
                dr.Close()
            End If

            If (BEObj.StatusType = Enumerator.StatusType.NewRegister) Then

                cmd.Parameters.AddWithValue("@IdPedido", BEObj.IdPedido)
                cmd.Parameters.AddWithValue("@IdSucursal", BEObj.IdSucursal)
                cmd.Parameters.AddWithValue("@IdCliente", BEObj.IdCliente)
                cmd.Parameters.AddWithValue("@IdVendedor", BEObj.IdVendedor)
                ' The date travels as text in the pattern yyyy/MM/dd HH:mm, so seconds are
                ' dropped. In a .NET custom format the / is replaced by the current culture's date
                ' separator.
                cmd.Parameters.AddWithValue("@fecha", Format(BEObj.fecha, "yyyy/MM/dd HH:mm"))
                cmd.Parameters.AddWithValue("@pagar", BEObj.pagar)
                cmd.Parameters.AddWithValue("@pagado", BEObj.pagado)
                cmd.Parameters.AddWithValue("@devuelto", BEObj.devuelto)
                cmd.Parameters.AddWithValue("@Estado", BEObj.Estado)
                cmd.Connection = conexion.conexion


                cmd.CommandText = sql

                da.SelectCommand = cmd
                BEObj.StatusType = Enumerator.StatusType.NoChanged
                Dim dr As MySqlDataReader = cmd.ExecuteReader
                dr.Dispose()
                dr.Close()
            End If


        Catch ex As Exception
            ' The bare Throw keeps the original stack trace while Finally still disposes the
            ' connection.
            Throw
        Finally

            conexion.dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing both when no delivery has the given IdEnvio and when any exception occurs.
    ''' </summary>
    Public Function SearchById(ByVal id As String) As EnvioFood
        Dim conexion As New Conection
        Try
            Dim da As New MySqlDataAdapter
            Dim sql As String
            Dim Be As New Entities.EnvioFood
            sql = " SELECT IdEnvio,IdPedido,IdSucursal,IdCliente,IdVendedor,fecha,pagar,pagado,devuelto,Estado FROM tblenviofood where IdEnvio = @id"
            Dim cmd As New MySqlCommand
            cmd.Connection = conexion.conexion
            cmd.CommandText = sql
            cmd.Parameters.AddWithValue("@id", id)
            da.SelectCommand = cmd
            Dim dr As MySqlDataReader = cmd.ExecuteReader
            ' IdEnvio, read as text and converted to Long, is the only column taken without an
            ' IsDBNull check; every other NULL column leaves the entity's default.
            If dr.Read() Then
                'EnvioFood.IdEnvio,IdPedido,IdSucursal,IdCliente,IdVendedor,fecha,pagar,pagado,devuelto,Estado
                Be.IdEnvio = CType(dr.GetString(0), Long)
                If Not dr.IsDBNull(1) Then
                    Be.IdPedido = dr.GetInt32(1)
                End If
                If Not dr.IsDBNull(2) Then
                    Be.IdSucursal = dr.GetString(2)
                End If
                If Not dr.IsDBNull(3) Then
                    Be.IdCliente = dr.GetString(3)
                End If
                If Not dr.IsDBNull(4) Then
                    Be.IdVendedor = dr.GetString(4)
                End If
                If Not dr.IsDBNull(5) Then
                    Be.fecha = dr.GetDateTime(5)
                End If
                If Not dr.IsDBNull(6) Then
                    Be.pagar = dr.GetDecimal(6)
                End If
                If Not dr.IsDBNull(7) Then
                    Be.pagado = dr.GetDecimal(7)
                End If
                If Not dr.IsDBNull(8) Then
                    Be.devuelto = dr.GetDecimal(8)
                End If
                If Not dr.IsDBNull(9) Then
                    Be.Estado = dr.GetInt32(9)
                End If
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
    
    ''' <summary>
    ''' Filters on Estado = 1 and the given seller. An empty list means no rows matched, while
    ''' Nothing means an exception was swallowed.
    ''' </summary>
    Public Function ListEnvioFood(ByVal idVendedor As String) As List(Of EnvioFood)
        Dim conexion As New Conection
        Try
            Dim da As New MySqlDataAdapter
            Dim sql As String
            Dim lista As New List(Of Entities.EnvioFood)
            sql = " SELECT IdEnvio,IdPedido,IdSucursal,IdCliente,IdVendedor,fecha,pagar,pagado,devuelto,Estado FROM tblenviofood where Estado = 1 and IdVendedor = @idVendedor"
            Dim cmd As New MySqlCommand
            cmd.Connection = conexion.conexion
            cmd.CommandText = sql
            cmd.Parameters.AddWithValue("@idVendedor", idVendedor)
            da.SelectCommand = cmd
            Dim dr As MySqlDataReader = cmd.ExecuteReader
            While dr.Read()
                Dim Be As New Entities.EnvioFood
                'EnvioFood.IdEnvio,IdPedido,IdSucursal,IdCliente,IdVendedor,fecha,pagar,pagado,devuelto,Estado
                Be.IdEnvio = CType(dr.GetString("IdEnvio"), Long)
                ' IsDBNull tests by position while the getters here use column names. Both refer
                ' to the same column because the SELECT lists IdEnvio and IdPedido at positions 0
                ' and 1.
                If Not dr.IsDBNull(1) Then
                    Be.IdPedido = dr.GetInt32("IdPedido")
                End If
                If Not dr.IsDBNull(2) Then
                    Be.IdSucursal = dr.GetString(2)
                End If
                If Not dr.IsDBNull(3) Then
                    Be.IdCliente = dr.GetString(3)
                End If
                If Not dr.IsDBNull(4) Then
                    Be.IdVendedor = dr.GetString(4)
                End If
                If Not dr.IsDBNull(5) Then
                    Be.fecha = dr.GetDateTime(5)
                End If
                If Not dr.IsDBNull(6) Then
                    Be.pagar = dr.GetDecimal(6)
                End If
                If Not dr.IsDBNull(7) Then
                    Be.pagado = dr.GetDecimal(7)
                End If
                If Not dr.IsDBNull(8) Then
                    Be.devuelto = dr.GetDecimal(8)
                End If
                If Not dr.IsDBNull(9) Then
                    Be.Estado = dr.GetInt32(9)
                End If

                ' Each row gets a fresh entity, so list entries never share an instance.
                lista.Add(Be)
            End While
            dr.Dispose()
            dr.Close()
            conexion.dispose()
            Return lista
        Catch ex As Exception
            Return Nothing
        Finally
            conexion.dispose()
        End Try

    End Function

End Class
