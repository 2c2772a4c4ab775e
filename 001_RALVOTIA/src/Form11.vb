''' <summary>
''' Print server settings: the GENERAL row (active flag, branch and last workstation) and, for each
''' workstation, every e-CF prefix's printer, report, copies and sending flags, with what
''' VW_ADM_RALVOTIA_PRINT_DOC resolves for that workstation.
''' </summary>
Public Class Form11
    Private ReadOnly Prefijos() As String = {"E31", "E32", "E33", "E34", "E41", "E43", "E44", "E45"}
    Private ReadOnly Formatos As New DataTable

    Private Sub Form11_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        DataGridView1.AutoGenerateColumns = False
        For Each Impresora As String In Printing.PrinterSettings.InstalledPrinters
            ComboBox3.Items.Add(Impresora)
        Next
        ' Reporte is stored as text, so the list's values are text too. 0 is the prefix's default
        ' format, which the view takes from SSFMTS.
        Formatos.Columns.Add("itemid") : Formatos.Columns.Add("itemname")
        Formatos.Rows.Add("0", "Formato del prefijo")
        Dim DT As DataTable = MostrarFormatosConfig()
        If DT IsNot Nothing Then
            For Each R As DataRow In DT.Rows
                Formatos.Rows.Add(R("itemid").ToString, R("foldername").ToString & " / " & R("itemname").ToString)
            Next
        End If
        ComboBox4.ValueMember = "itemid" : ComboBox4.DisplayMember = "itemname" : ComboBox4.DataSource = Formatos
        ComboBox1.ValueMember = "CodSucu" : ComboBox1.DisplayMember = "DescripSuc"
        ComboBox1.DataSource = SACONF.MostrarSACONF_Conex(ConxSQL)
        Dim UltEsta As String = ""
        Dim Conf As DataTable = MostrarConfPrintServer()
        If Conf IsNot Nothing AndAlso Conf.Rows.Count > 0 Then
            CheckBox1.Checked = Conf.Rows(0)("Activo").ToString = "1"
            If Conf.Rows(0)("CodSucu").ToString <> "" Then ComboBox1.SelectedValue = Conf.Rows(0)("CodSucu").ToString
            UltEsta = Conf.Rows(0)("UltEsta").ToString
        End If
        ' Setting the source loads the first workstation; the last one configured is then chosen.
        ComboBox2.ValueMember = "CodEsta" : ComboBox2.DisplayMember = "Descrip1"
        ComboBox2.DataSource = SAESTA.MostrarSAESTA("")
        If UltEsta <> "" Then ComboBox2.SelectedValue = UltEsta
    End Sub

    Private Sub ComboBox2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox2.SelectedIndexChanged
        CargarEstacion()
    End Sub

    ''' <summary>
    ''' Fills the grid with one row per prefix for the chosen workstation, from its saved rows or
    ''' blank (default format, one copy), and shows what the view resolves for it.
    ''' </summary>
    Private Sub CargarEstacion()
        Dim Esta As String = If(ComboBox2.SelectedValue, "").ToString
        If Esta = "" Then Exit Sub
        Dim Guardadas As DataTable = MostrarEstacionesPrintServer(Esta)
        ' The columns GuardarConfEstaciones reads.
        Dim DT As New DataTable
        For Each Columna As String In {"CodEsta", "Prefix", "Printer", "Reporte", "Copias", "EnvEmail", "EnvWhatsApp"}
            DT.Columns.Add(Columna)
        Next
        For Each Prefijo As String In Prefijos
            Dim R() As DataRow = If(Guardadas Is Nothing, {}, Guardadas.Select("Prefix='" & Prefijo & "'"))
            If R.Length > 0 Then
                DT.Rows.Add(Esta, Prefijo, R(0)("Printer"), R(0)("Reporte"), R(0)("Copias"), R(0)("EnvEmail"), R(0)("EnvWhatsApp"))
            Else
                DT.Rows.Add(Esta, Prefijo, "", "0", "1", "0", "0")
            End If
        Next
        DataGridView1.DataSource = DT
        Dim CodSucu As String = If(ComboBox1.SelectedValue, "").ToString
        Dim Asignados As DataTable = MostrarReportesAsignados(CodSucu, Esta)
        If Asignados Is Nothing Then MessageBox.Show(ErrorLog, "Error al mostrar reportes asignados", MessageBoxButtons.OK, MessageBoxIcon.Error)
        DataGridView2.DataSource = Asignados
    End Sub

    Private Sub DataGridView1_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles DataGridView1.CellFormatting
        ' The report column shows the format's name instead of its itemid.
        If e.ColumnIndex <> Reporte.Index OrElse e.Value Is Nothing Then Exit Sub
        Dim R() As DataRow = Formatos.Select("itemid='" & e.Value.ToString & "'")
        If R.Length > 0 Then e.Value = R(0)("itemname") : e.FormattingApplied = True
    End Sub

    ''' <summary>
    ''' Gives the printer, report and sending flags chosen above the grid to every prefix with a
    ''' selected cell; copies are typed in the grid.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim Filas = DataGridView1.SelectedCells.Cast(Of DataGridViewCell).Select(Function(C) CType(C.OwningRow.DataBoundItem, DataRowView).Row).Distinct().ToList()
        For Each Fila As DataRow In Filas
            Fila("Printer") = ComboBox3.Text : Fila("Reporte") = ComboBox4.SelectedValue
            Fila("EnvEmail") = If(CheckBox2.Checked, "1", "0") : Fila("EnvWhatsApp") = If(CheckBox3.Checked, "1", "0")
        Next
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim Esta As String = If(ComboBox2.SelectedValue, "").ToString
        Dim DT As DataTable = DataGridView1.DataSource
        DataGridView1.EndEdit()
        ' Copies and sending flags are numbers: a row that GuardarConfEstaciones would refuse stops
        ' the save before anything is written, so what was saved before stays.
        Dim ESTATUS As String = ""
        Try
            For Each R As DataRow In If(DT, New DataTable).Rows : Convert.ToInt64(R("Copias").ToString) : Convert.ToInt64(R("EnvEmail").ToString) : Convert.ToInt64(R("EnvWhatsApp").ToString) : Next
        Catch ex As Exception
            ESTATUS = ex.Message
        End Try
        If ESTATUS = "" Then ESTATUS = ModificarConfPrintServer(Esta, If(CheckBox1.Checked, 1, 0), If(ComboBox1.SelectedValue, "").ToString)
        ' GuardarConfEstaciones only adds missing prefixes, so the workstation's rows go first.
        If ESTATUS = "" Then ESTATUS = BorrarPrintServer(Esta)
        If ESTATUS = "" Then ESTATUS = GuardarConfEstaciones(DT, Panel1, ProgressBar1, Label4, Label5, Label6, Button1)
        If ESTATUS <> "" Then
            MessageBox.Show(ESTATUS, "Error al guardar servidor de impresoras", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            MsgBox("Configuración de impresoras guardada satisfactoriamente", vbInformation)
            CargarEstacion()
        End If
    End Sub

    Private Sub Form11_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Closing this screen shows Form5 again.
        Form5.Show()
    End Sub
End Class
