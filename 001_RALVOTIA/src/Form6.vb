' Lists documents of the types set in BuscarFiltro whose fiscal receipt type is among the E3x and
' E4x codes, within a date range and an optional name filter, shows the selected one with its
' items and taxes, and runs the MELNEREX actions on it: building, sending, status query and
' cancellation, plus recalculation and report output. BuscarFiltro fills MultiData, and each
' change of its current cell runs SeleccionarFactura, which loads the detail grids through
' CargarItems and CargarTaxes. Every action first copies keys from the current row into shared
' fields of SAFACT1, SAINT_CONSOLIDADO and JSON_FACTURA, and the calls it then makes read those
' fields. Failures travel as non-empty status strings that are thrown and shown in a message box.
' After a successful update the list is reloaded and the same document is selected again by its
' keys.
Imports System.ComponentModel
Imports System.Globalization

Public Class Form6

    ''' <summary>
    ''' Holds the document list bound to MultiData, replaced on every BuscarFiltro; DT_ITEMS and
    ''' DT_TAXES hold the detail rows of the document last selected.
    ''' </summary>
    Private DT_SFACT As New DataTable
    Private DT_ITEMS As New DataTable
    Private DT_TAXES As New DataTable

    Private Sub Form6_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The culture is set before the pickers get their defaults and before any formatted cell
        ' text is turned back into dates and decimals, so those conversions follow Spanish
        ' day-month order and number format.
        Application.CurrentCulture = New CultureInfo("es-ES") : Call Configuracion_Regional_Personalizado()
        Control.CheckForIllegalCrossThreadCalls = False
        Me.WindowState = FormWindowState.Maximized
        ' The formatted string converts back to a date with no time part, so the default range is
        ' all of today.
        DateTimePicker1.Value = Format(Now, "dd/MM/yyyy")
        DateTimePicker2.Value = Format(Now, "dd/MM/yyyy")
        Call BuscarFiltro() : Call CargarEmpresa()
    End Sub
    ''' <summary>
    ''' Reads the settings row for the branch in My.Settings.CodSucu into the shared SACONF fields
    ''' and fills the header labels; when no row comes back, the fields keep whatever they held
    ''' before.
    ''' </summary>
    Public Sub CargarEmpresa()
        Dim DT_SACONF As New DataTable
        DT_SACONF = SACONF.MostrarSACONF(My.Settings.CodSucu)
        If DT_SACONF.Rows.Count > 0 Then
            SACONF.DES_EMP = DT_SACONF.Rows(0).Item("Descrip").ToString
            SACONF.RNC_EMP = DT_SACONF.Rows(0).Item("RIF").ToString
            SACONF.TLF_EMP = DT_SACONF.Rows(0).Item("Telef").ToString
            SACONF.COR_EMP = DT_SACONF.Rows(0).Item("Email").ToString
            ' The two address parts are joined with a space and trimmed, so an empty second part
            ' leaves no trailing blank, and an empty address hides Label8 below.
            SACONF.DIR_EMP = Trim(DT_SACONF.Rows(0).Item("Direc1").ToString + " " + DT_SACONF.Rows(0).Item("Direc2").ToString)
        End If
        Label1.Text = SACONF.DES_EMP : Label4.Text = "RNC: " + SACONF.RNC_EMP
        If SACONF.TLF_EMP = "" Then : Label6.Visible = False : Else : Label6.Text = "Telef.: " + SACONF.TLF_EMP : End If
        If SACONF.COR_EMP = "" Then : Label7.Visible = False : Else : Label7.Text = SACONF.COR_EMP : End If
        If SACONF.DIR_EMP = "" Then : Label8.Visible = False : Else : Label8.Text = SACONF.DIR_EMP : End If
    End Sub

    Public Sub BuscarFiltro()
        ' Several type codes are packed into one string using quote-comma-quote separators;
        ' SAFACT1.TipoComp on the next line carries its own outer quotes, and each is passed in a
        ' different argument position.
        SAINT_CONSOLIDADO.TipoDoc = "A','B','T','H','I"
        SAFACT1.TipoComp = "'E31','E32','E33','E34','E41','E43','E44','E45','E46'"

        ' Dates go to the query as yyyyMMdd text taken from the date part only, so the picker's
        ' time of day and the culture do not affect the range.
        Dim FDesde As String = DateTimePicker1.Value.Date.ToString("yyyyMMdd")
        Dim FHasta As String = DateTimePicker2.Value.Date.ToString("yyyyMMdd")
        ' The user may type * in the search box; it is passed on as %.
        Dim SProv As String = Replace(TextBox1.Text, "*", "%")
        DT_SFACT = SAINT_CONSOLIDADO.MostrarFACTURAS_VC("", SAINT_CONSOLIDADO.TipoDoc, "", SAFACT1.TipoComp, SProv, "", "", FDesde, FHasta)
        ' The new table must be bound before CargarMultiData, which looks up its columns by name
        ' and fails if they are missing.
        MultiData.DataSource = DT_SFACT
        ' Focus returns to the search box with its text selected, so the next search can be typed
        ' over it.
        Call CargarMultiData() : TextBox1.Focus() : TextBox1.SelectAll()
    End Sub

    Public Sub CargarMultiData()
        MultiData.Columns("NumeroD").HeaderText = "e-CF"
        MultiData.Columns("Descrip").HeaderText = "Descripción"
        MultiData.Columns("FechaE").HeaderText = "Emisión"
        MultiData.Columns("MtoTotal").HeaderText = "Monto"

        MultiData.Columns("FechaE").DefaultCellStyle.Format = "dd/MM/yyyy"
        MultiData.Columns("MtoTotal").DefaultCellStyle.Format = "##,##0.00"

        ' Only NumeroD, Descrip and FechaE stay visible; MtoTotal is hidden as well, so the header
        ' and format set above for it show only if it is added to this list.
        For Each col As DataGridViewColumn In MultiData.Columns
            Select Case col.Name
                Case = "NumeroD", "Descrip", "FechaE"
                    col.Visible = True
                Case Else
                    col.Visible = False
            End Select
        Next

        MultiData.Columns("FechaE").Width = 75 : MultiData.Columns("NumeroD").Width = 95
        MultiData.Columns("Descrip").Width = 180 : Call ActStyleDataG()
    End Sub

    ''' <summary>
    ''' Any move of the current cell, including the one a new data source causes, reloads the detail
    ''' panels for the row now current.
    ''' </summary>
    Private Sub MultiData_CurrentCellChanged(sender As Object, e As EventArgs) Handles MultiData.CurrentCellChanged
        Call SeleccionarFactura()
    End Sub

    Private Sub MultiData_SelectionChanged(sender As Object, e As EventArgs) Handles MultiData.SelectionChanged
        Call ActStyle_DGV_Seleccion(MultiData)
    End Sub

    Sub ActStyleDataG()
        Call ActStyle_DGV_ForeColor(MultiData, -1)
    End Sub

    Private Sub Label34_TextChanged(sender As Object, e As EventArgs) Handles Label34.TextChanged
        Call AjustarTextoLabel(Label34, 10)
    End Sub

    Private Sub Label34_Resize(sender As Object, e As EventArgs) Handles Label34.Resize
        Call AjustarTextoLabel(Label34, 10)
    End Sub

    ''' <summary>
    ''' Copies the current row into the shared fields, fills the labels from them and reloads the
    ''' items and taxes grids for that document.
    ''' </summary>
    Sub SeleccionarFactura()
        Dim FechaV As DateTime = Nothing
        Dim DescNCF As String = "", DescVenc As String = ""
        ' With an empty grid or no current row, the fields keep the last selection's values, and
        ' the labels and detail queries below still run with them.
        If MultiData.Rows.Count > 0 Then
            If MultiData.CurrentRow IsNot Nothing Then
                With MultiData.CurrentRow
                    ' CodigoCP, TipoDoc and NumeroD set here are the three keys the item and tax
                    ' queries at the end of this method use.
                    SAINT_CONSOLIDADO.CodigoCP = .Cells("Codigo").FormattedValue()
                    SAFACT1.Descrip = .Cells("Descrip").FormattedValue()
                    SAFACT1.ID3 = .Cells("ID3").FormattedValue()
                    SAFACT1.DirClie = .Cells("CLIE_DIR").FormattedValue()
                    SAFACT1.Telef = .Cells("CLIE_TLF").FormattedValue()
                    SAFACT1.Movil = .Cells("Movil").FormattedValue()
                    SAFACT1.Email = .Cells("CLIE_EMA").FormattedValue()
                    SAFACT1.Represent = .Cells("CLIE_REP").FormattedValue()
                    SAFACT1.NumeroD = .Cells("NumeroD").FormattedValue()
                    SAINT_CONSOLIDADO.TipoDoc = .Cells("TipoDoc").FormattedValue()
                    SAFACT1.FechaE = .Cells("FechaE").FormattedValue()
                    SAFACT1.TipoComp = .Cells("TipoComp").FormattedValue()

                    JSON_FACTURA.NumeroNCF = .Cells("NumeroNCF").FormattedValue()
                    JSON_FACTURA.PrefixNCF = .Cells("PrefixNCF").FormattedValue()

                    ' Amounts arrive as formatted text and are turned into numbers by the
                    ' receiving fields under the culture set at load.
                    SAFACT1.Monto = .Cells("Monto").FormattedValue()
                    SAFACT1.Descto1 = .Cells("Descto1").FormattedValue()
                    SAFACT1.Descto2 = .Cells("Descto2").FormattedValue()
                    SAFACT1.TGravable = .Cells("TGravable").FormattedValue()
                    SAFACT1.TExento = .Cells("TExento").FormattedValue()
                    SAFACT1.MtoTax = .Cells("MtoTax").FormattedValue()
                    SAFACT1.Fletes = .Cells("Fletes").FormattedValue()
                    SAFACT1.MtoTotal = .Cells("MtoTotal").FormattedValue()

                    ' FechaV takes the same formatted emission date as FechaE, so it is only used
                    ' for its year in the expiry text below.
                    FechaV = .Cells("FechaE").FormattedValue()
                    SAFACT1.StatusNCF = .Cells("StatusNCF").FormattedValue()

                End With
            End If
        End If

        ' The caption depends on the first letter of the prefix: B gives "NCF: ", E gives "e-CF:
        ' ", anything else gives none; for prefix E31 the label reads "e-CF: " followed by the
        ' number.
        DescNCF = If(Mid(JSON_FACTURA.PrefixNCF, 1, 1) = "B", "NCF: ", "") + If(Mid(JSON_FACTURA.PrefixNCF, 1, 1) = "E", "e-CF: ", "")
        ' Only prefixes B01 and E31 get an expiry; digits and dashes are literal in this format,
        ' so it always shows 31-12 followed by the emission year.
        DescVenc = If(JSON_FACTURA.PrefixNCF = "B01" Or JSON_FACTURA.PrefixNCF = "E31", "  Vence: " + Format(FechaV, "31-12-yyyy"), "")

        Label21.Text = SAFACT1.TipoComp
        Label23.Text = DescNCF + JSON_FACTURA.NumeroNCF + DescVenc

        Label10.Text = SAFACT1.Descrip
        Label11.Text = "RNC: " + SAFACT1.ID3
        Label12.Text = "Telef.: " + SAFACT1.Telef
        Label13.Text = "Email: " + SAFACT1.Email
        Label14.Text = "Representante: " + SAFACT1.Represent
        Label15.Text = SAFACT1.DirClie

        Label33.Text = "Fecha Factura: " + SAFACT1.FechaE

        Label18.Text = Format(SAFACT1.Monto, "##,##0.00")
        ' Both discount fields are added into one shown total, for example 15 and 5 show 20.00.
        Label32.Text = Format((SAFACT1.Descto1 + SAFACT1.Descto2), "##,##0.00")

        Label29.Text = Format(SAFACT1.TGravable, "##,##0.00")
        Label27.Text = Format(SAFACT1.TExento, "##,##0.00")
        ' The subtotal is taxable plus exempt amount, so TGravable 1000 and TExento 250 show 1250
        ' with two decimals.
        Label22.Text = Format(SAFACT1.TGravable + SAFACT1.TExento, "##,##0.00")

        Label25.Text = Format(SAFACT1.MtoTax, "##,##0.00")
        Label35.Text = Format(SAFACT1.Fletes, "##,##0.00")
        Label20.Text = Format(SAFACT1.MtoTotal, "##,##0.00")
        Label34.Text = SAFACT1.StatusNCF

        ' Each customer detail label is hidden when its value is empty, so no caption appears
        ' without data.
        If SAFACT1.ID3 = "" Then : Label11.Visible = False : Else : Label11.Visible = True : End If
        If SAFACT1.Telef = "" Then : Label12.Visible = False : Else : Label12.Visible = True : End If
        If SAFACT1.Email = "" Then : Label13.Visible = False : Else : Label13.Visible = True : End If
        If SAFACT1.Represent = "" Then : Label14.Visible = False : Else : Label14.Visible = True : End If
        If SAFACT1.DirClie = "" Then : Label15.Visible = False : Else : Label15.Visible = True : End If

        ' Both detail queries use the keys copied from the row above, so they must run after that
        ' block.
        DT_ITEMS = SAINT_CONSOLIDADO.MostrarSAITEM_VC(SAINT_CONSOLIDADO.TipoDoc, SAFACT1.NumeroD, SAINT_CONSOLIDADO.CodigoCP)
        DT_TAXES = SAINT_CONSOLIDADO.MostrarSATAX_VC(SAINT_CONSOLIDADO.TipoDoc, SAFACT1.NumeroD, SAINT_CONSOLIDADO.CodigoCP)
        Call CargarItems(DT_ITEMS)
        Call CargarTaxes(DT_TAXES)
    End Sub

    ''' <summary>
    ''' Binds the items, keeps only Descrip1 visible and rewrites each Descrip1 cell into a two-line
    ''' summary, growing the grid for up to five rows.
    ''' </summary>
    Sub CargarItems(ByRef DT_Items_F As DataTable)
        DataItem.DataSource = DT_Items_F
        ' With no items the grid stays bound to the empty table and keeps the height it had for
        ' the previous document.
        If DT_Items_F.Rows.Count > 0 Then
            DataItem.Columns("Descrip1").HeaderText = "Items Facturados"
            DataItem.Columns("Descrip1").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter

            If DataItem.Rows.Count > 0 Then
                For Each col As DataGridViewColumn In DataItem.Columns
                    Select Case col.Name
                        Case = "Descrip1"
                            col.Visible = True
                        Case Else
                            col.Visible = False
                    End Select
                Next
            End If

            ' Height grows one minimum-height step per row and stops after the fifth: with a
            ' minimum of 40, three rows give 120 and seven rows stay at 200.
            Dim AltoF As Integer = DataItem.MinimumSize.Height
            Dim AnchoF As Integer = DataItem.Size.Width
            Dim F As Integer = 1
            For Each row As DataGridViewRow In DataItem.Rows

                If F <= 5 Then : DataItem.Size = New Size(AnchoF, AltoF * F) : End If

                ' All values are read before Descrip1 is overwritten below, since that cell then
                ' no longer holds the plain description.
                Dim DescI As String = row.Cells("Descrip1").FormattedValue : Dim CodI As String = row.Cells("CodItem").FormattedValue
                Dim CantI As Decimal = row.Cells("Cantidad").FormattedValue : Dim PrecI As Decimal = row.Cells("Precio").FormattedValue
                Dim PricI As Decimal = row.Cells("PriceO").FormattedValue : Dim TaxI As Decimal = row.Cells("MtoTax").FormattedValue
                Dim DesI As Decimal = row.Cells("Descto").FormattedValue : Dim TotI As Decimal = row.Cells("TotalItem").FormattedValue

                ' Lines with no tax are tagged (E), all others (G), and the tax and discount parts
                ' appear only when non-zero.
                Dim itbis As String = If(TaxI = 0, "(E)", "(G)")
                Dim textotax As String = If(TaxI = 0, "", "   Tax:" + Format(TaxI, "##,##0.##"))
                Dim textodesc As String = If(DesI = 0, "", "   Dscto: " + Format(DesI, "##,##0.##"))
                ' The shown total adds the line tax to TotalItem, and a zero TotalItem shows no
                ' total at all.
                Dim totalf As String = If(TotI = 0, "", "      Total: " + Format(TotI + TaxI, "##,##0.##"))

                ' Price is shown as Precio plus Descto: quantity 2, price 90, discount 10, tax 36
                ' and total 180 give "(G)  2 x 100   Dscto: 10   Tax:36      Total: 216". The grid
                ' is bound, so the new text is also written into the items table.
                row.Cells("Descrip1").Value = PrimeraLineaCad(DescI) + vbCrLf + itbis + "  " +
                            Format(CantI, "##,##0.##") + " x " + Format(PrecI + DesI, "##,##0.##") + textodesc + textotax + totalf

                row.DefaultCellStyle.WrapMode = DataGridViewTriState.True
                F += 1
            Next
        End If
    End Sub

    ''' <summary>
    ''' Binds the tax lines, shows only Itbis, Aplica and Monto with right-aligned amounts, and
    ''' sizes the grid to its row count; an empty table hides the grid.
    ''' </summary>
    Sub CargarTaxes(ByRef DT_TAXES_F As DataTable)
        DataImpu.DataSource = DT_TAXES_F
        If DataImpu.Rows.Count > 0 Then
            DataImpu.Visible = True : DataImpu.ClearSelection()
            For Each col As DataGridViewColumn In DataImpu.Columns
                ' Sorting is turned off so the tax lines keep the order the query returned.
                col.SortMode = DataGridViewColumnSortMode.NotSortable
                Select Case col.Name
                    Case = "Itbis", "Aplica", "Monto"
                        col.Visible = True
                    Case Else
                        col.Visible = False
                End Select
            Next
            DataImpu.Columns("Itbis").HeaderText = "Itbis"
            DataImpu.Columns("Aplica").HeaderText = "Aplica"
            DataImpu.Columns("Aplica").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
            DataImpu.Columns("Aplica").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DataImpu.Columns("Aplica").DefaultCellStyle.Format = "##,##0.00"
            DataImpu.Columns("Monto").HeaderText = "Impuesto"
            DataImpu.Columns("Monto").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
            DataImpu.Columns("Monto").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DataImpu.Columns("Monto").DefaultCellStyle.Format = "##,##0.00"

            DataImpu.Columns("Itbis").Width = 150 : DataImpu.Columns("Aplica").Width = 80
            DataImpu.Columns("Monto").Width = 80

            ' Each row adds one step of minimum height plus one pixel, with no upper limit: a
            ' minimum of 20 and three rows give 63.
            Dim AltoF As Integer = DataImpu.MinimumSize.Height + 1
            Dim AnchoF As Integer = DataImpu.Size.Width

            Dim NrRows As Integer = 0
            For Each row As DataGridViewRow In DataImpu.Rows
                NrRows = row.Index + 1
                ' The size is set on every pass, but only the last one, for the last row index,
                ' decides the final height.
                DataImpu.Size = New Size(AnchoF, AltoF * NrRows)
            Next
        Else
            DataImpu.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' The three grids use fixed font sizes of 6, 7 and 8 points, applied to each cell as it is
    ''' drawn.
    ''' </summary>
    Private Sub DataImpu_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles DataImpu.CellFormatting
        e.CellStyle.Font = New Font(e.CellStyle.Font.Name, 6, FontStyle.Regular)
    End Sub

    Private Sub DataItem_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles DataItem.CellFormatting
        e.CellStyle.Font = New Font(e.CellStyle.Font.Name, 7, FontStyle.Regular)
    End Sub

    Private Sub MultiData_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles MultiData.CellFormatting
        e.CellStyle.Font = New Font(e.CellStyle.Font.Name, 8, FontStyle.Regular)
    End Sub

    Private Sub TextBox1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox1.KeyPress
        ' Enter's character code equals Keys.Enter, so pressing Enter runs the search, and marking
        ' it handled keeps the key from going on to the box.
        If (Asc(e.KeyChar) = Keys.Enter) Then : e.Handled = True : Call BuscarFiltro() : End If
    End Sub

    Private Sub DateTimePicker1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles DateTimePicker1.KeyPress
        ' BuscarFiltro ends by focusing the search box, so the move to DateTimePicker2 has to come
        ' after it to take effect.
        If (Asc(e.KeyChar) = Keys.Enter) Then : e.Handled = True : Call BuscarFiltro() : DateTimePicker2.Focus() : End If
    End Sub

    Private Sub DateTimePicker2_KeyPress(sender As Object, e As KeyPressEventArgs) Handles DateTimePicker2.KeyPress
        If (Asc(e.KeyChar) = Keys.Enter) Then : e.Handled = True : Call BuscarFiltro() : End If
    End Sub

    ''' <summary>
    ''' Builds the e-CF JSON for the selected document: loads the document, its extra data, taxes
    ''' and items plus the MELNEREX settings, authenticates and passes all of it to VerJsonFactura,
    ''' which writes its output to RichTextBox1.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            If MultiData.Rows.Count > 0 Then
                Dim ESTATUS As String = ""
                If MultiData.CurrentRow IsNot Nothing Then
                    With MultiData.CurrentRow
                        SAINT_CONSOLIDADO.TipoDoc = .Cells("TipoDoc").FormattedValue()
                        SAFACT1.NumeroD = .Cells("NumeroD").FormattedValue()
                        SAINT_CONSOLIDADO.CodigoCP = .Cells("Codigo").FormattedValue()

                        ' This local DT_SFACT hides the form field of the same name, so the
                        ' one-document result never replaces the table bound to MultiData.
                        Dim DT_SFACT As DataTable
                        Dim DT_SAIPA As DataTable
                        Dim DT_MELNEREX_Config As DataTable
                        Dim DT_Satax As DataTable
                        Dim DT_Saitem As DataTable

                        DT_SFACT = SAINT_CONSOLIDADO.MostrarFACTURAS_VC("", SAINT_CONSOLIDADO.TipoDoc, SAFACT1.NumeroD, "", "", "", "", "", "")
                        DT_SAIPA = SAINT_CONSOLIDADO.MostrarSAIPA_VC(SAINT_CONSOLIDADO.TipoDoc, SAFACT1.NumeroD, SAINT_CONSOLIDADO.CodigoCP)
                        DT_MELNEREX_Config = MELNEREX_Config.MostrarConfigMELNEREX()
                        DT_Satax = SAINT_CONSOLIDADO.MostrarSATAX_VC(SAINT_CONSOLIDADO.TipoDoc, SAFACT1.NumeroD, SAINT_CONSOLIDADO.CodigoCP)
                        DT_Saitem = SAINT_CONSOLIDADO.MostrarSAITEM_VC(SAINT_CONSOLIDADO.TipoDoc, SAFACT1.NumeroD, SAINT_CONSOLIDADO.CodigoCP)

                        ''-> Verificar que la configuración este lista . . .
                        If DT_MELNEREX_Config.Rows.Count = 0 Then
                            ' Stops before authentication when no settings row exists; otherwise
                            ' only the first row is used.
                            Throw New ArgumentException("Error Consultando Configuración MELNEREX" + vbCrLf +
                                                        "No existe una configuración disponible para ejecutar esta acción ! ! !")
                        End If

                        ' Button2 reads Conf_DEMO from MELNEREX_Config without loading the
                        ' configuration itself. It uses whatever values were stored here or by
                        ' another step.
                        MELNEREX_Config.Conf_RNCE = DT_MELNEREX_Config(0).Item("TokenRNC").ToString
                        MELNEREX_Config.Conf_USER = DT_MELNEREX_Config(0).Item("TokenUser").ToString
                        MELNEREX_Config.Conf_PASS = DT_MELNEREX_Config(0).Item("TokenPass").ToString
                        MELNEREX_Config.Conf_DEMO = DT_MELNEREX_Config(0).Item("EsDemo").ToString

                        ' The log box is cleared first so it holds only the messages of this run.
                        RichTextBox1.Text = ""
                        ESTATUS = MELNEREX_JSON.EnvioAutenticacion(MELNEREX_Config.Conf_RNCE, MELNEREX_Config.Conf_USER, MELNEREX_Config.Conf_PASS, MELNEREX_Config.Conf_DEMO, RichTextBox1)
                        ' A non-empty status from either call is thrown so the Catch block shows
                        ' it, and the JSON step is skipped when authentication fails.
                        If ESTATUS <> "" Then : Throw New ArgumentException(ESTATUS) : End If

                        ESTATUS = JSON_FACTURA.VerJsonFactura(DT_SFACT, DT_SAIPA, DT_MELNEREX_Config, DT_Satax, DT_Saitem, RichTextBox1)
                        If ESTATUS <> "" Then : Throw New ArgumentException(ESTATUS) : End If

                    End With
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Sends the stored e-CF JSON using the demo flag already held in MELNEREX_Config, then saves
    ''' the returned security code, status code, message and dates on the document.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Try
            If MultiData.Rows.Count > 0 Then
                Dim ESTATUS As String = ""
                If MultiData.CurrentRow IsNot Nothing Then
                    With MultiData.CurrentRow
                        SAFACT1.NumeroD = .Cells("NumeroD").FormattedValue()
                        JSON_FACTURA.NumeroNCF = .Cells("NumeroNCF").FormattedValue()
                        SAINT_CONSOLIDADO.TipoDoc = .Cells("TipoDoc").FormattedValue()
                        SAINT_CONSOLIDADO.CodigoCP = .Cells("Codigo").FormattedValue()

                        '-> VERIFICAR EXISTENCIA CONTENIDO
                        If JSON_FACTURA.Json_Fact_eCF = "" Then : Throw New ArgumentException("No existe información para cargar este documento ! ! !") : End If

                        ESTATUS = MELNEREX_JSON.Enviar_eNCF_MELNEREX(JSON_FACTURA.Json_Fact_eCF, MELNEREX_Config.Conf_DEMO, RichTextBox1)
                        If ESTATUS <> "" Then : Throw New ArgumentException(ESTATUS) : End If

                        ''->ACTUALIZAR STATUS Y CODIGO SEGURIDAD
                        If Not MELNEREX_JSON.MELNEREX_ENV_CSEG = "" Then
                            ESTATUS = SAINT_CONSOLIDADO.ModificarFacturaProcesada(MELNEREX_JSON.MELNEREX_ENV_CSEG, MELNEREX_JSON.MELNEREX_ENV_CODI, MELNEREX_JSON.MELNEREX_ENV_MENS, MELNEREX_JSON.MELNEREX_ENV_FFIR,
                                                                            MELNEREX_JSON.MELNEREX_ENV_FEMI, SAFACT1.NumeroD, SAINT_CONSOLIDADO.TipoDoc, SAINT_CONSOLIDADO.CodigoCP)
                            If ESTATUS <> "" Then : Throw New ArgumentException(ESTATUS) : End If
                            ' Reloading the list moves the current row and with it SAFACT1.NumeroD, so
                            ' the number is kept first and the same document is selected again by it.
                            Dim NumeroD As String = SAFACT1.NumeroD : Call BuscarFiltro() : Call PosicionarFilaDG_1("NumeroD", NumeroD, MultiData)
                        End If

                    End With
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation)
        End Try
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Call BuscarFiltro()
    End Sub

    ''' <summary>
    ''' Asks MELNEREX for the current status of the selected e-CF and saves the returned code,
    ''' message and dates on the document, then reloads the list on the same document.
    ''' </summary>
    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        Try

            If MultiData.Rows.Count > 0 Then
                Dim ESTATUS As String = ""
                If MultiData.CurrentRow IsNot Nothing Then
                    With MultiData.CurrentRow
                        SAFACT1.NumeroD = .Cells("NumeroD").FormattedValue()
                        SAINT_CONSOLIDADO.TipoDoc = .Cells("TipoDoc").FormattedValue()
                        JSON_FACTURA.NumeroNCF = .Cells("NumeroNCF").FormattedValue()
                        SAINT_CONSOLIDADO.CodigoCP = .Cells("Codigo").FormattedValue()
                        ' Only numbers starting with E are sent to the service; every other number
                        ' ends in the message below.
                        If Mid(JSON_FACTURA.NumeroNCF, 1, 1) = "E" Then ''' -> SI ES UNA FACTURA ELECTRONICA

                            '-> CONSULTAR POR API ESTATUS de ENCF . . . 
                            RichTextBox1.Text = ""

                            ' Authentication here takes no settings of its own, and the status
                            ' query uses Conf_RNCE and Conf_DEMO exactly as they are already
                            ' stored in MELNEREX_Config.
                            ESTATUS = MELNEREX_JSON.AutenticacionConf(RichTextBox1)
                            If ESTATUS <> "" Then : Throw New ArgumentException(ESTATUS) : End If

                            ESTATUS = MELNEREX_JSON.Estatus_eCF_MELNEREX(MELNEREX_Config.Conf_RNCE, JSON_FACTURA.NumeroNCF,
                                            MELNEREX_Config.Conf_DEMO, RichTextBox1)
                            If ESTATUS <> "" Then : Throw New ArgumentException(ESTATUS) : End If

                            ''->ACTUALIZAR STATUS Y CODIGO SEGURIDAD
                            ESTATUS = SAINT_CONSOLIDADO.ModificarFacturaProcesada(MELNEREX_JSON.MELNEREX_EST_CSEG, MELNEREX_JSON.MELNEREX_EST_CODI, MELNEREX_JSON.MELNEREX_EST_MENS, MELNEREX_JSON.MELNEREX_EST_FFIR,
                                            MELNEREX_JSON.MELNEREX_EST_FECH, SAFACT1.NumeroD, SAINT_CONSOLIDADO.TipoDoc, SAINT_CONSOLIDADO.CodigoCP)
                            If ESTATUS <> "" Then : Throw New ArgumentException(ESTATUS) : End If
                            Dim NumeroD As String = SAFACT1.NumeroD : Call BuscarFiltro() : Call PosicionarFilaDG_1("NumeroD", NumeroD, MultiData)

                        Else '-> FACTURA NO ES ELECTRONICA

                            ' This text is never empty, so the check on the next line always
                            ' throws and the Catch block shows it.
                            ESTATUS = "FACTURA NO VALIDA e-NCF" + vbCrLf +
                                      "Esta factura no es un comprobante electronico ! ! !"
                            If ESTATUS <> "" Then : Throw New ArgumentException(ESTATUS) : End If

                        End If
                    End With
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation)
        End Try
    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        ' Clears the stored JSON and the log, so Button2 refuses to send until the JSON is built
        ' again.
        JSON_FACTURA.Json_Fact_eCF = ""
        RichTextBox1.Text = ""
    End Sub

    ''' <summary>
    ''' Asks for confirmation and recalculates the totals, discounts and taxes of the selected
    ''' document, then reloads the list.
    ''' </summary>
    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        If MultiData.Rows.Count > 0 Then
            If MultiData.CurrentRow IsNot Nothing Then
                With MultiData.CurrentRow
                    SAFACT1.NumeroD = .Cells("NumeroD").FormattedValue()
                    SAINT_CONSOLIDADO.TipoDoc = .Cells("TipoDoc").FormattedValue()

                    Dim msg As MsgBoxResult = MsgBox("Esta seguro de recalcular los montos de esta factura?" + vbCrLf +
                                          "tenga en cuenta que este proceso modificara los montos de los totales generales, descuentos e impuestos aplicados . . .",
                                        MsgBoxStyle.Information + MsgBoxStyle.YesNo)
                    If msg = MsgBoxResult.Yes Then
                        Dim ESTATUS As String = SAFACT1.RecalcularFactura(SAFACT1.NumeroD, SAINT_CONSOLIDADO.TipoDoc, 0)
                        ' A non-empty status leaves the list untouched and shows nothing; on
                        ' success the row is found again by both number and document type, since
                        ' the list holds several document types.
                        If ESTATUS = "" Then
                            Dim NumeroD As String = SAFACT1.NumeroD, TipoDoc As String = SAINT_CONSOLIDADO.TipoDoc
                            Call BuscarFiltro() : Call PosicionarFilaDG_2("NumeroD", "TipoDoc", NumeroD, TipoDoc, MultiData)
                        End If
                    End If

                End With
            End If
        End If
    End Sub

    Private Sub Label1_Resize(sender As Object, e As EventArgs) Handles Label1.Resize
        ' The address labels may be no wider than the company name label and at most 170 pixels
        ' high, so long addresses wrap under it.
        Dim Ancho As Integer = Label1.Width : Label8.MaximumSize = New Drawing.Size(Ancho, 170)
        Label15.MaximumSize = New Drawing.Size(Ancho, 170)
    End Sub

    ''' <summary>
    ''' Fills the shared report fields from the current row: the three keys, the report name for the
    ''' document type and the field names those keys are matched against.
    ''' </summary>
    Sub DatosReporte()
        If MultiData.Rows.Count > 0 Then
            If MultiData.CurrentRow IsNot Nothing Then
                With MultiData.CurrentRow
                    RepNumeroD = .Cells("NumeroD").FormattedValue()
                    RepTipoDoc = .Cells("TipoDoc").FormattedValue()
                    RepCodigoCP = .Cells("Codigo").FormattedValue()
                    If RepTipoDoc = "A" Then : RepNombre = VerNombRepAsig("Factura") : End If
                    If RepTipoDoc = "B" Then : RepNombre = VerNombRepAsig("Devolución de venta") : End If
                    If RepTipoDoc = "H" Then : RepNombre = VerNombRepAsig("Compra") : End If
                    If RepTipoDoc = "I" Then : RepNombre = VerNombRepAsig("Devolución de compra") : End If
                    ' Purchases and purchase returns (H and I) are matched on TipoCom and CodProv,
                    ' all other types on TipoFac and CodClie, always together with NumeroD.
                    RepEtqTDoc = If(RepTipoDoc = "H" Or RepTipoDoc = "I", "NumeroD,TipoCom,CodProv", "NumeroD,TipoFac,CodClie")
                End With
            End If
        End If
    End Sub

    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click
        If MultiData.Rows.Count = 0 Then : Exit Sub : End If
        Call DatosReporte()
        ' The three quoted values pair in order with the three field names in RepEtqTDoc and the
        ' three = operators.
        ImprimirRPT("0", RepNombre, "Pantalla", "1", RepEtqTDoc, "'" & RepNumeroD & "','" & RepTipoDoc & "','" & RepCodigoCP & "'", "=,=,=", "Screen")
    End Sub

    Private Sub Button8_Click(sender As Object, e As EventArgs) Handles Button8.Click
        If MultiData.Rows.Count = 0 Then : Exit Sub : End If
        Call DatosReporte()
        With SaveFileDialog1
            ' The proposed file name joins the report name and document number, as in a report
            ' name followed by " Nro 123.pdf".
            .FileName = RepNombre + " Nro " + RepNumeroD + ".pdf"
            .Filter = "All files (*.PDF*)|*.PDF*"
        End With
        If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
            Dim Fich As String = SaveFileDialog1.FileName
            ImprimirRPT("0", RepNombre, Fich, "1", RepEtqTDoc, "'" & RepNumeroD & "','" & RepTipoDoc & "','" & RepCodigoCP & "'", "=,=,=", "PDF")
            MsgBox("Documento Creado Satisfactoriamente", vbInformation)
            ' Without a program that opens PDF files (as under Mono on Linux) the document stays
            ' created and unopened.
            Try
                Process.Start(Fich)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Error al abrir documento", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    Private Sub Button9_Click(sender As Object, e As EventArgs) Handles Button9.Click
        If MultiData.Rows.Count = 0 Then : Exit Sub : End If
        Call DatosReporte()
        With PrintDialog1
            .AllowSomePages = True
            .PrintToFile = True
        End With
        If PrintDialog1.ShowDialog() = DialogResult.OK Then
            ' The chosen printer and copy count are kept in the shared fields and passed on to the
            ' report call.
            NombreImp = PrintDialog1.PrinterSettings.PrinterName : CantCopia = PrintDialog1.PrinterSettings.Copies
            ImprimirRPT("0", RepNombre, NombreImp, CantCopia, RepEtqTDoc,
                            "'" & RepNumeroD & "','" & RepTipoDoc & "','" & RepCodigoCP & "'", "=,=,=", "Printer")
        End If
    End Sub

    ''' <summary>
    ''' Cancels the selected e-CF: authenticates, builds the cancellation JSON for a range that
    ''' starts and ends at the same number, sends it, and updates the document only when the reply
    ''' code is 80.
    ''' </summary>
    Private Sub Button10_Click(sender As Object, e As EventArgs) Handles Button10.Click
        Try
            If MultiData.Rows.Count > 0 Then
                Dim ESTATUS As String = ""
                If MultiData.CurrentRow IsNot Nothing Then
                    With MultiData.CurrentRow
                        SAFACT1.NumeroD = .Cells("NumeroD").FormattedValue()
                        SAINT_CONSOLIDADO.TipoDoc = .Cells("TipoDoc").FormattedValue()

                        JSON_FACTURA.NumeroNCF = .Cells("NumeroNCF").FormattedValue()
                        JSON_FACTURA.TipDocNCF = .Cells("TipoEcf").FormattedValue()

                        SAINT_CONSOLIDADO.CodigoCP = .Cells("Codigo").FormattedValue()
                        If Mid(JSON_FACTURA.NumeroNCF, 1, 1) = "E" Then ''' -> SI ES UNA FACTURA ELECTRONICA

                            RichTextBox1.Text = ""
                            ESTATUS = MELNEREX_JSON.AutenticacionConf(RichTextBox1)
                            If ESTATUS <> "" Then : Throw New ArgumentException(ESTATUS) : End If

                            ' The token comes from the authentication just done, and the document
                            ' type from the TipoEcf cell read above.
                            ESTATUS = JSON_FACTURA.MELNEREX_Anulacion(MELNEREX_JSON.MELNEREX_AUT_TOKN, MELNEREX_Config.Conf_RNCE,
                                                JSON_FACTURA.NumeroNCF, JSON_FACTURA.NumeroNCF, JSON_FACTURA.TipDocNCF, RichTextBox1)
                            If ESTATUS <> "" Then : Throw New ArgumentException(ESTATUS) : End If

                            '-> AQUI VERIFICAR QUE EXISTA UN JSON QUE ZIPEAR E ENVIAR.
                            ESTATUS = MELNEREX_JSON.Enviar_Anulacion_eNCF_MELNEREX(JSON_FACTURA.Json_Anul_eCF, MELNEREX_Config.Conf_DEMO, RichTextBox1)
                            If ESTATUS <> "" Then : Throw New ArgumentException(ESTATUS) : End If

                            ' Any other code leaves the document and the list as they are, with
                            ' the reply left in the log box.
                            If MELNEREX_JSON.MELNEREX_ANU_CODI = 80 Then

                                ' Only the status code and message are saved; the security code
                                ' and both dates are passed as empty strings.
                                ESTATUS = SAINT_CONSOLIDADO.ModificarFacturaProcesada("", MELNEREX_JSON.MELNEREX_ANU_CODI, MELNEREX_JSON.MELNEREX_ANU_MENS, "", "", SAFACT1.NumeroD,
                                                SAINT_CONSOLIDADO.TipoDoc, SAINT_CONSOLIDADO.CodigoCP)
                                If ESTATUS <> "" Then : Throw New ArgumentException(ESTATUS) : End If

                                Dim NumeroD As String = SAFACT1.NumeroD : Call BuscarFiltro() : Call PosicionarFilaDG_1("NumeroD", NumeroD, MultiData)
                            End If

                        Else '-> FACTURA NO ES ELECTRONICA

                            ESTATUS = "FACTURA NO VALIDA e-NCF" + vbCrLf +
                                      "Esta factura no es un comprobante electronico ! ! !"

                            ' As in Button4, the message is never empty, so this always ends in
                            ' the message box.
                            If ESTATUS <> "" Then : Throw New ArgumentException(ESTATUS) : End If

                        End If
                    End With
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation)
        End Try
    End Sub

    Private Sub Form6_Closing(sender As Object, e As CancelEventArgs) Handles MyBase.Closing
        ' Closing this window shows Form5 again.
        Form5.Show()
    End Sub
End Class
