' Runs the main menu window. On load it reads license day counters through CNX_TABLE, chooses the
' message and label to show, and uses Activar or Desactivar to decide whether the restricted menu
' items and Button3 are enabled. CargarIni then picks the start view from the EsCaja setting. Most
' menu handlers share one gate that allows only users whose CodNivl setting is 1; they then either
' open another form and hide this one, or open a dialog. A timer keeps the clock and date labels
' current, and closing this form closes Form1.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Net

Public Class Form5
    Private Sub Form5_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Spanish culture is set first so the long date shown by the timer follows es-ES.
        Application.CurrentCulture = New CultureInfo("es-ES")
        ServicePointManager.Expect100Continue = False
        Control.CheckForIllegalCrossThreadCalls = False
        Timer1.Start()

        '########################═ Cargando Licencia ═#######################
        Dim Link As String
        ' Link is read from the LicenSaintClient setting, passed to ConsultarCNX, and written back
        ' afterward, so the setting keeps whatever value Link holds after the call.
        Dim C As My.MySettings = My.Settings
        Link = C.LicenSaintClient
        CNX_TABLE.ConsultarCNX(Link)
        C.LicenSaintClient = Link
        '#####################################################################
        Dim Ndias As Integer = CNX_TABLE.CNX.DiasLicApp
        Dim Dias_Sin_Valid As Integer = CNX_TABLE.CNX.DiasSinVal
        Dim LicenSaint As Integer = CNX_TABLE.CNX.DiasLSaint
        Dim TipoLic As Integer = CInt(CNX_TABLE.CNX.TipoLic)

        ' The insert happens only when the unvalidated-day count equals exactly 30; values such as
        ' 29 or 31 skip it.
        If Dias_Sin_Valid = 30 Then
            CNX_TABLE.InsertarRegCNX()
        End If


        ' Checks run in order and the first match wins, so an expired app license disables the
        ' items regardless of the other counters.
        If Ndias <= 0 Then
            Desactivar()
            Label1.Text = "Licencia Vencida"
            MsgBox("Licencia RALVOTIA Vencida Llame a su representante Saint para su activación!!!", MsgBoxStyle.Critical)
        ElseIf Ndias <= 30 And Ndias >= 1 And TipoLic = 1 Then
            Label1.Text = "Licencia Activa"
            MsgBox("Su Licencia cuenta con " & Ndias & " dias para su vencimiento" & vbCr & "Llame a su representante Saint para su recarga!!!", MsgBoxStyle.Information)
        Else
            ' Reached by full licenses with more than 30 days left, or by any other license type
            ' with days left. Validation age is tested before the Saint license days.
            If Dias_Sin_Valid >= 60 Then
                Desactivar()
                Label1.Text = "Valide Licencia"
                MsgBox("Licencia con mas de 30 dias sin validar" & vbCr & "Presione Licenciamiento y valide", MsgBoxStyle.Information)
            ElseIf LicenSaint <= 0 Then
                Desactivar()
                Label1.Text = "Licencia Saint Vencida"
                MsgBox("Licencia Saint Vencida Llame a su representante Saint para su activación!!!", MsgBoxStyle.Critical)
            Else
                ' Example: Ndias 45, TipoLic 2, Dias_Sin_Valid 10 and LicenSaint 5 reach here,
                ' showing Licencia Demo 45 Días with the items enabled.
                If TipoLic = 1 Then
                    Label1.Text = "Licencia Activa " & Ndias & " Días"
                Else
                    Label1.Text = "Licencia Demo " & Ndias & " Días"
                End If
                Activar()
            End If
        End If

        ' Runs after the license decision, whichever branch was taken.
        CargarIni()

    End Sub

    Public Sub CargarIni()
        Try
            ' An EsCaja value of 0 embeds Form14 in the panel and offers Button3 (Form10). Any
            ' other value offers Button2 (Form15) and leaves the panel as it was.
            If My.MySettings.Default.EsCaja = 0 Then
                AbrirFormEnPanel(New Form14)
                Button2.Visible = False
                Button3.Visible = True
            Else
                Button2.Visible = True
                Button3.Visible = False
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub AbrirFormEnPanel(ByVal Formhijo As Object)
        'esta función nos servira para poder abrir formularios hijos dentro del panel Contenedor 
        If Me.PanelForm.Controls.Count > 0 Then
            ' Previously hosted forms are removed so only one child form sits in the panel at a
            ' time; controls that are not forms stay.
            For Each ctrl As Control In PanelForm.Controls
                If TypeOf ctrl Is Form Then
                    PanelForm.Controls.Remove(ctrl)
                End If
            Next
        End If
        Dim fh As Form
        'Se declara un tipo de formulario generico
        fh = TryCast(Formhijo, Form)
        ' A Form must stop being top level before it can be added as a child control. Dock Fill
        ' sizes it to the panel, and Tag keeps a reference to the current child.
        fh.TopLevel = False
        fh.Dock = DockStyle.Fill
        PanelForm.Controls.Add(fh)
        PanelForm.Tag = fh
        fh.Show()
    End Sub


    ''' <summary>
    ''' Activar and Desactivar toggle the same five items, Button3 included, so a Button3 made
    ''' visible by CargarIni can still be disabled by the license.
    ''' </summary>
    Public Sub Activar()
        FacturasToolStripMenuItem.Enabled = True
        ConexiónTheFactoryToolStripMenuItem.Enabled = True
        ServidorDeImpresorasToolStripMenuItem.Enabled = True
        ActualizarToolStripMenuItem.Enabled = True
        Button3.Enabled = True
    End Sub

    Public Sub Desactivar()
        FacturasToolStripMenuItem.Enabled = False
        ConexiónTheFactoryToolStripMenuItem.Enabled = False
        ServidorDeImpresorasToolStripMenuItem.Enabled = False
        ActualizarToolStripMenuItem.Enabled = False
        Button3.Enabled = False
    End Sub


    Private Sub Button1_Click_1(sender As Object, e As EventArgs) Handles Button1.Click
        Form1.Close()
    End Sub

    Private Sub Form5_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Form1.Close()
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' A new DateTimeFormatInfo is culture independent, so hh:mm tt yields AM/PM designators.
        ' es-ES is then restored so the long date comes out in Spanish.
        Application.CurrentCulture.DateTimeFormat = New DateTimeFormatInfo()
        Label3.Text = Format(Now, "hh:mm tt")
        Application.CurrentCulture = New CultureInfo("es-ES")
        Label4.Text = Now.ToLongDateString
    End Sub


    Private Sub FacturasToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles FacturasToolStripMenuItem.Click
        ' Only level 1 may continue. This same gate repeats in most menu handlers, but the
        ' Licencia item has no gate, so any user can reach Form4.
        If My.MySettings.Default.CodNivl <> 1 Then
            MsgBox("Solo el nivel de directiva tiene acceso a esta función ! ! !", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        ' Show followed by Hide keeps this form alive behind the one it opens.
        Form6.Show()
        Me.Hide()

    End Sub

    Private Sub ConexiónTheFactoryToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ConexiónTheFactoryToolStripMenuItem.Click
        If My.MySettings.Default.CodNivl <> 1 Then
            MsgBox("Solo el nivel de directiva tiene acceso a esta función ! ! !", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        Form7.Show()
        Me.Hide()
    End Sub

    Private Sub ServicioENCFToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ServicioENCFToolStripMenuItem.Click
        If My.MySettings.Default.CodNivl <> 1 Then
            MsgBox("Solo el nivel de directiva tiene acceso a esta función ! ! !", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        ' ShowDialog blocks this handler until Form9 is dismissed, and this form stays visible
        ' behind it, unlike the handlers that use Show and Hide.
        Form9.ShowDialog()
        Form9.Close()
    End Sub


    Private Sub ConexiónBaseDatosToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ConexiónBaseDatosToolStripMenuItem.Click
        If My.MySettings.Default.CodNivl <> 1 Then
            MsgBox("Solo el nivel de directiva tiene acceso a esta función ! ! !", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        Form2.Show()
        Me.Hide()
    End Sub

    Private Sub LicenciaToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles LicenciaToolStripMenuItem.Click
        Form4.Show()
        Me.Hide()
    End Sub

    Private Sub ActualizarToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ActualizarToolStripMenuItem.Click
        If My.MySettings.Default.CodNivl <> 1 Then
            MsgBox("Solo el nivel de directiva tiene acceso a esta función ! ! !", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        ' The sound plays in the background so it does not delay the launch check.
        My.Computer.Audio.Play(My.Resources.Windows_Navigation_Start, AudioPlayMode.Background)
        ' Actualizador.exe is started from the application folder only when no process of that
        ' name is running, so repeated clicks do not start a second copy.
        If Process.GetProcessesByName("Actualizador").Length = 0 Then
            Process.Start(Application.StartupPath + IO.Path.DirectorySeparatorChar + "Actualizador.exe")
        End If
    End Sub

    Private Sub ServidorDeImpresorasToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ServidorDeImpresorasToolStripMenuItem.Click
        If My.MySettings.Default.CodNivl <> 1 Then
            MsgBox("Solo el nivel de directiva tiene acceso a esta función ! ! !", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        Form11.Show()
        Me.Hide()
    End Sub

    Private Sub ConfWhatsAppToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ConfWhatsAppToolStripMenuItem.Click
        If My.MySettings.Default.CodNivl <> 1 Then
            MsgBox("Solo el nivel de directiva tiene acceso a esta función ! ! !", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        Form16.ShowDialog()
        Form16.Close()
    End Sub

    Private Sub HelpToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles HelpToolStripMenuItem.Click
        If My.MySettings.Default.CodNivl <> 1 Then
            MsgBox("Solo el nivel de directiva tiene acceso a esta función ! ! !", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        Beep()
        ' The cleanup runs only after the user answers Yes to the confirmation.
        If MsgBox("Este Proceso elimina los Trigger de la base de datos que están asociados a" & vbCrLf _
                  & "(SQL Server Service Broker)." & vbCrLf _
                  & "No lo ejecute si no es necesario ! ! !", vbYesNo + vbInformation) = vbYes Then
            SAINT_CONSOLIDADO.LimpiarRecursosSqlTableDependency()
        End If
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Form15.Show()
        Me.Hide()
    End Sub

    Private Sub Button3_Click_1(sender As Object, e As EventArgs) Handles Button3.Click
        Form10.Show()
        Me.Hide()
    End Sub

    Private Sub Button4_Click_1(sender As Object, e As EventArgs)
        Form14.ShowDialog()
        Form14.Close()
    End Sub
End Class
