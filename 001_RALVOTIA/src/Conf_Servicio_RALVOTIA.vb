''' <summary>
''' Manages a Windows service from a desktop form: it tests the SQL connection described by a UDL
''' file beside the executable, and installs, uninstalls, starts or stops the service by launching
''' an elevated cmd.exe that runs installutil and net commands. The public fields hold the UDL path,
''' the service name and the service executable's file name, which the methods read. The methods
''' that act return an empty string on success and an error message on failure. ValidarConexService
''' and Estadoserv also write their result into the Label the caller passes in. Installing must come
''' before starting, and uninstalling stops the service first within the same command chain.
''' </summary>
Module Conf_Servicio_RALVOTIA
    ''' <summary>
    ''' The path comes from the application's own directory, so the UDL file must sit next to the
    ''' executable.
    ''' </summary>
    Public RutaUDL As String = My.Application.Info.DirectoryPath + "\ConexApp.udl"
    Public ServiceName As String = "RALVOTIA"
    Public ArchivoName As String = "Service_RALVOTIA.exe"
    Public ConexVal As Boolean
    ''' <summary>
    ''' The checks run in order: the file exists, it is not empty, and it has exactly three lines.
    ''' Each failure throws an ArgumentException that the Catch turns into both the label text and
    ''' the returned message.
    ''' </summary>
    Public Function ValidarConexService(ByRef Label As Label) As String
        Try
            Dim CadSQL As String = ""
            If Not System.IO.File.Exists(RutaUDL) Then
                Throw New ArgumentException("No existe archivo de conexion SQL (ConexApp.udl)!!!")
            End If
            ' A file holding only whitespace or line breaks passes this test and is rejected later
            ' by the line count.
            If My.Computer.FileSystem.ReadAllText(RutaUDL) = "" Then
                Throw New ArgumentException("No existe Cadena de Conexion en UDL . . .")
            End If
            ' The connection string is expected on the third line (index 2).
            If System.IO.File.ReadAllLines(RutaUDL).Length = 3 Then
                Dim cadena As String = System.IO.File.ReadAllLines(RutaUDL)(2)
                ' Mid is 1-based, so starting at 21 drops the first 20 characters. Passing the
                ' full length simply runs to the end: a 30-character line yields its last 10
                ' characters.
                CadSQL = Mid(cadena, 21, Len(cadena))
            Else
                Throw New ArgumentException("Archivo de Conexion no valido . . .")
            End If
            ' A malformed string or an unreachable server throws here, and the Catch reports it.
            Using ConBD As New SqlClient.SqlConnection(CadSQL)
                ConBD.Open()
                Dim SqlStr = "SELECT TOP 1 Descrip, NroSerial FROM SACONF"
                Dim CMD As New SqlClient.SqlCommand(SqlStr, ConBD)
                Dim rdr As SqlClient.SqlDataReader = CMD.ExecuteReader()

                ' If SACONF has no rows, the label keeps its previous text and the method still
                ' returns an empty string.
                If rdr.Read() Then
                    Label.Text = "Conectado a: " + vbCrLf + rdr("Descrip").ToString()
                End If
                If ConBD.State = ConnectionState.Open Then ConBD.Close()
            End Using
            Return ""
        Catch ex As Exception
            Label.Text = "Error con archivo UDL . . ." + vbCrLf + ex.Message
            Return "Error con archivo UDL . . ." + vbCrLf + ex.Message
        End Try
    End Function
    Function InstalarServ() As String
        Try
            ' The service executable is expected in the startup folder; the argument string wraps
            ' it in quotes so a path with spaces stays a single argument.
            Dim RutaServExe = System.Windows.Forms.Application.StartupPath & "\" & ArchivoName
            Using Proc As New System.Diagnostics.Process
                With Proc
                    ' Estableciendo propiedades para lanzar el Proceso
                    .StartInfo.Verb = "runas"
                    ' In the command line, & makes each command run after the previous one whether
                    ' or not it succeeded. The trailing exit closes the window that /k would
                    ' otherwise keep open.
                    .StartInfo.FileName = "cmd.exe" ' El Proceso que se va a lanzar, en este Caso el modo Administrador del Símbolo del Sistema
                    ' El Comando a ejecutar: Instalar Servicio
                    .StartInfo.Arguments = "/k CD\ & CD Windows\Microsoft.NET\Framework\v4.0.30319 & installutil """ + RutaServExe + """ & " +
                    "net start " + ServiceName + " & exit"

                    ' Usando como notif del Sistema
                    Proc.Start()
                    ' This blocks the calling thread until the console closes, including any time
                    ' spent on the elevation prompt. The commands' own results are not read, so an
                    ' empty return only means the console exited.
                    Proc.WaitForExit()
                    Proc.Close()
                End With
            End Using
            Return ""
        Catch ex As Exception
            ' Failures to launch land here, such as a declined elevation prompt.
            Return "Estado en error:" + vbCrLf + ex.Message
        End Try
    End Function
    ''' <summary>
    ''' The service is stopped before uninstalling. Because &amp; does not stop on failure, the
    ''' uninstall still runs when the service was already stopped.
    ''' </summary>
    Function DesinstalarServ() As String
        Try
            Dim RutaServExe = System.Windows.Forms.Application.StartupPath & "\" & ArchivoName
            Using Proc As New System.Diagnostics.Process
                With Proc
                    ' Estableciendo propiedades para lanzar el Proceso
                    .StartInfo.Verb = "runas"
                    .StartInfo.FileName = "cmd.exe" ' El Proceso que se va a lanzar, en este Caso el modo Administrador del Símbolo del Sistema
                    ' El Comando a ejecutar: Desinstalar Servicio
                    .StartInfo.Arguments = "/k CD\ & net stop " + ServiceName + " & CD Windows\Microsoft.NET\Framework\v4.0.30319 & installutil -u """ + RutaServExe + """ & exit"

                    ' Usando como notif del Sistema
                    Proc.Start()
                    Proc.WaitForExit()
                    Proc.Close()
                End With
            End Using
            Return ""
        Catch ex As Exception
            Return "Estado en error:" + vbCrLf + ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Only the service name is used here; net stop is run in an elevated console.
    ''' </summary>
    Function DetenerServ() As String
        Try
            Dim RutaServExe = System.Windows.Forms.Application.StartupPath & "\" & ArchivoName
            Using Proc As New System.Diagnostics.Process
                With Proc
                    ' Estableciendo propiedades para lanzar el Proceso
                    .StartInfo.Verb = "runas"
                    .StartInfo.FileName = "cmd.exe" ' El Proceso que se va a lanzar, en este Caso el modo Administrador del Símbolo del Sistema
                    ' El Comando a ejecutar: Detener Servicio
                    .StartInfo.Arguments = "/k CD\ & net stop " + ServiceName + " & exit"

                    ' Usando como notif del Sistema
                    Proc.Start()
                    Proc.WaitForExit()
                    Proc.Close()
                End With
            End Using
            Return ""
        Catch ex As Exception
            Return "Estado en error:" + vbCrLf + ex.Message
        End Try
    End Function
    ''' <summary>
    ''' This mirrors DetenerServ but runs net start, so the service must already be installed.
    ''' </summary>
    Function IniciarServ() As String
        Try
            Dim RutaServExe = System.Windows.Forms.Application.StartupPath & "\" & ArchivoName
            Using Proc As New System.Diagnostics.Process
                With Proc
                    ' Estableciendo propiedades para lanzar el Proceso
                    .StartInfo.Verb = "runas"
                    .StartInfo.FileName = "cmd.exe" ' El Proceso que se va a lanzar, en este Caso el modo Administrador del Símbolo del Sistema
                    ' El Comando a ejecutar: Iniciar Servicio
                    .StartInfo.Arguments = "/k CD\ & net start " + ServiceName + " & exit"

                    ' Usando como notif del Sistema
                    Proc.Start()
                    Proc.WaitForExit()
                    Proc.Close()
                End With
            End Using
            Return ""
        Catch ex As Exception
            Return "Estado en error:" + vbCrLf + ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Maps the service status to Spanish text and a color: green for running, red for stopped or
    ''' unrecognized, and blue for paused or transitional states.
    ''' </summary>
    Sub Estadoserv(ByRef Label As Label)
        Try
            Dim StateServ As String = ""
            ' Reading Status for a service that is not installed throws an exception, which the
            ' Catch shows in red.
            Using sc As New ServiceProcess.ServiceController(ServiceName)
                StateServ = sc.Status.ToString()
            End Using
            ' The status is compared by its enum name as a string, so any state not listed falls
            ' to the Else branch and is shown by its raw name.
            If StateServ = "Running" Then
                Label.Text = "Estado de servicio:" + vbCrLf + "En funcionamiento"
                Label.ForeColor = Color.Green
            ElseIf StateServ = "Stopped" Then
                Label.Text = "Estado de servicio:" + vbCrLf + "Detenido"
                Label.ForeColor = Color.Red
            ElseIf StateServ = "StartPending" Then
                Label.Text = "Estado de servicio:" + vbCrLf + "Iniciándose"
                Label.ForeColor = Color.Blue
            ElseIf StateServ = "StopPending" Then
                Label.Text = "Estado de servicio:" + vbCrLf + "Deteniéndose"
                Label.ForeColor = Color.Blue
            ElseIf StateServ = "Paused" Then
                Label.Text = "Estado de servicio:" + vbCrLf + "En pausa"
                Label.ForeColor = Color.Blue
            ElseIf StateServ = "PausePending" Then
                Label.Text = "Estado de servicio:" + vbCrLf + "En espera de ser pausado"
                Label.ForeColor = Color.Blue
            ElseIf StateServ = "ContinuePending" Then
                Label.Text = "Estado de servicio:" + vbCrLf + "En espera de ser reanudado"
                Label.ForeColor = Color.Blue
            Else
                Label.Text = "Estado de servicio:" + vbCrLf + StateServ
                Label.ForeColor = Color.Red
            End If
        Catch ex As Exception
            Label.Text = "Estado en error:" + vbCrLf + ex.Message
            Label.ForeColor = Color.Red
        End Try
    End Sub
End Module
