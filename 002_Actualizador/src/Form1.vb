Imports System.IO
Imports System.Net


''' <summary>
''' Compares the newest application folder on an FTP server with the versioned folder installed
''' locally and, if the user agrees, builds the newer version beside the old one and launches it.
''' Clicking Label1 starts BackgroundWorker1, whose DoWork hands Actualizar back to the UI thread;
''' Actualizar first sets DirWeb and DirLoc, compares the digits in those names, then closes running
''' instances, uninstalls the service, copies or downloads the files, creates a shortcut, saves the
''' log and starts the new executable. Every status message shown in Texto2 is also appended to
''' LogAct through LogStatus, and GuardarLog writes that text into the new folder. Label2 is a
''' separate path that downloads the installer asynchronously through the Cliente field, whose
''' events drive ProgressBar1 and Texto1.
''' </summary>
Public Class Form1

    Dim ex, ey As Integer
    Dim Arrastre As Boolean
    ''' <summary>
    ''' Last known height of Texto2, kept current by Texto2_SizeChanged and read by CentrarPanel to
    ''' grow Panel1 when the status text wraps.
    ''' </summary>
    Dim AltoTexto2 As Integer
    Dim Apps As String = "RALVOTIA"
    Dim Ruta_APP As String = My.Settings.Ruta_APP
    Dim NombreInstalador As String = "Installer_RALVOTIA.msi"
    Dim Servidor As String = My.Settings.Servidor
    Dim Usuario As String = My.Settings.Usuario
    Dim Password As String = My.Settings.Password
    Dim SizeFTP As Integer
    ''' <summary>
    ''' Name of the first FTP root entry that starts with Apps, set by NombreCarpetaFTP; stays empty
    ''' when no entry matches.
    ''' </summary>
    Dim DirWeb As String
    ''' <summary>
    ''' Name of a local folder under Ruta_APP matching the versioned pattern, set by
    ''' NombreCarpetaSOLDANEX; empty when none exists.
    ''' </summary>
    Dim DirLoc As String
    ''' <summary>
    ''' Log text accumulated by LogStatus during one update and cleared by GuardarLog after it is
    ''' written.
    ''' </summary>
    Dim LogAct As String

    ''' <summary>
    ''' Only Label2's asynchronous installer download raises these events; CargarArchivos declares
    ''' its own local WebClient with the same name, so per-file downloads do not reach the handlers
    ''' below.
    ''' </summary>
    WithEvents Cliente As New Net.WebClient

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Panel1.Visible = False
        CentrarPanel()
    End Sub

    Private Sub Label1_Click(sender As Object, e As EventArgs) Handles Label1.Click
        My.Computer.Audio.Play(My.Resources.Windows_Navigation_Start, AudioPlayMode.Background)
        ' A second click while an update is running only shows Label3, which is hidden again on
        ' completion or on any change of Texto2.
        If Not BackgroundWorker1.IsBusy Then
            BackgroundWorker1.WorkerSupportsCancellation = True
            BackgroundWorker1.RunWorkerAsync()
        Else
            Label3.Visible = True
        End If
    End Sub

    Private Sub Label2_Click(sender As Object, e As EventArgs) Handles Label2.Click
        Try
            Dim Ruta As String = ""
            With (SaveFileDialog1)
                .FileName = NombreInstalador
                .Filter = "All files (*.msi*)|*.msi*"
            End With
            If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Ruta = SaveFileDialog1.FileName
                Panel1.Visible = True
                PictureBox3.Visible = True
                Dim url As String = My.Settings.UrlInstalador
                ProgressBar1.Value = 0
                Texto1.Text = "0%"
                ' Returns immediately; progress and the final result arrive through
                ' Cliente_DownloadProgressChanged and Cliente_DownloadFileCompleted. Starting
                ' another download while one is still running makes WebClient throw, which the
                ' Catch below shows in Texto2.
                Cliente.DownloadFileAsync(New System.Uri(url), Ruta)
            End If
        Catch ex As Exception
            Texto2.Text = $"Error: {ex.Message}"
            CentrarPanel()
        End Try

    End Sub

    Sub Actualizar()
        Try
            ' Connectivity is checked first, and every failure is raised as an exception so the
            ' single Catch at the end shows and logs it.
            If Not ConexionInternet() Then
                Throw New ArgumentException("Sin conexión a internet para realizar consulta!!!")
            End If
            ' Both lookups run before either result is checked; each returns an empty string on
            ' success or a message, and an FTP message takes priority over a local one.
            Dim RespFTP As String = NombreCarpetaFTP()
            Dim RespLocal As String = NombreCarpetaSOLDANEX()
            If Not RespFTP = "" Then
                Throw New ArgumentException(RespFTP)
            End If

            If Not RespLocal = "" Then
                Throw New ArgumentException(RespLocal)
            End If

            ' If either folder was not found, the method ends silently without any message.
            If (DirWeb <> "" And DirLoc <> "") Then
                ' Every digit in each name is joined into one number, e.g. DirWeb "RALVOTIA_V_12"
                ' gives 12 and DirLoc "RALVOTIA_V_9" gives 9, so 12 > 9 offers the update.
                Dim VerAct As Integer = ExtraerNumerosCadena(DirWeb)
                Dim VerLoc As Integer = ExtraerNumerosCadena(DirLoc)
                Dim RutaWeb As String = $"{Servidor}{DirWeb}/"
                Dim RutaLoc As String = $"{Ruta_APP}{DirLoc}{Path.DirectorySeparatorChar}"
                ' The new install goes into a sibling folder named exactly like the FTP folder,
                ' while RutaLoc points at the current install whose unchanged files are reused.
                Dim RutaDes As String = $"{Ruta_APP}{DirWeb}{Path.DirectorySeparatorChar}"

                If VerAct > VerLoc Then
                    Beep()
                    If MsgBox($"Existe una actualización de {Apps} V_{VerAct}" & vbCrLf & " Quiere actualizar la aplicación?", vbQuestion + vbYesNo) = vbYes Then

                        'Cerramos cualquier ejecución activa
                        CerrarEjecAct(Apps)

                        'DESINSTALAMOS SERVICIO
                        DesinstalarServ()

                        'Cargamos los archivos
                        Dim Resp As String = CargarArchivos(RutaWeb, RutaLoc, RutaDes)

                        'Creamos acceso directo
                        CrearAccesoD(RutaDes)

                        ' Only the result of CargarArchivos decides success; the log is saved into
                        ' the new folder before the form closes and the new executable starts.
                        If Resp = "" Then
                            GuardarLog(RutaDes)
                            Me.Close()
                            System.Diagnostics.Process.Start($"{RutaDes}{Apps}.exe")
                        Else
                            Throw New ArgumentException(Resp)
                        End If

                    End If
                Else
                    MsgBox("No hay actualizaciones disponibles en este momento!!!", vbInformation)

                End If


            End If

        Catch ex As Exception
            ' Shows the message on Panel1; the Refresh lets Texto2 resize before CentrarPanel
            ' reads the height recorded by Texto2_SizeChanged.
            Panel1.Visible = True
            Texto2.Text = ex.Message
            Texto2.Refresh()
            CentrarPanel()
            LogStatus(Texto2.Text)
        End Try

    End Sub

    ''' <summary>
    ''' Kills every process with the given name except this one. GetProcessesByName takes the name
    ''' without ".exe", and a failing Kill ends the loop but is only logged, so Actualizar
    ''' continues.
    ''' </summary>
    Sub CerrarEjecAct(ByRef NombProces As String)
        Dim ExeProcess() As Process
        Try
            Texto2.Refresh()
            Texto2.Text = "Cerrando ejecutables activos"
            LogStatus(Texto2.Text)
            ExeProcess = Process.GetProcessesByName(NombProces)
            If ExeProcess.Length > 0 Then
                ' Cierra todas las instancias diferentes a la actual
                Dim CurProcess As Process = Process.GetCurrentProcess
                For Each P As Process In ExeProcess
                    If CurProcess.Id <> P.Id Then
                        P.Kill()
                    End If
                Next
                Texto2.Refresh()
                Texto2.Text = "Ejecutables cerrados"
                LogStatus(Texto2.Text)
            End If

        Catch ex As Exception
            Texto2.Refresh()
            Texto2.Text = "Error cerrando ejecutables . . ." & vbCrLf & ex.Message
            LogStatus(Texto2.Text)
        End Try

    End Sub

    ''' <summary>
    ''' Builds the new install folder: every entry in the FTP listing is either copied from the
    ''' current local folder or downloaded, then each local subfolder is copied whole. Returns an
    ''' empty string on success or an error message, which Actualizar turns into an exception.
    ''' </summary>
    Function CargarArchivos(ByRef RutaWeb As String, RutaLoc As String, RutaDes As String) As String
        Try
            Panel1.Visible = True
            PictureBox1.Visible = False
            PictureBox1.Refresh()

            Dim Request As System.Net.FtpWebRequest
            Dim Response As System.Net.FtpWebResponse
            Dim Reader As StreamReader
            Dim Lista As List(Of String)

            Request = FtpWebRequest.Create(RutaWeb)
            Request.Credentials = New NetworkCredential(Usuario, Password)
            Request.Method = WebRequestMethods.Ftp.ListDirectory
            Response = Request.GetResponse
            Reader = New StreamReader(Response.GetResponseStream)
            Lista = New List(Of String)
            Dim Archivo As String = Reader.ReadLine
            ' The listing ends at the first empty line or at the end of the stream.
            While Not String.IsNullOrEmpty(Archivo)
                Lista.Add(Archivo)
                Archivo = Reader.ReadLine
            End While
            Reader.Close()
            Response.Close()


            Dim Total As Integer = Lista.Count
            ' The bar counts files rather than percent; with an empty listing the loop below does
            ' not run.
            ProgressBar1.Maximum = Total
            ProgressBar1.Minimum = 0


            Using Cliente = New WebClient
                Cliente.Credentials = New NetworkCredential(Usuario, Password)

                For Indice As Integer = 0 To Lista.Count - 1
                    Texto1.Refresh()
                    ' Percentage of entries processed, e.g. Total 8 and Indice 2 give 100 / 8 * 3
                    ' = 37.5, shown as "37.5 % . . .".
                    Texto1.Text = Format(100 / Total * (Indice + 1), "##0.##") & " % . . ."
                    ProgressBar1.Refresh()
                    ProgressBar1.Value = Indice + 1
                    ' Trailing dots are removed, so entries such as "." or ".." become empty and
                    ' are skipped.
                    Dim Archivo_Act As String = Lista.Item(Indice).TrimEnd(".")
                    If Archivo_Act <> "" Then
                        Texto2.Text = $"Actualizando  {Archivo_Act}  Espere por favor . . ."
                        Texto2.Refresh()
                        LogStatus(Texto2.Text)
                        Dim ArchivoL As String = RutaLoc & Archivo_Act
                        Dim ArchivoD As String = RutaDes & Archivo_Act
                        Dim ArchivoW As String = RutaWeb & Archivo_Act
                        Dim ExeApp As String = $"{Apps}.exe"
                        Dim ConfigExeApp As String = $"{Apps}.exe.config"
                        Dim Actualizador As String = "Actualizador.exe"
                        Dim ConfigActualizador As String = "Actualizador.exe.config"
                        Dim ExeServAplicacion As String = "Service_RALVOTIA.exe"
                        Dim ConfigExeServAplicacion As String = "Service_RALVOTIA.exe.config"

                        ' A file already present in the current install is copied locally unless
                        ' it is one of the six executables or config files listed above; those,
                        ' and any file missing locally, are always taken from the server.
                        If (File.Exists(ArchivoL) And (Archivo_Act <> ExeApp And Archivo_Act <> ConfigExeApp And Archivo_Act <> Actualizador And Archivo_Act <> ConfigActualizador And Archivo_Act <> ExeServAplicacion And Archivo_Act <> ConfigExeServAplicacion)) Then
                            My.Computer.FileSystem.CopyFile(ArchivoL, ArchivoD)
                        Else
                            ' The destination folder is created first because DownloadFile needs
                            ' it to exist; creating an existing folder does nothing.
                            My.Computer.FileSystem.CreateDirectory(RutaDes)
                            Cliente.DownloadFile(ArchivoW, ArchivoD)
                        End If
                    End If

                Next

                ' Subfolders are taken from the current local install, not from the FTP listing,
                ' and are copied with their contents after all files.
                For Each Carpeta As String In My.Computer.FileSystem.GetDirectories(RutaLoc, FileIO.SearchOption.SearchTopLevelOnly, "*.*")
                    Dim FolderName As String = Path.GetFileName(Carpeta)
                    Texto2.Refresh()
                    Texto2.Text = $"Actualizando  {FolderName}  Espere por favor . . ."
                    LogStatus(Texto2.Text)
                    My.Computer.FileSystem.CopyDirectory(Carpeta, Path.Combine(RutaDes, FolderName))

                Next

                Texto2.Refresh()
                Texto2.Text = "Descarga completada . . ."
                LogStatus(Texto2.Text)
            End Using

            Return ""

        Catch ex As Exception
            Return "Error descargando archivos" & vbCrLf & ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Lists the FTP root and stores in DirWeb the first name, in server order, that starts with
    ''' Apps. Returns an empty string on success or a message, leaving DirWeb empty on failure.
    ''' </summary>
    Private Function NombreCarpetaFTP() As String
        Try
            Dim Dtt As New DataTable
            Dtt.Columns.Add("Nombre")

            Dim Request As FtpWebRequest
            Dim Response As FtpWebResponse
            Dim Reader As StreamReader

            Request = FtpWebRequest.Create(Servidor)
            Request.Credentials = New NetworkCredential(Usuario, Password)
            Request.Method = WebRequestMethods.Ftp.ListDirectory
            Response = Request.GetResponse
            Reader = New StreamReader(Response.GetResponseStream)
            Dim Archivo As String = Reader.ReadLine

            While Not String.IsNullOrEmpty(Archivo)
                Dtt.Rows.Add(Archivo)
                Archivo = Reader.ReadLine
            End While
            Reader.Close()
            Response.Close()

            'Encontrar Carpeta Aplicación
            DirWeb = ""
            For Each Fila As DataRow In Dtt.Rows
                Dim Nombre As String = Fila("Nombre").ToString
                ' Like with a trailing "*" is a prefix match, so any entry beginning with Apps
                ' qualifies.
                If Nombre Like $"{Apps}*" Then
                    DirWeb = Nombre
                    Exit For
                End If
            Next
            Return ""
        Catch ex As Exception
            Return "Error consultando carpeta FTP " & vbCrLf & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Each folder under Ruta_APP whose name contains Apps followed by "_V_" overwrites DirLoc, so
    ''' with several matches the last one enumerated wins.
    ''' </summary>
    Private Function NombreCarpetaSOLDANEX() As String
        Try
            DirLoc = ""
            For Each Carpeta As String In My.Computer.FileSystem.GetDirectories(Ruta_APP, FileIO.SearchOption.SearchTopLevelOnly, $"*{Apps}_V_*")
                DirLoc = Path.GetFileName(Carpeta)
            Next
            Return ""
        Catch ex As Exception
            Return "Error consultando carpeta local " & vbCrLf & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Builds a number from all digit characters in order, e.g. "A1_V_2" gives 12. A name with no
    ''' digits leaves the string empty and CInt throws, as it does for a value beyond Integer range;
    ''' either exception reaches Actualizar's Catch.
    ''' </summary>
    Function ExtraerNumerosCadena(ByRef Cadena As String) As Integer
        Dim Cadena_Int As String = ""
        For Indice As Integer = 0 To Cadena.Length - 1
            Dim Letra As String = Cadena.Chars(Indice)
            If Letra <> "" Then
                If IsNumeric(Letra) Then
                    Cadena_Int = Cadena_Int & Letra
                End If
            End If
        Next
        Return CInt(Cadena_Int)
    End Function

    ''' <summary>
    ''' Removes the old shortcut from the public desktop, then creates one on the current user's
    ''' desktop through the WScript.Shell COM object, which is late-bound here. Returns an empty
    ''' string or an error message.
    ''' </summary>
    Function CrearAccesoD(ByRef RutaDes As String) As String
        Try
            'Eliminar accesos
            Dim LnkAnterior As String = $"C:\Users\Public\Desktop\{Apps}.lnk"
            If File.Exists(LnkAnterior) Then
                Kill(LnkAnterior)
            End If

            'Crear acceso directo
            Texto2.Refresh()
            Texto2.Text = "Creando accesos directos..."
            LogStatus(Texto2.Text)
            Dim LnkActual As String = $"C:\Users\{Environment.UserName}\Desktop\{Apps}.lnk"

            Dim WshShell = CreateObject("WScript.Shell")
            Dim objShortCut = WshShell.CreateShortcut(LnkActual)
            ' The ",0" suffix takes the first icon embedded in the new executable.
            objShortCut.IconLocation = $"{RutaDes}{Apps}.exe,0"
            objShortCut.TargetPath = $"{RutaDes}{Apps}.exe"
            objShortCut.WindowStyle = 1
            objShortCut.Description = Apps
            objShortCut.Save()
            Texto2.Refresh()
            Texto2.Text = "Accesos directo creado con exito . . ."
            LogStatus(Texto2.Text)
            Return ""

        Catch ex As Exception
            Return "Error creando acceso directo . . ." & vbCrLf & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Any exception while requesting the configured URL counts as offline. WebRequest.Create is
    ''' outside the Try, so a malformed URL setting throws to Actualizar instead of returning False.
    ''' </summary>
    Function ConexionInternet() As Boolean
        Dim request As WebRequest = WebRequest.Create(New Uri(My.Settings.UrlConexion))
        Try
            request.GetResponse().Close()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub PictureBox2_Click(sender As Object, e As EventArgs) Handles PictureBox2.Click
        Me.Close()
    End Sub

    Private Sub Texto2_SizeChanged(sender As Object, e As EventArgs) Handles Texto2.SizeChanged
        AltoTexto2 = Texto2.Size.Height
    End Sub


    ''' <summary>
    ''' Panel height grows one-for-one with text height beyond 18, e.g. AltoTexto2 50 gives 60 + 32
    ''' = 92. It is then centred vertically, e.g. a form height of 400 gives Top (400 - 92) / 2 =
    ''' 154.
    ''' </summary>
    Sub CentrarPanel()
        'Redimensiona Tamaño
        Dim WidthPanel As Integer = Panel1.Size.Width
        Dim IncrePanel As Integer = AltoTexto2 - 18
        Panel1.Size = New Size(WidthPanel, 60 + IncrePanel)


        'Centra Panel
        Panel1.Top = (Me.Height - Panel1.Height) / 2

    End Sub

    ''' <summary>
    ''' Skips empty strings; each message becomes one CRLF-terminated line.
    ''' </summary>
    Sub LogStatus(ByRef Cadena_F As String)
        If Cadena_F <> "" Then
            LogAct = LogAct & Cadena_F & vbCrLf
        End If
    End Sub

    ''' <summary>
    ''' Writes the log to a file in RutDest, which must end with a separator, replacing any earlier
    ''' file, then clears LogAct for the next run.
    ''' </summary>
    Sub GuardarLog(ByRef RutDest As String)
        If LogAct <> "" Then
            Dim Nombre_Arc As String = "LogAactualizacion.txt"
            Dim Ruta_Arc As String = RutDest & Nombre_Arc
            Dim Escritor As New StreamWriter(Ruta_Arc)

            Escritor.Write(LogAct)
            Escritor.Flush()
            Escritor.Close()
            LogAct = ""
        End If

    End Sub

    Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        ' Invoke runs Actualizar synchronously on the UI thread, so it can use controls directly;
        ' the worker thread only waits, and RunWorkerCompleted fires after Actualizar returns.
        Invoke(New MethodInvoker(AddressOf Actualizar))
    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        Label3.Visible = False
    End Sub

    Private Sub Texto2_TextChanged(sender As Object, e As EventArgs) Handles Texto2.TextChanged
        Label3.Visible = False
    End Sub

    Private Sub Cliente_DownloadProgressChanged(sender As Object, e As System.Net.DownloadProgressChangedEventArgs) Handles Cliente.DownloadProgressChanged
        ProgressBar1.Value = e.ProgressPercentage
        Texto1.Text = e.ProgressPercentage.ToString & "%"
    End Sub

    ''' <summary>
    ''' Every outcome hides PictureBox3 and reports in Texto2.
    ''' </summary>
    Private Sub Cliente_DownloadFileCompleted(sender As Object, e As System.ComponentModel.AsyncCompletedEventArgs) Handles Cliente.DownloadFileCompleted
        If e.Cancelled Then
            Texto2.Text = "Descarga cancelada"
            PictureBox3.Visible = False
        ElseIf e.Error IsNot Nothing Then
            Texto2.Text = $"Error en la descarga: {e.Error.Message}"
            PictureBox3.Visible = False
        Else
            Texto2.Text = "Descarga completada"
            PictureBox3.Visible = False
        End If
    End Sub


    ''' <summary>
    ''' Runs an elevated cmd ("runas") that stops the service and uninstalls the service executable
    ''' from the startup folder with installutil, waiting for the shell to exit. If the elevation
    ''' prompt is declined, Start throws and the message is returned.
    ''' </summary>
    Function DesinstalarServ() As String
        Try
            Dim NombExe As String = "Service_RALVOTIA.exe"
            Dim NombreServicio As String = "RALVOTIA"
            Dim ArchivoL As String = $"{Application.StartupPath}\{NombExe}"
            Using MiProceso As New Diagnostics.Process
                With MiProceso
                    .StartInfo.Verb = "runas"
                    .StartInfo.FileName = "cmd.exe"
                    .StartInfo.Arguments = "/k CD\ & net stop " & NombreServicio & " & CD Windows\Microsoft.NET\Framework\v4.0.30319 & installutil -u """ & ArchivoL & """ & exit"
                    .Start()
                    .WaitForExit()
                    .Close()
                End With
            End Using
            Return ""

        Catch ex As Exception
            Return $"Estado en error:{vbCrLf}{ex.Message()}"

        End Try

    End Function

End Class
