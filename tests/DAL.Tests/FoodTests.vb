''' <summary>
''' Exercises the food-order, product, group and local-invoice data classes against a live MySQL
''' database, one behaviour per test. Each test writes its own rows, through Db or through the class
''' under test, with distinct ids or seller codes, so filters can be checked by exact counts.
''' Save-based tests follow one pattern: set StatusType, call Save, confirm StatusType was reset,
''' then read the row back. Failure paths run inside Db.WithServerDown and expect the MySqlException
''' to reach the caller.
''' </summary>
Public Class FoodTests
    ''' <summary>A food order row of seller vendedor; returns its IdPedido.</summary>
    Private Function AddPedidoFood(vendedor As String, estado As Integer) As Integer
        ' LAST_INSERT_ID is per connection, so the INSERT and the SELECT must share this single
        ' Scalar call to return the new IdPedido.
        Return CInt(Db.Scalar("INSERT INTO tblpedidofood (IdTipo, Nit, Nombre, Descripcion, Fecha, Monto, Estado, IdVendedor, IdUsuario) " &
                              "VALUES (1, 4455, 'Perez', 'mesa 2', '2026-08-01 13:00', 35.5, @0, @1, 'U1'); SELECT LAST_INSERT_ID()", estado, vendedor))
    End Function

    <Fact>
    Sub SaveAddThenServe()
        ' Save picks its SQL from StatusType, and afterwards sets it to NoAction.
        Dim dal As New DALPedidoFood
        Dim p As New PedidoFood With {.Nit = "321", .Nombre = "F1 cliente", .Descripcion = "para llevar", .Monto = 42.5D, .IdUsuario = "U1", .IdCliente = "CF1", .IdVendedor = "V-F1",
            .StatusType = Enumerator.StatusType.Add}
        ' No Estado, IdTipo or Fecha is given, but the query below expects Estado 1, IdTipo 1 and
        ' a non-NULL Fecha after the insert.
        dal.Save(p)
        Assert.Equal(CInt(Enumerator.StatusType.NoAction), p.StatusType)
        Dim id = Db.Scalar("SELECT IdPedido FROM tblpedidofood WHERE Nombre = 'F1 cliente' AND Estado = 1 AND IdTipo = 1 AND Monto = 42.5 AND Fecha IS NOT NULL")
        ' Save does not report the new key, so it is read back by its values and copied onto the
        ' object for the update.
        p.IdPedido = id
        p.StatusType = Enumerator.StatusType.Update
        dal.Save(p)
        ' The update is expected to leave Estado at 30 even though the object never sets it.
        Assert.Equal(30, dal.SearchById(CInt(id)).Estado)
        p.StatusType = Enumerator.StatusType.Add
        ' StatusType was reset by the update, so it is set to Add again so that Save retries the
        ' insert against the unreachable server.
        Db.WithServerDown(Sub() Assert.Throws(Of MySqlException)(Sub() dal.Save(p)))
    End Sub

    <Fact>
    Sub OrderThroughProcedure()
        Dim p As New PedidoFood With {.Nit = "555", .Nombre = "F3", .Descripcion = "mesa 1", .IdUsuario = "U1", .IdCliente = "CF3", .IdVendedor = "V-F3"}
        ' InsertPedidoFood is expected to write the new key back into p.IdPedido, which the query
        ' below uses.
        Call New DALPedidoFood().InsertPedidoFood(p)
        Assert.Equal("F3 555 V-F3 1 1", Db.Scalar("SELECT concat_ws(' ', Nombre, Nit, IdVendedor, Estado, IdTipo) FROM tblpedidofood WHERE IdPedido = @0", p.IdPedido))
    End Sub

    <Fact>
    Sub LineThroughProcedure()
        ' SubTotal is not given: the expected 15.00 is 2 × 7.5, and IdSucursal CENTRAL and Estado
        ' 1 also come from the insert, not from the object.
        Call New DALPedidoFood().InsertDetPedidoFood(New detPedidoFood With {.IdPedido = 40, .IdProducto = "501", .Cantidad = 2D, .Precio = 7.5D, .Descripcion = "sopa"})
        Assert.Equal("501 15.00 CENTRAL sopa 1", Db.Scalar("SELECT concat_ws(' ', IdProducto, SubTotal, IdSucursal, Descripcion, Estado) FROM tbldetpedidofood WHERE IdPedido = 40"))
    End Sub

    <Fact>
    Sub LineThroughCall()
        Call New DALPedidoFood().calldetpedidofood(50, 502, 3D, 4D, Nothing)
        ' concat_ws skips NULLs, so the two spaces after CENTRAL show that the Nothing description
        ' is stored as an empty string; SubTotal 12.00 is 3 × 4.
        Assert.Equal("502 12.00 CENTRAL  1", Db.Scalar("SELECT concat_ws(' ', IdProducto, SubTotal, IdSucursal, Descripcion, Estado) FROM tbldetpedidofood WHERE IdPedido = 50"))
        Db.WithServerDown(Sub() Assert.Throws(Of MySqlException)(Sub() Call New DALPedidoFood().calldetpedidofood(50, 502, 3D, 4D, Nothing)))
    End Sub

    <Fact>
    Sub SearchByIdAndByIdList()
        Dim open = AddPedidoFood("V-F6", 1)
        Dim served = AddPedidoFood("V-F6", 30)
        AddPedidoFood("V-F6", 1)
        Dim dal As New DALPedidoFood
        Dim found = dal.SearchById(open)
        Assert.Equal("4455", found.Nit)
        Assert.Equal(35.5D, found.Monto)
        Assert.Null(dal.SearchById(-1))
        ' ListPedidoFood takes ids as one comma-separated string; the result order is not part of
        ' the contract, so ids are sorted numerically before comparing, and the third row must
        ' stay out.
        Assert.Equal({CStr(open), CStr(served)}, dal.ListPedidoFood(open & "," & served).Select(Function(f) f.IdPedido).OrderBy(Function(s) CInt(s)))
        ' This row leaves almost every column NULL, so both readers must cope with NULLs.
        Dim sinNit = Db.Scalar("INSERT INTO tblpedidofood (Nit, Estado) VALUES ('S/N', 1); SELECT LAST_INSERT_ID()")
        Assert.Equal("S/N", dal.SearchById(CInt(sinNit)).Nit)
        Assert.Equal("S/N", Assert.Single(dal.ListPedidoFood(sinNit)).Nit)
    End Sub

    <Fact>
    Sub OpenOrdersOfAllAndOfSellerAndMaxId()
        Dim open = AddPedidoFood("V-F8", 1)
        Dim served = AddPedidoFood("V-F8", 30)
        Dim other = AddPedidoFood("V-F8B", 1)
        Dim dal As New DALPedidoFood
        ' With no argument only Estado 1 rows come back: the Estado 30 row must be absent.
        Dim estado1 = dal.ListPedidoFood()
        Assert.Contains(estado1, Function(f) f.IdPedido = CStr(open))
        Assert.Contains(estado1, Function(f) f.IdPedido = CStr(other))
        Assert.DoesNotContain(estado1, Function(f) f.IdPedido = CStr(served))
        ' Given seller V-F8, only its Estado 1 row is expected; the V-F8B row and the Estado 30
        ' row are left out.
        Assert.Equal(CStr(open), Assert.Single(dal.ListPedidoFoodByIdUsuario("V-F8")).IdPedido)
        ' Tests run one at a time, so the last row inserted still holds the highest key.
        Assert.Equal(CLng(other), dal.FindMaxId())
    End Sub

    <Fact>
    Sub DetPedidoFood()
        Dim dal As New DALDetPedidoFood
        Dim line As New detPedidoFood With {.IdPedido = 110, .IdProducto = "P11", .Descripcion = "jugo", .Cantidad = 2D, .Precio = 3D, .SubTotal = 6D, .StatusType = Enumerator.StatusType.Add}
        dal.Save(line)
        Assert.Equal(CInt(Enumerator.StatusType.NoAction), line.StatusType)
        ' Lines are found by IdPedido; CENTRAL is filled in by Save, since the object never sets
        ' IdSucursal.
        Dim found = dal.SearchById(110)
        Assert.Equal("CENTRAL", found.IdSucursal)
        Assert.Equal(6D, found.SubTotal)
        ' A missed lookup, repeated, must not leave server connections open.
        Db.AssertReleasesConnections(Sub() Assert.Null(dal.SearchById(-1)))
        line.StatusType = Enumerator.StatusType.Add
        Db.WithServerDown(Sub() Assert.Throws(Of MySqlException)(Sub() dal.Save(line)))
        Dim pedido = AddPedidoFood("V-F11", 1)
        Dim servida As New detPedidoFood With {.IdPedido = pedido, .IdProducto = "P11", .Estado = 30, .StatusType = Enumerator.StatusType.Update}
        ' Updating a line with Estado 30 is expected to carry that Estado onto the parent order
        ' row.
        dal.Save(servida)
        Assert.Equal("30", Db.Scalar("SELECT Estado FROM tblpedidofood WHERE IdPedido = @0", pedido))
        Db.Exec("UPDATE tbldetpedidofood SET Comanda = 4 WHERE IdPedido = 110")
        Db.Exec("INSERT INTO tbldetpedidofood (IdPedido, IdProducto, Estado) VALUES (110, 'P11B', 2)")
        ' Single proves the line with Estado 2 is left out, and the Comanda set by raw SQL must be
        ' read back as 4.
        Assert.Equal(4, Assert.Single(dal.ListDetPedidoFood(110)).Comanda)
    End Sub

    <Fact>
    Sub ProductLocal()
        Db.Exec("INSERT INTO tblcomandalocal VALUES ('COC', 'cocina-1')")
        ' Columns are positional; PL14B has a NULL comanda column and must not show up in
        ' lstProducts.
        Db.Exec("INSERT INTO tblproductoslocal VALUES ('PL14', 'S1', 'G1', 'COC', 'Pique', 55.5, 30, 14, @0), ('PL14B', 'S1', 'G1', NULL, 'Sin comanda', 5, 1, 14, NULL)", New Byte() {9})
        Dim dal As New DALProductLocal
        Dim p = dal.SearchById("PL14")
        ' Impresora is taken from tblcomandalocal through the 'COC' code.
        Assert.Equal("cocina-1", p.Impresora)
        Assert.Equal(55.5, CDbl(p.PrecioVenta))
        Dim listed = Assert.Single(dal.lstProducts(14))
        Assert.Equal("PL14", listed.IdProducto)
        ' Foto comes back as text, not bytes: the one-byte blob bound above must arrive as exactly
        ' this string.
        Assert.Equal("CQ==", listed.Foto)
    End Sub

    <Fact>
    Sub GrupoLocalActive()
        ' The third column flags a group as active; only the row with 1 may be listed.
        Db.Exec("INSERT INTO tblgrupolocal VALUES ('GL16', 'Bebidas', 1), ('GL16B', 'Viejo', 0)")
        Dim list = New DALGrupoLocal().ListAll()
        Assert.Contains(list, Function(g) g.IdGrupo = "GL16" AndAlso g.descripcion = "Bebidas")
        Assert.DoesNotContain(list, Function(g) g.IdGrupo = "GL16B")
    End Sub

    <Fact>
    Sub LocalInvoicesAndSales()
        Db.Exec("INSERT INTO tblproductoslocal (IdProducto, descripcion, PrecioVenta) VALUES ('PF17', 'Api', 8)")
        Dim inJuly = CInt(Db.Scalar("INSERT INTO tblfacturaslocal (IdEmpresa, Nit, Nombre, NroAutorizacion, FechaEmision, TotalFactura, Estado, NroDoc) VALUES ('E1', '99', 'Perez', 7001, '2026-07-15 10:00', 24, 1, 17); SELECT LAST_INSERT_ID()"))
        Dim inMay = CInt(Db.Scalar("INSERT INTO tblfacturaslocal (IdEmpresa, FechaEmision, TotalFactura) VALUES ('E1', '2026-05-15 10:00', 8); SELECT LAST_INSERT_ID()"))
        Db.Exec("INSERT INTO tbldetfacturaslocal (IdFactura, IdProducto, Precio, Cantidad, SubTotal) VALUES (@0, 'PF17', 8, 2, 16), (@0, 'PF17', 8, 1, 8), (@1, 'PF17', 8, 1, 8)", inJuly, inMay)
        Dim dal As New DALFacturaLocal
        Dim all = dal.ListAll()
        Assert.Contains(all, Function(f) f.IdFactura = inJuly AndAlso f.NroAutorizacion = 7001 AndAlso f.TotalFactura = 24D AndAlso f.NroDoc = 17)
        Assert.Contains(all, Function(f) f.IdFactura = inMay)
        Assert.Equal("Perez", Assert.Single(dal.ListAllByDate("2026-07-01", "2026-07-31")).Nombre)
        ' Sales are grouped per product within the dates: the two July lines give Cantidad 2 + 1 =
        ' 3, and the May invoice's line is left out.
        Dim ventas = Assert.Single(dal.GetVentasByDate("2026-07-01", "2026-07-31"))
        Assert.Equal(3, ventas.Cantidad)
        Assert.Equal("Api", ventas.NombreProduct)
        ' Name and price come from tblproductoslocal (descripcion 'Api', PrecioVenta 8), not from
        ' the invoice lines.
        Assert.Equal(8D, ventas.PrecioProduct)
    End Sub

    <Fact>
    Sub LinesOfInvoice()
        Db.Exec("INSERT INTO tbldetfacturaslocal (IdFactura, IdEmpresa, IdProducto, Precio, Cantidad, SubTotal) VALUES (20, 'E1', 'PF20', 8, 2, 16), (20, 'E1', 'PF20B', 4, 1, 4), (21, 'E1', 'PF20', 8, 1, 8)")
        Dim lines = New DALDetFacturaLocal().ListAllByFactura(20)
        ' Invoice 21's line is left out, and the two lines of invoice 20 must come back in
        ' insertion order.
        Assert.Equal({"PF20 16.00", "PF20B 4.00"}, lines.Select(Function(l) l.IdProducto & " " & l.SubTotal.ToString("0.00")))
    End Sub
End Class
