''' <summary>
''' Lists the stored database connections in the Conexiones grid and lets the user copy one into
''' Form2's connection fields or delete one. Loading fills the grid and then positions it using
''' Form2.TextBox1's instance text, so Form2 must already hold that value. Double-click and Button3
''' both go through Seleccionar, which copies the current row into Form2 and closes this form.
''' Label1 works as a drag handle through three mouse handlers that share the offset and Arrastre
''' fields.
''' </summary>
Public Class Form3
    Private Sub Form3_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Call CargarConexiones()
        ' This runs after CargarConexiones, so the grid already has rows when it is positioned.
        Call PosicionarFilaDG_2("DesIstan", "Status", Form2.TextBox1.Text, "1", Conexiones)
    End Sub
    ''' <summary>
    ''' Función que carga las conexiones de BD en la Grilla
    ''' </summary>
    Sub CargarConexiones()

        Conexiones.DataSource = Conex.MostrarConexionesAPP
        Conexiones.Columns("Descrip").HeaderText = "Descripcion"
        Conexiones.Columns("DesIstan").HeaderText = "Instancia"
        Conexiones.Columns("DesBD").HeaderText = "Base de datos"
        Conexiones.Columns("App").HeaderText = "App"
        Conexiones.Columns("Status").HeaderText = "Status"
        ' Columns outside this list are hidden, such as CadConex, Usuario, Pass and Pais. They
        ' stay in the data source, and Button1_Click and Seleccionar still read them.
        For Each col As DataGridViewColumn In Conexiones.Columns
            Select Case col.Name
                Case "Descrip", "DesIstan", "DesBD", "App", "Status", "Estacion"
                    col.Visible = True
                Case Else
                    col.Visible = False
            End Select
        Next
        Conexiones.Columns("Descrip").Width = 240
        Conexiones.Columns("DesIstan").Width = 130
        Conexiones.Columns("DesBD").Width = 130
        Conexiones.Columns("App").Width = 100
        Conexiones.Columns("Status").Width = 40
        Conexiones.Columns("Estacion").Width = 120
    End Sub

    Private Sub Conexiones_DoubleClick(sender As Object, e As EventArgs) Handles Conexiones.DoubleClick
        Call Seleccionar()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        Dim fila As DataGridViewRow = Conexiones.CurrentRow
        ' CurrentRow is read before this check, but it is only used when the grid has rows.
        If Conexiones.Rows.Count > 0 Then
            ' Only connections whose App is "RALVOTIA" can be deleted; any other row is ignored
            ' without a message.
            If CStr(fila.Cells("App").FormattedValue) = "RALVOTIA" Then
                Beep()
                If MsgBox("Esta Seguro que desea Borrar esta Conexión", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "ALERTA") = MsgBoxResult.Yes Then
                    ' The row is deleted by its hidden CadConex value, and the grid is then
                    ' reloaded so the row disappears.
                    Call Conex.BorrarConexion(CStr(fila.Cells("CadConex").FormattedValue))
                    Call CargarConexiones()
                End If
            End If

        End If
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Call Me.Close()
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Call Seleccionar()
    End Sub

    Public Sub Seleccionar()
        Dim fila As DataGridViewRow = Conexiones.CurrentRow
        If Conexiones.Rows.Count > 0 Then

            Form2.TextBox5.Text = fila.Cells("Descrip").FormattedValue
            Form2.TextBox1.Text = fila.Cells("DesIstan").FormattedValue
            Form2.TextBox2.Text = fila.Cells("DesBD").FormattedValue
            Form2.TextBox3.Text = fila.Cells("Usuario").FormattedValue
            Form2.TextBox4.Text = fila.Cells("Pass").FormattedValue
            ' Pais is passed to Form2.BuscarComboPais instead of being set directly like the text
            ' boxes.
            Form2.BuscarComboPais(CStr(fila.Cells("Pais").FormattedValue))
            Call Me.Close()
        End If
    End Sub

    Private Sub Conexiones_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles Conexiones.CellFormatting
        ' This runs on every formatting event, so each cell draws in 8-point regular whatever the
        ' grid's own font is.
        e.CellStyle.Font = New Font("Microsoft Sans Serif", 8, FontStyle.Regular)

    End Sub

    '------------------------Mantener el Form arrastrable---------------------
    Private ex, ey As Integer
    Private Arrastre As Boolean = False

    Private Sub Label1_MouseDown(sender As Object, e As MouseEventArgs) Handles Label1.MouseDown
        ' ex and ey keep the click's offset inside Label1 for use while dragging.
        ex = e.X
        ey = e.Y
        Arrastre = True
    End Sub

    Private Sub Label1_MouseUp(sender As Object, e As MouseEventArgs) Handles Label1.MouseUp
        Arrastre = False
    End Sub

    Private Sub Label1_MouseMove(sender As Object, e As MouseEventArgs) Handles Label1.MouseMove
        If Arrastre Then
            ' Example: mouse at screen (500,300), form at (400,200), ex=10 and ey=5. That gives
            ' the point (90,95), which PointToScreen converts before it becomes the new Location.
            Me.Location = Me.PointToScreen(New Point(Windows.Forms.Control.MousePosition.X - Me.Location.X - ex, Windows.Forms.Control.MousePosition.Y - Me.Location.Y - ey))
        End If
    End Sub
End Class
