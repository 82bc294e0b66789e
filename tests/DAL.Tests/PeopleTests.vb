''' <summary>
''' Exercises the data-access classes for sellers, collectors, users, device IMEIs, GPS path points
''' and transporters against a database seeded with raw SQL through Db.Exec. AddVendedor and
''' AddCobrador each write a person row plus the linked row that the lookups join through: a
''' warehouse link for sellers, and a portfolio assignment holding the IMEI for collectors. Ids and
''' branch codes differ per test, so list assertions such as Assert.Single see only that test's
''' rows. Lookups of a missing key must return Nothing, and that path is wrapped in
''' Db.AssertReleasesConnections.
''' </summary>
Public Class PeopleTests
    ''' <summary>
    ''' Uses positional VALUES, so the argument order must match the tblvendedores column order: id,
    ''' branch, name, address, phone, reference 'Mercado', email, warehouse, IMEI. The second insert
    ''' links the seller to the same warehouse.
    ''' </summary>
    Private Sub AddVendedor(id As String, sucursal As String, almacen As String, Optional imei As String = Nothing)
        Db.Exec("INSERT INTO tblvendedores VALUES (@0,@1,@2,'Calle 5','72','Mercado','v@x.bo',@3,@4)", id, sucursal, "Vendedor " & id, almacen, imei)
        Db.Exec("INSERT INTO tblalmacenvendedor VALUES (@0,@1)", id, almacen)
    End Sub

    ''' <summary>
    ''' The assignment row is active (estado 1), belongs to management year 2026 and carries the
    ''' IMEI, so IMEI lookups and idGestion both come from it.
    ''' </summary>
    Private Sub AddCobrador(id As String, sucursal As String, imei As String)
        Db.Exec("INSERT INTO tblcobradores VALUES (@0,@1,@2,'Calle 6','73','Plaza','c@x.bo')", id, sucursal, "Cobrador " & id)
        Db.Exec("INSERT INTO tblasignacioncartera (IdCobrador, IdSucursal, IdGestion, estado, imei) VALUES (@0,@1,2026,1,@2)", id, sucursal, imei)
    End Sub

    <Fact>
    Sub VendedorById()
        AddVendedor("P1", "S1", "A1")
        Dim v = New DALVendedor().SearchByIdVendedor("P1")
        Assert.Equal("A1", v.idAlmacen)
        Assert.Equal("Mercado", v.referencia)
        Db.AssertReleasesConnections(Sub() Assert.Null(New DALVendedor().SearchByIdVendedor("P1-missing")))
    End Sub

    <Fact>
    Sub VendedorByImei()
        AddVendedor("P2", "S1", "A2", "IMEI-P2")
        ' DALVendedor.SearchById takes an IMEI, not a seller id, and returns the matching seller
        ' and warehouse.
        Dim v = New DALVendedor().SearchById("IMEI-P2")
        Assert.Equal("P2", v.idVendedor)
        Assert.Equal("A2", v.idAlmacen)
        Db.AssertReleasesConnections(Sub() Assert.Null(New DALVendedor().SearchById("IMEI-missing")))
    End Sub

    <Fact>
    Sub VendedoresOfBranch()
        AddVendedor("P3", "S3", "A3")
        ' P3B shares warehouse A3 but is in another branch, so listAll("S3") must filter by branch
        ' and return only P3.
        AddVendedor("P3B", "S3B", "A3")
        Assert.Equal("P3", Assert.Single(New DALVendedor().listAll("S3")).idVendedor)
    End Sub

    <Fact>
    Sub VendedorDistribucionThroughParameters()
        AddVendedor("P4", "S4", "A4")
        AddVendedor("P4B", "S4", "A4")
        ' Only P4 gets a mobile parameter row, so DALVendedorDistribucion.SearchById resolves
        ' through tblparametromobil; P4B exists as a seller yet yields Nothing.
        Db.Exec("INSERT INTO tblparametromobil (IdUsuario, IdVendedor, Imei, estado) VALUES ('U4', 'P4', 'IMEI-P4', 1)")
        Dim dal As New DALVendedorDistribucion
        Assert.Equal("Vendedor P4", dal.SearchById("P4").nombre)
        Assert.Null(dal.SearchById("P4B"))
        Db.AssertReleasesConnections(Sub() dal.SearchById("P4B"))
    End Sub

    <Fact>
    Sub VendedorDistribucionById()
        AddVendedor("P5", "S5", "A5")
        Assert.Equal("S5", New DALVendedorDistribucion().SearchByIdVendedor("P5").idSucursal)
        Db.AssertReleasesConnections(Sub() Assert.Null(New DALVendedorDistribucion().SearchByIdVendedor("P5-missing")))
    End Sub

    <Fact>
    Sub VendedorDistribucionByImeiOrNothing()
        AddVendedor("P6", "S6", "A6")
        Db.Exec("INSERT INTO tblparametromobil (IdUsuario, IdVendedor, Imei, estado) VALUES ('U6', 'P6', 'IMEI-P6', 1)")
        Dim dal As New DALVendedorDistribucion
        Assert.Equal("P6", dal.SearchByImei("IMEI-P6").idVendedor)
        Assert.Null(dal.SearchByImei("IMEI-missing"))
    End Sub

    <Fact>
    Sub CobradoresWithCashSessions()
        AddCobrador("P7", "S7", "IMEI-P7")
        AddCobrador("P7B", "S7", "IMEI-P7B")
        ' P7 has two pending-collection rows (estado 1 and 0) and P7B has none; listAll returns
        ' only P7, so it lists collectors that have such rows, and each appears once.
        Db.Exec("INSERT INTO tblcobrospendientes (idCobrador, estado) VALUES ('P7', 1), ('P7', 0)")
        Dim c = Assert.Single(New DALCobrador().listAll("S7"))
        ' The collector id is read back through the IdVendedor property.
        Assert.Equal("P7", c.IdVendedor)
        Assert.Equal("Plaza", c.referencia)
    End Sub

    <Fact>
    Sub VendedoresAsCobradores()
        AddVendedor("P8", "S8", "A8")
        ' listAllByVendedores returns the branch's sellers shaped as collector records, carrying
        ' the seller name.
        Assert.Equal("Vendedor P8", Assert.Single(New DALCobrador().listAllByVendedores("S8")).nombre)
    End Sub

    <Fact>
    Sub CobradorByImeiOrNothing()
        AddCobrador("P9", "S9", "IMEI-P9")
        Dim dal As New DALCobrador
        Dim c = dal.SearchById("IMEI-P9")
        Assert.Equal("P9", c.idCobrador)
        ' idGestion 2026 comes from the portfolio assignment written by AddCobrador.
        Assert.Equal(2026, c.idGestion)
        Assert.Null(dal.SearchById("IMEI-missing"))
        Db.AssertReleasesConnections(Sub() dal.SearchById("IMEI-missing"))
    End Sub

    <Fact>
    Sub CobradorById()
        AddCobrador("P10", "S9", "IMEI-P10")
        Dim c = New DALCobrador().SearchByIdCobrador("P10")
        Assert.Equal("IMEI-P10", c.imei)
        Assert.Equal("Cobrador P10", c.nombre)
        Db.AssertReleasesConnections(Sub() Assert.Null(New DALCobrador().SearchByIdCobrador("P10-missing")))
    End Sub

    <Fact>
    Sub UserById()
        Db.Exec("INSERT INTO tblusuarios VALUES ('P11', 'S1', 'Ana', 'secreto', 'ADMIN', 1)")
        Assert.Equal("ADMIN", New DALUser().SearchById("P11").nivel)
        Db.AssertReleasesConnections(Sub() Assert.Null(New DALUser().SearchById("P11-missing")))
    End Sub

    <Fact>
    Sub AllUsers()
        Db.Exec("INSERT INTO tblusuarios VALUES ('P12', 'S1', 'Eva', 'x', 'VENTAS', 0)")
        ' The user inserted with estado 0 is still listed, so listUsuarios does not filter on
        ' state.
        Assert.Contains(New DALUser().listUsuarios(), Function(u) u.IdUsuario = "P12" AndAlso u.nombre = "Eva" AndAlso u.estado = 0)
    End Sub

    <Fact>
    Sub LoginOrNothingOnWrongPassword()
        Db.Exec("INSERT INTO tblusuarios VALUES ('P13', 'S1', 'Ivo', 'secreto', 'ADMIN', 1)")
        Dim dal As New DALUser
        Assert.Equal("Ivo", dal.SearchByIdandPass("P13", "secreto").nombre)
        ' A wrong password yields Nothing rather than an exception.
        Assert.Null(dal.SearchByIdandPass("P13", "otra"))
        Db.AssertReleasesConnections(Sub() dal.SearchByIdandPass("P13", "otra"))
    End Sub

    <Fact>
    Sub UserImeiByImei()
        Db.Exec("INSERT INTO tblusuarioimei (IdRegistro, IdUsuario, imei, inicio, estado) VALUES ('R14', 'U14', 'IMEI-P14', '2026-01-02 08:00', 1)")
        Dim u = New DALUserImei().SearchById("IMEI-P14")
        Assert.Equal("U14", u.IdUsuario)
        ' estado is read back as the string "1", while inicio is parsed into a Date.
        Assert.Equal("1", u.estado)
        Assert.Equal(New Date(2026, 1, 2, 8, 0, 0), u.inicio)
        Db.AssertReleasesConnections(Sub() Assert.Null(New DALUserImei().SearchById("IMEI-missing")))
    End Sub

    <Fact>
    Sub UserPathSave()
        Dim p As New UserPath With {.idUsuarioImei = 15, .latitud = "-17.15", .longitud = "-63.1", .fecha = New Date(2026, 3, 4, 11, 5, 37), .StatusType = Enumerator.StatusType.Insert}
        ' Save with StatusType Insert writes the row and resets StatusType to None; seconds are
        ' dropped, so 11:05:37 reads back as 11:05:00.
        Call New DALUserPath().Save(p)
        Assert.Equal(CInt(Enumerator.StatusType.None), p.StatusType)
        Assert.Equal("-17.15 -63.1 2026-03-04 11:05:00", Db.Scalar("SELECT concat_ws(' ', latitud, longitud, fecha) FROM tbluserpath WHERE idUsuarioImei = 15"))
        ' Save reset the status, so it is set to Insert again to give the next Save a pending
        ' insert; with the server down, the MySqlException reaches the caller.
        p.StatusType = Enumerator.StatusType.Insert
        Db.WithServerDown(Sub() Assert.Throws(Of MySqlException)(Sub() Call New DALUserPath().Save(p)))
    End Sub

    <Fact>
    Sub UserPathOfSellerOldestFirst()
        AddVendedor("P16", "S1", "A1")
        Db.Exec("INSERT INTO tblusuarioimei (IdUsuarioImei, IdVendedor, imei) VALUES (160, 'P16', 'IMEI-P16')")
        ' The row for idUsuarioImei 161 belongs to another device and must be excluded; the two
        ' P16 points are inserted newest first so the ordering is really checked.
        Db.Exec("INSERT INTO tbluserpath (idUsuarioImei, latitud, longitud, fecha) VALUES (160, '-17.11', '-63', '2026-03-04 11:00'), (160, '-17.9', '-63', '2026-03-04 09:00'), (161, '-1', '-1', '2026-03-04 10:00')")
        Dim points = New DALUserPath().SearchByIdUser("P16")
        ' Oldest first: the 09:00 point (-17.9) precedes the 11:00 point (-17.11), and latitudes
        ' come back as the stored strings.
        Assert.Equal({"-17.9", "-17.11"}, points.Select(Function(p) p.latitud))
        Assert.Equal(New Date(2026, 3, 4, 9, 0, 0), points(0).fecha)
    End Sub

    <Fact>
    Sub UserPathMaxId()
        Db.Exec("INSERT INTO tbluserpath (idUsuarioImei) VALUES (17)")
        ' The insert guarantees the table is not empty, so FindMaxId must equal max(idUserPath).
        Assert.Equal(CLng(Db.Scalar("SELECT max(idUserPath) FROM tbluserpath")), New DALUserPath().FindMaxId())
    End Sub

    <Fact>
    Sub TransportistaById()
        Db.Exec("INSERT INTO tbltransportistas VALUES ('P18', 'Trans SRL', 'Calle 7', '74', 'Terminal', 1)")
        Assert.Equal("Terminal", New DALTransportista().SearchById("P18").Referencia)
        Db.AssertReleasesConnections(Sub() Assert.Null(New DALTransportista().SearchById("P18-missing")))
    End Sub

    <Fact>
    Sub AllTransportistas()
        Db.Exec("INSERT INTO tbltransportistas VALUES ('P19', 'Carga SA', 'Calle 8', '75', 'Puerto', 1)")
        Assert.Contains(New DALTransportista().listAll(), Function(t) t.IdTransportista = "P19" AndAlso t.Nombre = "Carga SA")
    End Sub
End Class
