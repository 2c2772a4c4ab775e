''' <summary>The licence screen (the licence server refuses here) and Help's cleanup.</summary>
Public Class LicenciaTests

    <Fact>
    Public Sub ValidarRechazaYNoEscribeRegistro()
        Dim Cadena = Instalar("LIC1")
        Dim F4 = RALVOTIA.My.MyProject.Forms.Form4
        F4.Show()
        Esperar(200)
        F4.Button1.PerformClick()
        Assert.StartsWith("Error al consultar licencia ! ! !", F4.RichTextBox2.Text)
        Assert.Equal("Sin registro local de licencia", F4.RichTextBox1.Text)
        Assert.Equal(0, Sql(Cadena, "SELECT * FROM RALVOTIA.dbo.RalvotiaCNX WHERE CNX = @C", "@C", RALVOTIA.My.MySettings.Default.LicenSaintClient).Rows.Count)
    End Sub

    <Fact>
    Public Sub LimpiezaMuestraLosMensajesDelProcedimiento()
        Instalar("LIMP1")
        RALVOTIA.SAINT_CONSOLIDADO.LimpiarRecursosSqlTableDependency()
        Esperar(300)
        Assert.Contains("completada para tabla: SAFACT", TextoMensajes())
        Assert.Contains("completada para tabla: SACOMP", TextoMensajes())
    End Sub
End Class
