' Writes and reads customer payments. InsertPagoCliente passes the payment's fields to the
' INSERTAR_PAGOPENDIENTEMOVIL procedure and copies the id the procedure returns back into the
' entity. ListByIdPedido reads the tblpagoventa rows of one sale. Both create their own Conection
' and release it in Finally.
Option Strict On
Imports System.Data.SqlClient
Imports Entities
Imports MySql.Data.MySqlClient

Public Class DALPagoCliente
    Public Sub InsertPagoCliente(ByRef BEObj As PagoCliente)
        Dim conexion As New Conection
        Dim cmd As New MySqlCommand

        Try

            Dim da As New MySqlDataAdapter
            cmd.Connection = conexion.conexion

            ' With CommandType.StoredProcedure the connector calls the procedure by name and binds
            ' each parameter to the argument of the same name, so these names must match the
            ' procedure's declaration.
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "INSERTAR_PAGOPENDIENTEMOVIL"

            cmd.Parameters.AddWithValue("_IDPAGO", BEObj.IdPago)
            cmd.Parameters.AddWithValue("_IDCODIGO", BEObj.IdCodigo)
            cmd.Parameters.AddWithValue("_MONTO", BEObj.Monto)
            cmd.Parameters.AddWithValue("_IDUSUARIO", BEObj.IdUsuario)
            ' The procedure's _IDCOMPRA argument is fed from IdVenta.
            cmd.Parameters.AddWithValue("_IDCOMPRA", BEObj.IdVenta)
            cmd.Parameters.AddWithValue("_DESCRIPCION", BEObj.Descripcion)
            cmd.Parameters.AddWithValue("_FECHA", BEObj.Fecha)
            cmd.Parameters.AddWithValue("_NRODOC", BEObj.NroDoc)
            cmd.Parameters.AddWithValue("_NUMERO", BEObj.Numero)
            cmd.Parameters.AddWithValue("_TIPOPAGO", BEObj.TipoPago)
            ' Marking _IDPAGO InputOutput sends the current IdPago in and lets the value the
            ' procedure assigns be read back after execution.
            cmd.Parameters("_IDPAGO").Direction = ParameterDirection.InputOutput

            cmd.ExecuteNonQuery()
            BEObj.IdPago = CLng(cmd.Parameters("_IDPAGO").Value)
        Catch ex As Exception

            Throw ex
        Finally
            ' The command's connection is closed and disposed before conexion.dispose runs; all
            ' three happen on success and on failure alike.
            cmd.Connection.Close()
            cmd.Connection.Dispose()
            conexion.dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Returns every payment whose IdVenta equals IdPedido. An empty list means none exist, while
    ''' Nothing means an exception was swallowed; Finally still runs in both cases.
    ''' </summary>
    Public Function ListByIdPedido(ByVal IdPedido As Long) As List(Of PagoCliente)

        Dim conexion As New Conection
        Dim lista As New List(Of PagoCliente)
        Dim dr As MySqlDataReader
        Try

            Dim da As New MySqlDataAdapter
            Dim sql As String

            sql = "  SELECT p.IdPago,p.IdCodigo,p.IdVenta,p.NroDoc,p.Numero,p.fecha,p.descripcion,p.monto,p.estado,p.IdUsuario from tblpagoventa p where " & _
                    " p.IdVenta = " & IdPedido

            Dim cmd As New MySqlCommand
            cmd.Connection = conexion.conexion
            cmd.CommandText = sql
            da.SelectCommand = cmd
            dr = cmd.ExecuteReader
            While dr.Read()

                Dim pagoCliente As New PagoCliente
                pagoCliente.IdPago = dr.GetInt32(0)
                If Not dr.IsDBNull(1) Then
                    pagoCliente.IdCodigo = dr.GetString(1)
                End If
                If Not dr.IsDBNull(2) Then
                    pagoCliente.IdVenta = dr.GetInt32(2)
                End If
                If Not dr.IsDBNull(3) Then
                    pagoCliente.NroDoc = dr.GetInt32(3)
                End If
                If Not dr.IsDBNull(4) Then
                    ' Numero is read as a Double, and CLng rounds it to the nearest whole number
                    ' with halves going to the even neighbour, e.g. 12.5 gives 12 and 13.5 gives
                    ' 14.
                    pagoCliente.Numero = CLng(dr.GetDouble(4))
                End If
                If Not dr.IsDBNull(5) Then
                    pagoCliente.Fecha = dr.GetDateTime(5)
                End If
                If Not dr.IsDBNull(6) Then
                    pagoCliente.Descripcion = dr.GetString(6)
                End If
                If Not dr.IsDBNull(7) Then
                    pagoCliente.Monto = dr.GetDouble(7)
                End If
                If Not dr.IsDBNull(8) Then
                    pagoCliente.Estado = dr.GetInt32(8)
                End If
                If Not dr.IsDBNull(9) Then
                    pagoCliente.IdUsuario = dr.GetString(9)
                End If

                lista.Add(pagoCliente)

            End While

        Catch ex As Exception
            Return Nothing
        Finally
            If dr IsNot Nothing Then
                dr.Dispose()
                dr.Close()
            End If
            conexion.dispose()
        End Try
        Return lista
    End Function
End Class
