Public Class CollectionTests
    <Fact>
    Sub K1_K2_K3_K4_CashSessionOpenCloseAndSearch()
        Dim dal As New DALMCobrosPendientes
        Dim s As New MCobrosPendientes With {.idCobrador = "K1", .apertura = New Date(2026, 5, 1, 8, 0, 0), .fecha = New Date(2026, 5, 1), .saldoInicial = 100.5,
            .StatusType = Enumerator.StatusType.NewItem}
        dal.Save(s)
        Assert.Equal(CInt(Enumerator.StatusType.getItem), s.StatusType)
        Dim open = dal.SearchByCobrador("K1")
        Assert.Equal(100.5, open.saldoInicial)
        Assert.Equal(New Date(2026, 5, 1, 8, 0, 0), open.apertura)
        Assert.Equal(1, open.estado)

        open.cierre = New Date(2026, 5, 1, 18, 30, 0)
        open.cobrado = 40.25
        open.saldoFinal = 140.75
        open.estado = 2
        open.StatusType = Enumerator.StatusType.UpdateItem
        dal.Save(open)
        Assert.Null(dal.SearchByCobrador("K1"))
        Dim closed = dal.SearchById(CLng(open.idRegistro))
        Assert.Equal(New Date(2026, 5, 1, 18, 30, 0), closed.cierre)
        Assert.Equal(140.75, closed.saldoFinal)
        Assert.Equal(2, closed.estado)
    End Sub

    <Fact>
    Sub K5_K6_K7_CollectionsSavedAndListed()
        Db.Exec("INSERT INTO tblcobrospendientes (idRegistro, idCobrador, estado) VALUES (50, 'K5', 1), (51, 'K5B', 1)")
        Dim dal As New DALCobrosPendientes
        For Each c In {New CobrosPendientes With {.idRegistro = 50, .idCliente = "CL5", .fecha = New Date(2026, 5, 2, 10, 0, 0), .nroDoc = 7, .monto = 12.5, .idTipo = "1", .descripcion = "cuota", .latitud = "-17", .longitud = "-63"},
                       New CobrosPendientes With {.idRegistro = 51, .idCliente = "CL5B", .fecha = New Date(2026, 5, 2, 11, 0, 0), .nroDoc = 8, .monto = 3}}
            c.StatusType = Enumerator.StatusType.NewItem
            dal.Save(c)
        Next
        Dim cobro = Assert.Single(dal.ListCobros("'K5'", "2026-05-01", "2026-05-03"))
        Assert.Equal("CL5", cobro.idCliente)
        Assert.Equal(12.5, cobro.monto)
        Assert.Equal("cuota", cobro.descripcion)
        Assert.Equal(1, cobro.estado)
        Assert.Equal(2, dal.ListCobros("K5,K5B", "2026-05-01", "2026-05-03").Count)
        Assert.Empty(dal.ListCobros("K5", "2026-05-03", "2026-05-04"))
        Assert.Equal("CL5B", Assert.Single(dal.ListCobrosByIdRegistro(51)).idCliente)
    End Sub

    ''' <summary>Sale 100*k (balance 70) and a paid one of seller Vk to customer Ck, in collector Kk's portfolio.</summary>
    Private Sub AddCartera(k As Integer)
        Db.Exec("INSERT INTO tblvendedores (IdVendedor, nombre) VALUES (@0, 'Vendedor')", "V" & k)
        Db.Exec("INSERT INTO tblcobradores (IdCobrador, nombre) VALUES (@0, @1)", "K" & k, "Cobrador K" & k)
        Db.Exec("INSERT INTO tblasignacioncartera (IdRegistro, IdCobrador) VALUES (@0, @1)", k, "K" & k)
        Db.Exec("INSERT INTO tbldetasignacioncartera VALUES (@0, @1, 1)", k, "V" & k)
        Db.Exec("INSERT INTO tblgrupoclientes VALUES (@0, 'Colegio')", "G" & k)
        Db.Exec("INSERT INTO tblclientes (IdCliente, Nombre, IdGrupoCliente, IdSucursal) VALUES (@0, 'Padre', @1, 'S8')", "CK" & k, "G" & k)
        Db.Exec("INSERT INTO tblventaeditorial (IdVenta, fecha, MontoVenta, MontoPagado, MontoSaldo, MontoDevuelto, IdVendedor, IdCliente, IdSucursal, estado, IdGestion) VALUES " &
                "(@0, '2026-04-01', 100, 30, 70, 0, @1, @2, 'S8', 2, 2026), (@0 + 1, '2026-04-01', 50, 50, 0, 0, @1, @2, 'S8', 2, 2026)", 100 * k, "V" & k, "CK" & k)
    End Sub

    <Fact>
    Sub K8_SalesWithBalanceForCollector()
        AddCartera(8)
        Dim v = Assert.Single(New DALPauroCobros().ListPedidoFood("K8", 2026))
        Assert.Equal("800", v.idVenta)
        Assert.Equal(70.0, v.montoSaldo)
        Assert.Equal("Colegio", v.colegio)
        Assert.Equal("Cobrador K8", v.nombreVendedor)
    End Sub

    <Fact>
    Sub K9_PaymentsOnCollectorsSales()
        AddCartera(9)
        Db.Exec("INSERT INTO tblccctascobrar (idregistro, IdTipo, nrodoc, idcliente, estado) VALUES (90, '1', 900, 'CK9', 1)")
        Db.Exec("INSERT INTO tblcccobroctas (idcobro, IdCobrador, Fecha, Descripcion, estado) VALUES (91, 'K9', '2026-04-02', 'abono', 1), (92, 'K9', '2026-04-03', 'anulado', 0)")
        Db.Exec("INSERT INTO tblccdetcobroctas VALUES (91, 90, 30), (92, 90, 5)")
        Dim p = Assert.Single(New DALPauroPagos().ListPauroPagos("K9", 2026, "S8"))
        Assert.Equal("Padre", p.Cliente)
        Assert.Equal(30.0, p.Monto)
        Assert.Equal("abono", p.Descripcion)
    End Sub

    <Fact>
    Sub K10_K11_PaymentThroughProcedureAndListed()
        Dim dal As New DALPagoCliente
        Dim pago As New PagoCliente With {.IdCodigo = "CL10", .Monto = 25.5, .IdUsuario = "U1", .IdVenta = 1000, .Descripcion = "abono", .Fecha = New Date(2026, 6, 1), .NroDoc = 3, .Numero = 4, .TipoPago = "EFECTIVO"}
        dal.InsertPagoCliente(pago)
        Assert.True(pago.IdPago > 0)
        Dim p = Assert.Single(dal.ListByIdPedido(1000))
        Assert.Equal(pago.IdPago, p.IdPago)
        Assert.Equal(25.5, p.Monto)
        Assert.Equal("CL10", p.IdCodigo)
        Assert.Empty(dal.ListByIdPedido(1001))
    End Sub
End Class
