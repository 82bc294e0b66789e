''' <summary>
''' Exercises the mobile-order, order-line, delivery, quotation and stock-report data classes
''' against a live MySQL database. Tests seed rows with AddPedido or raw SQL through Db, each with
''' its own seller, customer or shipment code, so that list queries can be checked by exact
''' membership and order. Each Save uses its own pair of StatusType values, such as Create/Read,
''' NewItem/getItem, NewRegister/NoChanged or Add/Edit/Remove, and the tests check the status left
''' behind as well as the row. Db.AssertReleasesConnections and Db.WithServerDown cover connection
''' leaks and server loss. Filter arguments are passed as comma-separated strings, sometimes quoted
''' or with spaces, or as raw SQL fragments.
''' </summary>
Public Class OrderTests
    ''' <summary>A mobile order row; returns its IdPedido.</summary>
    Private Function AddPedido(vendedor As String, cliente As String, estado As Integer, fecha As String, saldo As Double, Optional envio As String = Nothing, Optional tipo As Integer = 1) As Long
        ' LAST_INSERT_ID only sees this connection's insert, so it must run in the same Scalar
        ' call; the fixed Nit, Nombre, FecEnt 2026-07-09 10:00, Peso 2.5 and Cliente 'Ana' are
        ' what later tests assert.
        Return CLng(Db.Scalar("INSERT INTO tblpedidosmobil (IdVendedor, IdCliente, Estado, fecha, Monto, Saldo, IdEnvio, Tipo, Nit, Nombre, FecEnt, Peso, Bulto, Total, Cliente, Direccion) " &
                              "VALUES (@0, @1, @2, @3, 100, @4, @5, @6, '77', 'Ana', '2026-07-09 10:00', 2.5, 3, 100, 'Ana', 'Calle'); SELECT LAST_INSERT_ID()", vendedor, cliente, estado, fecha, saldo, envio, tipo))
    End Function

    ''' <summary>
    ''' 45.5, -17.5 and -63.25 are exact in binary floating point, so the Single values survive a
    ''' round trip and can be compared with Assert.Equal.
    ''' </summary>
    Private Function NuevaOrden() As OrderMobile
        Return New OrderMobile With {.tipoPago = "CONTADO", .fechaPedido = New Date(2026, 7, 1, 9, 30, 0), .fechaPago = New Date(2026, 7, 2), .total = 45.5F,
            .cliente = "Eva", .direccion = "Calle 9", .Latitud = -17.5F, .Longitud = -63.25F, .IdUsuario = "U1"}
    End Function

    <Fact>
    Sub OrderMobileSaveSearchAndMaxId()
        Dim dal As New DALOrderMobile
        Dim o = NuevaOrden()
        ' Create makes Save insert; afterwards the status is expected to be Read.
        o.StatusType = Enumerator.StatusType.Create
        dal.Save(o)
        Assert.Equal(CInt(Enumerator.StatusType.Read), o.StatusType)
        ' Save does not return the key, so the newest IdPedido is taken as this order's; this
        ' relies on tests running one at a time.
        Dim id = dal.FindMaxId()
        Dim found = dal.SearchById(id.ToString())
        Assert.Equal("Eva", found.cliente)
        Assert.Equal(45.5F, found.total)
        Assert.Equal(-63.25F, found.Longitud)
        ' The date must keep its time of day, 09:30, after storage.
        Assert.Equal(New Date(2026, 7, 1, 9, 30, 0), found.fechaPedido)
        ' Estado is never set on the object; the insert is expected to write 1.
        Assert.Equal(1, found.Estado)
        found.cliente = "Eva Rios"
        found.StatusType = Enumerator.StatusType.Edit
        dal.Save(found)
        Assert.Equal("Eva Rios", dal.SearchById(found.IdPedido).cliente)
        found.StatusType = Enumerator.StatusType.Delete
        dal.Save(found)
        ' After Delete the lookup returns Nothing rather than an empty object.
        Assert.Null(dal.SearchById(found.IdPedido))
        Db.AssertReleasesConnections(Sub() dal.SearchById(found.IdPedido))
        ' The earlier Save left o at Read, so Create is set again to reach the insert path inside
        ' WithServerDown.
        o.StatusType = Enumerator.StatusType.Create
        Db.WithServerDown(Sub() Assert.Throws(Of MySqlException)(Sub() dal.Save(o)))
    End Sub

    <Fact>
    Sub DrararenSaveSearchAndMaxId()
        Dim dal As New DALPedidoMovilDrararen
        Dim o = NuevaOrden()
        ' This class uses NewItem, UpdateItem and DeleteItem, and leaves getItem after a save.
        o.StatusType = Enumerator.StatusType.NewItem
        dal.Save(o)
        Assert.Equal(CInt(Enumerator.StatusType.getItem), o.StatusType)
        Dim found = dal.SearchById(dal.FindMaxId().ToString())
        Assert.Equal("Calle 9", found.direccion)
        Assert.Equal(-17.5F, found.Latitud)
        Assert.Equal("U1", found.IdUsuario)
        found.direccion = "Calle 10"
        found.StatusType = Enumerator.StatusType.UpdateItem
        dal.Save(found)
        Assert.Equal("Calle 10", dal.SearchById(found.IdPedido).direccion)
        found.StatusType = Enumerator.StatusType.DeleteItem
        dal.Save(found)
        Assert.Null(dal.SearchById(found.IdPedido))
        Db.AssertReleasesConnections(Sub() dal.SearchById(found.IdPedido))
        o.StatusType = Enumerator.StatusType.NewItem
        Db.WithServerDown(Sub() Assert.Throws(Of MySqlException)(Sub() dal.Save(o)))
        Dim culture = Globalization.CultureInfo.CurrentCulture
        ' This culture writes decimals with a comma, so the save below checks that Latitud and
        ' Longitud reach the database as -63.25 and not in a culture-formatted form.
        Globalization.CultureInfo.CurrentCulture = New Globalization.CultureInfo("es-BO")
        Try
            ' The culture is restored in Finally so that a failing save cannot leave the other
            ' tests running under es-BO.
            dal.Save(o)
        Finally
            Globalization.CultureInfo.CurrentCulture = culture
        End Try
        Assert.Equal(-63.25F, dal.SearchById(dal.FindMaxId().ToString()).Longitud)
    End Sub

    <Fact>
    Sub OrderLineSaveAndSearch()
        Dim line As New DetOrderMobile With {.IdPedido = 70, .IdProducto = "P7", .Cantidad = 2.5D, .Precio = 4.5D, .SubTotal = 10D, .StatusType = Enumerator.StatusType.NewRegister}
        Dim dal As New DALDetailOrderMobile
        dal.Save(line)
        Assert.Equal(CInt(Enumerator.StatusType.NoChanged), line.StatusType)
        ' The line's key comes from the table, since Save does not report it.
        Dim id = Db.Scalar("SELECT Id FROM tbldetpedidosmobil WHERE IdPedido = 70")
        Dim found = dal.SearchById(id)
        Assert.Equal("P7", found.IdProducto)
        Assert.Equal(2.5D, found.Cantidad)
        Assert.Equal(4.5D, found.Precio)
        Assert.Equal(10D, found.SubTotal)
        found.Cantidad = 3D
        found.StatusType = Enumerator.StatusType.Modify
        ' Modify updates the line found by its Id; Cantidad goes from 2.5 to 3.
        dal.Save(found)
        Assert.Equal(3D, dal.SearchById(id).Cantidad)
        found.StatusType = Enumerator.StatusType.Delete
        dal.Save(found)
        Assert.Null(dal.SearchById(id))
        Db.AssertReleasesConnections(Sub() dal.SearchById(id))
        ' Save left the line at NoChanged, so NewRegister is restored before the insert is retried
        ' with the server down.
        line.StatusType = Enumerator.StatusType.NewRegister
        Db.WithServerDown(Sub() Assert.Throws(Of MySqlException)(Sub() dal.Save(line)))
    End Sub

    <Fact>
    Sub PedidoMovilCreate()
        Dim dal As New DALPedidoMovil
        ' The apostrophes in IdCliente and nombre must reach the row unchanged.
        Dim p As New PedidoMovil With {.IdAlmacen = "A9", .IdCliente = "CL'9", .IdVendedor = "V-M9", .IdSucursal = "S1", .Nit = "99", .nombre = "O'Brien", .fecha = New Date(2026, 7, 3, 8, 0, 0),
            .NroDoc = 5, .Monto = 80.5, .latitud = "-17.1", .longitud = "-63.1", .estado = 1, .IdFactura = 0, .IdDosificacion = 0, .tipo = 1, .Anticipo = 10, .Descuento = 1.5D,
            .Saldo = 69, .IdMotivo = 0, .Descripcion = "pedido", .FecEnt = New Date(2026, 7, 4, 9, 0, 0), .IdTipoVenta = "CONTADO", .Costo = 50, .Volumen = 1, .Peso = 2, .Bulto = 3,
            .StatusType = Enumerator.StatusType.Create}
        ' IdUsuario is not on the order; it comes from the ParametroMobil argument.
        dal.Save(p, New ParametroMobil With {.IdUsuario = "U9"})
        ' concat_ws skips NULLs, and nothing appears between U9 and CL'9, so IdMotivo 0 is
        ' expected to be stored as NULL.
        Assert.Equal("O'Brien 80.5 69 2026-07-04 09:00:00 CONTADO U9 CL'9", Db.Scalar("SELECT concat_ws(' ', Nombre, Monto, Saldo, FecEnt, IdTipoVenta, IdUsuario, IdMotivo, IdCliente) FROM tblpedidosmobil WHERE IdVendedor = 'V-M9'"))
    End Sub

    <Fact>
    Sub PedidoMovilDeliver()
        Dim id = AddPedido("V-M10", "CL10", 2, "2026-07-01", 100)
        Dim entrega As New PedidoMovil With {.IdPedido = id.ToString(), .Monto = 75.25, .Saldo = 0, .Descuento = 5.25D, .Entregado = New Date(2026, 7, 5, 16, 45, 0),
            .latitud = "-17.2", .longitud = "-63.2", .StatusType = Enumerator.StatusType.Update}
        ' The update path is given Nothing for the parameters and must not need them.
        Call New DALPedidoMovil().Save(entrega, Nothing)
        Assert.Equal(CInt(Enumerator.StatusType.None), entrega.StatusType)
        ' Besides the given values, Estado must become 30, and Entregado must keep its time.
        Assert.Equal("30 75.25 0 5.25 2026-07-05 16:45:00 -17.2", Db.Scalar("SELECT concat_ws(' ', Estado, Monto, Saldo, Descuento, Entregado, Latitud) FROM tblpedidosmobil WHERE IdPedido = @0", id))
    End Sub

    <Fact>
    Sub SaveProcedureReturnsId()
        Dim p As New PedidoMovil With {.Nit = "11", .nombre = "Ivo", .IdCliente = "CL11", .IdVendedor = "V-M11", .fecha = New Date(2026, 7, 6), .FecEnt = New Date(2026, 7, 7),
            .Descuento = 1D, .Anticipo = 2, .NroDoc = 3, .estado = 1, .tipo = 2, .IdTipoNota = "NC"}
        ' SaveProcedure is expected to write the new key into p.IdPedido, which the query below
        ' uses.
        Call New DALPedidoMovil().SaveProcedure(p, New ParametroMobil With {.IdUsuario = "U11"})
        Assert.Equal("V-M11 U11 NC", Db.Scalar("SELECT concat_ws(' ', IdVendedor, IdUsuario, IdTipoNota) FROM tblpedidosmobil WHERE IdPedido = @0", p.IdPedido))
    End Sub

    <Fact>
    Sub UpdateOnlyPedidoSetsInvoiceNumbers()
        Dim id = AddPedido("V-M12", "CL12", 2, "2026-07-01", 0)
        ' UpdateOnlyPedido finds the row through IdPedidoServer; IdPedido is left empty.
        Dim p As New PedidoMovil With {.IdPedidoServer = id.ToString(), .IdFactura = 120, .IdDosificacion = 12, .StatusType = Enumerator.StatusType.Update}
        Call New DALPedidoMovil().UpdateOnlyPedido(p)
        Assert.Equal(CInt(Enumerator.StatusType.None), p.StatusType)
        Assert.Equal("120 12", Db.Scalar("SELECT concat(IdFactura, ' ', IdDosificacion) FROM tblpedidosmobil WHERE IdPedido = @0", id))
    End Sub

    <Fact>
    Sub InsertFacturaThroughProcedure()
        Dim id = AddPedido("V-M13", "CL13", 2, "2026-07-01", 0)
        Db.Exec("INSERT INTO tblparametromobil (IdUsuario, IdVendedor, Imei, IdDosificacion, estado) VALUES ('U13', 'V-M13', 'IMEI-M13', 13, 1)")
        Dim p As New PedidoMovil With {.IdPedidoServer = id.ToString(), .IdFactura = 130, .ControlCode = "7A-3F"}
        ' IdDosificacion is not on the order: the expected 13 comes from the tblparametromobil row
        ' that matches this user, seller and Imei.
        Call New DALPedidoMovil().InsertFactura(p, New ParametroMobil With {.IdUsuario = "U13", .IdVendedor = "V-M13", .Imei = "IMEI-M13"})
        Assert.Equal("130 13 7A-3F", Db.Scalar("SELECT concat_ws(' ', IdFactura, IdDosificacion, ControlCode) FROM tblpedidosmobil WHERE IdPedido = @0", id))
    End Sub

    <Fact>
    Sub ListPedidoMobilBySellersDatesAndEstados()
        Dim a = AddPedido("V-M14", "CL14", 1, "2026-07-10", 0)
        Dim b = AddPedido("V-M14", "CL14", 2, "2026-07-11", 0)
        AddPedido("V-M14", "CL14", 0, "2026-07-11", 0)
        AddPedido("V-M14", "CL14", 2, "2026-08-01", 0)
        AddPedido("V-M14B", "CL14", 2, "2026-07-10", 0)
        Dim dal As New DALPedidoMovil
        ' Sellers may be passed quoted; estado "2" keeps only b, so the Estado 1 row, the Estado 0
        ' row, the August row and the V-M14B row all drop out.
        Assert.Equal(CStr(b), Assert.Single(dal.ListPedidoMobil("'V-M14'", "2026-07-01", "2026-07-31", "2")).IdPedido)
        ' An empty estado list still leaves out Estado 0, keeping a (Estado 1) and b (Estado 2),
        ' in date order.
        Assert.Equal({CStr(a), CStr(b)}, dal.ListPedidoMobil("V-M14", "2026-07-01", "2026-07-31", "").Select(Function(p) p.IdPedido))
        ' Quoted estados and several sellers: b plus the V-M14B row, both Estado 2 within July,
        ' give 2.
        Assert.Equal(2, dal.ListPedidoMobil("V-M14,V-M14B", "2026-07-01", "2026-07-31", "'2'").Count)
    End Sub

    <Fact>
    Sub ListPedidoMobilBySellersAndDates()
        AddPedido("V-M15", "CL15", 1, "2026-07-10", 0)
        AddPedido("V-M15", "CL15", 0, "2026-07-11", 0)
        AddPedido("V-M15", "CL15", 1, "2026-08-01", 0)
        AddPedido("V-M15B", "CL15", 1, "2026-07-10", 0)
        Dim dal As New DALPedidoMovil
        ' Without an estado argument, Estado 0 and the August row are left out: 2 of V-M15's 3
        ' rows.
        Assert.Equal(2, dal.ListPedidoMobil("V-M15", "2026-07-01", "2026-07-31").Count)
        ' A space after the comma must not stop V-M15B from matching: 2 + 1 = 3.
        Assert.Equal(3, dal.ListPedidoMobil("V-M15, V-M15B", "2026-07-01", "2026-07-31").Count)
    End Sub

    <Fact>
    Sub ShippedOrdersOfShipmentBetweenDates()
        Dim a = AddPedido("V-M16", "CL16", 32, "2026-07-10", 0, "E16")
        AddPedido("V-M16", "CL16", 2, "2026-07-10", 0, "E16")
        AddPedido("V-M16", "CL16", 32, "2026-09-10", 0, "E16")
        ' Only Estado 32 rows of shipment E16 inside the dates count: the Estado 2 row and the
        ' September row drop out.
        Dim shipped = Assert.Single(New DALPedidoMovil().ListPedidoMobilByTransportista("E16", "2026-07-01", "2026-07-31"))
        Assert.Equal(CStr(a), shipped.IdPedido)
        Assert.Equal(2.5D, shipped.Peso)
        ' Shipment lists follow the same comma-and-space rule as seller lists; E16B matches
        ' nothing here.
        Assert.Equal(CStr(a), Assert.Single(New DALPedidoMovil().ListPedidoMobilByTransportista("E16B, E16", "2026-07-01", "2026-07-31")).IdPedido)
    End Sub

    <Fact>
    Sub ShippedOrdersOfSeller()
        Dim a = AddPedido("V-M17", "CL17", 32, "2026-07-10", 0, "E17")
        AddPedido("V-M17", "CL17", 2, "2026-07-10", 0, "E17")
        ' Only the seller's Estado 32 row is expected; the Estado 2 row with the same shipment is
        ' left out.
        Dim shipped = Assert.Single(New DALPedidoMovil().ListByUser("V-M17"))
        Assert.Equal(CStr(a), shipped.IdPedido)
        Assert.Equal("E17", shipped.IdEnvio)
    End Sub

    <Fact>
    Sub ShippedOrdersOfShipment()
        Dim a = AddPedido("V-M18", "CL18", 32, "2026-07-10", 0, "E18")
        AddPedido("V-M18", "CL18", 1, "2026-07-10", 0, "E18")
        ' Filters by shipment code and Estado 32; FecEnt is the fixed value written by AddPedido.
        Dim shipped = Assert.Single(New DALPedidoMovil().ListByUserTransportista("E18"))
        Assert.Equal(CStr(a), shipped.IdPedido)
        Assert.Equal(New Date(2026, 7, 9, 10, 0, 0), shipped.FecEnt)
    End Sub

    <Fact>
    Sub FiveOldestOrdersWithBalance()
        ' d runs 1 to 6, so the dates are 2026-06-01 to 2026-06-06, each with Estado 2 and Saldo
        ' 10.
        Dim ids = Enumerable.Range(1, 6).Select(Function(d) AddPedido("V-M19", "CL19", 2, "2026-06-0" & d, 10)).ToList()
        AddPedido("V-M19", "CL19", 2, "2026-05-01", 0)
        AddPedido("V-M19", "CL19", 1, "2026-05-01", 10)
        ' The May rows are older but fail on Saldo 0 or Estado 1; the result is the five oldest
        ' remaining ids, oldest first, so both the cut to five and the order are checked.
        Assert.Equal(ids.Take(5).Select(Function(i) CStr(i)), New DALPedidoMovil().ListByUserSaldos("V-M19").Select(Function(p) p.IdPedido))
    End Sub

    <Fact>
    Sub SaldosFiltradoByCustomerJoin()
        Db.Exec("INSERT INTO tblclientes (IdCliente, IdGrupoCliente) VALUES ('CL20', 'G20'), ('CL20B', 'G20B')")
        Dim a = AddPedido("V-M20", "CL20", 2, "2026-06-01", 10)
        AddPedido("V-M20", "CL20B", 2, "2026-06-01", 10)
        ' The filter is raw SQL appended to the query, so it must start with " and" and use the
        ' alias c for the customer table; only CL20 is in group G20.
        Assert.Equal(CStr(a), Assert.Single(New DALPedidoMovil().ListByUserSaldosFiltrado(" and c.IdGrupoCliente = 'G20'")).IdPedido)
    End Sub

    <Fact>
    Sub OrderByIdAndLastOfCustomer()
        AddPedido("V-M21", "CL21", 2, "2026-06-01", 0, tipo:=3)
        Dim last = AddPedido("V-M21", "CL21", 2, "2026-06-05", 0, tipo:=3)
        AddPedido("V-M21", "CL21", 2, "2026-06-09", 0, tipo:=4)
        AddPedido("V-M21", "CL21", 1, "2026-06-10", 0, tipo:=3)
        Dim dal As New DALPedidoMovil
        Assert.Equal("CL21", dal.getByIdPedido(last).IdCliente)
        ' Among tipo 3 rows, the June 10 row is newer but has Estado 1 and is passed over, June 9
        ' is tipo 4, so June 5 beats June 1.
        Assert.Equal(CStr(last), dal.ListUltPedidosByCliente("CL21", "3").IdPedido)
        ' The customer argument is a comma-separated list; CL21B matches nothing.
        Assert.Equal(CStr(last), dal.ListUltPedidosByCliente("CL21B,CL21", "3").IdPedido)
    End Sub

    <Fact>
    Sub PedidoMovilMaxId()
        AddPedido("V-M23", "CL23", 1, "2026-06-01", 0)
        ' FindMaxId must agree with the table's own max(IdPedido).
        Assert.Equal(CLng(Db.Scalar("SELECT max(IdPedido) FROM tblpedidosmobil")), New DALPedidoMovil().FindMaxId())
    End Sub

    <Fact>
    Sub EnvioFood()
        Dim dal As New DALEnvioFood
        Dim e As New EnvioFood With {.IdPedido = 24, .IdSucursal = "S1", .IdCliente = "CL24", .IdVendedor = "V-M24", .fecha = New Date(2026, 7, 8, 12, 0, 0), .pagar = 30D, .pagado = 50D,
            .devuelto = 20D, .Estado = 1, .StatusType = Enumerator.StatusType.NewRegister}
        dal.Save(e)
        ' Save of an EnvioFood follows the NewRegister to NoChanged pattern.
        Assert.Equal(CInt(Enumerator.StatusType.NoChanged), e.StatusType)
        Dim listed = Assert.Single(dal.ListEnvioFood("V-M24"))
        Assert.Equal(20D, listed.devuelto)
        listed.Estado = 2
        listed.StatusType = Enumerator.StatusType.Modify
        dal.Save(listed)
        ' IdEnvio is only known from the listed copy, not from e.
        Dim found = dal.SearchById(listed.IdEnvio.ToString())
        Assert.Equal(2, found.Estado)
        Assert.Equal(New Date(2026, 7, 8, 12, 0, 0), found.fecha)
        ' After Estado becomes 2 the seller's list is empty, so only Estado 1 shipments are
        ' listed.
        Assert.Empty(dal.ListEnvioFood("V-M24"))
        Db.AssertReleasesConnections(Sub() Assert.Null(dal.SearchById("0")))
        e.StatusType = Enumerator.StatusType.NewRegister
        Db.WithServerDown(Sub() Assert.Throws(Of MySqlException)(Sub() dal.Save(e)))
    End Sub

    <Fact>
    Sub ProformaSaveSearchAndMaxId()
        Dim dal As New DALProformas
        Dim q As New Proformas With {.IdEmpresa = "E1", .IdCliente = "CL28", .IdVendedor = "V-M28", .IdSucursal = "S1", .NroDoc = 28, .Fecha = New Date(2026, 7, 9), .Valido = New Date(2026, 7, 19),
            .Descripcion = "cotizacion", .Descargo = "-", .Tc = 6.96D, .Monto = 120.5D, .IdAlmacen = "A1", .Anticipo = 20D, .Saldo = 100.5D, .IdUsuario = "U1", .StatusType = Enumerator.StatusType.Add}
        dal.Save(q)
        Dim id = dal.FindMaxId()
        ' Estado 1 is set on insert; Monto shows two decimals and Tc four, as stored by the
        ' columns.
        Assert.Equal("CL28 120.50 6.9600 1", Db.Scalar("SELECT concat_ws(' ', IdCliente, Monto, Tc, Estado) FROM tblproformas WHERE IdProforma = @0", id))
        q.IdProforma = id
        q.Monto = 99D
        q.StatusType = Enumerator.StatusType.Edit
        dal.Save(q)
        Assert.Equal("99.00", Db.Scalar("SELECT Monto FROM tblproformas WHERE IdProforma = @0", id))
        q.StatusType = Enumerator.StatusType.Remove
        dal.Save(q)
        Assert.Equal("0", Db.Scalar("SELECT count(*) FROM tblproformas WHERE IdProforma = @0", id))
        Dim pedido = AddPedido("V-M29", "CL29", 1, "2026-07-09", 0)
        ' SearchById on quotations is given a mobile order id and is expected to return that
        ' order's Cliente 'Ana'.
        Assert.Equal("Ana", dal.SearchById(CStr(pedido)).cliente)
        Assert.Null(dal.SearchById("0"))
        Db.AssertReleasesConnections(Sub() dal.SearchById("0"))
    End Sub

    <Fact>
    Sub ProformaLine()
        ' Detail rows use StatusType New for inserts and are found again by IdProforma.
        Dim line As New DetProformas With {.IdProforma = 31, .IdProducto = "P31", .Enviado = 2D, .Precio = 5D, .SubTotal = 10D, .StatusType = Enumerator.StatusType.New}
        Dim dal As New DALDetProformas
        dal.Save(line)
        Assert.Equal("P31 2.00 10.00", Db.Scalar("SELECT concat_ws(' ', IdProducto, Enviado, SubTotal) FROM tbldetproformas WHERE IdProforma = 31"))
        line.Recibido = 2D
        line.StatusType = Enumerator.StatusType.Update
        dal.Save(line)
        ' Update must write Recibido, which the insert left unset.
        Assert.Equal("2.00", Db.Scalar("SELECT Recibido FROM tbldetproformas WHERE IdProforma = 31"))
        line.StatusType = Enumerator.StatusType.Delete
        dal.Save(line)
        Assert.Equal("0", Db.Scalar("SELECT count(*) FROM tbldetproformas WHERE IdProforma = 31"))
    End Sub

    <Fact>
    Sub StockAgainstActiveOrders()
        Db.Exec("INSERT INTO tblproductos (IdProducto, descripcion) VALUES ('LIB-3201', 'Cuaderno')")
        Db.Exec("INSERT INTO tbltipoprecios VALUES ('LIB-3201', 1, 12)")
        ' 100 units are available in warehouse A32, the warehouse both orders are moved to below.
        Db.Exec("INSERT INTO tblinventarioeditorial (IdAlmacen, IdProducto, disponibilidad) VALUES ('A32', 'LIB-3201', 100)")
        Dim active = AddPedido("V-M32", "CL32", 1, "2026-07-01", 0)
        Dim closed = AddPedido("V-M32", "CL32", 2, "2026-07-01", 0)
        Db.Exec("UPDATE tblpedidosmobil SET IdAlmacen = 'A32' WHERE IdVendedor = 'V-M32'")
        Db.Exec("INSERT INTO tbldetpedidosmobil (IdPedido, IdProducto, Cantidad, IdTipo) VALUES (@0, 'LIB-3201', 2, 1), (@1, 'LIB-3201', 5, 1)", active, closed)
        Dim r = Assert.Single(New DALReporteDisponible().listAll("A32"))
        ' The expected 24 matches 2 × 12, the active order's quantity times the 12 in
        ' tbltipoprecios for IdTipo 1; counting the closed order's 5 as well would give 84.
        Assert.Equal(24D, r.Pedidos)
        Assert.Equal(100D, r.Disponible)
        ' Saldo is available minus ordered: 100 − 24 = 76.
        Assert.Equal(76D, r.Saldo)
    End Sub
End Class
