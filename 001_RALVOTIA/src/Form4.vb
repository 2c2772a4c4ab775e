Public Class Form4

    ''' <summary>
    ''' Shows the local licence record (RalvotiaCNX) and its days.
    ''' </summary>
    Private Sub Form4_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CNX_TABLE.ConsultarCNX(My.Settings.LicenSaintClient)
        RichTextBox1.ReadOnly = True
        RichTextBox2.ReadOnly = True
        If CNX_TABLE.CNX.DatosLicencia = "" Then
            RichTextBox1.Text = "Sin registro local de licencia"
            Label2.Text = ""
        Else
            RichTextBox1.Text = CNX_TABLE.CNX.DatosLicencia
            Label2.Text = "Días de licencia: " & CNX_TABLE.CNX.DiasLicApp & "   Días sin validar: " & CNX_TABLE.CNX.DiasSinVal
        End If
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Cursor = Cursors.WaitCursor
        RichTextBox2.Text = Licencia.ValidarLicencia()
        Cursor = Cursors.Default
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Form4_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Form5.Show()
    End Sub
End Class
