''' <summary>
''' WhatsApp Business settings kept in RalvotiaConfWhatsApp (phone id, token, template, the five
''' template parameters and the active flag) and a test message sent with the values on screen.
''' </summary>
Public Class Form16

    Private Sub Form16_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Each combo gets its own list, so choosing in one does not move the others. The value is
        ' the parameter ID stored in ApiParam1-ApiParam5.
        For Each Combo As ComboBox In {ComboBox1, ComboBox2, ComboBox3, ComboBox4, ComboBox5}
            Combo.DataSource = Mostrar_Parametros_WhatsApp()
            Combo.DisplayMember = "Descrip" : Combo.ValueMember = "ID"
        Next
        Dim DT As DataTable = Mostrar_Conf_WhatsApp()
        If DT IsNot Nothing AndAlso DT.Rows.Count > 0 Then
            With DT.Rows(0)
                TextBox1.Text = .Item("ApiPhone").ToString : TextBox2.Text = .Item("ApiToken").ToString : TextBox3.Text = .Item("ApiPlant").ToString
                ComboBox1.SelectedValue = .Item("ApiParam1").ToString : ComboBox2.SelectedValue = .Item("ApiParam2").ToString
                ComboBox3.SelectedValue = .Item("ApiParam3").ToString : ComboBox4.SelectedValue = .Item("ApiParam4").ToString
                ComboBox5.SelectedValue = .Item("ApiParam5").ToString
                CheckBox1.Checked = .Item("Activo").ToString = "1"
            End With
        End If
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim ESTATUS As String = Modificar_Conf_WhatsApp(TextBox1.Text, TextBox2.Text, TextBox3.Text, ComboBox1.SelectedValue, ComboBox2.SelectedValue,
                                                        ComboBox3.SelectedValue, ComboBox4.SelectedValue, ComboBox5.SelectedValue, If(CheckBox1.Checked, 1, 0))
        If ESTATUS <> "" Then
            MessageBox.Show(ESTATUS, "Error al guardar configuracion WhatsApp", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            MsgBox("Configuración WhatsApp guardada satisfactoriamente", vbInformation)
        End If
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' A test has no document, so each chosen parameter is sent as its own name; slot ID 0 goes
        ' as "NA", which the template leaves out.
        Dim P() As String = {ComboBox1, ComboBox2, ComboBox3, ComboBox4, ComboBox5}.Select(Function(C) If(C.SelectedValue.ToString = "0", "NA", C.Text)).ToArray()
        Dim ESTATUS As String = EnviarWhatsApp_Prueba(TextBox1.Text, TextBox2.Text, TextBox3.Text, Limpiar_Telf_WhatsApp(TextBox4.Text), P(0), P(1), P(2), P(3), P(4))
        If ESTATUS <> "" Then
            MessageBox.Show(ESTATUS, "Error al enviar mensaje de prueba WhatsApp", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            MsgBox("Mensaje de prueba enviado satisfactoriamente", vbInformation)
        End If
    End Sub
End Class
