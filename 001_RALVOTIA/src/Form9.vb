Public Class Form9

    Private Sub Form9_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CheckBox1.Checked = MELNEREX_Config.VerCampoRalvotiaConfigMELNEREX("ServAct") = "1"
        Conf_Servicio_RALVOTIA.Estadoserv(Label2)
    End Sub

    ''' <summary>
    ''' Creates ConexApp.udl beside the program and opens it with the system's handler, which fills
    ''' its connection string.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            Instalacion.CrearDirectorioConexService()
            Process.Start(My.Application.Info.DirectoryPath & "\ConexApp.udl")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al abrir archivo de conexión", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Conf_Servicio_RALVOTIA.ValidarConexService(Label1)
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Label3.Text = Conf_Servicio_RALVOTIA.InstalarServ()
        Conf_Servicio_RALVOTIA.Estadoserv(Label2)
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        Label3.Text = Conf_Servicio_RALVOTIA.DesinstalarServ()
        Conf_Servicio_RALVOTIA.Estadoserv(Label2)
    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        Label3.Text = Conf_Servicio_RALVOTIA.IniciarServ()
        Conf_Servicio_RALVOTIA.Estadoserv(Label2)
    End Sub

    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        Label3.Text = Conf_Servicio_RALVOTIA.DetenerServ()
        Conf_Servicio_RALVOTIA.Estadoserv(Label2)
    End Sub

    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click
        Conf_Servicio_RALVOTIA.Estadoserv(Label2)
    End Sub

    Private Sub CheckBox1_Click(sender As Object, e As EventArgs) Handles CheckBox1.Click
        Dim Resultado As String = SAINT_CONSOLIDADO.ModificarActServConf(If(CheckBox1.Checked, 1, 0))
        If Resultado <> "" Then MessageBox.Show(Resultado, "Error al activar sincronización", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    Private Sub Button8_Click(sender As Object, e As EventArgs) Handles Button8.Click
        Me.Close()
    End Sub
End Class
