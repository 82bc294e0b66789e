' Reads invoice rows from tblfacturaslocal into FacturaLocal objects, either all of them or only
' those whose FechaEmision falls in a date range, and sums sold quantities per product over a date
' range into CantVentas objects. Each method creates its own Conection, runs one MySqlCommand
' through a forward-only reader, maps columns by position and then disposes the connection. Both
' invoice methods depend on the table's column order, because SELECT * is mapped by ordinal from 0
' to 28. A failure returns Nothing, while a query that matches no rows returns an empty list.
Imports Entities
Imports MySql.Data.MySqlClient

Public Class DALFacturaLocal

    Public Function ListAll() As List(Of FacturaLocal)
        ' The Conection is created outside the Try so the Finally block can dispose it; on success
        ' dispose runs twice, once before Return and once in Finally.
        Dim conection As Conection = New Conection
        Try
            Dim dataAdapter As MySqlDataAdapter = New MySqlDataAdapter()

            Dim SQLString
            Dim BEList As List(Of FacturaLocal) = New List(Of FacturaLocal)

            SQLString = " SELECT * FROM tblfacturaslocal"


            Dim cmd As MySqlCommand = New MySqlCommand()
            cmd.Connection = conection.conexion
            cmd.CommandText = SQLString
            dataAdapter.SelectCommand = cmd

            ' ExecuteReader needs conection.conexion to be open already, since nothing in this
            ' method opens it.
            Dim dataReader2 As MySqlDataReader = cmd.ExecuteReader()
            While dataReader2.Read()
                Dim BEObj As FacturaLocal = New FacturaLocal()

                ' Column 0 is read with no null check; every other column is guarded with
                ' IsDBNull, so a NULL leaves that property at its default value instead of
                ' throwing.
                BEObj.IdFactura = dataReader2.GetInt32(0)
                If (Not dataReader2.IsDBNull(1)) Then BEObj.IdEmpresa = dataReader2.GetString(1)
                If (Not dataReader2.IsDBNull(2)) Then BEObj.IdDosificacion = dataReader2.GetInt32(2)
                If (Not dataReader2.IsDBNull(3)) Then BEObj.IdSucursal = dataReader2.GetString(3)
                If (Not dataReader2.IsDBNull(4)) Then BEObj.IdTurno = dataReader2.GetInt32(4)
                If (Not dataReader2.IsDBNull(5)) Then BEObj.IdGestion = dataReader2.GetInt32(5)
                If (Not dataReader2.IsDBNull(6)) Then BEObj.IdMes = dataReader2.GetInt32(6)
                If (Not dataReader2.IsDBNull(7)) Then BEObj.Nit = dataReader2.GetString(7)
                If (Not dataReader2.IsDBNull(8)) Then BEObj.Nombre = dataReader2.GetString(8)
                ' NroAutorizacion is read with GetInt64, so authorization numbers beyond the Int32
                ' range are kept.
                If (Not dataReader2.IsDBNull(9)) Then BEObj.NroAutorizacion = dataReader2.GetInt64(9)
                If (Not dataReader2.IsDBNull(10)) Then BEObj.FechaEmision = dataReader2.GetDateTime(10)
                If (Not dataReader2.IsDBNull(11)) Then BEObj.FechaLimite = dataReader2.GetDateTime(11)
                If (Not dataReader2.IsDBNull(12)) Then BEObj.Descripcion = dataReader2.GetString(12)
                If (Not dataReader2.IsDBNull(13)) Then BEObj.CodigoControl = dataReader2.GetString(13)
                If (Not dataReader2.IsDBNull(14)) Then BEObj.TotalFactura = dataReader2.GetDecimal(14)
                If (Not dataReader2.IsDBNull(15)) Then BEObj.Vuelto = dataReader2.GetDecimal(15)
                If (Not dataReader2.IsDBNull(16)) Then BEObj.Pagado = dataReader2.GetDecimal(16)
                If (Not dataReader2.IsDBNull(17)) Then BEObj.TotalICE = dataReader2.GetDecimal(17)
                If (Not dataReader2.IsDBNull(18)) Then BEObj.ImporteExento = dataReader2.GetDecimal(18)
                If (Not dataReader2.IsDBNull(19)) Then BEObj.ImporteNeto = dataReader2.GetDecimal(19)
                If (Not dataReader2.IsDBNull(20)) Then BEObj.DebitoFiscal = dataReader2.GetDecimal(20)
                If (Not dataReader2.IsDBNull(21)) Then BEObj.Costo = dataReader2.GetDecimal(21)
                If (Not dataReader2.IsDBNull(22)) Then BEObj.Estado = dataReader2.GetInt32(22)
                If (Not dataReader2.IsDBNull(23)) Then BEObj.IdUsuario = dataReader2.GetString(23)
                If (Not dataReader2.IsDBNull(24)) Then BEObj.IdFecha = dataReader2.GetDateTime(24)
                If (Not dataReader2.IsDBNull(25)) Then BEObj.migra = dataReader2.GetInt32(25)
                If (Not dataReader2.IsDBNull(26)) Then BEObj.NroDoc = dataReader2.GetInt32(26)
                If (Not dataReader2.IsDBNull(27)) Then BEObj.Bono = dataReader2.GetDecimal(27)
                If (Not dataReader2.IsDBNull(28)) Then BEObj.Descuento = dataReader2.GetDecimal(28)
                BEList.Add(BEObj)
            End While
            dataReader2.Close()
            conection.dispose()

            Return BEList
        Catch ex As Exception
            ' Any exception, including a type mismatch in a single GetXxx call, discards the whole
            ' list and returns Nothing.
            Return Nothing
        Finally
            conection.dispose()
        End Try
    End Function

    ''' <summary>
    ''' Takes the bounds as date strings and widens them to whole days by appending a time to each.
    ''' </summary>
    Public Function ListAllByDate(initDate As String, finalDate As String) As List(Of FacturaLocal)
        Try
            Dim conection As Conection = New Conection
            Dim dataAdapter As MySqlDataAdapter = New MySqlDataAdapter()

            Dim SQLString As String
            Dim BEList As List(Of FacturaLocal) = New List(Of FacturaLocal)

            SQLString = " SELECT * FROM tblfacturaslocal where FechaEmision between @initDate and @finalDate"


            Dim cmd As MySqlCommand = New MySqlCommand()
            cmd.Connection = conection.conexion
            cmd.CommandText = SQLString
            ' With initDate "D1" and finalDate "D2" the query compares FechaEmision BETWEEN "D1
            ' 00:00" AND "D2 23:59"; BETWEEN is inclusive, so a row stamped exactly at D2 23:59 is
            ' included, but one later within that same minute is not.
            cmd.Parameters.AddWithValue("@initDate", initDate & " 00:00")
            cmd.Parameters.AddWithValue("@finalDate", finalDate & " 23:59")
            dataAdapter.SelectCommand = cmd

            Dim dataReader2 As MySqlDataReader = cmd.ExecuteReader()
            While dataReader2.Read()
                Dim BEObj As FacturaLocal = New FacturaLocal()

                ' This uses the same column-by-ordinal mapping as ListAll, so both methods must
                ' change together if the table's columns change.
                BEObj.IdFactura = dataReader2.GetInt32(0)
                If (Not dataReader2.IsDBNull(1)) Then BEObj.IdEmpresa = dataReader2.GetString(1)
                If (Not dataReader2.IsDBNull(2)) Then BEObj.IdDosificacion = dataReader2.GetInt32(2)
                If (Not dataReader2.IsDBNull(3)) Then BEObj.IdSucursal = dataReader2.GetString(3)
                If (Not dataReader2.IsDBNull(4)) Then BEObj.IdTurno = dataReader2.GetInt32(4)
                If (Not dataReader2.IsDBNull(5)) Then BEObj.IdGestion = dataReader2.GetInt32(5)
                If (Not dataReader2.IsDBNull(6)) Then BEObj.IdMes = dataReader2.GetInt32(6)
                If (Not dataReader2.IsDBNull(7)) Then BEObj.Nit = dataReader2.GetString(7)
                If (Not dataReader2.IsDBNull(8)) Then BEObj.Nombre = dataReader2.GetString(8)
                If (Not dataReader2.IsDBNull(9)) Then BEObj.NroAutorizacion = dataReader2.GetInt64(9)
                If (Not dataReader2.IsDBNull(10)) Then BEObj.FechaEmision = dataReader2.GetDateTime(10)
                If (Not dataReader2.IsDBNull(11)) Then BEObj.FechaLimite = dataReader2.GetDateTime(11)
                If (Not dataReader2.IsDBNull(12)) Then BEObj.Descripcion = dataReader2.GetString(12)
                If (Not dataReader2.IsDBNull(13)) Then BEObj.CodigoControl = dataReader2.GetString(13)
                If (Not dataReader2.IsDBNull(14)) Then BEObj.TotalFactura = dataReader2.GetDecimal(14)
                If (Not dataReader2.IsDBNull(15)) Then BEObj.Vuelto = dataReader2.GetDecimal(15)
                If (Not dataReader2.IsDBNull(16)) Then BEObj.Pagado = dataReader2.GetDecimal(16)
                If (Not dataReader2.IsDBNull(17)) Then BEObj.TotalICE = dataReader2.GetDecimal(17)
                If (Not dataReader2.IsDBNull(18)) Then BEObj.ImporteExento = dataReader2.GetDecimal(18)
                If (Not dataReader2.IsDBNull(19)) Then BEObj.ImporteNeto = dataReader2.GetDecimal(19)
                If (Not dataReader2.IsDBNull(20)) Then BEObj.DebitoFiscal = dataReader2.GetDecimal(20)
                If (Not dataReader2.IsDBNull(21)) Then BEObj.Costo = dataReader2.GetDecimal(21)
                If (Not dataReader2.IsDBNull(22)) Then BEObj.Estado = dataReader2.GetInt32(22)
                If (Not dataReader2.IsDBNull(23)) Then BEObj.IdUsuario = dataReader2.GetString(23)
                If (Not dataReader2.IsDBNull(24)) Then BEObj.IdFecha = dataReader2.GetDateTime(24)
                If (Not dataReader2.IsDBNull(25)) Then BEObj.migra = dataReader2.GetInt32(25)
                If (Not dataReader2.IsDBNull(26)) Then BEObj.NroDoc = dataReader2.GetInt32(26)
                If (Not dataReader2.IsDBNull(27)) Then BEObj.Bono = dataReader2.GetDecimal(27)
                If (Not dataReader2.IsDBNull(28)) Then BEObj.Descuento = dataReader2.GetDecimal(28)
                BEList.Add(BEObj)
            End While
            dataReader2.Close()
            conection.dispose()

            Return BEList
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Aggregates sold quantities per product from the detail rows of invoices that fall in the
    ''' range.
    ''' </summary>
    Public Function GetVentasByDate(initDate As String, finalDate As String) As List(Of CantVentas)
        Try
            Dim conection As Conection = New Conection
            Dim dataAdapter As MySqlDataAdapter = New MySqlDataAdapter()

            Dim SQLString As String
            Dim BEList As List(Of CantVentas) = New List(Of CantVentas)

            ' The three tables are joined in the WHERE clause, matching each detail row to its
            ' product and its invoice. SUM adds Cantidad over every matching detail row of a
            ' product, so detail rows of 3 and 2 units for the same product in the range give 5.
            ' Grouping by IdProducto alone returns one row per product.
            SQLString = " SELECT TP.IdProducto, TP.Descripcion, SUM(TD.Cantidad), TP.PrecioVenta
                FROM tblproductoslocal TP, tbldetfacturaslocal TD, tblfacturaslocal TF 
                WHERE TD.IdProducto = TP.IdProducto 
                AND TF.IdFactura = TD.IdFactura 
                AND TF.FechaEmision BETWEEN @initDate AND @finalDate 
                GROUP BY TP.IdProducto "

            Dim cmd As MySqlCommand = New MySqlCommand()
            cmd.Connection = conection.conexion
            cmd.CommandText = SQLString
            ' Unlike ListAllByDate, no time is appended here, so the bounds reach MySQL exactly as
            ' the caller passes them.
            cmd.Parameters.AddWithValue("@initDate", initDate)
            cmd.Parameters.AddWithValue("@finalDate", finalDate)
            dataAdapter.SelectCommand = cmd

            Dim dataReader2 As MySqlDataReader = cmd.ExecuteReader()
            While dataReader2.Read()
                Dim BEObj As CantVentas = New CantVentas()

                If (Not dataReader2.IsDBNull(0)) Then BEObj.IdProducto = dataReader2.GetString(0)
                If (Not dataReader2.IsDBNull(1)) Then BEObj.NombreProduct = dataReader2.GetString(1)
                ' The SUM result is read with GetInt32, so it must convert to a 32-bit integer.
                If (Not dataReader2.IsDBNull(2)) Then BEObj.Cantidad = dataReader2.GetInt32(2)
                If (Not dataReader2.IsDBNull(3)) Then BEObj.PrecioProduct = dataReader2.GetDecimal(3)
                BEList.Add(BEObj)
            End While
            dataReader2.Close()
            conection.dispose()

            Return BEList
        Catch ex As Exception
            ' The error message is written to the console before Nothing is returned; this is the
            ' only method in the class that reports the exception.
            Console.Write(ex.Message)
            Return Nothing
        End Try
    End Function


End Class
