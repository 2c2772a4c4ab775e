' Builds a dashboard of document counts for the current date in two charts, a label and a progress
' gauge. On load, a BackgroundWorker runs the two DASHBOARD queries off the UI thread. It packs
' their tables and the date into a DashboardData result. RunWorkerCompleted then hands that result
' to CargarChart on the UI thread. CargarChartSincrono does the same queries and drawing on the
' calling thread with a different status palette. CargarIni stores the demo flag in Conf_DEMO,
' which PictureBox1_Click later reads to choose which portal to open.
Imports TableDependency.SqlClient
Imports TableDependency.Enums
Imports System.Windows.Forms.DataVisualization.Charting

Public Class Form14
    Private Sub Form14_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' Application.CurrentCulture sets the UI thread's culture, and CargarChart runs on that
        ' thread, so Format(Day, "dddd") yields Spanish day names for the Chart2 axis.
        Application.CurrentCulture = New System.Globalization.CultureInfo("es-ES")
        ' Process-wide ServicePointManager setting: later HTTP requests send their body without
        ' waiting for a 100-Continue reply.
        System.Net.ServicePointManager.Expect100Continue = False
        ' Turns off the cross-thread check for every control in the process.
        Control.CheckForIllegalCrossThreadCalls = False

        Panel2.Visible = True

        ' Iniciar carga async (no bloquea el hilo principal)
        If Not BackgroundWorker1.IsBusy Then
            BackgroundWorker1.WorkerSupportsCancellation = True
            BackgroundWorker1.RunWorkerAsync()
        End If

        ' CargarIni runs on the UI thread while the worker is still querying. It must run before
        ' any PictureBox1 click, because it is what fills Conf_DEMO.
        CargarIni()

    End Sub

    Public Sub CargarIni()
        ' An empty value and "1" both count as demo. Any other value, for example "0", shows
        ' production mode.
        Conf_DEMO = VerCampoRalvotiaConfigMELNEREX("EsDemo")

        If Conf_DEMO = "" Then
            Label2.Text = "Modo Demostrativo"
            Label2.ForeColor = Color.DarkBlue
        ElseIf Conf_DEMO = "1" Then
            Label2.Text = "Modo Demostrativo"
            Label2.ForeColor = Color.DarkBlue
        Else
            Label2.Text = "Modo Producción"
            Label2.ForeColor = Color.ForestGreen
        End If
    End Sub

    ''' <summary>
    ''' Same result as the worker path, but it queries on the caller's thread and blocks it. Its DT3
    ''' columns are untyped strings, so CInt converts them back. It also refreshes both panels and
    ''' the whole form.
    ''' </summary>
    Public Sub CargarChartSincrono()
        Try
            Dim FECHA_1 = Now()
            ' Eight-digit date key, zero-padded year, month and day, passed to both DASHBOARD
            ' queries.
            Dim FC1 As String = Format(FECHA_1, "yyyyMMdd")
            Dim DT As New DataTable
            Dim DT2 As New DataTable
            Dim DT3 As New DataTable
            Dim Serie As String = ""
            Dim CantFact As Integer = 0
            Dim DiaInDex As Integer = 0

            Dim CantFacturas As Integer = 0

            Dim CantS1 As Integer = 0
            Dim CantS4 As Integer = 0
            Dim VTotal As Integer = 0
            Dim DiasAtras As Integer = 0

            Dim PosDia As Integer = 0

            DT3.Columns.Add("WD") 'DayOfWeek
            DT3.Columns.Add("Dia") 'Nombre del dia
            DT3.Columns.Add("FIndex") 'Index de cada fecha

            Chart1.Series("Ventas").Points.Clear()
            Chart2.Series("Facturado").Points.Clear()
            Chart2.Series("Procesadas").Points.Clear()

            ' Rows are read by the columns TipoDoc, CantFact and StatusNCF. A missing column or a
            ' non-numeric CantFact throws and lands in the Catch.
            DT = DASHBOARD.MostrarCantFact(FC1)

            If DT.Rows.Count > 0 Then
                For Each row As DataRow In DT.Rows
                    Dim TP As String = row("TipoDoc").ToString
                    Dim CantF As Integer = CInt(row("CantFact"))
                    Dim StatusF As String = row("StatusNCF").ToString
                    Dim Etiqueta As String = CantF & "-" & StatusF



                    ' Every non-FAC row becomes a Chart1 point labelled count-status. For example,
                    ' 12 with "RECHAZADO" gives the label "12-RECHAZADO" coloured red. FAC rows
                    ' only feed the totals below.
                    If TP <> "FAC" Then
                        Dim pointIndex As Integer = Chart1.Series("Ventas").Points.AddXY(Etiqueta, CantF)
                        Dim point As DataVisualization.Charting.DataPoint = Chart1.Series("Ventas").Points(pointIndex)

                        point.Tag = StatusF
                        Select Case StatusF

                            Case "FACTURADO"

                                point.Color = Color.Lime

                            Case "PROCESADO"

                                point.Color = Color.Green

                            Case "ACEPTADO"

                                point.Color = Color.Blue

                            Case "EN ESPERA"

                                point.Color = Color.Orange

                            Case "RECHAZADO"

                                point.Color = Color.Red

                            Case "PENDIENTE"

                                point.Color = Color.Indigo

                            Case "CONDICIONAL"

                                point.Color = Color.Sienna

                            Case "ANULADA"

                                point.Color = Color.Turquoise

                            Case "NO SINCRONIZADA"

                                point.Color = Color.DarkGray

                            Case "SIN RESPUESTA"

                                point.Color = Color.DarkRed

                            Case Else

                                point.Color = Color.Gray

                        End Select

                    End If

                    ' These are assignments, not sums, so if several rows share a TipoDoc, the
                    ' last row read sets the value.
                    If TP = "FAC" Then
                        CantFacturas = CantF
                    End If


                    If TP = "S1" Then
                        CantS1 = CantF
                    End If

                    If TP = "S4" Then
                        CantS4 = CantF
                    End If

                Next


                VTotal = CantS1 + CantS4
                Label10.Text = CantFacturas & " Facturas en la Ultima Semana"
                ' Example: S1=30, S4=15, FAC=60 gives 45/60*100 = 75. If either side is zero the
                ' result is 0. A ratio above 100, such as 90/60 giving 150, is clamped to 100 on
                ' the next line.
                Dim Porciento As Integer = If(VTotal = 0 OrElse CantFacturas = 0, 0, CInt((VTotal / CantFacturas) * 100))
                ProgresVenta.MaxValue = 100
                ProgresVenta.Value = If(Porciento > 100, 100, Porciento)

            End If

            ' Builds seven zero-valued placeholder points in both series. DT3 maps each day's
            ' Monday-based weekday number to the point's index so DT2 rows can be placed.
            For I As Integer = 1 To 7
                DiasAtras = 7 - I
                Dim Day = DateAdd(DateInterval.Day, (-DiasAtras), FECHA_1)
                Dim NDIA = Format(Day, "dddd")
                ' Weekday with vbMonday numbers Monday as 1 through Sunday as 7. PosDia in DT2
                ' must use the same numbering or no point matches.
                DT3.Rows.Add(Weekday(Day, vbMonday), NDIA, DiaInDex)

                ' CantFact has not been assigned yet, so every placeholder starts at 0.
                Chart2.Series("Facturado").Points.AddXY(NDIA, CantFact)
                Chart2.Series("Procesadas").Points.AddXY(NDIA, CantFact)
                DiaInDex += 1
            Next

            DT2 = DASHBOARD.MostrarDocDash(FC1)

            If DT2.Rows.Count > 0 Then
                For I As Integer = 0 To DT2.Rows.Count - 1
                    Serie = DT2.Rows(I)("Serie").ToString
                    PosDia = CInt(DT2.Rows(I)("PosDia").ToString)
                    CantFact = CInt(DT2.Rows(I)("CantFact"))

                    ' The seven days are consecutive, so each weekday number appears once in DT3
                    ' and a DT2 row updates at most one point per series.
                    For Each RW As DataRow In DT3.Rows

                        Dim DiaSemana = CInt(RW("WD"))
                        Dim IndiceDia = CInt(RW("FIndex"))

                        If Serie = "Facturado" And PosDia = DiaSemana Then
                            ' Only the Y value changes in place; the redraw comes from the Refresh
                            ' calls below. Days with data get the series colour, the rest keep the
                            ' default.
                            Chart2.Series("Facturado").Points(IndiceDia).YValues(0) = CantFact
                            Chart2.Series("Facturado").Points(IndiceDia).Color = Color.DodgerBlue
                        End If

                        If Serie = "Procesadas" And PosDia = DiaSemana Then
                            Chart2.Series("Procesadas").Points(IndiceDia).YValues(0) = CantFact
                            Chart2.Series("Procesadas").Points(IndiceDia).Color = Color.Green
                        End If
                    Next
                Next
            End If

            ProgresVenta.Refresh()
            Chart1.Refresh()
            Chart2.Refresh()
            Panel1.Refresh()
            Panel2.Refresh()
            Me.Refresh()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al cargar dashboard", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The sound plays in the background so the browser launch is not delayed.
    ''' </summary>
    Private Sub PictureBox1_Click(sender As Object, e As EventArgs) Handles PictureBox1.Click
        My.Computer.Audio.Play(My.Resources.Windows_Navigation_Start, AudioPlayMode.Background)
        ' As in CargarIni, an empty Conf_DEMO or "1" opens the demo portal; any other value the production portal.
        Process.Start(If(Conf_DEMO = "" OrElse Conf_DEMO = "1", My.Settings.ApiMELNEREX_Demo_Web_TuFactura, My.Settings.ApiMELNEREX_Web_TuFactura))
    End Sub

    ''' <summary>
    ''' RunWorkerAsync throws InvalidOperationException on a busy worker, so the IsBusy check guards
    ''' a second click during a refresh.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        If BackgroundWorker1.IsBusy = False Then
            BackgroundWorker1.RunWorkerAsync()
        Else
            MessageBox.Show("Ya se está actualizando el dashboard. Espere un momento...", "Actualizando", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread. Controls are touched only through Invoke. Exceptions are
    ''' returned as e.Result instead of through e.Error, so the completion handler tests the
    ''' result's type.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        ' Hilo secundario: Consulta a la base de datos
        Try
            Configuracion_Regional_Personalizado()
            ' Invoke blocks until the UI thread hides the button, which the completion handler
            ' shows again.
            Invoke(Sub() Button2.Visible = False)

            ' The date is captured once and carried as FechaBase, so the seven-day axis matches
            ' the date the queries used, even if completion happens after midnight.
            Dim FECHA_1 = Now()
            Dim FC1 As String = Format(FECHA_1, "yyyyMMdd")

            ' Consultar datos en background
            Dim DT1 As DataTable = DASHBOARD.MostrarCantFact(FC1)
            Dim DT2 As DataTable = DASHBOARD.MostrarDocDash(FC1)

            e.Result = New DashboardData With {
                .FechaBase = FECHA_1,
                .DT1 = DT1,
                .DT2 = DT2
            }
        Catch ex As Exception
            ' Returning the exception as the result keeps e.Error empty; the completion handler
            ' reports it instead.
            e.Result = ex
        End Try
    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        ' Hilo principal: Actualizar UI
        Button2.Visible = True
        ' The result is either an Exception from the Catch or a DashboardData from a successful
        ' run.
        If TypeOf e.Result Is Exception Then
            MessageBox.Show(CType(e.Result, Exception).Message, "Error al cargar dashboard", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Dim data = CType(e.Result, DashboardData)

        ' Llamar al método de carga con los datos
        CargarChart(data.FechaBase, data.DT1, data.DT2)
    End Sub

    ''' <summary>
    ''' Draws on the UI thread from tables already fetched. A Nothing table is treated like an empty
    ''' one, and DT3's columns are typed, so no string round-trip is needed.
    ''' </summary>
    Private Sub CargarChart(FEC1 As Date, DT1 As DataTable, DT2 As DataTable)
        Try
            Dim DT3 As New DataTable
            Dim Serie As String = ""
            Dim CantFact As Integer = 0
            Dim DiaInDex As Integer = 0

            Dim CantFacturas As Integer = 0

            Dim CantS1 As Integer = 0
            Dim CantS4 As Integer = 0
            Dim VTotal As Integer = 0
            Dim DiasAtras As Integer = 0

            Dim PosDia As Integer = 0

            DT3.Columns.Add("WD", GetType(Integer)) 'DayOfWeek
            DT3.Columns.Add("Dia", GetType(String)) 'Nombre del dia
            DT3.Columns.Add("FIndex", GetType(Integer)) 'Index de cada fecha

            Chart1.Series("Ventas").Points.Clear()
            Chart2.Series("Facturado").Points.Clear()
            Chart2.Series("Procesadas").Points.Clear()

            ' With no DT1 rows, Chart1 stays empty after the Clear above, and the label and gauge
            ' are reset in the Else branch.
            If DT1 IsNot Nothing AndAlso DT1.Rows.Count > 0 Then
                For Each row As DataRow In DT1.Rows
                    Dim TP As String = row("TipoDoc").ToString
                    Dim CantF As Integer = CInt(row("CantFact"))
                    Dim StatusF As String = row("StatusNCF").ToString
                    Dim Etiqueta As String = CantF & "-" & StatusF

                    If TP <> "FAC" Then
                        Dim pointIndex As Integer = Chart1.Series("Ventas").Points.AddXY(Etiqueta, CantF)
                        Dim point As DataVisualization.Charting.DataPoint = Chart1.Series("Ventas").Points(pointIndex)

                        point.Tag = StatusF
                        ' Some statuses share a colour: EN ESPERA and PENDIENTE are both orange,
                        ' and FACTURADO and NO SINCRONIZADA are both DodgerBlue. The Tag keeps the
                        ' status text, since the colour alone does not identify it.
                        Select Case StatusF
                            Case "FACTURADO"
                                point.Color = Color.DodgerBlue
                            Case "PROCESADO"
                                point.Color = Color.Black
                            Case "ACEPTADO"
                                point.Color = Color.Green
                            Case "EN ESPERA"
                                point.Color = Color.Orange
                            Case "RECHAZADO"
                                point.Color = Color.Red
                            Case "PENDIENTE"
                                point.Color = Color.Orange
                            Case "CONDICIONAL"
                                point.Color = Color.Turquoise
                            Case "ANULADA"
                                point.Color = Color.Thistle
                            Case "NO SINCRONIZADA"
                                point.Color = Color.DodgerBlue
                            Case "SIN RESPUESTA"
                                point.Color = Color.DarkRed
                            Case Else
                                point.Color = Color.Gray
                        End Select
                    End If

                    If TP = "FAC" Then
                        CantFacturas = CantF
                    End If


                    If TP = "S1" Then
                        CantS1 = CantF
                    End If

                    If TP = "S4" Then
                        CantS4 = CantF
                    End If
                Next

                VTotal = CantS1 + CantS4
                Label10.Text = CantFacturas & " Facturas en la Ultima Semana"
                ' Same rule as the synchronous path. For example, S1=20, S4=10, FAC=40 gives 75,
                ' and results above 100 are clamped.
                Dim Porciento As Integer = If(VTotal = 0 OrElse CantFacturas = 0, 0, CInt((VTotal / CantFacturas) * 100))
                ProgresVenta.MaxValue = 100
                ProgresVenta.Value = If(Porciento > 100, 100, Porciento)
            Else
                ' No hay facturas esta semana
                Label10.Text = "0 Facturas en la Ultima Semana"
                ' MaxValue is not set in this branch, so the gauge keeps whatever maximum it had
                ' before.
                ProgresVenta.Value = 0
            End If

            ' Keeps the placeholders at zero before any DT2 value is read.
            CantFact = 0
            For I As Integer = 1 To 7
                ' DiasAtras runs from 6 down to 0, so the seven points go from six days ago to today,
                ' oldest first, and FIndex 0..6 equals each point's index in both series.
                DiasAtras = 7 - I
                Dim Day = DateAdd(DateInterval.Day, (-DiasAtras), FEC1)
                Dim NDIA = Format(Day, "dddd")
                DT3.Rows.Add(Weekday(Day, vbMonday), NDIA, DiaInDex)

                Chart2.Series("Facturado").Points.AddXY(NDIA, CantFact)
                Chart2.Series("Procesadas").Points.AddXY(NDIA, CantFact)
                DiaInDex += 1
            Next

            ' DT2 rows are read by Serie, PosDia and CantFact. A Serie other than "Facturado" or
            ' "Procesadas" is ignored.
            If DT2 IsNot Nothing AndAlso DT2.Rows.Count > 0 Then
                For I As Integer = 0 To DT2.Rows.Count - 1
                    Serie = DT2.Rows(I)("Serie").ToString
                    PosDia = CInt(DT2.Rows(I)("PosDia"))
                    CantFact = CInt(DT2.Rows(I)("CantFact"))

                    ' Example: if FEC1 is a Friday, the indexes 0 to 6 are Saturday (6) through
                    ' Friday (5), so a row with PosDia 3 (Wednesday) lands on index 4.
                    For Each RW As DataRow In DT3.Rows
                        Dim DiaSemana = CInt(RW("WD"))
                        Dim IndiceDia = CInt(RW("FIndex"))

                        If Serie = "Facturado" AndAlso PosDia = DiaSemana Then
                            Chart2.Series("Facturado").Points(IndiceDia).YValues(0) = CantFact
                            Chart2.Series("Facturado").Points(IndiceDia).Color = Color.DodgerBlue
                        End If

                        If Serie = "Procesadas" AndAlso PosDia = DiaSemana Then
                            Chart2.Series("Procesadas").Points(IndiceDia).YValues(0) = CantFact
                            Chart2.Series("Procesadas").Points(IndiceDia).Color = Color.Green
                        End If
                    Next
                Next
            End If

            ' Forces a redraw, because changing YValues in place does not trigger one here.
            ProgresVenta.Refresh()
            Chart1.Refresh()
            Chart2.Refresh()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al cargar dashboard", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Carries the worker's output to the UI thread: the base date and the two query tables. Either
    ''' table may be Nothing; CargarChart handles that case.
    ''' </summary>
    Private Class DashboardData
        Public Property FechaBase As DateTime
        Public Property DT1 As DataTable
        Public Property DT2 As DataTable
    End Class
End Class
