''' <summary>Start, connection setup, install, login and the invoice queries on an installed database.</summary>
Public Class InstalacionTests

    <Fact>
    Public Sub PrimerArranqueSinPerfilAbreForm2()
        NuevoDirectorio()
        VigilarMensajes()
        RALVOTIA.My.MyProject.Forms.Form1.Show()
        Esperar(400)
        Assert.Contains("No hay una conexión activa", TextoMensajes())
        Assert.True(RALVOTIA.My.MyProject.Forms.Form2.Visible)
    End Sub

    <Fact>
    Public Sub InstalaDesdeForm2YListaUnaFactura()
        Dim Cadena = Instalar("INST1")
        Assert.Equal(Cadena, RALVOTIA.Conex.ConxSQL)
        Dim Perfil = RALVOTIA.Conex.MostrarConexEstatus1()
        Assert.StartsWith("INST1_", CStr(Perfil.Rows(0)("DesBD")))
        Assert.NotEqual(0, Sql(Cadena, "SELECT * FROM RALVOTIA.dbo.RalvotiaInstal").Rows.Count)

        Sql(Cadena, "INSERT INTO SAFACT (TipoFac, NumeroD, CodClie, Descrip, CodEsta, FechaE, FechaV, TGravable, MtoTax, MtoTotal, Monto)
VALUES ('A', 'E310000000001', 'C1', 'Cliente Uno', 'CAJA01', GETDATE(), GETDATE(), 100, 18, 118, 100);
INSERT INTO SAITEMFAC (TipoFac, NumeroD, NroLinea, CodItem, Descrip1, Cantidad, Precio, TotalItem) VALUES ('A', 'E310000000001', 1, 'P1', 'Producto', 2, 50, 100);
INSERT INTO SATAXVTA (TipoFac, NumeroD, CodTaxs, TGravable, Monto, MtoTax) VALUES ('A', 'E310000000001', 'ITBIS', 100, 18, 18)")
        Dim Fact = RALVOTIA.SAINT_CONSOLIDADO.MostrarFACTURAS_VC("", "A", "", "", "", "", "", "", "")
        Assert.Equal(1, Fact.Rows.Count)
        Assert.Equal("E310000000001", Fact.Rows(0)("NumeroNCF"))
        Assert.Equal(118D, CDec(Fact.Rows(0)("TOT_FACT")))
        Assert.Equal(1, RALVOTIA.SAINT_CONSOLIDADO.MostrarSAITEM_VC("A", "E310000000001", "").Rows.Count)
        Assert.Equal(18D, CDec(RALVOTIA.SAINT_CONSOLIDADO.MostrarSATAX_VC("A", "E310000000001", "").Rows(0)("MtoTax")))
        ' A purchase (E41) is listed with its own document type.
        Sql(Cadena, "INSERT INTO SACOMP (TipoCom, NumeroD, CodProv, FechaE, MtoTotal) VALUES ('H', 'E410000000004', 'P1', GETDATE(), 118)")
        Assert.Equal("FACTURA DE COMPRAS ELECTRONICA", RALVOTIA.SAINT_CONSOLIDADO.MostrarFACTURAS_VC("", "H", "", "", "", "", "", "", "").Rows(0)("TipoComp"))
    End Sub

    <Fact>
    Public Sub LoginConSOLDANEXYRechazos()
        Instalar("LOGIN1")
        Dim F1 As New RALVOTIA.Form1
        Assert.Equal("Clave incorrecta ! ! !", F1.IniciarSesion("SOLDANEX", "otra"))
        Assert.Equal("Indique usuario y clave ! ! !", F1.IniciarSesion("SOLDANEX", ""))
        Assert.Equal("Usuario no registrado ! ! !", F1.IniciarSesion("NADIE", "x"))
        Assert.Equal("", F1.IniciarSesion("SOLDANEX", "Ralvotia.2026"))
        Assert.Equal("1", RALVOTIA.My.MySettings.Default.CodNivl)
    End Sub

    <Fact>
    Public Sub Form1ActualizaUnaBaseDeVersionAnterior()
        Dim Cadena = Instalar("UPD1")
        Sql(Cadena, "UPDATE DMXPARAM SET IdVersion = 1 WHERE App = 'RALVOTIA'")
        Dim F1 As New RALVOTIA.Form1
        F1.Show()
        Esperar(200)
        F1.Close()
        Assert.Equal("", TextoMensajes())
        Assert.Equal(CInt(Replace(RALVOTIA.Conex.IdVersion, ".", "")), CInt(Sql(Cadena, "SELECT IdVersion FROM DMXPARAM WHERE App = 'RALVOTIA'").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub RecalculaUnaFactura()
        Dim Cadena = Instalar("RECALC1")
        Sql(Cadena, "INSERT INTO SAFACT (TipoFac, NumeroD, CodClie, FechaE, MtoTotal) VALUES ('A', 'E310000000002', 'C1', GETDATE(), 0);
INSERT INTO SAITEMFAC (TipoFac, NumeroD, NroLinea, CodItem, Cantidad, Precio, TotalItem, MtoTax) VALUES ('A', 'E310000000002', 1, 'P1', 2, 50, 100, 18)")
        Assert.Equal("", RALVOTIA.SAFACT1.RecalcularFactura("E310000000002", "A", 0))
        Assert.NotEqual(0D, CDec(Sql(Cadena, "SELECT MtoTotal FROM SAFACT WHERE NumeroD = 'E310000000002'").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub RecalculaSoloSuCuentaYQuitaElDescuento()
        Dim Cadena = Instalar("RECALC2")
        Sql(Cadena, "INSERT INTO SAFACT (TipoFac, NumeroD, CodClie, FechaE, Monto, MtoTotal, Credito) VALUES ('A', 'E310000000002', 'C1', GETDATE(), 0, 0, 0), ('A', 'E310000000003', 'C1', GETDATE(), 100, 118, 118);
INSERT INTO SAITEMFAC (TipoFac, NumeroD, NroLinea, CodItem, Cantidad, Precio, TotalItem, MtoTax) VALUES ('A', 'E310000000002', 1, 'P1', 2, 50, 100, 18);
INSERT INTO SAACXC (CodClie, NumeroD, TipoCxc, Monto, Saldo) VALUES ('C1', 'E310000000002', '10', 0, 0), ('C1', 'E310000000003', '10', 118, 18)")
        ' The other invoice's receivable keeps its recorded payment.
        Assert.Equal("", RALVOTIA.SAFACT1.RecalcularFactura("E310000000002", "A", 0))
        Assert.Equal(18D, CDec(Sql(Cadena, "SELECT Saldo FROM SAACXC WHERE NumeroD = 'E310000000003'").Rows(0)(0)))
        ' A discount set and then removed leaves no percentage behind.
        Sql(Cadena, "UPDATE SAFACT SET Descto1 = 10 WHERE NumeroD = 'E310000000003'")
        Assert.Equal(10D, CDec(Sql(Cadena, "SELECT PorctDesc1 FROM SAFACT WHERE NumeroD = 'E310000000003'").Rows(0)(0)))
        Sql(Cadena, "UPDATE SAFACT SET Descto1 = 0 WHERE NumeroD = 'E310000000003'")
        Assert.Equal(0D, CDec(Sql(Cadena, "SELECT PorctDesc1 FROM SAFACT WHERE NumeroD = 'E310000000003'").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub BorraLasVersionesAnterioresYConservaLaActual()
        NuevoDirectorio()
        VigilarMensajes()
        ' Under Mono the Windows path is a plain file name in the working folder, whose full path
        ' must hold no digits of its own.
        Dim Dir = Path.Combine(Path.GetTempPath(), "ralvotia_versiones")
        If Directory.Exists(Dir) Then Directory.Delete(Dir, True)
        Directory.CreateDirectory(Dir)
        Environment.CurrentDirectory = Dir
        Directory.CreateDirectory("C:\SOLDANEX\RALVOTIA_V_1.0.10")
        Directory.CreateDirectory("C:\SOLDANEX\/RALVOTIA_V_1.0.10")
        Directory.CreateDirectory("C:\SOLDANEX\/RALVOTIA_V_1.0.9")
        Dim Version = RALVOTIA.Conex.IdVersion
        RALVOTIA.Conex.IdVersion = "1.0.10"
        RALVOTIA.Instalacion.Eliminar_Directorios_Versiones_Ant()
        RALVOTIA.Conex.IdVersion = Version
        Assert.True(Directory.Exists("C:\SOLDANEX\/RALVOTIA_V_1.0.10"))
        Assert.False(Directory.Exists("C:\SOLDANEX\/RALVOTIA_V_1.0.9"))
        Assert.Equal("", TextoMensajes())
    End Sub
End Class
