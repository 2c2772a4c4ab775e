''' <summary>Issue 7: Form11 (print server) saves a workstation's printers and the view resolves them.</summary>
Public Class PrintServerTests

    ''' <summary>Installs a company with a format for E31 and a report item, opens Form11 and saves with the active flag given.</summary>
    Private Shared Function GuardarForm11(Activo As Boolean) As String
        Dim Cadena = Instalar("PSV")
        Sql(Cadena, "INSERT INTO SSFMTS (FmtNro, FmtTit, FmtNme) VALUES (101, 'Factura', 'Factura e-CF Carta');
INSERT INTO SFTFLD (folderid, foldername) VALUES (1, 'Ventas');
INSERT INTO SFTITM (itemid, folderid, itemname) VALUES (7, 1, 'Nota de debito Ticket')")
        Using F As New RALVOTIA.Form11
            F.Show()
            Esperar(100)
            F.CheckBox1.Checked = Activo
            ' E31 keeps the prefix's format with two copies; E33 takes the report item and mail, both on a typed printer.
            F.ComboBox3.Text = "HP_Caja"
            F.DataGridView1.CurrentCell = F.DataGridView1.Rows(0).Cells("Printer")
            F.Button2.PerformClick()
            F.DataGridView1.CurrentCell = F.DataGridView1.Rows(2).Cells("Printer")
            F.ComboBox4.SelectedValue = "7" : F.CheckBox2.Checked = True
            F.Button2.PerformClick()
            F.DataGridView1.Rows(0).Cells("Copias").Value = "2"
            F.Button1.PerformClick()
        End Using
        Return Cadena
    End Function

    <Fact>
    Public Sub Form11GuardaLasImpresorasDeLaEstacion()
        GuardarForm11(True)
        Assert.EndsWith("Configuración de impresoras guardada satisfactoriamente", TextoMensajes())
        Dim DT = RALVOTIA.ReportPrintServer.MostrarReportesAsignados("00000", "CAJA01")
        Assert.Equal(8, DT.Rows.Count)
        Dim Fila = Function(P As String) DT.Select("Prefix='" & P & "'")(0)
        Assert.Equal({"HP_Caja", "Factura e-CF Carta", "2"}, {Fila("E31")("Printer"), Fila("E31")("Reporte"), Fila("E31")("Copias").ToString})
        Assert.Equal({"HP_Caja", "Nota de debito Ticket", "1"}, {Fila("E33")("Printer"), Fila("E33")("Reporte"), Fila("E33")("Copias").ToString})
        Assert.Equal({"", "Compra"}, {Fila("E41")("Printer"), Fila("E41")("Reporte")})
        ' A refused save (copies left empty, the flag cleared) keeps what was saved before, GENERAL included.
        VigilarMensajes()
        Using F As New RALVOTIA.Form11
            F.Show() : Esperar(100)
            F.CheckBox1.Checked = False
            F.DataGridView1.Rows(2).Cells("Copias").Value = DBNull.Value
            F.Button1.PerformClick()
        End Using
        Assert.Equal("Error al guardar servidor de impresoras: Input string was not in a correct format.", TextoMensajes())
        DT = RALVOTIA.ReportPrintServer.MostrarReportesAsignados("00000", "CAJA01")
        Assert.Equal({"HP_Caja", "Factura e-CF Carta", "2"}, {Fila("E31")("Printer"), Fila("E31")("Reporte"), Fila("E31")("Copias").ToString})
        Assert.Equal("Nota de debito Ticket", Fila("E33")("Reporte"))
    End Sub

    <Fact>
    Public Sub ConfiguracionInactivaNoDevuelveReportes()
        Dim Cadena = GuardarForm11(False)
        Assert.Equal(8, Sql(Cadena, "SELECT * FROM RalvotiaPrintServer WHERE CodEsta='CAJA01'").Rows.Count)
        Assert.Equal(0, RALVOTIA.ReportPrintServer.MostrarReportesAsignados("00000", "CAJA01").Rows.Count)
    End Sub
End Class
