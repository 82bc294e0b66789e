''' <summary>
''' Exercises product, photo, stock, inventory-count, transfer, purchase and invoice-range data
''' access against a seeded MySQL database. AddProducto writes a product once and a stock row per
''' warehouse, and AddTraspaso writes an open transfer with alternating product/quantity lines, so
''' tests can build stock and transfers in raw SQL and then check what the DAL classes read or
''' change. Transfers are completed in two steps, DALTraspaso.Save then DALDetTraspaso.Save, which
''' together move stock from origin to destination and mark lines received. Several tests re-run a
''' save inside Db.WithServerDown to check that a MySqlException reaches the caller.
''' </summary>
Public Class StockTests
    ''' <summary>Product id in warehouse almacen with the given stock.</summary>
    Private Sub AddProducto(id As String, almacen As String, stock As Decimal, Optional estado As Integer = 1)
        ' INSERT IGNORE lets the same product be added to a second warehouse without a
        ' duplicate-key failure; the product row has cost 20, sale price 35, the given estado and
        ' a three-byte photo.
        Db.Exec("INSERT IGNORE INTO tblproductos VALUES (@0, 'G1', 'UND', 'SG1', @1, 'tapa dura', 20, 35, @2, @3)", id, "Libro " & id, estado, New Byte() {1, 2, 3})
        ' Each warehouse row carries the stock plus price 40 and cost 22.5, which differ from the
        ' product's own prices.
        Db.Exec("INSERT INTO tblinventarioeditorial VALUES (@0, @1, @2, 40, 22.5)", almacen, id, stock)
    End Sub

    <Fact>
    Sub Products()
        AddProducto("S1", "AS1", 12)
        AddProducto("S1B", "AS1B", 3)
        ' S1X is in AS1 but inactive (estado 0), so it is excluded from listAll, lstProducts and
        ' listAllByAlmacenPrincipal.
        AddProducto("S1X", "AS1", 5, estado:=0)
        Dim dal As New DalProduct
        Dim p = dal.SearchById("S1")
        Assert.Equal("Libro S1", p.descripcion)
        Assert.Equal(35D, p.precioVenta)
        Db.AssertReleasesConnections(Sub() Assert.Null(dal.SearchById("S1-missing")))
        Dim almacen = Assert.Single(dal.lstProducts("AS1"))
        Assert.Equal(12D, almacen.disponibilidad)
        ' lstProducts takes price from the warehouse row (40), while SearchById gives the product
        ' price (35).
        Assert.Equal(40D, almacen.precioVenta)
        Dim all = dal.listAll()
        ' Foto is returned as a string, not raw bytes, and Costo comes from the warehouse row
        ' (22.5).
        Assert.Contains(all, Function(x) x.IdProducto = "S1B" AndAlso x.Foto = "AQID" AndAlso x.Costo = 22.5)
        Assert.DoesNotContain(all, Function(x) x.IdProducto = "S1X")
        Assert.Equal("S1", Assert.Single(dal.listAllByAlmacenPrincipal("AS1")).IdProducto)
    End Sub

    <Fact>
    Sub PhotosOfActiveProducts()
        ' A product state of 10 still counts for the photo list, while state 2 excludes S5X even
        ' though its photo row is active.
        AddProducto("S5", "AS5", 1, estado:=10)
        AddProducto("S5X", "AS5", 1, estado:=2)
        Db.Exec("INSERT INTO tblfotoproducto (IdProducto, Foto, Descripcion, Estado) VALUES ('S5', @0, 'portada', 1), ('S5X', @0, 'vieja', 1)", New Byte() {255})
        Dim list = New DALProductoFoto().listAll()
        Assert.Contains(list, Function(f) f.IdProducto = "S5" AndAlso f.Foto = "/w==")
        Assert.DoesNotContain(list, Function(f) f.IdProducto = "S5X")
    End Sub

    <Fact>
    Sub StockOfWarehouses()
        Db.Exec("INSERT INTO tblalmacenes VALUES ('AS6', 'Central'), ('AS6B', 'Movil')")
        Db.Exec("INSERT INTO tblvendedores (IdVendedor) VALUES ('V-S6')")
        ' V-S6 is linked only to the mobile warehouse AS6B.
        Db.Exec("INSERT INTO tblalmacenvendedor VALUES ('V-S6', 'AS6B')")
        AddProducto("S6", "AS6", 7)
        AddProducto("S6", "AS6B", 4)
        ' S6Z has zero stock; the Assert.Single checks below show it is not listed.
        AddProducto("S6Z", "AS6B", 0)
        Dim dal As New DALStock
        ' Given warehouse AS6 explicitly, both methods return only the central row with stock 7,
        ' whatever the seller's own warehouse.
        For Each list In {dal.ListByAlmacen("V-S6", "AS6"), dal.ListByAlmacenVenta("V-S6", "AS6")}
            Dim s = Assert.Single(list)
            Assert.Equal("Central", s.nombre)
            Assert.Equal(7.0, s.stock)
        Next
        ' Without a warehouse argument, ListByAlmacen falls back to the seller's linked warehouse
        ' AS6B, where S6 holds 4.
        Dim seller = Assert.Single(dal.ListByAlmacen("V-S6"))
        Assert.Equal("AS6B", seller.IdAlmacen)
        Assert.Equal(4.0, seller.stock)
    End Sub

    <Fact>
    Sub InventoryCountAndMaxId()
        Dim dal As New DALInventarioMobil
        Dim inv As New InventarioMobil With {.IdAlmacen = "AS8", .Fecha = New Date(2026, 9, 1, 10, 0, 0), .NroDoc = 8, .Tipo = 1, .Descripcion = "conteo", .Estado = 1, .IdUsuario = "U1",
            .StatusType = Enumerator.StatusType.Add}
        dal.Save(inv)
        ' FindMaxId returns the IdRegistro of the record just saved, which is then read back.
        Assert.Equal("AS8 2026-09-01 10:00:00 8 conteo", Db.Scalar("SELECT concat_ws(' ', IdAlmacen, Fecha, NroDoc, Descripcion) FROM tblinventariomobil WHERE IdRegistro = @0", dal.FindMaxId()))
    End Sub

    <Fact>
    Sub InventoryLine()
        Dim line As New DetInventarioMobil With {.IdRegistro = 10, .Pos1 = "A", .IdProducto = "S10", .Descripcion = "Libro", .Costo = 2D, .Cantidad = 3D, .Precio = 4D, .SubTotal = 12D,
            .Estado = 1, .Tipo = 1, .StatusType = Enumerator.StatusType.New}
        Call New DALDetInventarioMobil().Save(line)
        ' Decimal columns come back with two places, so 3 and 12 read as 3.00 and 12.00.
        Assert.Equal("S10 3.00 12.00 A", Db.Scalar("SELECT concat_ws(' ', IdProducto, Cantidad, SubTotal, Pos1) FROM tbldetinventariomobil WHERE IdRegistro = 10"))
    End Sub

    ''' <summary>An open transfer from origen to destino, written by SQL; returns its IdTraspaso.</summary>
    Private Function AddTraspaso(origen As String, destino As String, ParamArray lineas As Object()) As Integer
        ' One command both inserts the transfer and returns its generated id through
        ' LAST_INSERT_ID.
        Dim id = CInt(Db.Scalar("INSERT INTO tbltraspasoeditorial (IdAlmacenOri, IdAlmacenDes, fecha, Estado) VALUES (@0, @1, '2026-09-02 09:00', 1); SELECT LAST_INSERT_ID()", origen, destino))
        ' lineas alternates product id and quantity, so it is walked in steps of 2.
        For i = 0 To lineas.Length - 1 Step 2
            Db.Exec("INSERT INTO tbldettraspasoeditorial (IdTraspaso, IdAlmacenOri, IdProducto, Cantidad, IdAlmacenDes, Recibido) VALUES (@0, @1, @2, @3, @4, 0)", id, origen, lineas(i), lineas(i + 1), destino)
        Next
        Return id
    End Function

    <Fact>
    Sub TransferThroughProcedure()
        Dim t As New Traspaso With {.IdAlmacenOri = "AS11", .IdAlmacenDes = "AS11B", .Descripcion = "reposicion"}
        ' The procedure fills t.IdTraspaso; IdUsuario is never set on t, yet the stored row holds
        ' DEMO and Estado 1.
        Call New DALTraspaso().InsertTraspasoEditorial(t, New Company With {.IdEmpresa = "E1"})
        Assert.Equal("AS11 AS11B reposicion DEMO E1 1", Db.Scalar("SELECT concat_ws(' ', IdAlmacenOri, IdAlmacenDes, Descripcion, IdUsuario, IdEmpresa, Estado) FROM tbltraspasoeditorial WHERE IdTraspaso = @0", t.IdTraspaso))
    End Sub

    <Fact>
    Sub TransferLineThroughProcedure()
        Dim t As New Traspaso With {.IdTraspaso = 12, .IdAlmacenOri = "AS12", .IdAlmacenDes = "AS12B"}
        Call New DALDetTraspaso().InsertDetTraspasoEditorial(t, New DetailTraspaso With {.IdProducto = "S12", .Cantidad = 4}, New Company With {.IdEmpresa = "E1"})
        Assert.Equal("AS12 S12 4 AS12B E1 0", Db.Scalar("SELECT concat_ws(' ', IdAlmacenOri, IdProducto, Cantidad, IdAlmacenDes, IdEmpresa, Recibido) FROM tbldettraspasoeditorial WHERE IdTraspaso = 12"))
    End Sub

    <Fact>
    Sub TransferLinesAndOpenTransfersIntoWarehouse()
        Dim id = AddTraspaso("AS13", "AS13B", "S13", 4, "S13B", 2)
        Dim closed = AddTraspaso("AS13", "AS13B")
        ' The second transfer is closed (Estado 2), so ListByAlmacen must return only the open
        ' one.
        Db.Exec("UPDATE tbltraspasoeditorial SET Estado = 2 WHERE IdTraspaso = @0", closed)
        Assert.Equal({"S13 4", "S13B 2"}, New DALDetTraspaso().ListByIdTraspaso(id).Select(Function(d) d.IdProducto & " " & d.Cantidad))
        Dim open = Assert.Single(New DALTraspaso().ListByAlmacen("V1", "AS13B"))
        Assert.Equal(CLng(id), open.IdTraspaso)
        Assert.Equal("AS13", open.IdAlmacenOri)
    End Sub

    <Fact>
    Sub SaveConsolidatesTransfer()
        AddProducto("S15", "AS15", 10)
        AddProducto("S15", "AS15B", 1)
        AddProducto("S15B", "AS15", 6)
        ' Worked stock: AS15 has S15 10 and S15B 6, AS15B has S15 1; moving S15 4 + 6 and S15B 2
        ' leaves AS15 S15 0 and S15B 4, and gives AS15B S15 11 and a new S15B row of 2.
        Dim first As New Traspaso With {.IdTraspaso = AddTraspaso("AS15", "AS15B", "S15", 4, "S15B", 2), .StatusType = Entities.Enumerator.StatusType.Update}
        Call New DALTraspaso().Save(first)
        ' The two saves use different status enums: DALTraspaso moves Update to NoAction, and
        ' DALDetTraspaso moves Edit to Nothing.
        Assert.Equal(CInt(Entities.Enumerator.StatusType.NoAction), first.StatusType)
        Dim second As New Traspaso With {.IdTraspaso = AddTraspaso("AS15", "AS15B", "S15", 6), .IdUsuario = "U1", .StatusType = Traspaso.Enumerator.StatusType.Edit}
        Call New DALDetTraspaso().Save(second)
        Assert.Equal(CInt(Traspaso.Enumerator.StatusType.Nothing), second.StatusType)
        ' After both saves no transfer into AS15B is still open, and each line's Recibido equals
        ' its Cantidad.
        Assert.Empty(New DALTraspaso().ListByAlmacen("V1", "AS15B"))
        Assert.Equal("AS15 S15 0.00,AS15 S15B 4.00,AS15B S15 11.00,AS15B S15B 2.00",
                     Db.Scalar("SELECT group_concat(concat_ws(' ', IdAlmacen, IdProducto, disponibilidad) ORDER BY IdAlmacen, IdProducto) FROM tblinventarioeditorial WHERE IdAlmacen LIKE 'AS15%'"))
        Assert.All(New DALDetTraspaso().ListByIdTraspaso(first.IdTraspaso), Sub(d) Assert.Equal(d.Cantidad, d.Recibido))
        ' The statuses are restored so that both saves again have work to do when the server is
        ' down.
        first.StatusType = Entities.Enumerator.StatusType.Update
        second.StatusType = Traspaso.Enumerator.StatusType.Edit
        Db.WithServerDown(Sub() Assert.Throws(Of MySqlException)(Sub() Call New DALTraspaso().Save(first)),
                          Sub() Assert.Throws(Of MySqlException)(Sub() Call New DALDetTraspaso().Save(second)))
    End Sub

    <Fact>
    Sub PurchaseThroughProcedure()
        Dim c As New Compras With {.IdEmpresa = "E1", .IdCliente = "PROV1", .IdSucursal = "S1", .Descripcion = "compra S16", .Tc = 6.96D, .MontoCompra = 150D, .IdUsuario = "U1",
            .IdTipoCompra = 1, .IdGestion = 2026, .IdAlmacen = "A1", .MontoPagado = 50D, .Estado = 1, .NroDoc = 16, .Doc = "F-16"}
        Call New DALCompra().Insert(c)
        ' Monto is stored from MontoCompra, and IdCuenta is 0, although no account was given.
        Assert.Equal("compra S16 150.00 50.00 F-16 0", Db.Scalar("SELECT concat_ws(' ', Descripcion, Monto, MontoPagado, Doc, IdCuenta) FROM tblcompras WHERE IdCompra = @0", c.IdCompra))
    End Sub

    <Fact>
    Sub PurchaseLineThroughProcedure()
        Call New DALDetCompra().Insert(New DetailCompras With {.IdCompra = 17, .IdProducto = "S17", .SubTotal = 30D, .Cantidad = 3D, .Precio = 12D, .Descripcion = "libro"})
        ' SubTotal is stored in Costo and Precio in Venta.
        Assert.Equal("S17 30.00 3.00 12.00 libro", Db.Scalar("SELECT concat_ws(' ', IdProducto, Costo, Cantidad, Venta, Descripcion) FROM tbldetcompras WHERE IdCompra = 17"))
    End Sub

    <Fact>
    Sub InvoiceRangeOfDevice()
        Dim id = CLng(Db.Scalar("INSERT INTO tbldosificaciones (IdEmpresa, IdSucursal, Descripcion, NroAutorizacion, NroInicial, NroActual, FechaLimite, Llave, Estado) " &
                                "VALUES ('E1', 'S1', 'movil', 290401, 1, 10, '2026-12-31', 'k3y', 1); SELECT LAST_INSERT_ID()"))
        Db.Exec("INSERT INTO tblparametromobil (Imei, IdDosificacion, estado) VALUES ('IMEI-S18', @0, 1)", id)
        Dim dal As New DALDosificacion
        ' The padded IMEI still matches, so surrounding spaces are ignored.
        Dim d = dal.searchAllofDefault(" IMEI-S18 ")
        Assert.Equal(id, d.IdDosificacion)
        Assert.Equal(290401L, d.NroAutorizacion)
        Assert.Equal(10L, d.NroActual)
        d.NroActual = 11
        dal.UpdateDosificacion(d)
        Assert.Equal(11L, dal.searchAllofDefault("IMEI-S18").NroActual)
        ' An unknown IMEI yields an object with a null Llave rather than Nothing.
        Assert.Null(dal.searchAllofDefault("IMEI-missing").Llave)
        ' With the server down, the lookup returns Nothing, while UpdateDosificacion throws.
        Db.WithServerDown(Sub() Assert.Null(dal.searchAllofDefault("IMEI-S18")),
                          Sub() Assert.Throws(Of MySqlException)(Sub() dal.UpdateDosificacion(d)))
    End Sub
End Class
