Imports Newtonsoft.Json.Linq

''' <summary>
''' Issue 9: the invoice monitors (Form10, Form15) list by themselves, print with the station's
''' assignment and send to the customer by e-mail (stubs/smtp) and WhatsApp (stubs/whatsapp).
''' </summary>
Public Class MonitoresTests
    Implements IClassFixture(Of EntornoMonitores)

    ''' <summary>Inserts a sales document of today, numbered N, for the customer and station given.</summary>
    Private Shared Sub Factura(N As String, CodClie As String, CodEsta As String)
        Sql(RALVOTIA.Conex.ConxSQL, "INSERT INTO SAFACT (TipoFac, NumeroD, CodClie, Descrip, FechaE, CodEsta, MtoTotal) SELECT 'A', @N, @C, Descrip, GETDATE(), @E, 118 FROM SACLIE WHERE CodClie=@C",
            "@N", N, "@C", CodClie, "@E", CodEsta)
    End Sub

    Private Shared Function Lista(F As RALVOTIA.Form10) As List(Of String)
        Return F.MultiData.Rows.Cast(Of DataGridViewRow).Select(Function(R) CStr(R.Cells("NumeroD").Value)).ToList()
    End Function

    ''' <summary>Opens Form10 (or the form given) on the document numbered N.</summary>
    Private Shared Function Monitor(N As String, Optional F As RALVOTIA.Form10 = Nothing) As RALVOTIA.Form10
        NuevoDirectorio() : VigilarMensajes()
        F = If(F, New RALVOTIA.Form10) : F.Show() : Esperar(100)
        RALVOTIA.PosicionarFilaDG_1("NumeroD", N, F.MultiData)
        Return F
    End Function

    <Fact>
    Public Sub Form10SeActualizaSolo()
        Using F = Monitor("")
            Factura("E310000000101", "C001", "CAJA02")
            Sql(RALVOTIA.Conex.ConxSQL, "INSERT INTO SACOMP (TipoCom, NumeroD, CodProv, Descrip, FechaE, CodEsta) VALUES ('H', 'E410000000101', 'P001', 'PROVEEDOR UNO', GETDATE(), 'CAJA01')")
            For i = 1 To 50
                If Lista(F).Contains("E410000000101") AndAlso Lista(F).Contains("E310000000101") Then Exit For
                Esperar(100)
            Next
            Assert.Contains("E410000000101", Lista(F))
            ' A status written as Form6 and the service write it shows too.
            RALVOTIA.SAINT_CONSOLIDADO.ModificarFacturaProcesada("", "1", "Aceptado", "", "", "E310000000101", "A", "C001")
            Dim Estado = Function() Convert.ToString(F.MultiData.Rows.Cast(Of DataGridViewRow).Single(Function(R) CStr(R.Cells("NumeroD").Value) = "E310000000101").Cells("StatusNCF").Value)
            For i = 1 To 50
                If Estado() = "Aceptado" Then Exit For
                Esperar(100)
            Next
            Assert.Equal("Aceptado", Estado())
        End Using
        Assert.Equal("", TextoMensajes())
    End Sub

    <Fact>
    Public Sub Form15ListaSoloLosDocumentosDeSuEstacion()
        Factura("E310000000201", "C001", "CAJA01") : Factura("E310000000202", "C001", "CAJA02")
        Using F = Monitor("", New RALVOTIA.Form15)
            Assert.Contains("E310000000201", Lista(F))
            Assert.DoesNotContain("E310000000202", Lista(F))
            Assert.All(F.MultiData.Rows.Cast(Of DataGridViewRow), Sub(R) Assert.Equal("CAJA01", R.Cells("CodEsta").Value))
        End Using
    End Sub

    <Fact>
    Public Sub Form10ImprimeConLaAsignacionDeLaEstacion()
        Factura("E310000000301", "C001", "CAJA02")
        Using F = Monitor("E310000000301")
            F.Button1.PerformClick()
        End Using
        Dim Linea = File.ReadAllLines("PrnReports.log").Single()
        Assert.Contains(vbTab & "Printer" & vbTab & "tipo=0" & vbTab & "reporte=Factura e-CF" & vbTab & "impresora=Impresora Caja" & vbTab & "copias=2" & vbTab &
                        "campos=NumeroD,TipoFac" & vbTab & "valores='E310000000301','A'", Linea)
        Assert.Equal("", TextoMensajes())
    End Sub

    <Fact>
    Public Sub Form10EnviaElPdfPorCorreo()
        Factura("E310000000401", "C001", "CAJA01")
        Using F = Monitor("E310000000401")
            Assert.Equal("cliente@correo.do", F.TextBox4.Text)
            F.Button2.PerformClick()
        End Using
        Assert.Equal("RALVOTIA: Correo enviado satisfactoriamente", TextoMensajes())
        Dim Dir = EntornoMonitores.Servidores
        Dim Ultimo = File.ReadAllLines(Path.Combine(Dir, "mails.log")).Last().Split(vbTab(0))
        Assert.Equal({"ventas@empresa.do", "cliente@correo.do"}, Ultimo.Skip(1))
        Dim Correo = File.ReadAllText(Path.Combine(Dir, Ultimo(0)))
        Assert.Contains("Subject: Empresa de Prueba - Documento E310000000401", Correo)
        Assert.Contains("E310000000401.pdf""", Correo)
        ' The attachment is base64: "%PDF-1.4" starts it.
        Assert.Contains("JVBERi0xLjQ", Correo)
    End Sub

    <Fact>
    Public Sub Form10EnviaPorWhatsAppYLoRegistra()
        Factura("E310000000501", "C001", "CAJA01")
        Using F = Monitor("E310000000501")
            F.Button3.PerformClick()
        End Using
        Assert.Equal("RALVOTIA: Mensaje WhatsApp enviado satisfactoriamente", TextoMensajes())
        Dim Msg = JObject.Parse(File.ReadAllLines(Path.Combine(EntornoMonitores.Servidores, "messages.log")).Last())
        Assert.Equal({"8095551234", "factura_pdf"}, {CStr(Msg("to")), CStr(Msg("template"))})
        Assert.Equal({"Empresa de Prueba", "CLIENTE UNO"}, Msg("parameters").Select(Function(p) CStr(p)))
        Assert.StartsWith("%PDF-1.4", File.ReadAllText(Msg("file")))
        Assert.Equal("CAJA01|E310000000501|A|8095551234|C001|SAFACT", EntornoMonitores.Valor(
            "SELECT CONCAT(CodEsta, '|', NumeroD, '|', TipoDoc, '|', EnvPhone, '|', EnvCodig, '|', EnvTabla) FROM RalvotiaEnviWhatsApp WHERE NumeroD='E310000000501'"))
    End Sub

    <Fact>
    Public Sub Form10CorrigeElCorreoDelCliente()
        Factura("E310000000601", "C002", "CAJA01")
        Using F = Monitor("E310000000601")
            Assert.Equal("", F.TextBox4.Text)
            F.TextBox4.Text = "nuevo@correo.do"
            F.Button5.PerformClick()
        End Using
        Assert.Equal("RALVOTIA: Cliente CLIENTE DOS actualizado con éxito", TextoMensajes())
        Assert.Equal("nuevo@correo.do", EntornoMonitores.Valor("SELECT Email FROM SACLIE WHERE CodClie='C002'"))
    End Sub

    <Fact>
    Public Sub Form10NoImprimeNiEnviaSinAsignacionDelPrefijo()
        Sql(RALVOTIA.Conex.ConxSQL, "INSERT INTO SAFACT (TipoFac, NumeroD, CodClie, Descrip, FechaE, CodEsta) VALUES ('A', 'E320000000701', 'C001', 'CLIENTE UNO', GETDATE(), 'CAJA01')")
        Using F = Monitor("E320000000701")
            F.Button1.PerformClick() : F.Button2.PerformClick()
        End Using
        Assert.Equal("Error al imprimir documento: La estación CAJA01 no tiene impresión asignada para E32 ! ! !" & vbLf &
                     "Error al enviar correo: El servidor de impresión no permite este envío de E32 en la estación CAJA01 ! ! !", TextoMensajes())
        Assert.False(File.Exists("PrnReports.log"))
    End Sub
