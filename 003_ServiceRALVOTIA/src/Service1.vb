Imports System.ComponentModel
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.ServiceProcess
Imports System.Threading
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    Public T1 As New Timers.Timer
    Public T2 As New Timers.Timer
    Public Seg1 As Integer
    Public Seg2 As Integer

    Dim ErrorLog As String

    Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub OnStart(ByVal args() As String)
        ' Add code here to start your service. This method should set things
        ' in motion so your service can do its work.
        T1 = New Timers.Timer()
        T2 = New Timers.Timer()

        AddHandler T1.Elapsed, (Sub(a, b) Ejecutar1())
        AddHandler T2.Elapsed, (Sub(a, b) Ejecutar2())
        ' With one-second ticks, Seg1 reaching 10 gives the 10-second sync and Seg2 reaching 60
        ' gives the one-minute status update.
        T1.Interval = 1000
        T2.Interval = 1000
        T1.Start()
        T2.Start()
    End Sub

    Protected Overrides Sub OnStop()
        ' Add code here to perform any tear-down necessary to stop your service.
        T1.Stop()
        T2.Stop()
    End Sub

    Protected Overrides Sub OnPause()
        ' Seg1 and Seg2 keep their counts, so after OnContinue the next run comes early by the
        ' ticks already counted. For example, pausing at Seg1 = 7 means a sync 3 seconds after
        ' resuming.
        T1.Stop()
        T2.Stop()
    End Sub

    Protected Overrides Sub OnContinue()
        T1.Start()
        T2.Start()
    End Sub

    Sub Ejecutar1()
        Seg1 = Seg1 + 1

        If Seg1 = 10 Then 'sincroniza cada 10 seg
            If Not BackgroundWorker1.IsBusy = True Then 'ver si esta ocupado
                BackgroundWorker1.WorkerSupportsCancellation = True
                BackgroundWorker1.RunWorkerAsync()
            End If
            ' The counter resets even when the worker was busy, so a skipped run waits another
            ' full 10 ticks.
            Seg1 = 0
        End If
    End Sub

    Sub Ejecutar2()
        Seg2 = Seg2 + 1

        If Seg2 = 60 Then 'envia estatus cada minuto
            If Not BackgroundWorker2.IsBusy = True Then 'ver si esta ocupado
                BackgroundWorker2.WorkerSupportsCancellation = True
                BackgroundWorker2.RunWorkerAsync()
            End If
            Seg2 = 0
        End If
    End Sub

    Sub EnviarOperaciones()
        Try
            ' T1 stays stopped while the sync runs, even after an empty result or an exception.
            ' BackgroundWorker1_RunWorkerCompleted restarts it, so the next 10 seconds count from
            ' completion.
            T1.Stop()
            Dim resultado As String = JSON_FACTURA_SERV.SincronizarFact()

            ' An empty result means there is nothing to log. The timer is still restarted on
            ' completion.
            If resultado = "" Then
                Exit Sub
            End If

            LogStatusSync(resultado)
            GuardarLog(JSON_FACTURA_SERV.NumeroNCF, 2)
        Catch ex As Exception
            LogStatusSync(ex.Message)
            GuardarLog(JSON_FACTURA_SERV.NumeroNCF, 2)
        End Try
    End Sub

    Sub EnviarEstatusOperaciones()
        Try
            ' This follows the same pattern as EnviarOperaciones:
            ' BackgroundWorker2_RunWorkerCompleted restarts T2.
            T2.Stop()
            Dim resultado As String = JSON_FACTURA_SERV.SincronizaEstatus_Fact()

            If resultado = "" Then
                Exit Sub
            End If

            LogStatusSync(resultado)
            GuardarLog(JSON_FACTURA_SERV.NumeroNCF, 2)
        Catch ex As Exception
            LogStatusSync(ex.Message)
            GuardarLog(JSON_FACTURA_SERV.NumeroNCF, 2)
        End Try
    End Sub

    Private Sub BackgroundWorker1_DoWork(sender As Object, e As DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        EnviarOperaciones()

    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        T1.Start()
    End Sub

    Private Sub BackgroundWorker2_DoWork(sender As Object, e As DoWorkEventArgs) Handles BackgroundWorker2.DoWork
        EnviarEstatusOperaciones()
    End Sub

    Private Sub BackgroundWorker2_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles BackgroundWorker2.RunWorkerCompleted
        T2.Start()
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ' The main entry point for the process
    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ' More than one NT Service may run within the same process. To add
        ' another service to this process, change the following line to
        ' create a second service object.
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New Service1}

        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.BackgroundWorker2 = New System.ComponentModel.BackgroundWorker()
        '
        'Service1
        '
        Me.ServiceName = "Service1"

    End Sub

    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents BackgroundWorker2 As System.ComponentModel.BackgroundWorker
End Class
