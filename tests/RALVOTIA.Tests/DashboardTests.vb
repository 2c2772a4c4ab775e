''' <summary>Issue 15: after login with EsCaja = 0, Form5 embeds the dashboard (Form14) with its counters and charts.</summary>
Public Class DashboardTests

    <Fact>
    Public Sub Form5MuestraElDashboardConLosDatosDeLaSemana()
        Dim Cadena = Instalar("DASH")
        ' Today: accepted and not synchronized; two days ago: conditional; five days ago: a rejected purchase; nine days ago: outside the week.
        Sql(Cadena, "INSERT INTO SAFACT (TipoFac, NumeroD, CodClie, FechaE, MtoTotal, CodigoNCF, CodSegNCF) VALUES
 ('A', 'E310000000001', 'C1', GETDATE(), 118, 1, 'ABC123'), ('A', 'E320000000002', 'C1', GETDATE(), 118, 0, ''),
 ('A', 'E310000000003', 'C1', DATEADD(DAY, -2, GETDATE()), 118, 4, 'DEF456'), ('A', 'E310000000005', 'C1', DATEADD(DAY, -9, GETDATE()), 118, 1, 'GHI789');
INSERT INTO SACOMP (TipoCom, NumeroD, CodProv, FechaE, MtoTotal, CodigoNCF) VALUES ('H', 'E410000000004', 'P1', DATEADD(DAY, -5, GETDATE()), 118, 2)")
        RALVOTIA.My.MySettings.Default.EsCaja = 0
        Dim F1 = RALVOTIA.My.MyProject.Forms.Form1
        F1.TextBox1.Text = "SOLDANEX" : F1.TextBox2.Text = "Ralvotia.2026"
        F1.Button1.PerformClick()
        Dim F5 = RALVOTIA.My.MyProject.Forms.Form5
        Dim F14 = TryCast(F5.PanelForm.Tag, RALVOTIA.Form14)
        Assert.NotNull(F14)
        Assert.True(F5.Button3.Visible And Not F5.Button2.Visible)
        Dim Puntos = Function(C As DataVisualization.Charting.Chart, S As String) C.Series(S).Points.Select(Function(P) P.AxisLabel & "=" & P.YValues(0)).ToArray()
        ' The dashboard loads on a worker: waits until the week's count shows and both charts are filled.
        Dim EsperarCarga = Sub(Facturas As Integer)
                               For i = 1 To 100
                                   If F14.Label10.Text.StartsWith(Facturas & " ") AndAlso F14.Chart2.Series("Facturado").Points.Count = 7 Then Exit For
                                   Esperar(100)
                               Next
                           End Sub
        EsperarCarga(4)
        Assert.Equal("4 Facturas en la Ultima Semana", F14.Label10.Text)
        Assert.Equal({"0-PROCESADO=0", "1-ACEPTADO=1", "0-EN ESPERA=0", "1-RECHAZADO=1", "0-PENDIENTE=0", "1-CONDICIONAL=1", "0-ANULADA=0", "1-NO SINCRONIZADA=1", "0-SIN RESPUESTA=0"},
                     Puntos(F14.Chart1, "Ventas"))
        Dim Dias = Enumerable.Range(0, 7).Select(Function(d) Now.AddDays(d - 6).ToString("dddd", New Globalization.CultureInfo("es-ES"))).ToArray()
        Assert.Equal(Dias.Zip({0, 1, 0, 0, 1, 0, 2}, Function(D, N) D & "=" & N), Puntos(F14.Chart2, "Facturado"))
        Assert.Equal(Dias.Zip({0, 0, 0, 0, 1, 0, 1}, Function(D, N) D & "=" & N), Puntos(F14.Chart2, "Procesadas"))
        Assert.Equal(50, F14.ProgresVenta.Value)
        ' The refresh button reloads after a new invoice.
        Sql(Cadena, "INSERT INTO SAFACT (TipoFac, NumeroD, CodClie, FechaE, MtoTotal, CodigoNCF, CodSegNCF) VALUES ('A', 'E310000000006', 'C1', GETDATE(), 118, 1, 'JKL012')")
        F14.Button2.PerformClick()
        EsperarCarga(5)
        Assert.Equal("5 Facturas en la Ultima Semana", F14.Label10.Text)
        Assert.Equal(Dias(6) & "=3", Puntos(F14.Chart2, "Facturado").Last())
        Assert.Contains("2-ACEPTADO=2", Puntos(F14.Chart1, "Ventas"))
        F5.Dispose()
    End Sub
End Class
