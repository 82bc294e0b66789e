''' <summary>
''' Checks the catalog readers against a live MySQL database: each test seeds rows with Db.Exec,
''' calls one DAL list or search method and asserts the mapped fields, while LogRow checks a write.
''' Tests insert distinct ids and assert with Contains, so other rows already in a table do not
''' affect them. CompanyWithLogoAsBase64 is the exception and clears tblempresas first.
''' </summary>
Public Class CatalogTests
    <Fact>
    Sub CompanyWithLogoAsBase64()
        ' Emptied so E1 is the one company present when searchAllofDefault runs.
        Db.Exec("DELETE FROM tblempresas")
        ' The logo goes in as bytes 1,2,3 through parameter @0; the Base64 text of those three
        ' bytes is AQID, which Foto must equal.
        Db.Exec("INSERT INTO tblempresas VALUES ('E1','Editorial','123','Calle 1','555','www.e.bo','a@e.bo',NULL,@0)", New Byte() {1, 2, 3})
        Dim c = New DALCompany().searchAllofDefault(1)
        Assert.Equal("Editorial", c.Nombre)
        Assert.Equal("AQID", c.Foto)
    End Sub

    <Fact>
    Sub Estados()
        Db.Exec("INSERT INTO tblestados VALUES (30, 'Entregado')")
        Assert.Contains(New DALEstado().ListAll(), Function(e) e.IdEstado = 30 AndAlso e.Descripcion = "Entregado")
    End Sub

    <Fact>
    Sub PriceLists()
        Db.Exec("INSERT INTO tbltipotabla VALUES (7, 'Mayorista', 1)")
        Assert.Contains(New DALListaPrecio().listAll(), Function(l) l.idTabla = 7 AndAlso l.descripcion = "Mayorista")
    End Sub

    <Fact>
    Sub MsGruposOnlyEstado2()
        ' Two rows differing only in estado: the 2 row must be listed and the 1 row must not.
        Db.Exec("INSERT INTO tblmsgrupos VALUES (1,'G4A','Activo',2), (2,'G4B','Otro',1)")
        Dim list = New DALMsGrupos().ListAll()
        Assert.Contains(list, Function(g) g.IdGrupo = "G4A")
        Assert.DoesNotContain(list, Function(g) g.IdGrupo = "G4B")
    End Sub

    <Fact>
    Sub ScreenOptions()
        Db.Exec("INSERT INTO tblpantallamovil VALUES (5,'Ventas')")
        ' Option 51 points at screen 5, so the result must carry that screen's description,
        ' Ventas, from the other table.
        Db.Exec("INSERT INTO tblopcionespantallamovil VALUES (51,5,'Nuevo pedido',1)")
        Assert.Contains(New DALOpcionesMovil().ListAll(), Function(o) o.IdOpcion = 51 AndAlso o.DescPantalla = "Ventas" AndAlso o.DescOpcion = "Nuevo pedido")
    End Sub

    <Fact>
    Sub GeneralParameters()
        Db.Exec("INSERT INTO tblparametrosgeneralesmovil VALUES (6,'GPS','Intervalo','30','b','c','d','e',1)")
        Assert.Contains(New DALParametrosGeneralesMovil().ListAll(), Function(p) p.IdParametroGeneral = 6 AndAlso p.Par1 = "30")
    End Sub

    <Fact>
    Sub NoteTypes()
        Db.Exec("INSERT INTO tbltiponota VALUES ('NC','Nota de credito')")
        Assert.Contains(New DALTipoNota().ListAll(), Function(t) t.IdTipo = "NC" AndAlso t.Descripcion = "Nota de credito")
    End Sub

    <Fact>
    Sub WebModules()
        Db.Exec("INSERT INTO tblwebmodulos VALUES (8,'Reportes')")
        Assert.Contains(New DALWebModule().searchAllofDefault(), Function(m) m.IdWebModulos = 8 AndAlso m.Nombre = "Reportes")
    End Sub

    <Fact>
    Sub WebOptions()
        Db.Exec("INSERT INTO tblwebopcion VALUES (9,8,'Ventas','/ventas',1)")
        Assert.Contains(New DALWebOption().searchAllofDefault(), Function(o) o.IdWebOpcion = 9 AndAlso o.url = "/ventas")
    End Sub

    <Fact>
    Sub LogRow()
        Dim log As New LogProceso With {.IdRegistro = 10, .IdEmpresa = "E1", .Descripcion = "G10 login", .IdUsuario = "U1", .IpHost = "127.0.0.1"}
        Call New DALLogProceso().Save(log)
        ' The LogProceso object has no date field, so a non-null IdFecha shows that Save fills it.
        Assert.Equal("U1", Db.Scalar("SELECT IdUsuario FROM tbllogproceso WHERE Descripcion = 'G10 login' AND IdFecha IS NOT NULL"))
    End Sub
End Class
