' Writes quotes to tblproformas, and also reads back a mobile order and the highest quote id. Save
' picks an INSERT, UPDATE or DELETE from the entity's StatusType, binds every field of the entity
' whatever the statement is, and runs it on its own Conection. SearchById looks up one row of
' tblpedidosmobil by IdPedido and maps it into an OrderMobile, while FindMaxId returns
' MAX(IdProforma). Errors in Save reach the caller, whereas the two reading methods return Nothing
' or 0 instead.
Imports Entities
Imports MySql.Data.MySqlClient

Public Class DALProformas
    Public Sub Save(ByRef BEObj As Proformas)
        Dim SQLString As String = ""

        If (BEObj.StatusType = Enumerator.StatusType.Add) Then
            ' A new quote always starts with Estado 1 and with IdFecha set by the server's now();
            ' IdProforma is sent as null.
            SQLString = "INSERT INTO tblproformas (IdProforma,IdEmpresa,IdCliente,IdVendedor,IdSucursal,NroDoc,Fecha,Valido,Descripcion,Descargo,Tc,Monto,Estado,IdFecha,IdAlmacen,Anticipo,Saldo,IdUsuario)VALUES(null,@IdEmpresa, @IdCliente,@IdVendedor,@IdSucursal,@NroDoc, @Fecha, @Valido, @Descripcion, @Descargo,@Tc, @Monto, 1,now() ,@IdAlmacen,@Anticipo,@Saldo,@IdUsuario)"
        ElseIf (BEObj.StatusType = Enumerator.StatusType.Edit) Then
            ' Estado and IdFecha are left out of the update, so editing keeps the stored state and
            ' the creation stamp.
            SQLString = "UPDATE tblproformas SET IdEmpresa = @IdEmpresa, IdCliente = @IdCliente, IdVendedor = @IdVendedor, IdSucursal = @IdSucursal, NroDoc = @NroDoc, Fecha = @Fecha, Valido = @Valido, Descripcion = @Descripcion, Descargo = @Descargo, Tc = @Tc, Monto = @Monto, IdAlmacen = @IdAlmacen, Anticipo = @Anticipo, Saldo = @Saldo, IdUsuario = @IdUsuario WHERE IdProforma = @IdProforma"
        ElseIf (BEObj.StatusType = Enumerator.StatusType.Remove) Then
            SQLString = "DELETE FROM tblproformas WHERE IdProforma = @IdProforma"
        End If

        Dim cn As Conection = New Conection()
        Try
            Dim _da As MySqlDataAdapter = New MySqlDataAdapter()
            Dim cmd As MySqlCommand = New MySqlCommand()


            ' With StatusType.None nothing is executed. Edit and Remove find the quote by
            ' IdProforma.
            If (BEObj.StatusType <> Enumerator.StatusType.None) Then
                cmd.Connection = cn.conexion
                cmd.CommandText = SQLString
                cmd.Parameters.AddWithValue("@IdEmpresa", BEObj.IdEmpresa)
                cmd.Parameters.AddWithValue("@IdCliente", BEObj.IdCliente)
                cmd.Parameters.AddWithValue("@IdVendedor", BEObj.IdVendedor)
                cmd.Parameters.AddWithValue("@IdSucursal", BEObj.IdSucursal)
                ' NroDoc is nullable: when it has no value the string "0" is sent, otherwise the
                ' stored number is sent.
                cmd.Parameters.AddWithValue("@NroDoc", IIf(Not BEObj.NroDoc.HasValue, "0", BEObj.NroDoc))
                ' Both dates are sent as yyyy/MM/dd HH:mm strings, which drops the seconds.
                cmd.Parameters.AddWithValue("@Fecha", Format(BEObj.Fecha, "yyyy/MM/dd HH:mm"))
                cmd.Parameters.AddWithValue("@Valido", Format(BEObj.Valido, "yyyy/MM/dd HH:mm"))
                cmd.Parameters.AddWithValue("@Descripcion", BEObj.Descripcion)
                cmd.Parameters.AddWithValue("@Descargo", BEObj.Descargo)
                ' The amount is turned into text using the current culture, and any comma is
                ' swapped for a dot, so in a comma-decimal culture 6,96 is sent as "6.96". Monto,
                ' Anticipo and Saldo are converted the same way.
                cmd.Parameters.AddWithValue("@Tc", Replace(BEObj.Tc, ",", "."))
                cmd.Parameters.AddWithValue("@Monto", Replace(BEObj.Monto, ",", "."))
                cmd.Parameters.AddWithValue("@IdAlmacen", BEObj.IdAlmacen)
                cmd.Parameters.AddWithValue("@Anticipo", Replace(BEObj.Anticipo, ",", "."))
                cmd.Parameters.AddWithValue("@Saldo", Replace(BEObj.Saldo, ",", "."))
                cmd.Parameters.AddWithValue("@IdUsuario", BEObj.IdUsuario)
                ' IdProforma is bound for every statement, but only UPDATE and DELETE use it, in
                ' their WHERE clause.
                cmd.Parameters.AddWithValue("@IdProforma", BEObj.IdProforma)
                _da.SelectCommand = cmd
                ' ExecuteReader runs the write, and its reader is dropped straight away because no
                ' rows come back.
                Dim dtrd As MySqlDataReader = cmd.ExecuteReader()
                dtrd.Dispose()
                dtrd.Close()
            End If
        Catch ex As Exception
            Throw ex
        Finally
            cn.dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first tblpedidosmobil row whose IdPedido matches id, or Nothing when no row
    ''' matches or reading fails.
    ''' </summary>
    Public Function SearchById(ByVal id As String) As OrderMobile
        Dim conection As Conection = New Conection
        Try
            Dim dataAdapter As MySqlDataAdapter = New MySqlDataAdapter()

            Dim SQLString As String
            Dim BEObj As OrderMobile = New OrderMobile()

            SQLString = " SELECT * FROM tblpedidosmobil where IdPedido = @id"


            Dim cmd As MySqlCommand = New MySqlCommand()
            cmd.Connection = conection.conexion
            cmd.CommandText = SQLString
            cmd.Parameters.AddWithValue("@id", id)
            dataAdapter.SelectCommand = cmd


            Dim dataReader2 As MySqlDataReader = cmd.ExecuteReader()
            If (dataReader2.Read()) Then

                ' Columns 0, 4, 5, 6 and 9 are read without IsDBNull checks, so a NULL in any of
                ' them throws and the method returns Nothing; the guarded columns keep their
                ' defaults when NULL.
                BEObj.IdPedido = dataReader2.GetString(0)
                If (Not dataReader2.IsDBNull(1)) Then BEObj.tipoPago = dataReader2.GetString(1)
                If (Not dataReader2.IsDBNull(2)) Then BEObj.fechaPedido = dataReader2.GetDateTime(2)
                If (Not dataReader2.IsDBNull(3)) Then BEObj.fechaPago = dataReader2.GetDateTime(3)
                BEObj.total = dataReader2.GetFloat(4)
                BEObj.cliente = dataReader2.GetString(5)
                BEObj.direccion = dataReader2.GetString(6)
                If (Not dataReader2.IsDBNull(7)) Then BEObj.Latitud = dataReader2.GetFloat(7)
                If (Not dataReader2.IsDBNull(8)) Then BEObj.Longitud = dataReader2.GetFloat(8)
                BEObj.Estado = dataReader2.GetInt32(9)
                If (Not dataReader2.IsDBNull(10)) Then BEObj.IdUsuario = dataReader2.GetString(10)
                ' IdFecha is read as a string, not as a DateTime.
                If (Not dataReader2.IsDBNull(11)) Then BEObj.IdFecha = dataReader2.GetString(11)
            Else
                Return Nothing
            End If


            dataReader2.Close()
            conection.dispose()

            Return BEObj
        Catch ex As Exception
            Return Nothing
        Finally
            conection.dispose()
        End Try
    End Function

    Public Function FindMaxId() As Int64
        Try
            Dim conection As Conection = New Conection
            Dim dataAdapter As MySqlDataAdapter = New MySqlDataAdapter()


            Dim SQLString As String
            SQLString = " SELECT max(IdProforma) FROM tblproformas "

            Dim cmd As MySqlCommand = New MySqlCommand()
            cmd.Connection = conection.conexion
            cmd.CommandText = SQLString
            dataAdapter.SelectCommand = cmd

            Dim maxId As Int64 = 0

            Dim dataReader2 As MySqlDataReader = cmd.ExecuteReader()
            If (dataReader2.Read()) Then
                ' With no quotes MAX yields NULL, GetInt32 throws, and the Catch returns 0;
                ' otherwise the highest id comes back as an Int64.
                maxId = dataReader2.GetInt32(0)
            Else
                Return maxId
            End If

            dataReader2.Close()
            conection.dispose()

            Return maxId
        Catch ex As Exception
            Return 0
        End Try
    End Function

End Class
