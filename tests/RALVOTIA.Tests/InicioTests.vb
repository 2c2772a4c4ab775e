''' <summary>The program's start and the saved connection profiles.</summary>
Public Class InicioTests

    Private Class AppPrueba
        Inherits RALVOTIA.My.MyApplication
        Public Splash As Form, Principal As Form, SplashVisto, SplashCerrado As Boolean

        Protected Overrides Sub OnCreateSplashScreen()
            MyBase.OnCreateSplashScreen()
            Splash = SplashScreen
            AddHandler Splash.Shown, Sub() SplashVisto = True
        End Sub

        Protected Overrides Sub OnCreateMainForm()
            MyBase.OnCreateMainForm()
            Principal = MainForm
            Dim Reloj As New Timer With {.Interval = 100}
            Dim Inicio = Date.Now
            AddHandler Reloj.Tick, Sub()
                                       SplashCerrado = SplashVisto AndAlso (Splash.IsDisposed OrElse Not Splash.Visible)
                                       If SplashCerrado OrElse Date.Now > Inicio.AddSeconds(10) Then Reloj.Stop() : MainForm.Close()
                                   End Sub
            AddHandler MainForm.Shown, Sub() Reloj.Start()
        End Sub
    End Class

    <Fact>
    Public Sub ArrancaConBienvenidaYLuegoForm1()
        NuevoDirectorio()
        VigilarMensajes()
        Dim App As New AppPrueba
        App.Run(New String() {})
        Assert.IsType(Of RALVOTIA.Bienvenida)(App.Splash)
        Assert.True(App.SplashCerrado)
        Assert.IsType(Of RALVOTIA.Form1)(App.Principal)
    End Sub

    <Fact>
    Public Sub Form3ListaSeleccionaYBorraPerfiles()
        NuevoDirectorio()
        VigilarMensajes()
        Dim F2 = RALVOTIA.My.MyProject.Forms.Form2
        F2.Show()
        F2.TextBox1.Text = "127.0.0.1"
        F2.TextBox2.Text = "EMPRESA"
        F2.TextBox3.Text = "sa"
        F2.TextBox4.Text = "clave"
        F2.TextBox5.Text = "Empresa de prueba"
        F2.TextBox7.Text = "CAJA01"
        RALVOTIA.Conex.CrearDirectorioConexiones()
        RALVOTIA.Conex.InsertarRegConex()
        Dim F3 As New RALVOTIA.Form3
        F3.Show()
        Esperar(200)
        Dim Filas = F3.Conexiones.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).ToList()
        Assert.Equal("", TextoMensajes())
        Assert.Single(Filas)
        Assert.Equal("Empresa de prueba", Filas(0).Cells("Descrip").Value)
        Assert.Equal("EMPRESA", Filas(0).Cells("DesBD").Value)
        Assert.Equal("1", Filas(0).Cells("Status").Value)
        F3.Button3.PerformClick()
        Assert.Equal("sa", F2.TextBox3.Text)
        Assert.Equal("clave", F2.TextBox4.Text)
        ' The delete asks first; the watcher's answer is not Yes, so the profile stays.
        F3 = New RALVOTIA.Form3
        F3.Show()
        F3.Button1.PerformClick()
        Assert.Single(RALVOTIA.Conex.MostrarConexionesAPP().Rows)
        F3.Close()
        F2.TextBox2.Text = "OTRA"
        RALVOTIA.Conex.InsertarRegConex()
        RALVOTIA.Conex.BorrarConexion(F2.CadenaConex())
        Dim Quedan = RALVOTIA.Conex.MostrarConexionesAPP()
        Assert.Single(Quedan.Rows)
        Assert.Equal("EMPRESA", Quedan.Rows(0)("DesBD"))
        ' Deleting the last profile leaves none.
        F2.TextBox2.Text = "EMPRESA"
        RALVOTIA.Conex.BorrarConexion(F2.CadenaConex())
        Assert.Empty(RALVOTIA.Conex.MostrarConexionesAPP().Rows)
    End Sub
End Class
