''' <summary>
''' Exercises customer data access in DALCLientes, DALCLientesDistribucion and the smaller readers
''' for single customers, invoice customers, delivery customers, groups, weekday schedule and
''' visits. AddCliente seeds an active tblclientes row with zone 3, route 4, business 5, city type
''' LP and tipo 2. NuevoCliente builds an unsaved ClientesDistribucion with other values, so a test
''' can tell seeded data from written data. Insert saves are run twice on the same id: the first
''' must reset StatusType, and the repeat must throw MySqlException.
''' </summary>
Public Class CustomerTests
    ''' <summary>An active customer of the given type, branch and group.</summary>
    Private Sub AddCliente(id As String, Optional tipoCliente As String = "CLIENTE", Optional sucursal As String = "S1", Optional grupo As String = "GR1")
        ' Columns are named explicitly, so the rest take table defaults; estado 1 makes the
        ' customer active.
        Db.Exec("INSERT INTO tblclientes (IdCliente,IdSucursal,IdTipoCliente,IdGrupoCliente,Nombre,Direccion,Telefono,Nit,Tipo,estado,latitud,longitud,IdZona,IdRuta,IdNegocio,IdTipoCiudad,Contacto,NombreNit,email) " &
                "VALUES (@0,@1,@2,@3,@4,'Av. 1','777','9001',2,1,'-17.7','-63.1',3,4,5,'LP','Ana','Ana SRL','c@x.bo')", id, sucursal, tipoCliente, grupo, "Cliente " & id)
    End Sub

    Private Function NuevoCliente(id As String) As ClientesDistribucion
        ' These values differ from AddCliente's (zone 1 vs 3, route 2 vs 4, business 3 vs 5, city
        ' SC vs LP), so an update can be seen to replace seeded values.
        Return New ClientesDistribucion With {.IdCliente = id, .IdSucursal = "S1", .IdTipoCliente = "CLIENTE", .nombre = "Tienda " & id, .direccion = "Calle 2",
            .telefono = "700", .contacto = "Luis", .nit = "123", .tipo = 3, .Latitud = "-17.1", .Longitud = "-63.2", .IdZona = 1, .IdRuta = 2, .IdNegocio = 3, .IdTipoCiudad = "SC", .NombreNit = "Luis SA"}
    End Function

    <Fact>
    Sub SaveWritesActiveCustomerAndWeekdayRow()
        Dim c = NuevoCliente("C1")
        c.StatusType = Enumerator.StatusType.Insert
        Call New DALCLientes().Save(c)
        ' After writing, Save sets StatusType to Obtain.
        Assert.Equal(CInt(Enumerator.StatusType.Obtain), c.StatusType)
        ' Save stores estado 1 and fills IdFecha itself while keeping IdNegocio 3 from the object.
        Assert.Equal("1", Db.Scalar("SELECT estado FROM tblclientes WHERE IdCliente = 'C1' AND IdFecha IS NOT NULL AND IdNegocio = 3"))
        ' Save also adds a tblclientediames row whose IdRegistro is MySQL's dayofweek of today, 1
        ' for Sunday to 7 for Saturday; a Wednesday gives 4.
        Assert.Equal(Db.Scalar("SELECT dayofweek(now())"), Db.Scalar("SELECT IdRegistro FROM tblclientediames WHERE IdCliente = 'C1'"))
        c.StatusType = Enumerator.StatusType.Insert
        ' A second insert of C1 must fail, and Save lets the MySqlException reach the caller.
        Assert.Throws(Of MySqlException)(Sub() Call New DALCLientes().Save(c))
    End Sub

    <Fact>
    Sub SaveWithOtherStatusWritesNothing()
        Dim c = NuevoCliente("C1N")
        ' With Update as the status, DALCLientes.Save writes nothing, so no row appears for C1N.
        c.StatusType = Enumerator.StatusType.Update
        Call New DALCLientes().Save(c)
        Assert.Equal("0", Db.Scalar("SELECT count(*) FROM tblclientes WHERE IdCliente = 'C1N'"))
    End Sub

    <Fact>
    Sub SaveWithOutPriceListWritesBasicColumns()
        Dim c As New Clientes With {.IdCliente = "C2", .IdSucursal = "S1", .IdTipoCliente = "CLIENTE", .nombre = "Kiosco", .direccion = "Calle 3", .telefono = "71", .nit = "55",
            .StatusType = Enumerator.StatusType.Insert}
        Call New DALCLientes().SaveWithOutPriceList(c)
        ' nombre is copied into Contacto as well as Nombre.
        Assert.Equal("Kiosco|Kiosco|55", Db.Scalar("SELECT concat_ws('|', Nombre, Contacto, Nit) FROM tblclientes WHERE IdCliente = 'C2'"))
        ' Unlike Save, SaveWithOutPriceList adds no tblclientediames row.
        Assert.Equal("0", Db.Scalar("SELECT count(*) FROM tblclientediames WHERE IdCliente = 'C2'"))
    End Sub

    <Fact>
    Sub SearchByNitFindsByIdOrGivesEmpty()
        AddCliente("C3")
        Dim dal As New DALCLientes
        ' AddCliente's Nit is 9001, so finding C3 shows the lookup matches IdCliente.
        Dim c = dal.searchByNit("C3")
        Assert.Equal("-17.7", c.Latitud)
        Assert.Equal("GR1", c.IdGrupoCliente)
        ' A miss gives an empty Clientes object rather than Nothing, so callers check IdCliente.
        Assert.Null(dal.searchByNit("C3-missing").IdCliente)
    End Sub

    <Fact>
    Sub SearchByNitGivesNothingWhenServerRefuses()
        ' When the server refuses, this searchByNit returns Nothing.
        Db.WithServerDown(Sub() Assert.Null(New DALCLientes().searchByNit("C3")))
    End Sub

    <Fact>
    Sub ListAllActiveClientes()
        AddCliente("C4")
        AddCliente("C4X")
        AddCliente("C4P", "PROVEEDOR")
        ' C4X is made inactive after seeding; listAll must drop it and the PROVEEDOR C4P.
        Db.Exec("UPDATE tblclientes SET estado = 0 WHERE IdCliente = 'C4X'")
        Dim clientes = New DALCLientes().listAll()
        Assert.Contains(clientes, Function(c) c.IdCliente = "C4" AndAlso c.nit = "9001")
        Assert.DoesNotContain(clientes, Function(c) c.IdCliente = "C4X" OrElse c.IdCliente = "C4P")
    End Sub

    <Fact>
    Sub ListProveedores()
        AddCliente("C5", "PROVEEDOR")
        AddCliente("C5C")
        ' listProveedores keeps IdTipoCliente PROVEEDOR and leaves out the CLIENTE C5C.
        Dim proveedores = New DALCLientes().listProveedores()
        Assert.Contains(proveedores, Function(c) c.IdCliente = "C5")
        Assert.DoesNotContain(proveedores, Function(c) c.IdCliente = "C5C")
    End Sub

    <Fact>
    Sub UpdateClientePosicion()
        AddCliente("C6")
        Call New DALCLientes().UpdateClientePosicion(New Clientes With {.IdCliente = "C6", .Latitud = "-16.5", .Longitud = "-68.1"})
        Assert.Equal("-16.5 -68.1", Db.Scalar("SELECT concat(latitud, ' ', longitud) FROM tblclientes WHERE IdCliente = 'C6'"))
    End Sub

    <Fact>
    Sub ListAllBySucursalWithPriceTable()
        AddCliente("C7", sucursal:="S7")
        AddCliente("C7B", sucursal:="S7")
        ' Only C7 gets price table 4; the Single assertions show C7B, which has no price-table
        ' row, is not returned.
        Db.Exec("INSERT INTO tbltablapreciocliente VALUES ('C7', 4)")
        For Each list In {New DALCLientes().listAllBySucursal("S7"), New DALCLientesDistribucion().listAllBySucursal("S7")}
            Dim c = Assert.Single(list)
            Assert.Equal("C7", c.IdCliente)
            Assert.Equal(4, c.IdTablaPrecio)
        Next
    End Sub

    <Fact>
    Sub SaveWritesCustomerWithTipo()
        Dim c = NuevoCliente("C8")
        ' Through the shared enum, Add has Insert's number 1 and Nothing has NoAction's 0.
        c.StatusType = ClientesDistribucion.Enumerator.StatusType.Add
        Call New DALCLientesDistribucion().Save(c)
        Assert.Equal(CInt(ClientesDistribucion.Enumerator.StatusType.Nothing), c.StatusType)
        ' tipo 3 and Contacto Luis come from NuevoCliente, so this Save writes those columns too.
        Assert.Equal("3 Luis", Db.Scalar("SELECT concat(tipo, ' ', Contacto) FROM tblclientes WHERE IdCliente = 'C8'"))
        c.StatusType = ClientesDistribucion.Enumerator.StatusType.Add
        Assert.Throws(Of MySqlException)(Sub() Call New DALCLientesDistribucion().Save(c))
    End Sub

    <Fact>
    Sub UpdateClientesThroughProcedure()
        AddCliente("C9")
        Dim c = NuevoCliente("C9")
        c.nombre = "Renombrado"
        Call New DALCLientesDistribucion().UpdateClientes(c)
        ' Nombre, NombreNit, route 2 and city SC replace the seeded Cliente C9, Ana SRL, 4 and LP.
        Assert.Equal("Renombrado Luis SA 2 SC", Db.Scalar("SELECT concat_ws(' ', Nombre, NombreNit, IdRuta, IdTipoCiudad) FROM tblclientes WHERE IdCliente = 'C9'"))
    End Sub

    <Fact>
    Sub SaveWithOutPriceList()
        Dim c As New Clientes With {.IdCliente = "C10", .IdSucursal = "S1", .IdTipoCliente = "CLIENTE", .nombre = "Bazar", .nit = "10", .StatusType = Clientes.Enumerator.StatusType.Add}
        Call New DALCLientesDistribucion().SaveWithOutPriceList(c)
        Assert.Equal(CInt(Clientes.Enumerator.StatusType.Nothing), c.StatusType)
        Assert.Equal("Bazar", Db.Scalar("SELECT Nombre FROM tblclientes WHERE IdCliente = 'C10'"))
        c.StatusType = Clientes.Enumerator.StatusType.Add
        Assert.Throws(Of MySqlException)(Sub() Call New DALCLientesDistribucion().SaveWithOutPriceList(c))
    End Sub

    <Fact>
    Sub SearchByNitOrNothing()
        AddCliente("C11")
        Dim dal As New DALCLientesDistribucion
        Assert.Equal("Cliente C11", dal.searchByNit("C11").nombre)
        ' Unlike DALCLientes.searchByNit, this one returns Nothing for an unknown id.
        Assert.Null(dal.searchByNit("C11-missing"))
        Db.AssertReleasesConnections(Sub() dal.searchByNit("C11-missing"))
    End Sub

    <Fact>
    Sub ListAllAndListAllFilter()
        AddCliente("C12", sucursal:="S12")
        AddCliente("C12B", sucursal:="S12B")
        Dim dal As New DALCLientesDistribucion
        Dim all = dal.listAll()
        ' This listAll spans branches and fills IdZona and NombreNit.
        Assert.Contains(all, Function(c) c.IdCliente = "C12" AndAlso c.IdZona = 3 AndAlso c.NombreNit = "Ana SRL")
        Assert.Contains(all, Function(c) c.IdCliente = "C12B")
        Assert.Equal("C12", Assert.Single(dal.listAllFilter("S12")).IdCliente)
    End Sub

    <Fact>
    Sub ListClientesTrackingFilters()
        AddCliente("C13", grupo:="GR13")
        AddCliente("C13B", grupo:="GR13B")
        Dim dal As New DALCLientesDistribucion
        ' The strings 5, 3, 4 and LP match the seeded IdNegocio, IdZona, IdRuta and IdTipoCiudad;
        ' group GR13 then leaves out C13B.
        Dim found = dal.ListClientesTracking("5", "3", "4", "LP", "GR13")
        Assert.Equal("C13", Assert.Single(found).IdCliente)
        ' Business 6 matches no seeded customer, so the list is empty even with the other filters
        ' blank.
        Assert.Empty(dal.ListClientesTracking("6", "", "", "", "GR13"))
    End Sub

    <Fact>
    Sub GetByIdCliente()
        AddCliente("C14")
        Dim c = New DALCLientesDistribucion().getByIdCliente("C14")
        Assert.Equal(5, c.IdNegocio)
        Assert.Equal("Ana", c.contacto)
    End Sub

    <Fact>
    Sub GetHistPedidosCountsDeliveredOrders()
        ' Five orders: three with Estado 2 within 30 days summing 20 + 10 + 5 = 35, one with
        ' Estado 1 and one 40 days old, both left out.
        Db.Exec("INSERT INTO tblpedidosmobil (IdCliente, Estado, Monto, fecha) VALUES ('C15', 2, 20, now()), ('C15', 2, 10, now() - INTERVAL 1 DAY), ('C15', 2, 5, now() - INTERVAL 2 DAY), ('C15', 1, 7, now() - INTERVAL 1 DAY), ('C15', 2, 9, now() - INTERVAL 40 DAY)")
        Dim h = New DALCLientesDistribucion().getHistPedidos("30", "C15")
        Assert.Equal(3.0, h.TotalPedidos)
        Assert.Equal(35.0, h.TotalMonto)
    End Sub

    <Fact>
    Sub ClienteSearchById()
        AddCliente("C16")
        Dim c = New DALCliente().SearchById("C16")
        Assert.Equal("c@x.bo", c.email)
        Assert.Equal(1, c.estado)
        ' An unknown id gives Nothing and still releases the connection.
        Db.AssertReleasesConnections(Sub() Assert.Null(New DALCliente().SearchById("C16-missing")))
    End Sub

    <Fact>
    Sub ClienteVentaByNit()
        Db.Exec("INSERT INTO tblclientesfactura VALUES ('4455', 'Perez')")
        Assert.Equal("Perez", New DALCLienteVenta().searchByNit("4455").nombre)
        Db.AssertReleasesConnections(Sub() Assert.Null(New DALCLienteVenta().searchByNit("4455-missing")))
    End Sub

    <Fact>
    Sub ListCustomersByIds()
        Db.Exec("INSERT INTO tblclientefood (IdCliente, nombre, telefono1) VALUES (181, 'Eva', '1'), (182, 'Ivo', '2'), (183, 'Ola', '3')")
        ' The id list mixes a bare and a quoted id and both match; 182 is not asked for, so Ivo
        ' stays out.
        Dim list = New DALCustomer().ListCustomers("181, '183'")
        ' Names are sorted before comparing because the test does not fix result order.
        Assert.Equal({"Eva", "Ola"}, list.Select(Function(c) c.nombre).OrderBy(Function(n) n))
    End Sub

    <Fact>
    Sub GrupoClienteListAll()
        Db.Exec("INSERT INTO tblgrupoclientes VALUES ('GR19', 'Colegio')")
        Assert.Contains(New DALGrupoCliente().ListAll(), Function(g) g.IdGrupoCliente = "GR19" AndAlso g.descripcion = "Colegio")
    End Sub

    <Fact>
    Sub ProgramacionClienteListAll()
        Db.Exec("INSERT INTO tblclientediames VALUES (3, 'C20')")
        Assert.Contains(New DALProgramacionCliente().ListAll(), Function(p) p.IdCliente = "C20" AndAlso p.IdRegistro = 3)
    End Sub

    <Fact>
    Sub GetVisitaMovilByCode()
        Db.Exec("INSERT INTO tblvisitamovil (IdCodigo, Descripcion, IdGrupo, IdRuta, IdDia, Estado) VALUES (21, 'Ruta norte', 'GR1', 7, 2, 1)")
        Dim dal As New DALVisitaMovil
        Assert.Equal(7, dal.GetVisitaMovil(21).IdRuta)
        ' An unknown code gives Nothing.
        Assert.Null(dal.GetVisitaMovil(2100))
    End Sub
End Class