End Class

''' <summary>
''' For the class: a company installed from Form2 (station CAJA01) with two customers, the print
''' server's assignment of E31 for CAJA01 (report, printer, copies, e-mail and WhatsApp allowed),
''' the company's SMTP account on stubs/smtp (127.0.0.1:8026) and the WhatsApp configuration on
''' stubs/whatsapp (127.0.0.1:8082); both servers keep what they get in Servidores.
''' </summary>
Public Class EntornoMonitores
    Implements IDisposable
    Public Shared Servidores As String = Path.Combine(Path.GetTempPath(), "ralvotia_servidores_" & Guid.NewGuid().ToString("N"))
    Private Procesos As New List(Of Process)

    Public Sub New()
        Directory.CreateDirectory(Servidores)
        Procesos.Add(IniciarServidor("stubs/smtp/smtp.py --port 8026 --user ventas@empresa.do --password Clave.Correo --dir """ & Servidores & """", 8026))
        Procesos.Add(IniciarServidor("stubs/whatsapp/whatsapp.py --token EAAtoken --phone 1234567890 --template factura_pdf --dir """ & Servidores & """", 8082))
        RALVOTIA.My.MySettings.Default("ApiWhatsApp") = "http://127.0.0.1:8082/v21.0/"
        Dim Cadena = Instalar("MON")
        Sql(Cadena, "UPDATE SACONF SET Descrip = 'Empresa de Prueba';
INSERT INTO SACLIE (CodClie, Descrip, ID3, Telef, Email, Activo) VALUES ('C001', 'CLIENTE UNO', '101000001', '(809) 555-1234', 'cliente@correo.do', 1), ('C002', 'CLIENTE DOS', '101000002', '', '', 1);
INSERT INTO SSFMTS (FmtNro, FmtTit, FmtNme) VALUES (101, 'Factura', 'Factura e-CF')")
        Dim Asignacion As New DataTable
        For Each Col In {"CodEsta", "Prefix", "Printer", "Reporte", "Copias", "EnvEmail", "EnvWhatsApp"} : Asignacion.Columns.Add(Col) : Next
        Asignacion.Rows.Add("CAJA01", "E31", "Impresora Caja", "0", "2", "1", "1")
        Assert.Equal("", RALVOTIA.ReportPrintServer.GuardarConfEstaciones(Asignacion, New Panel, New ProgressBar, New Label, New Label, New Label, New Button))
        Assert.Equal("", RALVOTIA.ReportPrintServer.ModificarConfPrintServer("CAJA01", 1, "00000"))
        RALVOTIA.Email_Installer.ModificarEmailSaint("127.0.0.1", "8026", "ventas@empresa.do", RALVOTIA.Encriptacion.EncTo64("Clave.Correo"), "Empresa de Prueba")
        Assert.Equal("", RALVOTIA.WhatsApp.Modificar_Conf_WhatsApp("1234567890", "EAAtoken", "factura_pdf", "1", "0", "6", "0", "0", 1))
    End Sub

    Public Shared Function Valor(Texto As String) As String
        Return EntornoECF.Valor(Texto)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each P In Procesos.Where(Function(x) x IsNot Nothing AndAlso Not x.HasExited)
            P.Kill() : P.WaitForExit()
        Next
    End Sub
End Class
