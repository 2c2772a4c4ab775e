Imports System.Reflection

''' <summary>
''' The updater's Form1: a newer version folder on the FTP server (pyftpdlib), none newer, and the
''' installer download (http.server). The servers run on 127.0.0.1 and stop after each test.
''' </summary>
Public Class ActualizadorTests
    Implements IDisposable

    Private Servidores As New List(Of Process)

    Private Sub Servidor(Puerto As Integer, Args As String)
        Dim P = Process.Start(New ProcessStartInfo("/usr/bin/python3", Args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        P.BeginOutputReadLine()
        P.BeginErrorReadLine()
        Servidores.Add(P)
        For i = 1 To 100
            Try
                Dim C As New Net.Sockets.TcpClient("127.0.0.1", Puerto)
                C.Close()
                Exit Sub
            Catch
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each P In Servidores
            P.Kill()
            P.WaitForExit()
        Next
    End Sub

    ''' <summary>FTP folder RALVOTIA/VersionFTP, local folder SOLDANEX/RALVOTIA_V_100, settings pointed here.</summary>
    Private Function Preparar(VersionFTP As String) As Actualizador.Form1
        Dim Dir = NuevoDirectorio()
        VigilarMensajes()
        Directory.CreateDirectory("ftp/RALVOTIA/" & VersionFTP)
        Directory.CreateDirectory("SOLDANEX/RALVOTIA_V_100")
        Dim Clave = Guid.NewGuid().ToString("N")
        With Actualizador.My.MySettings.Default
            .Item("Ruta_APP") = "SOLDANEX/"
            .Item("Servidor") = "ftp://127.0.0.1:2121/RALVOTIA/"
            .Item("Usuario") = "prueba"
            .Item("Password") = Clave
            .Item("UrlConexion") = "http://127.0.0.1:8085/"
        End With
        Servidor(2121, $"-m pyftpdlib -i 127.0.0.1 -p 2121 -u prueba -P {Clave} -d {Dir}/ftp")
        Servidor(8085, $"-m http.server 8085 -b 127.0.0.1 -d {Dir}")
        Return New Actualizador.Form1
    End Function

    Private Sub Clic(F As Form, Etiqueta As Label)
        F.Show()
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Etiqueta, {EventArgs.Empty})
    End Sub

    Private Sub ClicActualizar(F As Actualizador.Form1)
        Clic(F, F.Label1)
        Dim Fin = Date.Now.AddSeconds(30)
        Do
            Esperar(100)
        Loop While F.BackgroundWorker1.IsBusy AndAlso Date.Now < Fin
    End Sub

    <Fact>
    Public Sub DescargaLaVersionMayorDelFTP()
        Dim F = Preparar("RALVOTIA_V_101")
        File.WriteAllText("ftp/RALVOTIA/RALVOTIA_V_101/RALVOTIA.exe", "nueva")
        File.WriteAllText("ftp/RALVOTIA/RALVOTIA_V_101/Datos.txt", "del servidor")
        File.WriteAllText("SOLDANEX/RALVOTIA_V_100/Datos.txt", "local")
        Respuesta = DialogResult.Yes
        Dim FueraDelHilo As Boolean
        AddHandler F.Texto2.TextChanged, Sub() FueraDelHilo = FueraDelHilo Or F.Texto2.InvokeRequired
        ClicActualizar(F)
        Assert.False(FueraDelHilo)
        Assert.Contains("Existe una actualización de RALVOTIA V_101", TextoMensajes())
        Assert.Equal("nueva", File.ReadAllText("SOLDANEX/RALVOTIA_V_101/RALVOTIA.exe"))
        Assert.Equal("local", File.ReadAllText("SOLDANEX/RALVOTIA_V_101/Datos.txt"))
        Assert.Contains("Descarga completada", File.ReadAllText("SOLDANEX/RALVOTIA_V_101/LogAactualizacion.txt"))
    End Sub

    <Fact>
    Public Sub UnaDescargaFallidaSeMuestra()
        Dim F = Preparar("RALVOTIA_V_101")
        Directory.CreateDirectory("ftp/RALVOTIA/RALVOTIA_V_101/Reportes")
        Respuesta = DialogResult.Yes
        ClicActualizar(F)
        Assert.True(F.Panel1.Visible)
        Assert.StartsWith("Error descargando archivos", F.Texto2.Text)
        F.Close()
    End Sub

    <Fact>
    Public Sub SinVersionMayorLoInforma()
        Dim F = Preparar("RALVOTIA_V_100")
        ClicActualizar(F)
        Assert.Contains("No hay actualizaciones disponibles en este momento!!!", TextoMensajes())
        Assert.False(Directory.Exists("SOLDANEX/RALVOTIA_V_101"))
        F.Close()
    End Sub

    <Fact>
    Public Sub DescargaElInstalador()
        Dim Dir = NuevoDirectorio()
        Directory.CreateDirectory("web")
        Dim Datos(300000) As Byte
        Call New Random(7).NextBytes(Datos)
        File.WriteAllBytes("web/Installer_RALVOTIA.msi", Datos)
        Actualizador.My.MySettings.Default("UrlInstalador") = "http://127.0.0.1:8084/Installer_RALVOTIA.msi"
        Servidor(8084, $"-m http.server 8084 -b 127.0.0.1 -d {Dir}/web")
        Dim F As New Actualizador.Form1
        ' The user picks the working folder in the save dialog and accepts the proposed file name.
        F.SaveFileDialog1.InitialDirectory = Dir
        Dim Dialogo = CType(GetType(CommonDialog).GetField("form", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(F.SaveFileDialog1), Form)
        Dim Reloj As New Timer With {.Interval = 200}
        AddHandler Reloj.Tick, Sub() If Dialogo.Visible Then Reloj.Stop() : CType(Dialogo.AcceptButton, Button).PerformClick()
        Reloj.Start()
        Clic(F, F.Label2)
        Dim Fin = Date.Now.AddSeconds(20)
        Do While F.Texto2.Text <> "Descarga completada" AndAlso Date.Now < Fin
            Esperar(100)
        Loop
        Assert.Equal("Descarga completada", F.Texto2.Text)
        Assert.Equal(Datos, File.ReadAllBytes("Installer_RALVOTIA.msi"))
        F.Close()
    End Sub
End Class
