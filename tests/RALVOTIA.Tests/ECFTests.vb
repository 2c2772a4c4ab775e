Imports System.Text.RegularExpressions

''' <summary>Issue 5: the e-CF provider's configuration (Form7) and documents, against stubs/efactura.</summary>
Public Class ECFTests
    Implements IClassFixture(Of EntornoECF)

    <Fact>
    Public Sub Form7GuardaYRecargaLaConfiguracion()
        NuevoDirectorio()
        VigilarMensajes()
        Dim F7 As New RALVOTIA.Form7
        F7.Show() : Esperar(100)
        F7.TextBox1.Text = "130000001" : F7.TextBox2.Text = "empresa.prueba" : F7.TextBox3.Text = "Clave.2026"
        F7.TextBox4.Text = "EMPRESA DE PRUEBA SRL" : F7.TextBox7.Text = "Calle 1 No. 2"
        F7.ComboBox1.SelectedValue = "250000" : F7.ComboBox2.SelectedValue = "250102"
        F7.DateTimePicker1.Value = #1/15/2026# : F7.NumericUpDown1.Value = 18
        F7.ComboBox3.SelectedValue = "002" : F7.NumericUpDown4.Value = 3
        F7.CheckBox1.Checked = True : F7.NumericUpDown6.Value = 15
        F7.TextBox14.Text = "127.0.0.1" : F7.NumericUpDown5.Value = 8025 : F7.TextBox15.Text = "ventas@empresa.do" : F7.TextBox16.Text = "Clave.Correo"
        F7.Button5.PerformClick()
        F7.Dispose()

        Dim F As New RALVOTIA.Form7
        F.Show() : Esperar(100)
        Assert.Equal({"130000001", "empresa.prueba", "Clave.2026", "EMPRESA DE PRUEBA SRL", "Calle 1 No. 2", "250000", "250102", "15/01/2026"},
                     {F.TextBox1.Text, F.TextBox2.Text, F.TextBox3.Text, F.TextBox4.Text, F.TextBox7.Text, F.ComboBox1.SelectedValue, F.ComboBox2.SelectedValue, Format(F.DateTimePicker1.Value, "dd/MM/yyyy")})
        Assert.Equal({18D, 3D, 15D, 8025D}, {F.NumericUpDown1.Value, F.NumericUpDown4.Value, F.NumericUpDown6.Value, F.NumericUpDown5.Value})
        Assert.Equal({"002", "CDT", "ventas@empresa.do", "Clave.Correo"}, {F.TextBox12.Text, F.TextBox13.Text, F.TextBox15.Text, F.TextBox16.Text})
        Assert.True(F.CheckBox1.Checked)
        Assert.Equal("RALVOTIA: Configuración guardada", TextoMensajes())
        F.Dispose()
    End Sub

    <Fact>
    Public Sub Form7PruebaLasCredenciales()
        NuevoDirectorio()
        VigilarMensajes()
        Dim F7 As New RALVOTIA.Form7
        F7.Show() : Esperar(100)
        F7.TextBox1.Text = "130000001" : F7.TextBox2.Text = "empresa.prueba" : F7.TextBox3.Text = "Clave.2026"
        F7.Button1.PerformClick()
        Assert.Contains("Autenticación exitosa", F7.RichTextBox1.Text)
        Assert.NotEqual("", RALVOTIA.MELNEREX_JSON.MELNEREX_AUT_TOKN)
        F7.TextBox3.Text = "otra"
        F7.Button1.PerformClick()
        Assert.Contains("RNC, usuario o clave incorrectos", F7.RichTextBox1.Text)
        Assert.DoesNotContain("exitosa", F7.RichTextBox1.Text)
        Assert.Equal("", RALVOTIA.MELNEREX_JSON.MELNEREX_AUT_TOKN)
        Assert.Equal("", TextoMensajes())
        F7.Dispose()
        ' The token renewal with the refused account returns the refusal.
        RALVOTIA.MELNEREX_Config.Conf_RNCE = "130000001" : RALVOTIA.MELNEREX_Config.Conf_USER = "empresa.prueba"
        RALVOTIA.MELNEREX_Config.Conf_PASS = "otra" : RALVOTIA.MELNEREX_Config.Conf_DEMO = "1"
        Assert.Contains("RNC, usuario o clave incorrectos", RALVOTIA.MELNEREX_JSON.ActualizarToken())
    End Sub

    <Fact>
    Public Sub Form6EnviaConsultaYAnulaUnaE31()
        NuevoDirectorio()
        VigilarMensajes()
        EntornoECF.ConfigurarProveedor()
        ' E310000000002's customer has no RNC, and its header totals are still to be calculated.
        EntornoECF.Valor("INSERT INTO SACLIE(CodClie, Descrip, ID3, TipoCli) VALUES('C001', 'CLIENTE MAYORISTA SA', '101000002', 0), ('C002', 'CLIENTE SIN RNC', '', 0)
INSERT INTO SAFACT(TipoFac, NumeroD, CodClie, Descrip, FechaE, FechaV, Monto, TGravable, MtoTax, MtoTotal, Contado, CancelE) VALUES
 ('A', 'E310000000001', 'C001', 'CLIENTE MAYORISTA SA', GETDATE(), GETDATE() + 30, 100, 100, 18, 118, 118, 118),
 ('A', 'E310000000002', 'C002', 'CLIENTE SIN RNC', GETDATE(), GETDATE() + 30, 0, 0, 0, 0, 1, 1),
 ('A', '0E310000000007', 'C001', 'CLIENTE MAYORISTA SA', GETDATE(), GETDATE() + 30, 100, 100, 18, 118, 118, 118)
INSERT INTO SAITEMFAC(TipoFac, NumeroD, NroLinea, CodItem, Descrip1, Cantidad, Precio, MtoTax, TotalItem) VALUES
 ('A', 'E310000000001', 1, 'P001', 'PRODUCTO', 1, 100, 18, 100), ('A', 'E310000000002', 1, 'P001', 'PRODUCTO', 1, 100, 18, 100), ('A', '0E310000000007', 1, 'P001', 'PRODUCTO', 1, 100, 18, 100)
INSERT INTO SATAXITF(TipoFac, NumeroD, NroLinea, CodItem, CodTaxs, TGravable, Monto, MtoTax) VALUES
 ('A', 'E310000000001', 1, 'P001', 'ITBIS', 100, 18, 18), ('A', 'E310000000002', 1, 'P001', 'ITBIS', 100, 18, 18), ('A', '0E310000000007', 1, 'P001', 'ITBIS', 100, 18, 18)
INSERT INTO SATAXVTA(TipoFac, NumeroD, CodTaxs, TGravable, Monto, MtoTax) VALUES
 ('A', 'E310000000001', 'ITBIS', 100, 18, 18), ('A', 'E310000000002', 'ITBIS', 100, 18, 18), ('A', '0E310000000007', 'ITBIS', 100, 18, 18)")
        Dim Estado = Function(N As String) EntornoECF.Valor("SELECT CONCAT(CodigoNCF, '|', CodSegNCF, '|', StatusNCF) FROM SAFACT WHERE NumeroD='" & N & "'")
        Dim F6 As New RALVOTIA.Form6
        F6.Show() : Esperar(200)
        RALVOTIA.PosicionarFilaDG_1("NumeroD", "E310000000001", F6.MultiData)
        F6.Button1.PerformClick()
        Assert.Contains("""ncf"": ""E310000000001""", F6.RichTextBox1.Text)
        F6.Button2.PerformClick()
        Dim CodSeg As String = RALVOTIA.MELNEREX_JSON.MELNEREX_ENV_CSEG
        Assert.Equal(6, CodSeg.Length)
        Assert.Equal("0|" & CodSeg & "|Documento recibido", Estado("E310000000001"))
        F6.Button4.PerformClick()
        Assert.Equal("1|" & CodSeg & "|Aceptado", Estado("E310000000001"))
        F6.Button10.PerformClick()
        Assert.Equal("80||Secuencia Anulada", Estado("E310000000001"))
        Assert.Equal("RALVOTIA: Configuración guardada", TextoMensajes())
        ' An ERP number with characters before the e-NCF: the answer is recorded on the ERP number.
        RALVOTIA.PosicionarFilaDG_1("NumeroD", "0E310000000007", F6.MultiData)
        F6.Button1.PerformClick()
        Assert.Contains("""ncf"": ""E310000000007""", F6.RichTextBox1.Text)
        F6.Button2.PerformClick()
        Assert.Equal("0|" & RALVOTIA.MELNEREX_JSON.MELNEREX_ENV_CSEG & "|Documento recibido", Estado("0E310000000007"))

        RALVOTIA.PosicionarFilaDG_1("NumeroD", "E310000000002", F6.MultiData)
        F6.Button1.PerformClick() : F6.Button2.PerformClick()
        Assert.Contains("{""comprador.rnc"": [""El campo comprador.rnc es requerido""]}", TextoMensajes())
        Assert.Equal("0||", Estado("E310000000002"))
        Assert.Equal("", RALVOTIA.SAFACT1.RecalcularFactura("E310000000002", "A", 0))
        Assert.Equal("118.0000|118.0000", EntornoECF.Valor("SELECT CONCAT(MtoTotal, '|', Contado) FROM SAFACT WHERE NumeroD='E310000000002'"))

        Dim Cuentas = RALVOTIA.DASHBOARD.MostrarCantFact(Format(Now, "yyyyMMdd")).AsEnumerable().ToDictionary(Function(R) R("TipoDoc").ToString, Function(R) CInt(R("CantFact")))
        Assert.Equal({2, 0, 1, 1}, {Cuentas("FAC"), Cuentas("S1"), Cuentas("S80"), Cuentas("S98")})
        F6.Dispose()
    End Sub

    <Fact>
    Public Sub Form7DescargaYConsultaElRegistroDGII()
        NuevoDirectorio()
        VigilarMensajes()
        Dim Web = Path.Combine(Environment.CurrentDirectory, "web")
        Directory.CreateDirectory(Web)
        Using Z = IO.Compression.ZipFile.Open(Path.Combine(Web, "DGII_RNC.zip"), IO.Compression.ZipArchiveMode.Create)
            Using W As New StreamWriter(Z.CreateEntry("TMP/DGII_RNC.TXT").Open())
                W.WriteLine("131234567|EMPRESA LOCAL SRL|LOCAL|VENTA AL POR MENOR|||ACTIVO||01/02/2015|ACTIVO|NORMAL")
            End Using
        End Using
        Dim Servidor = IniciarServidor("-m http.server 8083 -b 127.0.0.1 -d " & Web, 8083)
        Try
            Dim F7 As New RALVOTIA.Form7
            F7.Show() : Esperar(100)
            F7.TextBox1.Text = "130000001" : F7.TextBox2.Text = "empresa.prueba" : F7.TextBox3.Text = "Clave.2026"
            F7.Button5.PerformClick()
            RALVOTIA.My.MySettings.Default("ApiDGII_DescargaRNC") = "http://127.0.0.1:8083/DGII_RNC.zip"
            F7.Button7.PerformClick()
            Assert.Contains("Tarea finalizada con éxito", F7.Label30.Text)
            ' Every progress line can be read in the label.
            Assert.InRange(TextRenderer.MeasureText(F7.Label30.Text, F7.Label30.Font, New Drawing.Size(F7.Label30.Width, 0), TextFormatFlags.WordBreak).Height, 1, F7.Label30.Height)
            F7.TextBox1.Text = "131-23456 7"
            F7.Button8.PerformClick()
            Assert.Equal({"131234567", "EMPRESA LOCAL SRL", "LOCAL", "VENTA AL POR MENOR"}, {F7.TextBox1.Text, F7.TextBox4.Text, F7.TextBox5.Text, F7.TextBox10.Text})
            F7.TextBox1.Text = "131999999"
            F7.Button8.PerformClick()
            Assert.Contains("No se encontraron datos registrados de este contribuyente", TextoMensajes())
            ' A page that is not a zip is refused; without the local file the provider answers.
            RALVOTIA.My.MySettings.Default("ApiDGII_DescargaRNC") = "http://127.0.0.1:8083/"
            F7.Button7.PerformClick()
            Assert.Contains("El servidor no devolvió un ZIP", F7.Label30.Text)
            File.Delete(RALVOTIA.ApiDGII.RutaArchRNC)
            F7.TextBox1.Text = "101000002"
            F7.Button8.PerformClick()
            Assert.Equal("CLIENTE MAYORISTA SA", F7.TextBox4.Text)
            Assert.Equal("Online", RALVOTIA.ApiDGII.API_RNC_DET.TIPO_CONS)
            F7.Dispose()
        Finally
            Servidor?.Kill()
        End Try
    End Sub
End Class

''' <summary>
''' For the class: stubs/efactura on 127.0.0.1:8081 (unless one already listens there), the
''' provider's settings pointing at it, and a fresh company database installed from Form2.
''' </summary>
Public Class EntornoECF
    Implements IDisposable
    Private Proceso As Process

    Public Sub New()
        ' The provider's URLs (settings ApiMELNEREX_*, live and Demo_) point at the stand-in.
        For Each Api As String In {"Autenticacion", "Enviar", "Estatus", "ConsultaRNC", "Anular", "Demo_Autenticacion", "Demo_Enviar", "Demo_Estatus", "Demo_ConsultaRNC", "Demo_Anular"}
            RALVOTIA.My.MySettings.Default("ApiMELNEREX_" & Api) = Regex.Replace(RALVOTIA.My.MySettings.Default("ApiMELNEREX_" & Api), "^https://[^/]+", "http://127.0.0.1:8081")
        Next
        Proceso = IniciarServidor("stubs/efactura/efactura.py", 8081)
        Dim Cadena = Instalar("ECF")
        Sql(Cadena, "UPDATE SACONF SET Descrip = 'EMPRESA DE PRUEBA SRL', RIF = '130000001'")
    End Sub

    ''' <summary>Saves the provider's account and the company in Form7, as the user does.</summary>
    Public Shared Sub ConfigurarProveedor()
        Dim F7 As New RALVOTIA.Form7
        F7.Show() : Esperar(100)
        F7.TextBox1.Text = "130000001" : F7.TextBox2.Text = "empresa.prueba" : F7.TextBox3.Text = "Clave.2026"
        F7.TextBox4.Text = "EMPRESA DE PRUEBA SRL" : F7.TextBox7.Text = "Calle 1 No. 2" : F7.NumericUpDown1.Value = 18
        F7.Button5.PerformClick() : F7.Dispose()
    End Sub

    ''' <summary>Runs T-SQL on the test database; returns the first value it selects, as text.</summary>
    Public Shared Function Valor(Texto As String) As String
        Dim DT = Sql(RALVOTIA.Conex.ConxSQL, Texto)
        Return If(DT.Rows.Count > 0, Convert.ToString(DT.Rows(0)(0)), "")
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Proceso IsNot Nothing AndAlso Not Proceso.HasExited Then Proceso.Kill() : Proceso.WaitForExit()
    End Sub
End Class
