' Saves and reads mobile orders in the tblpedidosmobil table. Save chooses an INSERT, UPDATE or
' DELETE statement from the entity's StatusType, binds the same full parameter set whichever
' statement was chosen, runs it, and marks the entity as Read. SearchById maps one row by position
' into an OrderMobile, and FindMaxId returns the highest IdPedido. Each method opens its own
' Conection. Save logs errors and rethrows them, while the two lookups swallow errors and return
' Nothing or 0.
Imports Entities
Imports System.Reflection
Imports log4net
Imports MySql.Data
Imports MySql.Data.MySqlClient
Public Class DALOrderMobile
    ''' <summary>
    ''' The logger is named after the declaring type, DALOrderMobile.
    ''' </summary>
    Private ReadOnly Log As ILog = log4net.LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType)

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Guarda pedido 
    ''' </summary>
    ''' <param name="BEObj">Objeto de negocio</param>
    ''' <remarks>Objeto es devuelto por referencia</remarks>
    Public Sub Save(ByRef BEObj As OrderMobile)
        ' For a Read status no statement is assigned, and the guard below then skips execution
        ' entirely.
        Dim strSQL As String = ""
        If BEObj.StatusType = Enumerator.StatusType.Create Then
            ' IdPedido is passed as null, IdFecha takes the server's now(), and Estado is bound to
            ' the fixed value 1 below.
            strSQL =
                "INSERT INTO tblpedidosmobil (IdPedido,IdTipoPago,FechaPedido,FechaPago,Total,Cliente,Direccion,Latitud,Longitud,Estado,IdUsuario,IdFecha)" +
                "VALUES(null,@IdTipoPago, @FechaPedido, @FechaPago,@Total, @Cliente, @Direccion, @Latitud, @Longitud, @Estado, @IdUsuario, now() )"
        ElseIf BEObj.StatusType = Enumerator.StatusType.Edit Then
            ' The update leaves Estado and IdFecha unchanged and targets the row whose IdPedido
            ' matches @Id.
            strSQL =
                    "UPDATE tblpedidosmobil SET " +
            "IdTipoPago = @IdTipoPago, FechaPedido = @FechaPedido, FechaPago = @FechaPago, Total = @Total, Cliente = @Cliente, " +
            "Direccion = @Direccion, Latitud = @Latitud, Longitud = @Longitud, IdUsuario = @IdUsuario " +
            "WHERE IdPedido = @Id"
        ElseIf BEObj.StatusType = Enumerator.StatusType.Delete Then
            strSQL =
            "DELETE FROM tblpedidosmobil WHERE IdPedido = @Id"
        End If

        Dim oConectar As New Conection
        Try
            Dim adapter As New MySqlDataAdapter
            Dim comando As New MySqlCommand
            Log.Debug("DENTRO METODO DALORderMobile SAVE")
            If Not BEObj.StatusType = Enumerator.StatusType.Read Then
                'tipoPago, fechapedido,fechapago,total,cliente,direccion,latitud,longitud,estado
                Log.Debug("SENTENCIA INSERT" + strSQL)
                comando.Connection = oConectar.conexion
                comando.CommandText = strSQL
                ' Every parameter is bound whatever the statement; DELETE uses only @Id, and
                ' INSERT is the only statement that uses @Estado.
                comando.Parameters.AddWithValue("@IdTipoPago", BEObj.tipoPago)
                ' Dates are sent as text at minute precision, so seconds are dropped; in a .NET
                ' custom format the '/' is the current culture's date separator.
                comando.Parameters.AddWithValue("@FechaPedido", Format(BEObj.fechaPedido, "yyyy/MM/dd HH:mm"))
                comando.Parameters.AddWithValue("@FechaPago", Format(BEObj.fechaPago, "yyyy/MM/dd HH:mm"))
                ' Invariant culture keeps a dot as the decimal separator with two places, so a
                ' total of 12.5 is sent as "12.50" even under a comma-decimal culture.
                comando.Parameters.AddWithValue("@Total", String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0:0.00}", BEObj.total))
                comando.Parameters.AddWithValue("@Cliente", BEObj.cliente)
                comando.Parameters.AddWithValue("@Direccion", BEObj.direccion)
                comando.Parameters.AddWithValue("@Latitud", BEObj.Latitud)
                comando.Parameters.AddWithValue("@Longitud", BEObj.Longitud)
                comando.Parameters.AddWithValue("@Estado", 1)
                comando.Parameters.AddWithValue("@IdUsuario", BEObj.IdUsuario)
                comando.Parameters.AddWithValue("@Id", BEObj.IdPedido)
                adapter.SelectCommand = comando
                ' This is set before the statement runs, so the caller's object reads Read even if
                ' execution throws. Errors are logged and rethrown.
                BEObj.StatusType = Enumerator.StatusType.Read
                Dim oReader As MySqlDataReader
                oReader = comando.ExecuteReader()
                oReader.Dispose()
                oReader.Close()
            End If

        Catch ex As Exception
            ' The full exception text is logged, and Throw rethrows it with its original stack;
            ' Finally still disposes the connection.
            Log.Error(ex.ToString)
            Throw
        Finally
            oConectar.dispose()
        End Try
    End Sub


    ''' <summary>
    ''' Returns Nothing both when no row matches and when reading fails, so callers cannot tell the
    ''' two cases apart.
    ''' </summary>
    Public Function SearchById(id As String) As OrderMobile
        Dim oConectar As New Conection
        Try
            Dim adapter As New MySqlDataAdapter
            Dim sql As String
            Dim oOrderMobile As New OrderMobile
            sql = " SELECT * FROM tblpedidosmobil where IdPedido = @id"

            Dim comando As New MySqlCommand
            comando.Connection = oConectar.conexion
            comando.CommandText = sql
            comando.Parameters.AddWithValue("@id", id)
            adapter.SelectCommand = comando
            Dim oReader As MySqlDataReader
            oReader = comando.ExecuteReader()
            If oReader.Read() Then

                ' Positions 0 to 11 are read in the order of the INSERT column list, so this
                ' mapping depends on the table's column order matching that list.
                oOrderMobile.IdPedido = oReader.GetString(0)
                If oReader.IsDBNull(1) = False Then oOrderMobile.tipoPago = oReader.GetString(1)
                If oReader.IsDBNull(2) = False Then oOrderMobile.fechaPedido = oReader.GetDateTime(2)
                If oReader.IsDBNull(3) = False Then oOrderMobile.fechaPago = oReader.GetDateTime(3)
                ' total, cliente, direccion and Estado are read without null checks; a NULL in any
                ' of them throws, and the Catch turns that into Nothing.
                oOrderMobile.total = oReader.GetFloat(4)
                oOrderMobile.cliente = oReader.GetString(5)
                oOrderMobile.direccion = oReader.GetString(6)
                If oReader.IsDBNull(7) = False Then oOrderMobile.Latitud = oReader.GetFloat(7)
                If oReader.IsDBNull(8) = False Then oOrderMobile.Longitud = oReader.GetFloat(8)
                oOrderMobile.Estado = oReader.GetInt32(9)
                If oReader.IsDBNull(10) = False Then oOrderMobile.IdUsuario = oReader.GetString(10)
                If oReader.IsDBNull(11) = False Then oOrderMobile.IdFecha = oReader.GetString(11)

            Else
                ''NO EXISTE REGISTRO A ACTUALIZAR
                Return Nothing
            End If
            oReader.Close()
            oConectar.dispose()
            Return oOrderMobile

        Catch ex As Exception
            Return Nothing
        Finally
            oConectar.dispose()
        End Try

    End Function

    ''' <summary>
    ''' Obtener el id mas grande
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindMaxId() As Long
        Try
            Dim oConectar As New Conection
            Dim adapter As New MySqlDataAdapter
            Dim sql As String
            sql = " SELECT max(idPedido) FROM tblpedidosmobil "
            Dim comando As New MySqlCommand
            comando.Connection = oConectar.conexion
            comando.CommandText = sql
            adapter.SelectCommand = comando
            Dim id As Long = 0
            Dim oReader As MySqlDataReader
            oReader = comando.ExecuteReader()
            ' MAX always yields exactly one row; on an empty table its value is NULL, GetInt32
            ' throws, and the Catch returns 0.
            If oReader.Read() Then
                ' The value is read as a 32-bit integer and widened to Long.
                id = oReader.GetInt32(0)
            Else
                ''NO EXISTE REGISTRO A ACTUALIZAR
                Return id
            End If
            oReader.Close()
            oConectar.dispose()
            Return id

        Catch ex As Exception
            ' Errors give 0, the same result as an empty table.
            Return 0
        End Try
    End Function


End Class
