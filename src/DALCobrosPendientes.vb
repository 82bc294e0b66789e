' Writes and reads payment-detail rows in tbldetcobrospendientes through the Conection wrapper and
' MySqlCommand. Save inserts one row for an object marked NewItem and then marks it getItem.
' ListCobros and ListCobrosByIdRegistro run a SELECT, map each row by column position into a new
' CobrosPendientes and collect the results. Each detail row carries an IdRegistro, which
' ListCobros joins to tblcobrospendientes to filter by collector. Each method opens its own
' connection, and the list methods return Nothing instead of throwing.
Imports MySql.Data.MySqlClient
Imports Entities

Public Class DALCobrosPendientes


    ''' <summary>
    ''' Only a NewItem object reaches the database. For any other status no command is executed and
    ''' the connection is just disposed.
    ''' </summary>
    Sub Save(ByRef BEObj As CobrosPendientes)
        Dim strCommand As String = ""

        If BEObj.StatusType = Enumerator.StatusType.NewItem Then
            ' String.Format fills {0}, {2} and {4} with idRegistro, the date text and the amount,
            ' while the @ names are bound as parameters. estado is always written as 1.
            strCommand = "INSERT INTO tbldetcobrospendientes (idDetRegistro,idRegistro,IdCliente,fecha,nroDoc,monto,idTipo,detalle,latitud,longitud,estado) VALUES(null,{0}, @idCliente, '{2}',@nroDoc,{4}, @idTipo, @detalle, @latitud,@longitud, 1)"
        ElseIf BEObj.StatusType = Enumerator.StatusType.UpdateItem Then
            strCommand = "UPDATE tblenviofood SET Estado= {0}  WHERE IdEnvio = {1}"
        ElseIf BEObj.StatusType = Enumerator.StatusType.DeleteItem Then
            strCommand = "DELETE FROM Sale.PsOrder WHERE Id = @Id"
        End If

        Dim objConnection As New Conection
        Try

            Dim data As New MySqlDataAdapter
            Dim comm As New MySqlCommand


            If (BEObj.StatusType = Enumerator.StatusType.NewItem) Then
                ' The amount is turned into text with any comma swapped for a dot, so it reads as
                ' SQL number syntax. For example, 1234,5 under a comma-decimal culture becomes
                ' 1234.5.
                Dim monto As String = Replace(BEObj.monto, ",", ".")
                ' Arguments 1, 3 and 5 to 9 have no placeholder, so String.Format ignores them;
                ' those values reach the database only through the parameters.
                Dim str As String = String.Format(strCommand, BEObj.idRegistro, BEObj.idCliente, Format(BEObj.fecha, "yyyy/MM/dd HH:mm"), BEObj.nroDoc,
                                                  monto, BEObj.idTipo, BEObj.descripcion, BEObj.latitud, BEObj.longitud, BEObj.nroDoc)
                comm.Connection = objConnection.conexion
                comm.CommandText = str
                comm.Parameters.AddWithValue("@idCliente", BEObj.idCliente)
                comm.Parameters.AddWithValue("@nroDoc", BEObj.nroDoc)
                comm.Parameters.AddWithValue("@idTipo", BEObj.idTipo)
                comm.Parameters.AddWithValue("@detalle", BEObj.descripcion)
                comm.Parameters.AddWithValue("@latitud", BEObj.latitud)
                comm.Parameters.AddWithValue("@longitud", BEObj.longitud)
                data.SelectCommand = comm
                ' The status is switched before execution, so the object reads getItem even if the
                ' insert then throws.
                BEObj.StatusType = Enumerator.StatusType.getItem
                Dim dr As MySqlDataReader = comm.ExecuteReader
                dr.Dispose()
                dr.Close()

            End If

        Catch ex As Exception
            Throw
        Finally
            objConnection.dispose()
        End Try

    End Sub

    Function ListCobros(vendedoresIds As String, ByVal initDate As String, finalDate As String) As List(Of CobrosPendientes)
        Try
            Dim objConnection As New Conection
            Dim data As New MySqlDataAdapter
            Dim str As String = ""

            Dim listbePed As New List(Of CobrosPendientes)

            Dim comm As New MySqlCommand
            Dim idParams As New List(Of String)
            ' Builds one parameter per id. For example, "'7', "9" ,,12" gives @vendedorId0=7,
            ' @vendedorId1=9 and @vendedorId2=12. The empty entry is skipped, and the names stay
            ' consecutive because each index is idParams.Count. A Nothing list makes Split throw,
            ' which ends in the catch returning Nothing.
            For Each rawId As String In vendedoresIds.Split(","c)
                Dim idValue As String = rawId.Trim()
                ' Strips one pair of matching single or double quotes; a bare '' becomes empty and
                ' is then skipped.
                If idValue.Length >= 2 AndAlso ((idValue.StartsWith("'") AndAlso idValue.EndsWith("'")) OrElse (idValue.StartsWith("""") AndAlso idValue.EndsWith(""""))) Then
                    idValue = idValue.Substring(1, idValue.Length - 2)
                End If
                If idValue.Length = 0 Then Continue For
                Dim paramName As String = "@vendedorId" & idParams.Count
                idParams.Add(paramName)
                comm.Parameters.AddWithValue(paramName, idValue)
            Next

            ' With no usable ids the IN list is NULL, which matches no row, so the result is an
            ' empty list. BETWEEN includes both bounds, and the bounds are bound as the strings
            ' received.
            str = " Select  ve.*  FROM tbldetcobrospendientes ve  inner join tblcobrospendientes tcp on tcp.IdRegistro= ve.IdRegistro  where ve.fecha between @initDate and @finalDate and tcp.idCobrador in (" & If(idParams.Count > 0, String.Join(",", idParams), "NULL") & ")"

            comm.Connection = objConnection.conexion
            comm.CommandText = str
            comm.Parameters.AddWithValue("@initDate", initDate)
            comm.Parameters.AddWithValue("@finalDate", finalDate)
            data.SelectCommand = comm
            Dim dr As MySqlDataReader = comm.ExecuteReader


            While dr.Read()


                Dim bePed As New CobrosPendientes
                ' Columns are read by position from ve.*, so this mapping depends on the table's
                ' column order. NULL columns leave the field at its default.
                bePed.idCobroPendiente = CLng((dr.GetString(0)))
                If Not dr.IsDBNull(1) Then bePed.idRegistro = dr.GetInt32(1)
                If Not dr.IsDBNull(2) Then bePed.idCliente = dr.GetString(2)
                If Not dr.IsDBNull(3) Then bePed.fecha = dr.GetDateTime(3)
                If Not dr.IsDBNull(4) Then bePed.nroDoc = dr.GetInt32(4)
                If Not dr.IsDBNull(5) Then bePed.monto = dr.GetDouble(5)
                If Not dr.IsDBNull(6) Then bePed.idTipo = dr.GetString(6)
                If Not dr.IsDBNull(7) Then bePed.descripcion = dr.GetString(7)
                If Not dr.IsDBNull(8) Then bePed.latitud = dr.GetString(8)
                If Not dr.IsDBNull(9) Then bePed.longitud = dr.GetString(9)
                If Not dr.IsDBNull(10) Then bePed.estado = dr.GetInt32(10)

                listbePed.Add(bePed)

            End While

            dr.Dispose()
            dr.Close()
            objConnection.dispose()
            Return listbePed

        Catch ex As Exception
            ' Any failure yields Nothing, so callers must tell Nothing apart from an empty list.
            Return Nothing
        End Try

    End Function

    Function ListCobrosByIdRegistro(ByVal idRegistro As Long) As List(Of CobrosPendientes)
        Try
            Dim objConnection As New Conection
            Dim data As New MySqlDataAdapter
            Dim str As String = ""

            Dim listbePed As New List(Of CobrosPendientes)

            str = " Select  ve.iddetRegistro,ve.idCliente,ve.monto  FROM tbldetcobrospendientes ve  where  ve.idRegistro = " & idRegistro

            Dim comm As New MySqlCommand
            comm.Connection = objConnection.conexion
            comm.CommandText = str
            data.SelectCommand = comm
            Dim dr As MySqlDataReader = comm.ExecuteReader


            While dr.Read()


                Dim bePed As New CobrosPendientes
                ' Only the key, idCliente and monto are selected; the other fields keep their
                ' defaults.
                bePed.idCobroPendiente = CLng((dr.GetString(0)))
                If Not dr.IsDBNull(1) Then bePed.idCliente = dr.GetString(1)
                If Not dr.IsDBNull(2) Then bePed.monto = dr.GetDouble(2)

                listbePed.Add(bePed)

            End While

            dr.Dispose()
            dr.Close()
            objConnection.dispose()
            Return listbePed

        Catch ex As Exception
            Return Nothing
        End Try

    End Function


End Class
