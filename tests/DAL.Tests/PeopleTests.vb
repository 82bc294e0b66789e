Public Class PeopleTests
    Private Sub AddVendedor(id As String, sucursal As String, almacen As String, Optional imei As String = Nothing)
        Db.Exec("INSERT INTO tblvendedores VALUES (@0,@1,@2,'Calle 5','72','Mercado','v@x.bo',@3,@4)", id, sucursal, "Vendedor " & id, almacen, imei)
        Db.Exec("INSERT INTO tblalmacenvendedor VALUES (@0,@1)", id, almacen)
    End Sub

    Private Sub AddCobrador(id As String, sucursal As String, imei As String)
        Db.Exec("INSERT INTO tblcobradores VALUES (@0,@1,@2,'Calle 6','73','Plaza','c@x.bo')", id, sucursal, "Cobrador " & id)
        Db.Exec("INSERT INTO tblasignacioncartera (IdCobrador, IdSucursal, IdGestion, estado, imei) VALUES (@0,@1,2026,1,@2)", id, sucursal, imei)
    End Sub

    <Fact>
    Sub P1_P2_VendedorByIdAndByImei()
        AddVendedor("P1", "S1", "A1", "IMEI-P1")
        Dim dal As New DALVendedor
        Assert.Equal("A1", dal.SearchByIdVendedor("P1").idAlmacen)
        Dim v = dal.SearchById("IMEI-P1")
        Assert.Equal("P1", v.idVendedor)
        Assert.Equal("A1", v.idAlmacen)
    End Sub

    <Fact>
    Sub P3_VendedoresOfBranch()
        AddVendedor("P3", "S3", "A3")
        AddVendedor("P3B", "S3B", "A3")
        Assert.Equal("P3", Assert.Single(New DALVendedor().listAll("S3")).idVendedor)
    End Sub

    <Fact>
    Sub P4_P5_P6_VendedorDistribucion()
        AddVendedor("P4", "S4", "A4")
        Db.Exec("INSERT INTO tblparametromobil (IdUsuario, IdVendedor, Imei, estado) VALUES ('U4', 'P4', 'IMEI-P4', 1)")
        Dim dal As New DALVendedorDistribucion
        Assert.Equal("Vendedor P4", dal.SearchById("P4").nombre)
        Assert.Equal("S4", dal.SearchByIdVendedor("P4").idSucursal)
        Assert.Equal("P4", dal.SearchByImei("IMEI-P4").idVendedor)
        Assert.Null(dal.SearchByImei("IMEI-missing"))
    End Sub

    <Fact>
    Sub P7_CobradoresWithCashSessions()
        AddCobrador("P7", "S7", "IMEI-P7")
        AddCobrador("P7B", "S7", "IMEI-P7B")
        Db.Exec("INSERT INTO tblcobrospendientes (idCobrador, estado) VALUES ('P7', 1), ('P7', 0)")
        Dim c = Assert.Single(New DALCobrador().listAll("S7"))
        Assert.Equal("P7", c.IdVendedor)
        Assert.Equal("Plaza", c.referencia)
    End Sub

    <Fact>
    Sub P8_VendedoresAsCobradores()
        AddVendedor("P8", "S8", "A8")
        Assert.Equal("Vendedor P8", Assert.Single(New DALCobrador().listAllByVendedores("S8")).nombre)
    End Sub

    <Fact>
    Sub P9_P10_CobradorByImeiAndById()
        AddCobrador("P9", "S9", "IMEI-P9")
        Dim dal As New DALCobrador
        Dim c = dal.SearchById("IMEI-P9")
        Assert.Equal("P9", c.idCobrador)
        Assert.Equal(2026, c.idGestion)
        Assert.Equal("IMEI-P9", dal.SearchByIdCobrador("P9").imei)
        Assert.Null(dal.SearchById("IMEI-missing"))
    End Sub

    <Fact>
    Sub P11_P12_P13_Users()
        Db.Exec("INSERT INTO tblusuarios VALUES ('P11', 'S1', 'Ana', 'secreto', 'ADMIN', 1)")
        Dim dal As New DALUser
        Assert.Equal("ADMIN", dal.SearchById("P11").nivel)
        Assert.Contains(dal.listUsuarios(), Function(u) u.IdUsuario = "P11" AndAlso u.nombre = "Ana")
        Assert.Equal("Ana", dal.SearchByIdandPass("P11", "secreto").nombre)
        Assert.Null(dal.SearchByIdandPass("P11", "otra"))
    End Sub

    <Fact>
    Sub P14_UserImeiByImei()
        Db.Exec("INSERT INTO tblusuarioimei (IdRegistro, IdUsuario, imei, inicio, estado) VALUES ('R14', 'U14', 'IMEI-P14', '2026-01-02 08:00', 1)")
        Dim u = New DALUserImei().SearchById("IMEI-P14")
        Assert.Equal("U14", u.IdUsuario)
        Assert.Equal("1", u.estado)
        Assert.Equal(New Date(2026, 1, 2, 8, 0, 0), u.inicio)
    End Sub

    <Fact>
    Sub P15_P16_P17_UserPathSaveListAndMaxId()
        AddVendedor("P15", "S1", "A1")
        Db.Exec("INSERT INTO tblusuarioimei (IdUsuarioImei, IdVendedor, imei) VALUES (150, 'P15', 'IMEI-P15')")
        Dim dal As New DALUserPath
        For Each hora In {11, 9}
            Dim p As New UserPath With {.idUsuarioImei = 150, .latitud = "-17." & hora, .longitud = "-63.1", .fecha = New Date(2026, 3, 4, hora, 5, 37),
                .StatusType = Enumerator.StatusType.Insert}
            dal.Save(p)
            Assert.Equal(CInt(Enumerator.StatusType.None), p.StatusType)
        Next
        Dim points = dal.SearchByIdUser("P15")
        Assert.Equal({"-17.9", "-17.11"}, points.Select(Function(p) p.latitud))
        Assert.Equal(New Date(2026, 3, 4, 9, 5, 0), points(0).fecha)
        Assert.Equal(CLng(Db.Scalar("SELECT max(idUserPath) FROM tbluserpath")), dal.FindMaxId())
    End Sub

    <Fact>
    Sub P18_P19_Transportistas()
        Db.Exec("INSERT INTO tbltransportistas VALUES ('P18', 'Trans SRL', 'Calle 7', '74', 'Terminal', 1)")
        Dim dal As New DALTransportista
        Assert.Equal("Terminal", dal.SearchById("P18").Referencia)
        Assert.Contains(dal.listAll(), Function(t) t.IdTransportista = "P18" AndAlso t.Nombre = "Trans SRL")
    End Sub
End Class
