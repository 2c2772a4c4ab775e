Imports System.ComponentModel
Imports TableDependency.SqlClient

''' <summary>
''' Invoice monitor: lists the e-CF documents of every station in the date range (Form15, which
''' inherits this form, only those of this station) and reloads the list by itself when SAFACT or
''' SACOMP change, through the watchers Dep1 and Dep2. The selected document is printed with this
''' station's print assignment, or sent as PDF to its customer (provider for purchases) by e-mail or
''' WhatsApp when the assignment of its prefix allows it. The contact fields on the right are looked
''' up, and for customers corrected in SACLIE, before sending.
''' </summary>
Public Class Form10

    ''' <summary>TipoDoc|NumeroD|Codigo of the document whose contact the fields show.</summary>
    Private DocActual As String = ""
    Private Pendiente, Recargando As Integer

    ''' <summary>Station whose documents are listed; "" lists every station.</summary>
    Protected Overridable ReadOnly Property EstacionLista As String
        Get
            Return ""
        End Get
    End Property

    Private Sub Form10_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Label1.Text = Me.Text
        Call BuscarFacturas()
        Try
            Dep1 = New SqlTableDependency(Of SAFACT)(ConxSQL, "SAFACT")
            Dep2 = New SqlTableDependency(Of SACOMP)(ConxSQL, "SACOMP")
            AddHandler Dep1.OnChanged, AddressOf Dep_OnChanged
            AddHandler Dep2.OnChanged, AddressOf Dep_OnChanged
            AddHandler Dep1.OnError, AddressOf Dep_OnError
            AddHandler Dep2.OnError, AddressOf Dep_OnError
            Dep1.Start() : Dep2.Start()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al iniciar monitor de facturas", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Raised on a pool thread for each changed row: one reload is queued on the form's thread until
    ''' it runs, however many rows changed.
    ''' </summary>
    Private Sub Dep_OnChanged(sender As Object, e As EventArgs)
        Try
            If IsHandleCreated AndAlso Threading.Interlocked.Exchange(Pendiente, 1) = 0 Then BeginInvoke(New MethodInvoker(AddressOf Recargar))
        Catch ex As InvalidOperationException
            ' The form was closed meanwhile.
        End Try
    End Sub

    Private Sub Dep_OnError(sender As Object, e As ErrorEventArgs)
        Try
            If IsHandleCreated Then BeginInvoke(Sub() MessageBox.Show(e.Message, "Error en monitor de facturas", MessageBoxButtons.OK, MessageBoxIcon.Error))
        Catch ex As InvalidOperationException
        End Try
    End Sub

    ''' <summary>Reloads the list and selects the same document again, keeping the contact fields as typed.</summary>
    Private Sub Recargar()
        Pendiente = 0
        Dim Partes() As String = Split(DocActual, "|")
        Recargando = 1 : Call BuscarFacturas()
        If Partes.Length = 3 Then PosicionarFilaDG_2("NumeroD", "TipoDoc", Partes(1), Partes(0), MultiData)
        Recargando = 0 : Call SeleccionarDocumento()
    End Sub

    Public Sub BuscarFacturas()
        Dim DT As DataTable = MostrarFACTURAS_VC("", "A','B','T','H','I", "", "'E31','E32','E33','E34','E41','E43','E44','E45','E46'", "", "", EstacionLista,
                                                 DateTimePicker1.Value.ToString("yyyyMMdd"), DateTimePicker2.Value.ToString("yyyyMMdd"))
        If DT Is Nothing Then Exit Sub
        MultiData.DataSource = DT
        For Each col As DataGridViewColumn In MultiData.Columns
            col.Visible = {"FechaE", "NumeroD", "Descrip", "CodEsta", "MtoTotal", "StatusNCF"}.Contains(col.Name)
        Next
        MultiData.Columns("FechaE").HeaderText = "Emisión" : MultiData.Columns("NumeroD").HeaderText = "e-CF"
        MultiData.Columns("Descrip").HeaderText = "Descripción" : MultiData.Columns("CodEsta").HeaderText = "Estación"
        MultiData.Columns("MtoTotal").HeaderText = "Monto" : MultiData.Columns("StatusNCF").HeaderText = "Estado"
        MultiData.Columns("FechaE").DefaultCellStyle.Format = "dd/MM/yyyy"
        MultiData.Columns("MtoTotal").DefaultCellStyle.Format = "##,##0.00"
        MultiData.Columns("Descrip").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
    End Sub

    Private Sub DateTimePicker_ValueChanged(sender As Object, e As EventArgs) Handles DateTimePicker1.ValueChanged, DateTimePicker2.ValueChanged
        Call BuscarFacturas()
    End Sub

    Private Sub MultiData_CurrentCellChanged(sender As Object, e As EventArgs) Handles MultiData.CurrentCellChanged
        If Recargando = 0 Then Call SeleccionarDocumento()
    End Sub

    ''' <summary>The selected document's value in column Col, as text.</summary>
    Function Celda(Col As String) As String
        Return Convert.ToString(MultiData.CurrentRow.Cells(Col).Value)
    End Function

    ''' <summary>Purchases (H, I) belong to a provider; the other documents to a customer.</summary>
    Function EsCompra() As Boolean
        Return Celda("TipoDoc") = "H" Or Celda("TipoDoc") = "I"
    End Function

    ''' <summary>Fills the contact fields from SACLIE, or SAPROV for purchases, when another document is selected.</summary>
    Sub SeleccionarDocumento()
        If MultiData.CurrentRow Is Nothing Then Exit Sub
        Dim Clave As String = Celda("TipoDoc") & "|" & Celda("NumeroD") & "|" & Celda("Codigo")
        If Clave = DocActual Then Exit Sub
        DocActual = Clave
        Dim DT As DataTable = If(EsCompra(), MostrarProveedores(Celda("Codigo"), ""), MostrarSACLIE(Celda("Codigo")))
        TextBox1.Text = Celda("Codigo") : TextBox2.Text = Celda("Descrip") : TextBox3.Text = "" : TextBox4.Text = ""
        If DT IsNot Nothing AndAlso DT.Rows.Count > 0 Then Call MostrarContacto(DT.Rows(0))
        Button5.Enabled = Not EsCompra()
    End Sub

    Sub MostrarContacto(Fila As DataRow)
        ' SACLIE rows (MostrarSACLIE) name the code CodClie; the searches name it Codigo.
        TextBox1.Text = Fila(If(Fila.Table.Columns.Contains("Codigo"), "Codigo", "CodClie")).ToString : TextBox2.Text = Fila("Descrip").ToString
        ' Telef first, as CrearClienteBasico saves the phone there.
        TextBox3.Text = If(Fila("Telef").ToString <> "", Fila("Telef").ToString, Fila("Movil").ToString)
        TextBox4.Text = Fila("Email").ToString
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        ' Searches by the start of code, RNC, name, e-mail or phone; an exact code is preferred.
        If MultiData.CurrentRow Is Nothing OrElse TextBox1.Text = "" Then Exit Sub
        Dim DT As DataTable = If(EsCompra(), MostrarProveedores("", TextBox1.Text), MostrarClientes("", TextBox1.Text))
        If DT Is Nothing Then Exit Sub
        Dim Fila As DataRow = DT.AsEnumerable().OrderBy(Function(R) If(R("Codigo").ToString = TextBox1.Text, 0, 1)).FirstOrDefault()
        If Fila Is Nothing Then
            MsgBox("No se encontró " + If(EsCompra(), "proveedor", "cliente") + " para " + TextBox1.Text, MsgBoxStyle.Exclamation)
        Else
            Call MostrarContacto(Fila)
        End If
    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        ' Creates the customer when the code is new; otherwise updates its phone and e-mail.
        If TextBox1.Text = "" Then Exit Sub
        CrearClienteBasico(TextBox1.Text, TextBox2.Text, TextBox3.Text, TextBox4.Text)
    End Sub

    ''' <summary>This station's print assignment (printer, report, copies) for the selected document's prefix.</summary>
    Function Asignacion() As DataRow
        Dim DT As DataTable = MostrarReportesAsignados(My.Settings.CodSucu, Estacion)
        If DT Is Nothing Then Throw New ArgumentException(ErrorLog)
        Dim Fila As DataRow = DT.AsEnumerable().FirstOrDefault(Function(R) R("Prefix").ToString = Celda("PrefixNCF"))
        If Fila Is Nothing Then Throw New ArgumentException("La estación " + Estacion + " no tiene impresión asignada para " + Celda("PrefixNCF") + " ! ! !")
        Return Fila
    End Function

    ''' <summary>Refuses unless the print server lets this station send the selected prefix by Campo (EnvEmail or EnvWhatsApp).</summary>
    Sub VerificarEnvio(Campo As String)
        Dim DT As DataTable = MostrarEstacionesPrintServer(Estacion)
        If DT Is Nothing OrElse Not DT.AsEnumerable().Any(Function(R) R("Prefix").ToString = Celda("PrefixNCF") AndAlso R(Campo).ToString = "1") Then
            Throw New ArgumentException("El servidor de impresión no permite este envío de " + Celda("PrefixNCF") + " en la estación " + Estacion + " ! ! !")
        End If
    End Sub

    ''' <summary>Makes the selected document's PDF under RutReportEmail with the assigned report; returns its path.</summary>
    Function CrearPDF() As String
        Dim Reporte As String = Asignacion()("Reporte").ToString
        IO.Directory.CreateDirectory(RutReportEmail)
        Dim Ruta As String = RutReportEmail + Celda("NumeroD") + ".pdf"
        Dim ESTATUS As String = ImprimirRPT("0", Reporte, Ruta, "1", If(EsCompra(), "NumeroD,TipoCom,CodProv", "NumeroD,TipoFac,CodClie"),
                                            "'" & Celda("NumeroD") & "','" & Celda("TipoDoc") & "','" & Celda("Codigo") & "'", "=,=,=", "PDF")
        If ESTATUS <> "" Then Throw New ArgumentException(ESTATUS)
        If Not IO.File.Exists(Ruta) Then Throw New ArgumentException("No se pudo crear el documento " + Ruta)
        Return Ruta
    End Function

    Sub CargarEmpresa()
        Dim DT As DataTable = SACONF.MostrarSACONF(My.Settings.CodSucu)
        If DT Is Nothing OrElse DT.Rows.Count = 0 Then Exit Sub
        With DT.Rows(0)
            SACONF.DES_EMP = .Item("Descrip").ToString : SACONF.RNC_EMP = .Item("RIF").ToString
            SACONF.TLF_EMP = .Item("Telef").ToString : SACONF.COR_EMP = .Item("Email").ToString
            SACONF.DIR_EMP = Trim(.Item("Direc1").ToString + " " + .Item("Direc2").ToString)
        End With
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If MultiData.CurrentRow Is Nothing Then Exit Sub
        Try
            Dim Asig As DataRow = Asignacion()
            Dim ESTATUS As String = ImprimirReporte(Asig("Prefix").ToString, Asig("Reporte").ToString, Asig("Printer").ToString, Asig("Copias"),
                                                    Celda("NumeroD"), Celda("TipoDoc"), Celda("Codigo"))
            If ESTATUS <> "" Then Throw New ArgumentException(ESTATUS)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al imprimir documento", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        If MultiData.CurrentRow Is Nothing Then Exit Sub
        Try
            Call VerificarEnvio("EnvEmail")
            If TextBox4.Text = "" Then Throw New ArgumentException("Indique el correo del destinatario ! ! !")
            Dim Ruta As String = CrearPDF()
            Call CargarEmpresa()
            Enviar_Correo(TextBox4.Text, "", "", SACONF.DES_EMP + " - Documento " + Celda("NumeroD"),
                          "Estimado(a) " + TextBox2.Text + ":" + vbCrLf + "Adjunto su comprobante fiscal electrónico " + Celda("NumeroD") + "." + vbCrLf + vbCrLf + SACONF.DES_EMP, Ruta)
            If RespCorreo <> "1" Then Throw New ArgumentException(RespCorreo)
            MsgBox("Correo enviado satisfactoriamente", vbInformation)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al enviar correo", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        If MultiData.CurrentRow Is Nothing Then Exit Sub
        Try
            Call VerificarEnvio("EnvWhatsApp")
            Dim Telefono As String = Limpiar_Telf_WhatsApp(TextBox3.Text)
            If Telefono = "" Then Throw New ArgumentException("Indique el teléfono del destinatario ! ! !")
            Dim DT As DataTable = Mostrar_Conf_WhatsApp()
            If DT Is Nothing OrElse DT.Rows.Count = 0 Then Throw New ArgumentException("No existe configuración de WhatsApp ! ! !")
            Dim Ruta As String = CrearPDF()
            Call CargarEmpresa()
            Dim Monto = Function(Col As String) Format(If(IsDBNull(MultiData.CurrentRow.Cells(Col).Value), 0D, MultiData.CurrentRow.Cells(Col).Value), "##,##0.00")
            ' Values by the parameter IDs of Mostrar_Parametros_WhatsApp; ID 0 is left out of the template.
            Dim Valores() As String = {"NA", SACONF.DES_EMP, SACONF.RNC_EMP, SACONF.DIR_EMP, SACONF.TLF_EMP, SACONF.COR_EMP,
                TextBox2.Text, Celda("CLIE_RNC"), Celda("CLIE_DIR"), TextBox3.Text, TextBox4.Text, Monto("Saldo"), Monto("PagosA"),
                My.Settings.DesUsua, My.Settings.TlfUsua, My.Settings.DesEmail, My.Settings.DesCargo, My.Settings.DesNivl, "RALVOTIA", Me.Text}
            With DT.Rows(0)
                Dim P() As String = Enumerable.Range(1, 5).Select(Function(i) Valores(CInt(.Item("ApiParam" & i)))).ToArray()
                Dim ESTATUS As String = EnviarWhatsApp_App(.Item("ApiPhone").ToString, .Item("ApiToken").ToString, .Item("ApiPlant").ToString, Telefono,
                                                           P(0), P(1), P(2), P(3), P(4), Ruta, .Item("Activo").ToString)
                If ESTATUS <> "" Then Throw New ArgumentException(ESTATUS)
                ESTATUS = Insertar_Msg_WhatsApp(.Item("ApiID").ToString, Me.Text, Celda("NumeroD"), Celda("TipoDoc"), Celda("NumeroD") + ".pdf", Telefono,
                                                TextBox1.Text, TextBox2.Text, If(EsCompra(), "SACOMP", "SAFACT"))
                If ESTATUS <> "" Then Throw New ArgumentException(ESTATUS)
            End With
            MsgBox("Mensaje WhatsApp enviado satisfactoriamente", vbInformation)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al enviar WhatsApp", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub Form10_Closing(sender As Object, e As CancelEventArgs) Handles MyBase.Closing
        ' Closing this screen shows Form5 again.
        Form5.Show()
    End Sub

    Private Sub Form10_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' The watchers end with the form, whether it was closed or disposed.
        If Dep1 IsNot Nothing Then Dep1.Stop()
        If Dep2 IsNot Nothing Then Dep2.Stop()
    End Sub
End Class
