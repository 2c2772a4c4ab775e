Imports System.Globalization
Imports System.Net
Imports System.Threading

''' <summary>
''' Shared helpers of RALVOTIA: the last error text, the log box of the e-CF calls, string
''' clean-up, grid and label styling, the regional format and the internet check.
''' </summary>
Public Module Utilitarios

    ''' <summary>
    ''' Text of the last error, set by the query helpers that return Nothing instead of showing a
    ''' message box. Callers clear it before a call and read it afterwards.
    ''' </summary>
    Public ErrorLog As String = ""

    ''' <summary>
    ''' Appends the text to the box on a new line, prefixed with the time, and scrolls to it.
    ''' Safe from any thread: it goes through Invoke when the box needs it. Empty text or no box
    ''' does nothing.
    ''' </summary>
    Public Sub LogStatusSync(Cadena_F As String, RichTextBox As RichTextBox)
        If String.IsNullOrEmpty(Cadena_F) OrElse RichTextBox Is Nothing OrElse RichTextBox.IsDisposed Then Exit Sub
        If RichTextBox.InvokeRequired Then
            RichTextBox.Invoke(New Action(Of String, RichTextBox)(AddressOf LogStatusSync), Cadena_F, RichTextBox)
            Exit Sub
        End If
        RichTextBox.AppendText(Format(Now, "HH:mm:ss") & " " & Cadena_F & vbCrLf)
        RichTextBox.SelectionStart = RichTextBox.TextLength : RichTextBox.ScrollToCaret()
    End Sub

    ''' <summary>
    ''' Keeps only the digits 0-9 of the text: "FAC-00012" gives "00012". Nothing gives "".
    ''' </summary>
    Public Function SoloNumeros(Cad_F As String) As String
        Return New String((If(Cad_F, "")).Where(Function(c) c >= "0"c AndAlso c <= "9"c).ToArray())
    End Function

    ''' <summary>
    ''' Returns "Activo" while a form of the same name as the given one is open, otherwise
    ''' "Inactivo". The check goes by name, so passing a default instance that was never shown
    ''' does not count as open.
    ''' </summary>
    Public Function FormActivo(Formulario As Form) As String
        If Formulario Is Nothing Then Return "Inactivo"
        For Each F As Form In Application.OpenForms
            If F Is Formulario OrElse F.Name = Formulario.Name Then Return "Activo"
        Next
        Return "Inactivo"
    End Function

    ''' <summary>
    ''' Converts a date text from the licence API ("yyyy-MM-dd", optionally with the time, or
    ''' "dd/MM/yyyy") to a Date. Any other text is tried with the current culture; text that is
    ''' not a date gives Date.MinValue.
    ''' </summary>
    Public Function ConvertDate(Fecha_F As String) As Date
        Dim Formatos() As String = {"yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd'T'HH:mm:ss", "yyyy-MM-dd", "dd/MM/yyyy HH:mm:ss", "dd/MM/yyyy", "yyyyMMdd"}
        Dim Fecha As Date
        Dim Texto As String = Trim(If(Fecha_F, ""))
        If Date.TryParseExact(Texto, Formatos, CultureInfo.InvariantCulture, DateTimeStyles.None, Fecha) Then Return Fecha
        If Date.TryParse(Texto, Fecha) Then Return Fecha
        Return Date.MinValue
    End Function

    ''' <summary>
    ''' Prepares a text value for a SQL parameter: Nothing becomes "" and the outer spaces are
    ''' trimmed. Quotes are left as they are, because the value travels as a parameter.
    ''' </summary>
    Public Function CadSQL(Cad_F As String) As String
        Return Trim(If(Cad_F, ""))
    End Function

    ''' <summary>
    ''' Makes current the first row whose column Columna_F holds Valor_F (compared as text).
    ''' Nothing changes when no row matches.
    ''' </summary>
    Public Sub PosicionarFilaDG_1(Columna_F As String, Valor_F As String, DGV As DataGridView)
        For Each Fila As DataGridViewRow In DGV.Rows
            If Convert.ToString(Fila.Cells(Columna_F).Value).Trim() = Trim(Valor_F) Then
                PosicionarEnFila(DGV, Fila, Columna_F) : Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Makes current the first row whose column Columna1_F holds Valor1_F and whose column
    ''' Columna2_F holds Valor2_F (compared as text). Nothing changes when no row matches.
    ''' </summary>
    Public Sub PosicionarFilaDG_2(Columna1_F As String, Columna2_F As String, Valor1_F As String, Valor2_F As String, DGV As DataGridView)
        For Each Fila As DataGridViewRow In DGV.Rows
            If Convert.ToString(Fila.Cells(Columna1_F).Value).Trim() = Trim(Valor1_F) AndAlso
               Convert.ToString(Fila.Cells(Columna2_F).Value).Trim() = Trim(Valor2_F) Then
                PosicionarEnFila(DGV, Fila, Columna1_F) : Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sets the current cell on the row: the named column when visible, else the first visible
    ''' cell; then selects the row and scrolls it into view.
    ''' </summary>
    Private Sub PosicionarEnFila(DGV As DataGridView, Fila As DataGridViewRow, Columna_F As String)
        Dim Celda As DataGridViewCell = Fila.Cells(Columna_F)
        If Not Celda.Visible Then Celda = Fila.Cells.Cast(Of DataGridViewCell)().FirstOrDefault(Function(c) c.Visible)
        If Celda Is Nothing Then Exit Sub
        DGV.CurrentCell = Celda : Fila.Selected = True
        If Not Fila.Displayed Then DGV.FirstDisplayedScrollingRowIndex = Fila.Index
    End Sub

    ''' <summary>
    ''' Sets the current thread's culture to Spanish with fixed formats: dates "dd/MM/yyyy"
    ''' (separator "/", time "HH:mm:ss") and amounts with "," for decimals and "." for thousands,
    ''' so 1234.5 formatted "##,##0.00" shows "1.234,50". It keeps the current culture's names
    ''' when it is already Spanish; otherwise it starts from "es-ES". Call it on each thread that
    ''' formats (the worker threads too).
    ''' </summary>
    Public Sub Configuracion_Regional_Personalizado()
        Dim Base As CultureInfo = If(Thread.CurrentThread.CurrentCulture.TwoLetterISOLanguageName = "es", Thread.CurrentThread.CurrentCulture, New CultureInfo("es-ES"))
        Dim Cultura As CultureInfo = CType(Base.Clone(), CultureInfo)
        With Cultura.DateTimeFormat
            .DateSeparator = "/" : .ShortDatePattern = "dd/MM/yyyy" : .TimeSeparator = ":" : .LongTimePattern = "HH:mm:ss"
        End With
        With Cultura.NumberFormat
            .NumberDecimalSeparator = "," : .NumberGroupSeparator = "."
            .CurrencyDecimalSeparator = "," : .CurrencyGroupSeparator = "."
            .PercentDecimalSeparator = "," : .PercentGroupSeparator = "."
        End With
        Thread.CurrentThread.CurrentCulture = Cultura
    End Sub

    ''' <summary>
    ''' Fits the label's text inside its client area, word-wrapped, with the largest font size
    ''' from TamMax_F down to 6 points. The font family and style are kept.
    ''' </summary>
    Public Sub AjustarTextoLabel(Etiqueta As Label, TamMax_F As Single)
        Dim Flags As TextFormatFlags = TextFormatFlags.WordBreak Or TextFormatFlags.TextBoxControl
        Dim Tam As Single = TamMax_F
        Do
            Using F As New Font(Etiqueta.Font.FontFamily, Tam, Etiqueta.Font.Style)
                Dim Medida As Size = TextRenderer.MeasureText(Etiqueta.Text, F, New Size(Etiqueta.ClientSize.Width, Integer.MaxValue), Flags)
                If Medida.Height <= Etiqueta.ClientSize.Height AndAlso Medida.Width <= Etiqueta.ClientSize.Width OrElse Tam <= 6 Then Exit Do
            End Using
            Tam -= 0.5F
        Loop
        If Etiqueta.Font.Size <> Tam Then Etiqueta.Font = New Font(Etiqueta.Font.FontFamily, Tam, Etiqueta.Font.Style)
    End Sub

    ''' <summary>
    ''' Removes the line breaks (CR and LF) at the end of the text: "a" + vbNewLine gives "a".
    ''' Nothing gives "".
    ''' </summary>
    Public Function QuitarSalto(Cad_F As String) As String
        Return If(Cad_F, "").TrimEnd(ChrW(13), ChrW(10))
    End Function

    ''' <summary>
    ''' Returns the text up to its first line break (CR or LF), or the whole text when it has
    ''' none. Nothing gives "".
    ''' </summary>
    Public Function PrimeraLineaCad(Cad_F As String) As String
        Dim Texto As String = If(Cad_F, "")
        Dim Pos As Integer = Texto.IndexOfAny({ChrW(13), ChrW(10)})
        Return If(Pos < 0, Texto, Texto.Substring(0, Pos))
    End Function

    ''' <summary>
    ''' True when a web request to https://www.google.com/ gets an answer, False on any failure.
    ''' Same check as the Actualizador's Form1.
    ''' </summary>
    Public Function ConexionInternet() As Boolean
        Dim request As WebRequest = WebRequest.Create(New Uri("https://www.google.com/"))
        Try
            request.GetResponse().Close()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Shows the selected rows in bold and the other rows in the grid's normal font.
    ''' </summary>
    Public Sub ActStyle_DGV_Seleccion(DGV As DataGridView)
        Dim Normal As Font = DGV.DefaultCellStyle.Font
        If Normal Is Nothing Then Normal = DGV.Font
        For Each Fila As DataGridViewRow In DGV.Rows
            If Fila.Selected <> (Fila.DefaultCellStyle.Font IsNot Nothing) Then
                Fila.DefaultCellStyle.Font = If(Fila.Selected, New Font(Normal, FontStyle.Bold), Nothing)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Gives the row at index Fila_F (every row when it is -1) the grid's default fore colors,
    ''' normal and selected, clearing any color set on the row before.
    ''' </summary>
    Public Sub ActStyle_DGV_ForeColor(DGV As DataGridView, Fila_F As Integer)
        For Each Fila As DataGridViewRow In DGV.Rows
            If Fila_F = -1 OrElse Fila.Index = Fila_F Then
                Fila.DefaultCellStyle.ForeColor = DGV.DefaultCellStyle.ForeColor
                Fila.DefaultCellStyle.SelectionForeColor = DGV.DefaultCellStyle.SelectionForeColor
            End If
        Next
    End Sub

End Module
