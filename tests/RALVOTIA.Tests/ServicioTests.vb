Imports System.Text.RegularExpressions

''' <summary>
''' Issue 6: the e-NCF service (Service_RALVOTIA) against stubs/efactura, and its control screen
''' Form9 driving it through stubs/cmd (on PATH from test.sh).
''' </summary>
Public Class ServicioTests
    Implements IClassFixture(Of EntornoServicio)

    <Fact>
    Public Sub ServicioEnviaYActualizaEstatus()
        NuevoDirectorio()
        VigilarMensajes()
        EntornoECF.ConfigurarProveedor()
        EntornoECF.Valor("INSERT INTO SACLIE(CodClie, Descrip, ID3, TipoCli) VALUES('C001', 'CLIENTE MAYORISTA SA', '101000002', 0)
INSERT INTO SAFACT(TipoFac, NumeroD, CodClie, Descrip, FechaE, FechaV, Monto, TGravable, MtoTax, MtoTotal, Contado, CancelE) VALUES
 ('A', 'E310000000021', 'C001', 'CLIENTE MAYORISTA SA', GETDATE(), GETDATE() + 30, 100, 100, 18, 118, 118, 118)
INSERT INTO SAITEMFAC(TipoFac, NumeroD, NroLinea, CodItem, Descrip1, Cantidad, Precio, MtoTax, TotalItem) VALUES ('A', 'E310000000021', 1, 'P001', 'PRODUCTO', 1, 100, 18, 100)
INSERT INTO SATAXITF(TipoFac, NumeroD, NroLinea, CodItem, CodTaxs, TGravable, Monto, MtoTax) VALUES ('A', 'E310000000021', 1, 'P001', 'ITBIS', 100, 18, 18)
INSERT INTO SATAXVTA(TipoFac, NumeroD, CodTaxs, TGravable, Monto, MtoTax) VALUES ('A', 'E310000000021', 'ITBIS', 100, 18, 18)")
        EntornoServicio.EscribirUDL()
        Dim Estado = Function() EntornoECF.Valor("SELECT CONCAT(CodigoNCF, '|', CodSegNCF, '|', StatusNCF) FROM SAFACT WHERE NumeroD='E310000000021'")

        ' The service's own run stops at the licence check (logged in LogFact) and sends nothing.
        Assert.StartsWith("Error al Sincronizar factura", Service_RALVOTIA.JSON_FACTURA_SERV.SincronizarFact())
        Assert.Contains("Error verificando licencia", File.ReadAllText(Path.Combine(RALVOTIA.My.Application.Info.DirectoryPath, "LogFact", "ErrorLic.txt")))
        Assert.Equal("0||", Estado())

        Assert.Equal("", Service_RALVOTIA.JSON_FACTURA_SERV.EnviarFacturasPendientes())
        Dim CodSeg = EntornoECF.Valor("SELECT CodSegNCF FROM SAFACT WHERE NumeroD='E310000000021'")
        Assert.Equal(6, CodSeg.Length)
        Assert.Equal("0|" & CodSeg & "|Documento recibido", Estado())

        Using W As New Net.WebClient
            W.UploadString("http://127.0.0.1:8081/admin/Estado", "{""rnc"": ""130000001"", ""documento"": ""E310000000021"", ""codigo"": 1}")
        End Using
        ' The status answer carries an empty observaciones list.
        Assert.Equal("", Service_RALVOTIA.JSON_FACTURA_SERV.SincronizaEstatus_Fact())
        Assert.Equal("1|" & CodSeg & "|Aceptado", Estado())
        Assert.Equal("RALVOTIA: Configuración guardada", TextoMensajes())
    End Sub

    <Fact>
    Public Sub TotalesConDosImpuestosAdicionales()
        Dim Fact As New DataTable, Taxes As New DataTable
        For Each C In {"Fletes", "TGravable", "TExento", "MtoTax", "TOT_FACT", "Monto", "RetenIVA", "RetenISR", "PrefixNCF", "NumeroNCFM"} : Fact.Columns.Add(C) : Next
        For Each C In {"TGravable", "Monto", "ITBIS_NCF", "MTOIT_NCF", "CodTaxs"} : Taxes.Columns.Add(C) : Next
        Fact.Rows.Add(0, 100, 0, 0, 112, 100, 0, 0, "E31", "")
        Taxes.Rows.Add(100, 10, "OTROIM", "10", "001")
        Taxes.Rows.Add(100, 2, "OTROIM", "2", "002")
        Dim Totales = Service_RALVOTIA.JSON_FACTURA_SERV.MELNEREX_TotalFacFE(Fact, Taxes)
        Assert.Equal("12", CStr(Totales("montoImpuestoAdicional")))
        Assert.Equal({"001", "002"}, Totales("impuestosAdicionales").Select(Function(I) CStr(I("TipoImpuesto"))))
    End Sub

    <Fact>
    Public Sub ConexAppUdlInvalido()
        File.WriteAllLines(RALVOTIA.Conf_Servicio_RALVOTIA.RutaUDL, {"[oledb]", "Provider=SQLOLEDB.1;Data Source=127.0.0.1"})
        Assert.Equal("Error con archivo UDL . . ." & vbNewLine & "Archivo de Conexion no valido . . .", Service_RALVOTIA.SQL_Consultas.ValidarConex())
    End Sub

    <Fact>
    Public Sub Form9ValidaInstalaIniciaYDetieneElServicio()
        NuevoDirectorio()
        VigilarMensajes()
        EntornoServicio.EscribirUDL()
        ' The stand-in keeps the service's pid in RALVOTIA.lock of the working folder.
        Dim Activo = Function() File.Exists("RALVOTIA.lock") AndAlso File.Exists("/proc/" & File.ReadAllText("RALVOTIA.lock").Trim() & "/cmdline") AndAlso
                         File.ReadAllText("/proc/" & File.ReadAllText("RALVOTIA.lock").Trim() & "/cmdline").Contains("Service_RALVOTIA.exe")
        Dim F9 As New RALVOTIA.Form9
        F9.Show() : Esperar(100)
        F9.Button2.PerformClick()
        Assert.Equal("Conectado a: " & vbCrLf & "EMPRESA DE PRUEBA SRL", F9.Label1.Text)
        Try
            F9.Button3.PerformClick()
            Assert.True(Activo())
            F9.Button6.PerformClick()
            Assert.False(Activo())
            F9.Button5.PerformClick()
            Assert.True(Activo())
        Finally
            F9.Button4.PerformClick()
        End Try
        Assert.False(Activo())
        Assert.False(File.Exists("RALVOTIA.servicio"))
        Assert.Equal("", F9.Label3.Text)
        Assert.Equal("", TextoMensajes())
        F9.Dispose()
    End Sub
End Class

''' <summary>
''' EntornoECF (stubs/efactura, a company installed from Form2) with the service's provider settings
''' also pointing at the stand-in.
''' </summary>
Public Class EntornoServicio
    Inherits EntornoECF

    Public Sub New()
        For Each Api As String In {"Autenticacion", "Enviar", "Estatus", "Demo_Autenticacion", "Demo_Enviar", "Demo_Estatus"}
            Service_RALVOTIA.My.MySettings.Default("ApiMELNEREX_" & Api) = Regex.Replace(Service_RALVOTIA.My.MySettings.Default("ApiMELNEREX_" & Api), "^https://[^/]+", "http://127.0.0.1:8081")
        Next
    End Sub

    ''' <summary>
    ''' ConexApp.udl beside the programs as the service reads it: the test database's connection
    ''' string on the third line, after the 20-character provider part.
    ''' </summary>
    Public Shared Sub EscribirUDL()
        File.WriteAllLines(RALVOTIA.Conf_Servicio_RALVOTIA.RutaUDL, {"[oledb]", "; Everything after this line is an OLE DB initstring", "Provider=SQLOLEDB.1;" & RALVOTIA.Conex.ConxSQL}, Text.Encoding.Unicode)
    End Sub
End Class
