' Stores and fetches collection-session header rows in tblcobrospendientes, each keyed by
' idRegistro and tied to a collector by IdCobrador. Save inserts an opening row with estado 1 for
' a NewItem object, or writes the closing figures for an UpdateItem object, then marks the object
' getItem. SearchByCobrador finds a collector's row whose estado is 1, and SearchById fetches one
' row by idRegistro. Both searches map the same twelve columns by position. Both return Nothing
' when no row matches or any step fails.
Imports MySql.Data.MySqlClient
Imports Entities

Public Class DALMCobrosPendientes


    Sub Save(ByRef BEObj As MCobrosPendientes)
        Dim strCommand As String = ""

        If BEObj.StatusType = Enumerator.StatusType.NewItem Then
            ' String.Format fills {3}, {1} and {2} with fecha, apertura and the opening balance.
            ' Argument {0} goes unused because IdCobrador is bound as @idCobrador. estado starts
            ' at 1, the value SearchByCobrador filters on.
            strCommand = "INSERT INTO tblcobrospendientes (idRegistro,IdCobrador,fecha,apertura,saldoInicial,estado) VALUES(null,@idCobrador, '{3}', '{1}',{2},1)"
        ElseIf BEObj.StatusType = Enumerator.StatusType.UpdateItem Then
            strCommand = "UPDATE tblcobrospendientes SET  cierre= '{0}' ,cobrado={1},saldofinal={2} ,estado={3} WHERE idRegistro = {4}"
        ElseIf BEObj.StatusType = Enumerator.StatusType.DeleteItem Then
            strCommand = "DELETE FROM Sale.PsOrder WHERE Id = @Id"
        End If

        Dim objConnection As New Conection
        Try

            Dim data As New MySqlDataAdapter
            Dim comm As New MySqlCommand


            If (BEObj.StatusType = Enumerator.StatusType.NewItem) Then

                ' The comma-to-dot swap keeps the balance a SQL number; for example, 250,75
                ' becomes 250.75.
                Dim saldoI As String = Replace(BEObj.saldoInicial, ",", ".")
                Dim str As String = String.Format(strCommand, BEObj.idCobrador, Format(BEObj.apertura, "yyyy/MM/dd HH:mm:ss"), saldoI, Format(BEObj.fecha, "yyyy/MM/dd HH:mm:ss"))
                comm.Connection = objConnection.conexion
                comm.CommandText = str
                comm.Parameters.AddWithValue("@idCobrador", BEObj.idCobrador)
                data.SelectCommand = comm
                ' Setting getItem here also stops the UpdateItem block below from running in the
                ' same call. The two checks are separate Ifs, so this order is what limits each
                ' call to one statement.
                BEObj.StatusType = Enumerator.StatusType.getItem
                Dim dr As MySqlDataReader = comm.ExecuteReader
                dr.Dispose()
                dr.Close()

            End If


            If (BEObj.StatusType = Enumerator.StatusType.UpdateItem) Then

                Dim cob As String = Replace(BEObj.cobrado, ",", ".")
                Dim saldoF As String = Replace(BEObj.saldoFinal, ",", ".")
                ' All five values go into the text: cierre as a quoted timestamp, cobrado and
                ' saldoFinal with dots, then estado and idRegistro. Any estado other than 1 drops
                ' the row from SearchByCobrador's results.
                Dim str As String = String.Format(strCommand, Format(BEObj.cierre, "yyyy/MM/dd HH:mm:ss"), cob, saldoF, BEObj.estado, BEObj.idRegistro)
                comm.Connection = objConnection.conexion
                comm.CommandText = str
                data.SelectCommand = comm
                BEObj.StatusType = Enumerator.StatusType.getItem
                Dim dr As MySqlDataReader = comm.ExecuteReader
                dr.Dispose()
                dr.Close()

            End If

        Catch ex As Exception
            Throw
        Finally
            ' Runs on success, on a rethrown exception and when no branch ran. For DeleteItem and
            ' getItem no command is executed.
            objConnection.dispose()
        End Try

    End Sub
    
    Public Function SearchByCobrador(ByVal idCobrador As String) As MCobrosPendientes

        Dim objConnection As New Conection
        Try

            Dim data As New MySqlDataAdapter
            Dim str As String

            Dim bePedido As New MCobrosPendientes
            ' estado=1 marks the open session. If several rows match, only the first one read is
            ' returned.
            str = " SELECT * FROM tblcobrospendientes  where estado=1 and idCobrador= @idCobrador"
            Dim comm As New MySqlCommand
            comm.Connection = objConnection.conexion
            comm.CommandText = str
            comm.Parameters.AddWithValue("@idCobrador", idCobrador)
            data.SelectCommand = comm
            Dim dr As MySqlDataReader = comm.ExecuteReader


            If dr.Read() Then

                ' Assumed column order is idRegistro, IdCobrador, imei, fecha, apertura, cierre,
                ' descripcion, saldoInicial, saldoFinal, cobrado, recibido, estado. The key goes
                ' through GetString and CLng. NULL columns are left at their defaults.
                bePedido.idRegistro = CLng((dr.GetString(0)))
                If Not dr.IsDBNull(1) Then bePedido.idCobrador = dr.GetString(1)
                If Not dr.IsDBNull(2) Then bePedido.imei = dr.GetString(2)
                If Not dr.IsDBNull(3) Then bePedido.fecha = dr.GetDateTime(3)
                If Not dr.IsDBNull(4) Then bePedido.apertura = dr.GetDateTime(4)
                If Not dr.IsDBNull(5) Then bePedido.cierre = dr.GetDateTime(5)
                If Not dr.IsDBNull(6) Then bePedido.descripcion = dr.GetString(6)
                If Not dr.IsDBNull(7) Then bePedido.saldoInicial = dr.GetDouble(7)
                If Not dr.IsDBNull(8) Then bePedido.saldoFinal = dr.GetDouble(8)
                If Not dr.IsDBNull(9) Then bePedido.cobrado = dr.GetDouble(9)
                If Not dr.IsDBNull(10) Then bePedido.recibido = dr.GetDouble(10)
                If Not dr.IsDBNull(11) Then bePedido.estado = dr.GetInt32(11)

            Else

                ' When no open session exists, Nothing is returned and the Finally block still
                ' disposes the connection.
                Return Nothing
            End If

            dr.Close()
            objConnection.dispose()

            Return bePedido


        Catch ex As Exception

            ' Errors are swallowed, so to the caller a failed query and a missing row look the
            ' same.
            Return Nothing
        Finally
            objConnection.dispose()
        End Try

    End Function

    ''' <summary>
    ''' Despite its name, idCobrador is compared with idRegistro here, not with the collector
    ''' column.
    ''' </summary>
    Public Function SearchById(ByVal idCobrador As Long) As MCobrosPendientes

        Dim objConnection As New Conection
        Try

            Dim data As New MySqlDataAdapter
            Dim str As String

            Dim bePedido As New MCobrosPendientes
            ' The value is a Long, so the concatenated text is digits only.
            str = " SELECT * FROM tblcobrospendientes  where idRegistro= " & idCobrador
            Dim comm As New MySqlCommand
            comm.Connection = objConnection.conexion
            comm.CommandText = str
            data.SelectCommand = comm
            Dim dr As MySqlDataReader = comm.ExecuteReader


            If dr.Read() Then

                bePedido.idRegistro = CLng((dr.GetString(0)))
                If Not dr.IsDBNull(1) Then bePedido.idCobrador = dr.GetString(1)
                If Not dr.IsDBNull(2) Then bePedido.imei = dr.GetString(2)
                If Not dr.IsDBNull(3) Then bePedido.fecha = dr.GetDateTime(3)
                If Not dr.IsDBNull(4) Then bePedido.apertura = dr.GetDateTime(4)
                If Not dr.IsDBNull(5) Then bePedido.cierre = dr.GetDateTime(5)
                If Not dr.IsDBNull(6) Then bePedido.descripcion = dr.GetString(6)
                If Not dr.IsDBNull(7) Then bePedido.saldoInicial = dr.GetDouble(7)
                If Not dr.IsDBNull(8) Then bePedido.saldoFinal = dr.GetDouble(8)
                If Not dr.IsDBNull(9) Then bePedido.cobrado = dr.GetDouble(9)
                If Not dr.IsDBNull(10) Then bePedido.recibido = dr.GetDouble(10)
                If Not dr.IsDBNull(11) Then bePedido.estado = dr.GetInt32(11)

            Else

                Return Nothing
            End If

            dr.Close()
            objConnection.dispose()

            Return bePedido


        Catch ex As Exception

            Return Nothing
        Finally
            objConnection.dispose()
        End Try

    End Function
    
End Class
