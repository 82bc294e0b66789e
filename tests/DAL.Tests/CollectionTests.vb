''' <summary>
''' Exercises the collection data access: cash sessions in tblcobrospendientes, collection lines in
''' tbldetcobrospendientes, collectors' portfolio sales and payments, and sale payments in
''' tblpagoventa. AddSesion and AddCartera seed shared fixtures, and each test calls a DAL method,
''' then checks the returned entities or reads rows back with Db.Scalar. The Save methods are
''' expected to reset StatusType to getItem on success and to throw MySqlException when
''' Db.WithServerDown makes the server refuse. ListByIdPedido instead answers Nothing in that case.
''' </summary>
Public Class CollectionTests
    ''' <summary>An open cash session of collector cobrador, opened at 08:00 with 100.5; returns its idRegistro.</summary>
    Private Function AddSesion(cobrador As String) As Long
        ' Inserts and reads LAST_INSERT_ID() in one batch on the same connection, so the returned
        ' value is this row's auto key; estado 1 is the open state that SearchByCobrador looks
        ' for.
        Return CLng(Db.Scalar("INSERT INTO tblcobrospendientes (idCobrador, imei, fecha, apertura, saldoInicial, estado) VALUES (@0, 'IMEI-K', '2026-05-01', '2026-05-01 08:00', 100.5, 1); SELECT LAST_INSERT_ID()", cobrador))
    End Function

    <Fact>
    Sub OpenCashSession()
        ' NewItem makes Save insert a new session row; estado is left at its default 0 on the
        ' object.
        Dim s As New MCobrosPendientes With {.idCobrador = "K1", .apertura = New Date(2026, 5, 1, 8, 0, 0), .fecha = New Date(2026, 5, 1), .saldoInicial = 100.5,
            .StatusType = Enumerator.StatusType.NewItem}
        Call New DALMCobrosPendientes().Save(s)
        Assert.Equal(CInt(Enumerator.StatusType.getItem), s.StatusType)
        ' estado reads 1 although the object held 0, so an inserted session is stored as open.
        Assert.Equal("2026-05-01 08:00:00 100.5 1", Db.Scalar("SELECT concat_ws(' ', apertura, saldoInicial, estado) FROM tblcobrospendientes WHERE idCobrador = 'K1'"))
        ' The successful Save reset the status, so it is set to NewItem again to make the second
        ' call take the insert path and reach the refusing server.
        s.StatusType = Enumerator.StatusType.NewItem
        Db.WithServerDown(Sub() Assert.Throws(Of MySqlException)(Sub() Call New DALMCobrosPendientes().Save(s)))
    End Sub

    <Fact>
    Sub CloseCashSession()
        Dim id = AddSesion("K2")
        ' UpdateItem closes the session named by idRegistro, which is given as the text of the
        ' numeric key from AddSesion.
        Dim s As New MCobrosPendientes With {.idRegistro = CStr(id), .cierre = New Date(2026, 5, 1, 18, 30, 0), .cobrado = 40.25, .saldoFinal = 140.75, .estado = 2,
            .StatusType = Enumerator.StatusType.UpdateItem}
        Call New DALMCobrosPendientes().Save(s)
        Assert.Equal(CInt(Enumerator.StatusType.getItem), s.StatusType)
        ' saldoFinal was passed as 140.75, the seeded 100.5 opening plus the 40.25 collected; all
        ' four closing values must land on the seeded row.
        Assert.Equal("2026-05-01 18:30:00 40.25 140.75 2", Db.Scalar("SELECT concat_ws(' ', cierre, cobrado, saldoFinal, estado) FROM tblcobrospendientes WHERE idRegistro = @0", id))
    End Sub

    <Fact>
    Sub OpenSessionOfCollectorOrNothing()
        Dim id = AddSesion("K3")
        ' Closed sessions (estado 2) for K3 and K3X: SearchByCobrador must skip K3's closed row
        ' and return its open one, and give Nothing for K3X, which has no open session.
        Db.Exec("INSERT INTO tblcobrospendientes (idCobrador, estado) VALUES ('K3', 2), ('K3X', 2)")
        Dim open = New DALMCobrosPendientes().SearchByCobrador("K3")
        Assert.Equal(CStr(id), open.idRegistro)
        Assert.Equal(100.5, open.saldoInicial)
        Assert.Null(New DALMCobrosPendientes().SearchByCobrador("K3X"))
        ' The empty-result path must still close its reader and connection.
        Db.AssertReleasesConnections(Sub() Call New DALMCobrosPendientes().SearchByCobrador("K3X"))
    End Sub

    <Fact>
    Sub SessionById()
        Dim id = AddSesion("K4")
        Dim s = New DALMCobrosPendientes().SearchById(id)
        Assert.Equal("K4", s.idCobrador)
        Assert.Equal(New Date(2026, 5, 1, 8, 0, 0), s.apertura)
        Assert.Equal("IMEI-K", s.imei)
    End Sub

    <Fact>
    Sub RecordCollection()
        ' idRegistro 50 has no session row behind it; Save writes the line as given.
        Dim c As New CobrosPendientes With {.idRegistro = 50, .idCliente = "CL5", .fecha = New Date(2026, 5, 2, 10, 0, 0), .nroDoc = 7, .monto = 12.5, .idTipo = "1", .descripcion = "cuota",
            .latitud = "-17", .longitud = "-63", .StatusType = Enumerator.StatusType.NewItem}
        Call New DALCobrosPendientes().Save(c)
        Assert.Equal(CInt(Enumerator.StatusType.getItem), c.StatusType)
        ' estado reads 1 though the object never set it, and descripcion is stored in the detalle
        ' column.
        Assert.Equal("CL5 2026-05-02 10:00:00 7 12.5 cuota 1", Db.Scalar("SELECT concat_ws(' ', IdCliente, fecha, nroDoc, monto, detalle, estado) FROM tbldetcobrospendientes WHERE idRegistro = 50"))
        c.StatusType = Enumerator.StatusType.NewItem
        Db.WithServerDown(Sub() Assert.Throws(Of MySqlException)(Sub() Call New DALCobrosPendientes().Save(c)))
    End Sub

    <Fact>
    Sub CollectionsOfCollectorsBetweenDates()
        Dim a = AddSesion("K6")
        Dim b = AddSesion("K6B")
        ' Session a gets one line inside 2026-05-01 to 2026-05-03 and one on 2026-06-02 outside
        ' it; session b, of collector K6B, gets one line inside.
        Db.Exec("INSERT INTO tbldetcobrospendientes (idRegistro, IdCliente, fecha, monto, detalle, estado) VALUES (@0, 'CL6', '2026-05-02 10:00', 12.5, 'cuota', 1), (@0, 'CL6', '2026-06-02', 1, 'tarde', 1), (@1, 'CL6B', '2026-05-02', 3, 'otro', 1)", a, b)
        Dim dal As New DALCobrosPendientes
        ' With the id given quoted as 'K6', only the 10:00 line of May 2 falls in both the
        ' collector and date filters.
        Dim cobro = Assert.Single(dal.ListCobros("'K6'", "2026-05-01", "2026-05-03"))
        Assert.Equal("CL6", cobro.idCliente)
        Assert.Equal(12.5, cobro.monto)
        Assert.Equal("cuota", cobro.descripcion)
        ' The same ids also work unquoted in a comma list with a blank entry, giving K6's in-range
        ' line plus K6B's: 2.
        Assert.Equal(2, dal.ListCobros("K6, ,K6B", "2026-05-01", "2026-05-03").Count)
    End Sub

    <Fact>
    Sub CollectionsOfSession()
        ' Lines for idRegistro 70 and 71 with no session rows; ListCobrosByIdRegistro must return
        ' only the one for 70.
        Db.Exec("INSERT INTO tbldetcobrospendientes (idRegistro, IdCliente, monto) VALUES (70, 'CL7', 3), (71, 'CL7B', 4)")
        Dim c = Assert.Single(New DALCobrosPendientes().ListCobrosByIdRegistro(70))
        Assert.Equal("CL7", c.idCliente)
        Assert.Equal(3.0, c.monto)
    End Sub

    ''' <summary>Sale 100*k (balance 70) and a paid one of seller Vk to customer Ck, in collector Kk's portfolio.</summary>
    Private Sub AddCartera(k As Integer)
        Db.Exec("INSERT INTO tblvendedores (IdVendedor, nombre) VALUES (@0, 'Vendedor')", "V" & k)
        Db.Exec("INSERT INTO tblcobradores (IdCobrador, nombre) VALUES (@0, @1)", "K" & k, "Cobrador K" & k)
        ' Assignment k belongs to collector Kk, and the detail row below puts seller Vk in it;
        ' through these two rows the collector reaches the seller's sales.
        Db.Exec("INSERT INTO tblasignacioncartera (IdRegistro, IdCobrador) VALUES (@0, @1)", k, "K" & k)
        Db.Exec("INSERT INTO tbldetasignacioncartera VALUES (@0, @1, 1)", k, "V" & k)
        Db.Exec("INSERT INTO tblgrupoclientes VALUES (@0, 'Colegio')", "G" & k)
        Db.Exec("INSERT INTO tblclientes (IdCliente, Nombre, IdGrupoCliente, IdSucursal) VALUES (@0, 'Padre', @1, 'S8')", "CK" & k, "G" & k)
        ' Sale 100k owes 70 (100 sold minus 30 paid); sale 100k+1 is fully paid with balance 0,
        ' and the tests expect it left out.
        Db.Exec("INSERT INTO tblventaeditorial (IdVenta, fecha, MontoVenta, MontoPagado, MontoSaldo, MontoDevuelto, IdVendedor, IdCliente, IdSucursal, estado, IdGestion) VALUES " &
                "(@0, '2026-04-01', 100, 30, 70, 0, @1, @2, 'S8', 2, 2026), (@0 + 1, '2026-04-01', 50, 50, 0, 0, @1, @2, 'S8', 2, 2026)", 100 * k, "V" & k, "CK" & k)
    End Sub

    <Fact>
    Sub SalesWithBalanceForCollector()
        AddCartera(8)
        ' For k = 8 the sales are 800 and 801; only 800 still has a balance for IdGestion 2026, so
        ' exactly one row comes back.
        Dim v = Assert.Single(New DALPauroCobros().ListPedidoFood("K8", 2026))
        Assert.Equal("800", v.idVenta)
        Assert.Equal(70.0, v.montoSaldo)
        Assert.Equal("Colegio", v.colegio)
        ' nombreVendedor carries the collector's name from tblcobradores, not the seller's
        ' Vendedor.
        Assert.Equal("Cobrador K8", v.nombreVendedor)
    End Sub

    <Fact>
    Sub PaymentsOnCollectorsSales()
        AddCartera(9)
        ' Account 90 belongs to customer CK9; the payment detail rows below point at it.
        Db.Exec("INSERT INTO tblccctascobrar (idregistro, IdTipo, nrodoc, idcliente, estado) VALUES (90, '1', 900, 'CK9', 1)")
        ' Payment 91 has estado 1 and payment 92 estado 0; the test expects 92 left out.
        Db.Exec("INSERT INTO tblcccobroctas (idcobro, IdCobrador, Fecha, Descripcion, estado) VALUES (91, 'K9', '2026-04-02', 'abono', 1), (92, 'K9', '2026-04-03', 'anulado', 0)")
        ' Detail rows apply 30 from payment 91 and 5 from payment 92 to account 90.
        Db.Exec("INSERT INTO tblccdetcobroctas VALUES (91, 90, 30), (92, 90, 5)")
        ' Only the 30 from the estado-1 payment comes back, with the customer's Nombre as Cliente.
        Dim p = Assert.Single(New DALPauroPagos().ListPauroPagos("K9", 2026, "S8"))
        Assert.Equal("Padre", p.Cliente)
        Assert.Equal(30.0, p.Monto)
        Assert.Equal("abono", p.Descripcion)
    End Sub

    <Fact>
    Sub PaymentThroughProcedure()
        Dim pago As New PagoCliente With {.IdCodigo = "CL10", .Monto = 25.5, .IdUsuario = "U1", .IdVenta = 1000, .Descripcion = "abono", .Fecha = New Date(2026, 6, 1), .NroDoc = 3, .Numero = 4, .TipoPago = "EFECTIVO"}
        ' InsertPagoCliente writes through a stored procedure and sets pago.IdPago, which the
        ' query below relies on.
        Call New DALPagoCliente().InsertPagoCliente(pago)
        ' estado comes back 1 though the object's Estado was left at 0.
        Assert.Equal("CL10 1000 25.5 EFECTIVO 1", Db.Scalar("SELECT concat_ws(' ', IdCodigo, IdVenta, monto, TipoPago, estado) FROM tblpagoventa WHERE IdPago = @0", pago.IdPago))
    End Sub

    <Fact>
    Sub PaymentsOfSale()
        Db.Exec("INSERT INTO tblpagoventa (IdCodigo, IdVenta, NroDoc, Numero, fecha, monto, estado) VALUES ('CL11', 1100, 3, 4, '2026-06-01', 25.5, 1), ('CL11', 1101, 3, 4, '2026-06-01', 9, 1)")
        Dim dal As New DALPagoCliente
        Dim p = Assert.Single(dal.ListByIdPedido(1100))
        Assert.Equal(25.5, p.Monto)
        Assert.Equal("CL11", p.IdCodigo)
        ' A sale without payments gives an empty list, not Nothing.
        Assert.Empty(dal.ListByIdPedido(1102))
        ' When the server refuses, ListByIdPedido returns Nothing instead of throwing.
        Db.WithServerDown(Sub() Assert.Null(dal.ListByIdPedido(1100)))
    End Sub
End Class
