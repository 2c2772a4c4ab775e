Public Class Form2

    Private Sub Form2_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim Paises As New DataTable
        Paises.Columns.Add("Codigo")
        Paises.Columns.Add("Pais")
        For Each P As String In {"58|Venezuela", "57|Colombia", "51|Perú", "809|República Dominicana", "507|Panamá", "505|Nicaragua", "506|Costa Rica", "593|Ecuador", "202|Internacional"}
            Paises.Rows.Add(Split(P, "|"))
        Next
        ComboBox1.DataSource = Paises
        ComboBox1.ValueMember = "Codigo"
        ComboBox1.DisplayMember = "Pais"
        If My.Settings.PaisAct <> "" Then BuscarComboPais(My.Settings.PaisAct)
        If TextBox7.Text = "" Then TextBox7.Text = Trim(Mid(My.Computer.Name, 1, 10))
        Panel1.Visible = False
        ProgressBar1.Visible = False
        Label10.Visible = False
    End Sub

    ''' <summary>
    ''' Selects the country whose code is Pais_F in ComboBox1.
    ''' </summary>
    Public Sub BuscarComboPais(ByVal Pais_F As String)
        ComboBox1.SelectedValue = Pais_F
    End Sub

    ''' <summary>
    ''' The connection string typed in the form, built as InsertarRegConex builds it.
    ''' </summary>
    Public Function CadenaConex() As String
        Return "Data Source=" & TextBox1.Text & "; initial catalog = " & TextBox2.Text & "; user id =" & TextBox3.Text & "; password =" & TextBox4.Text
    End Function

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim DT As DataTable = SACONF.MostrarSACONF_Conex(CadenaConex())
        If DT Is Nothing Then Exit Sub
        ComboBox2.DataSource = DT
        ComboBox2.ValueMember = "CodSucu"
        ComboBox2.DisplayMember = "DescripSuc"
    End Sub

    Private Sub TextBox6_Leave(sender As Object, e As EventArgs) Handles TextBox6.Leave
        If Not TextBox6.Modified Or TextBox6.Text = "" Then Exit Sub
        TextBox6.Modified = False
        Label12.Text = ""
        Label20.Text = ""
        Dim Resultado As String = ApiOBREMEX.API_BT_Ver_Cliente(TextBox6.Text, "1")
        If Resultado <> "" Then
            MsgBox(Resultado, MsgBoxStyle.Exclamation, "Integrador")
            Exit Sub
        End If
        Label12.Text = ApiOBREMEX.API_CLIE_BT.Descrip
        Label20.Text = ApiOBREMEX.API_CLIE_BT.Email
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Form3.ShowDialog()
    End Sub

    ''' <summary>
    ''' Installs the RALVOTIA objects on the typed connection, station and branch; with Form2 open, Programar writes the
    ''' profile, which then becomes the active one.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        If ComboBox2.SelectedValue Is Nothing Then
            MsgBox("Cargue y seleccione la sucursal ! ! !", MsgBoxStyle.Exclamation, "Conexión Base Datos")
            Exit Sub
        End If
        Conex.ConxSQL = CadenaConex()
        Conex.Estacion = TextBox7.Text
        My.Settings.CodSucu = ComboBox2.SelectedValue
        Instalacion.Programar(ProgressBar1, Label10, Panel1)
        Conex.CadConexDLL()
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        Me.Close()
    End Sub

    Private Sub Form2_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If Not Form1.Visible Then Form5.Show()
    End Sub
End Class
