Imports System.ComponentModel

''' <summary>
''' Edits the one provider configuration row (RalvotiaConfigMELNEREX, IdConf=1), the other-taxes list
''' and the company's SMTP account in SACONF. Button1 tests the typed credentials against the
''' provider. GroupBox5 holds the DGII taxpayer register (download and RNC lookup).
''' </summary>
Public Class Form7

    Private Sub Form7_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ComboBox1.DisplayMember = "Descrip" : ComboBox1.ValueMember = "CodProv"
        ComboBox1.DataSource = MELNEREX_Provincias.MostrarProvincias("")
        ComboBox2.DisplayMember = "Descrip" : ComboBox2.ValueMember = "CodMuni"
        Call CargarOtrosImp("")
        Call CargarConfig()
        Email_Installer.MostrarConfEmailSaint()
        TextBox14.Text = EmailSaint.Host : TextBox15.Text = EmailSaint.Email
        TextBox16.Text = EmailSaint.Password : TextBox17.Text = EmailSaint.Titulo
        If IsNumeric(EmailSaint.Puerto) Then NumericUpDown5.Value = CInt(EmailSaint.Puerto)
    End Sub

    ''' <summary>
    ''' Shows the saved row. Without one, the fields keep their empty defaults.
    ''' </summary>
    Public Sub CargarConfig()
        Dim DT As DataTable = MELNEREX_Config.MostrarConfigMELNEREX()
        If DT Is Nothing OrElse DT.Rows.Count = 0 Then Exit Sub
        Dim R As DataRow = DT.Rows(0)
        TextBox1.Text = R("TokenRNC").ToString : TextBox2.Text = R("TokenUser").ToString : TextBox3.Text = R("TokenPass").ToString
        TextBox4.Text = R("RazonSocial").ToString : TextBox5.Text = R("NombreComer").ToString
        TextBox6.Text = R("CodSucu").ToString : TextBox7.Text = R("Direcion").ToString
        ' Choosing the province loads its municipalities, so the municipality is chosen after it.
        ComboBox1.SelectedValue = R("CodProv").ToString
        ComboBox2.SelectedValue = R("CodMuni").ToString
        TextBox8.Text = R("Email").ToString : TextBox9.Text = R("PagWeb").ToString
        TextBox10.Text = R("ActEconom").ToString : TextBox11.Text = R("Estatus").ToString
        If IsDate(R("FechaI")) Then DateTimePicker1.Value = R("FechaI")
        If IsDate(R("FechaE")) Then DateTimePicker2.Value = R("FechaE")
        NumericUpDown1.Value = R("ITBIS1") : NumericUpDown2.Value = R("ITBIS2") : NumericUpDown3.Value = R("ITBIS3")
        Call CargarOtrosImp(R("CodOtrI").ToString)
        ' The rate saved with the configuration wins over the list's rate.
        TextBox12.Text = R("CodOtrI").ToString : TextBox13.Text = R("DesOtrImp").ToString : NumericUpDown4.Value = R("OTROIM")
        CheckBox2.Checked = (R("EnvEmail") = 1) : NumericUpDown6.Value = R("DiasLog") : CheckBox1.Checked = (R("EsDemo") = 1)
    End Sub

    ''' <summary>
    ''' Reloads the other-taxes list and selects CodTaxs_F; an empty code leaves none selected.
    ''' </summary>
    Private Sub CargarOtrosImp(CodTaxs_F As String)
        ComboBox3.DisplayMember = "Descrip" : ComboBox3.ValueMember = "CodTaxs"
        ComboBox3.DataSource = MELNEREX_OtrosImp.MostrarOtrosImp("", "")
        If CodTaxs_F = "" Then
            ComboBox3.SelectedIndex = -1 : TextBox12.Text = "" : TextBox13.Text = "" : NumericUpDown4.Value = 0
        Else
            ComboBox3.SelectedValue = CodTaxs_F
        End If
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox1.SelectedIndexChanged
        If Not TypeOf ComboBox1.SelectedValue Is String Then Exit Sub
        ComboBox2.DataSource = MELNEREX_Provincias.MostrarMunicipios(ComboBox1.SelectedValue, "")
    End Sub

    Private Sub ComboBox3_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox3.SelectedIndexChanged
        Dim Fila = TryCast(ComboBox3.SelectedItem, DataRowView)
        If Fila Is Nothing Then Exit Sub
        TextBox12.Text = Fila("CodTaxs").ToString : TextBox13.Text = Fila("Descrip").ToString : NumericUpDown4.Value = Fila("MtoTax")
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        RichTextBox1.Clear()
        MELNEREX_JSON.EnvioAutenticacion(TextBox1.Text, TextBox2.Text, TextBox3.Text, If(CheckBox1.Checked, 1, 0), RichTextBox1)
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        If TextBox12.Text = "" Then MsgBox("Indique el código del impuesto ! ! !", MsgBoxStyle.Exclamation) : Exit Sub
        Dim ESTATUS As String = MELNEREX_OtrosImp.GuardarOtrosImpuestos(TextBox12.Text, TextBox13.Text, CInt(NumericUpDown4.Value).ToString)
        If ESTATUS <> "" Then MsgBox(ESTATUS, MsgBoxStyle.Exclamation) : Exit Sub
        Call CargarOtrosImp(TextBox12.Text)
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        If TextBox12.Text = "" Then Exit Sub
        Dim ESTATUS As String = MELNEREX_OtrosImp.BorrarOtrosImpuestos(TextBox12.Text)
        If ESTATUS <> "" Then MsgBox(ESTATUS, MsgBoxStyle.Exclamation) : Exit Sub
        Call CargarOtrosImp("")
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        For Each Correo As String In {TextBox15.Text, TextBox18.Text}
            Dim Valido As String = Email_Installer.ValidarCampo_Mail(Correo)
            If Valido <> "1" Then MsgBox(Valido, MsgBoxStyle.Exclamation, "Correo") : Exit Sub
        Next
        If Email_Installer.ProbarCorreo(TextBox14.Text, NumericUpDown5.Value.ToString, TextBox15.Text, TextBox16.Text, TextBox17.Text, TextBox18.Text) Then
            MsgBox("Correo de prueba enviado a " & TextBox18.Text, MsgBoxStyle.Information, "Correo")
        End If
    End Sub

    ''' <summary>
    ''' Saves the configuration row (with the other tax's description for SATAXES) and the SMTP
    ''' account, whose password SACONF keeps in base 64.
    ''' </summary>
    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        If TextBox1.Text = "" Or TextBox2.Text = "" Or TextBox3.Text = "" Then
            MsgBox("Indique RNC, usuario y clave de The Factory ! ! !", MsgBoxStyle.Exclamation) : Exit Sub
        End If
        Dim DT As New DataTable
        For Each Columna As String In {"TokenRNC", "TokenUser", "TokenPass", "RazonSocial", "NombreComer", "CodSucu", "Direcion", "CodProv", "CodMuni",
                                       "Email", "PagWeb", "ActEconom", "Estatus", "FechaI", "FechaE", "ITBIS1", "ITBIS2", "ITBIS3", "OTROIM",
                                       "CodOtrI", "DesOtroI", "EnvEmail", "DiasLog", "EsDemo"}
            DT.Columns.Add(Columna)
        Next
        DT.Rows.Add(TextBox1.Text, TextBox2.Text, TextBox3.Text, TextBox4.Text, TextBox5.Text, TextBox6.Text, TextBox7.Text,
                    If(ComboBox1.SelectedValue, ""), If(ComboBox2.SelectedValue, ""), TextBox8.Text, TextBox9.Text, TextBox10.Text, TextBox11.Text,
                    Format(DateTimePicker1.Value, "yyyy-MM-dd"), Format(DateTimePicker2.Value, "yyyy-MM-dd"),
                    CInt(NumericUpDown1.Value), CInt(NumericUpDown2.Value), CInt(NumericUpDown3.Value), CInt(NumericUpDown4.Value),
                    TextBox12.Text, TextBox13.Text, If(CheckBox2.Checked, 1, 0), CInt(NumericUpDown6.Value), If(CheckBox1.Checked, 1, 0))
        Dim ESTATUS As String = MELNEREX_Config.GuardarConfigMELNEREX(DT)
        If ESTATUS <> "" Then MsgBox(ESTATUS, MsgBoxStyle.Exclamation) : Exit Sub
        Email_Installer.ModificarEmailSaint(TextBox14.Text, NumericUpDown5.Value.ToString, TextBox15.Text, EncTo64(TextBox16.Text), TextBox17.Text)
        MsgBox("Configuración guardada", MsgBoxStyle.Information)
    End Sub

    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        Me.Close()
    End Sub

    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click
        ApiDGII.Descargar_RNC_DGII_WEB(ProgressBar1, Label30)
    End Sub

    ''' <summary>
    ''' Looks up the RNC (local registry first, else the provider) and fills the business name,
    ''' trade name and economic activity.
    ''' </summary>
    Private Sub Button8_Click(sender As Object, e As EventArgs) Handles Button8.Click
        Dim RNC As String = TextBox1.Text
        Dim Resultado As String = ApiDGII.Consultar_RNC(RNC, 1)
        If Resultado <> "" Then
            MsgBox(Resultado, MsgBoxStyle.Exclamation, "Consulta RNC")
            Exit Sub
        End If
        TextBox1.Text = RNC
        TextBox4.Text = ApiDGII.API_RNC_DET.NOMBRE_SOCIAL
        TextBox5.Text = ApiDGII.API_RNC_DET.NOMBRE_COMERCIAL
        TextBox10.Text = ApiDGII.API_RNC_DET.ACT_ECONOMICA
        Label30.Text = ApiDGII.API_RNC_DET.STATUS & " (" & ApiDGII.API_RNC_DET.TIPO_CONS & ")"
    End Sub

    Private Sub Form7_Closing(sender As Object, e As CancelEventArgs) Handles MyBase.Closing
        ' Closing this screen shows Form5 again.
        Form5.Show()
    End Sub
End Class
