Imports System.Reflection
Imports Newtonsoft.Json.Linq

''' <summary>
''' Form16 (WhatsApp settings and test message, against stubs/whatsapp) and Form6's PDF button
''' (stubs/prnreports), on a fresh company database of the SQL Server stand-in.
''' </summary>
Public Class WhatsAppReportesTests

    ''' <summary>Creates an empty company database and points the program at it.</summary>
    Private Shared Sub NuevaEmpresa()
        RALVOTIA.Conex.ConxSQL = CrearEmpresa("PRN")
    End Sub

    ''' <summary>Starts stubs/whatsapp on 127.0.0.1:8082 (files in Dir) and points the ApiWhatsApp setting at it.</summary>
    Private Shared Function IniciarApiWhatsApp(Dir As String) As Process
        Dim Api = IniciarServidor("stubs/whatsapp/whatsapp.py --token EAAtoken --phone 1234567890 --template factura_pdf --dir """ & Dir & """", 8082)
        RALVOTIA.My.MySettings.Default("ApiWhatsApp") = "http://127.0.0.1:8082/v21.0/"
        Return Api
    End Function

    Private Shared Function AbrirForm16(Token As String) As RALVOTIA.Form16
        Dim F As New RALVOTIA.Form16
        F.Show()
        F.TextBox1.Text = "1234567890" : F.TextBox2.Text = Token : F.TextBox3.Text = "factura_pdf"
        F.ComboBox1.SelectedValue = "1" : F.ComboBox3.SelectedValue = "6"
        Return F
    End Function

    <Fact>
    Public Sub Form16GuardaYRecargaLaConfiguracion()
        NuevoDirectorio() : VigilarMensajes() : NuevaEmpresa()
        RALVOTIA.WhatsApp.CrearTabla_Conf_WhatsApp()
        Using F = AbrirForm16("EAAtoken")
            F.CheckBox1.Checked = True
            F.Button1.PerformClick()
        End Using
        Using F As New RALVOTIA.Form16
            F.Show()
            Assert.Equal({"1234567890", "EAAtoken", "factura_pdf", "1", "0", "6", "0", "0"},
                         {F.TextBox1.Text, F.TextBox2.Text, F.TextBox3.Text, F.ComboBox1.SelectedValue, F.ComboBox2.SelectedValue,
                          F.ComboBox3.SelectedValue, F.ComboBox4.SelectedValue, F.ComboBox5.SelectedValue})
            Assert.True(F.CheckBox1.Checked)
        End Using
        Assert.EndsWith("Configuración WhatsApp guardada satisfactoriamente", TextoMensajes())
    End Sub

    <Fact>
    Public Sub Form16EnviaElMensajeDePrueba()
        Dim Dir = NuevoDirectorio() : VigilarMensajes() : NuevaEmpresa()
        RALVOTIA.WhatsApp.CrearTabla_Conf_WhatsApp()
        Dim Api = IniciarApiWhatsApp(Dir)
        Try
            Using F = AbrirForm16("EAAtoken")
                F.TextBox4.Text = "(809) 555-12 34"
                F.Button2.PerformClick()
            End Using
        Finally
            Api?.Kill() : Api?.WaitForExit()
        End Try
        Assert.EndsWith("Mensaje de prueba enviado satisfactoriamente", TextoMensajes())
        Dim Msg = JObject.Parse(File.ReadAllLines(Path.Combine(Dir, "messages.log")).Single())
        Assert.Equal("8095551234", CStr(Msg("to")))
        Assert.Equal("factura_pdf", CStr(Msg("template")))
        Assert.Equal({"Empresa Nombre", "Cliente o Proveedor Nombre"}, Msg("parameters").Select(Function(p) CStr(p)))
        Assert.Equal("Info WhatsApp Business", CStr(Msg("filename")))
        Assert.Equal(File.ReadAllBytes(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Info WhatsApp Business.pdf")), File.ReadAllBytes(Msg("file")))
    End Sub

    <Fact>
    Public Sub Form16MuestraElErrorDeLaApiConTokenErrado()
        Dim Dir = NuevoDirectorio() : VigilarMensajes() : NuevaEmpresa()
        RALVOTIA.WhatsApp.CrearTabla_Conf_WhatsApp()
        Dim Api = IniciarApiWhatsApp(Dir)
        Try
            Using F = AbrirForm16("otro")
                F.TextBox4.Text = "8095551234"
                F.Button2.PerformClick()
            End Using
        Finally
            Api?.Kill() : Api?.WaitForExit()
        End Try
        Assert.Contains("Error al subir archivo a Whatsapp", TextoMensajes())
        Assert.Contains("Invalid OAuth access token", TextoMensajes())
        Assert.False(File.Exists(Path.Combine(Dir, "messages.log")))
    End Sub

    <Fact>
    Public Sub Form6GuardaElPdfConElReporteDeSSFMTS()
        Instalar("PRN")
        Dim Dir = Environment.CurrentDirectory
        Sql(RALVOTIA.Conex.ConxSQL, "INSERT INTO SSFMTS (FmtNro, FmtTit, FmtNme) VALUES (1, 'Factura', 'Factura e-CF Carta');
                INSERT INTO SAFACT (TipoFac, NumeroD, CodClie, Descrip, FechaE) VALUES ('A', 'E310000000007', 'C001', 'Cliente Uno', GETDATE())")
        RALVOTIA.My.MySettings.Default.VerSaint = "9000700"
        Dim Cultura = Threading.Thread.CurrentThread.CurrentCulture
        Dim F As New RALVOTIA.Form6
        F.Show()
        ' The save dialog is answered with its proposed name inside the test folder.
        Dim Reloj As New Timer With {.Interval = 200}
        AddHandler Reloj.Tick, Sub()
                                   Dim Campo = Function(N As String) GetType(FileDialog).GetField(N, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(F.SaveFileDialog1)
                                   Dim Nombre = CType(Campo("fileNameComboBox"), ComboBox)
                                   If Nombre Is Nothing OrElse Not Nombre.Visible Then Exit Sub
                                   Reloj.Stop()
                                   Nombre.Text = Path.Combine(Dir, Nombre.Text)
                                   CType(Campo("openSaveButton"), Button).PerformClick()
                               End Sub
        Reloj.Start()
        F.Button8.PerformClick()
        F.Dispose() : Threading.Thread.CurrentThread.CurrentCulture = Cultura
        Dim Pdf = File.ReadAllText(Path.Combine(Dir, "Factura e-CF Carta Nro E310000000007.pdf"))
        Assert.StartsWith("%PDF-1.4", Pdf)
        Assert.Contains("(Reporte: Factura e-CF Carta) Tj", Pdf)
        Assert.Contains("(NumeroD = E310000000007) Tj", Pdf)
        Assert.Contains("(CodClie = C001) Tj", Pdf)
        Assert.Contains("RALVOTIA: Documento Creado Satisfactoriamente", TextoMensajes())
    End Sub
End Class
