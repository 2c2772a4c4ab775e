Imports System.Reflection
Imports System.Threading

''' <summary>
''' Test helpers: a fresh working folder (the program's Windows paths are plain file names there)
''' and a watcher that answers every message box, keeping its caption and text.
''' </summary>
Public Module Apoyo

    Public Mensajes As New List(Of String)
    ''' <summary>The answer given to the next message boxes (None: they are closed).</summary>
    Public Respuesta As DialogResult
    Private Vigilante As Thread

    Public Function NuevoDirectorio() As String
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            f.Dispose()
        Next
        Dim Dir As String = Path.Combine(Path.GetTempPath(), "ralvotia_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Dir)
        Environment.CurrentDirectory = Dir
        Return Dir
    End Function

    ''' <summary>Starts (once) the thread that closes message boxes as soon as they open.</summary>
    Public Sub VigilarMensajes()
        SyncLock Mensajes
            Mensajes.Clear()
        End SyncLock
        Respuesta = DialogResult.None
        If Vigilante IsNot Nothing Then Exit Sub
        Vigilante = New Thread(AddressOf Vigilar) With {.IsBackground = True}
        Vigilante.Start()
    End Sub

    Private Sub Vigilar()
        Do
            Thread.Sleep(150)
            Try
                For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                    If f.GetType().Name = "MessageBoxForm" AndAlso f.Visible AndAlso f.Tag Is Nothing Then
                        f.Tag = "visto"
                        Dim Campo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                        SyncLock Mensajes
                            Mensajes.Add(f.Text & ": " & CStr(Campo?.GetValue(f)))
                        End SyncLock
                        f.BeginInvoke(Sub() If Respuesta = DialogResult.None Then f.Close() Else f.DialogResult = Respuesta)
                    End If
                Next
            Catch
            End Try
        Loop
    End Sub

    ''' <summary>The repository's root folder.</summary>
    Public Function Raiz() As String
        Return Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(Apoyo).Assembly.Location), "..", "..", "..", ".."))
    End Function

    ''' <summary>True when something listens on the local port.</summary>
    Public Function Escucha(Puerto As Integer) As Boolean
        Try
            Using C As New Net.Sockets.TcpClient("127.0.0.1", Puerto)
                Return True
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Starts a stand-in (python3 with the arguments, from the repository's root) and waits for its
    ''' port; returns Nothing when one already listens there.
    ''' </summary>
    Public Function IniciarServidor(Argumentos As String, Puerto As Integer) As Process
        If Escucha(Puerto) Then Return Nothing
        Dim P = Process.Start(New ProcessStartInfo("/usr/bin/python3", Argumentos) With {.WorkingDirectory = Raiz(), .UseShellExecute = False})
        Do Until Escucha(Puerto) OrElse P.HasExited : Threading.Thread.Sleep(100) : Loop
        Return P
    End Function

    ''' <summary>
    ''' Creates an empty ERP company database (the name gets a unique suffix) through the SQL Server replacement and returns its
    ''' connection string, built as the program builds it.
    ''' </summary>
    Public Function CrearEmpresa(ByRef Nombre As String) As String
        Nombre &= "_" & Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim P = Process.Start(New ProcessStartInfo(Path.Combine(Raiz(), "stubs", "sqlserver", "start.sh"), Nombre) With {.UseShellExecute = False})
        P.WaitForExit()
        Assert.Equal(0, P.ExitCode)
        Return "Data Source=127.0.0.1; initial catalog = " & Nombre & "; user id =sa; password =Ralvotia.2026"
    End Function

    ''' <summary>Runs SQL with parameters given as name, value pairs; returns the first result set.</summary>
    Public Function Sql(Cadena As String, Texto As String, ParamArray Pares() As Object) As DataTable
        Using cn As New SqlClient.SqlConnection(Cadena), cm As New SqlClient.SqlCommand(Texto, cn)
            For i = 0 To Pares.Length - 1 Step 2
                cm.Parameters.AddWithValue(CStr(Pares(i)), Pares(i + 1))
            Next
            cn.Open()
            Dim DT As New DataTable
            Using da As New SqlClient.SqlDataAdapter(cm)
                da.Fill(DT)
            End Using
            Return DT
        End Using
    End Function

    ''' <summary>
    ''' A first start as the user does it: a new ERP database with its company, Form1 opens Form2, then its
    ''' load-branches and install buttons. Returns the connection string.
    ''' </summary>
    Public Function Instalar(ByRef Nombre As String) As String
        NuevoDirectorio()
        VigilarMensajes()
        Dim Cadena = CrearEmpresa(Nombre)
        Sql(Cadena, "INSERT INTO SACONF (CodSucu, Descrip, RIF, NroSerial, IdVersion) VALUES ('00000', 'Empresa ' + @N, '101010101', 'SERIAL1', '9.0');
INSERT INTO SASUCURSAL (CodSucu, Descrip) VALUES ('00000', 'Principal')", "@N", Nombre)
        RALVOTIA.My.MyProject.Forms.Form1.Show()
        Esperar(300)
        Dim F2 = RALVOTIA.My.MyProject.Forms.Form2
        F2.TextBox1.Text = "127.0.0.1"
        F2.TextBox2.Text = Nombre
        F2.TextBox3.Text = "sa"
        F2.TextBox4.Text = "Ralvotia.2026"
        F2.TextBox5.Text = "Empresa " & Nombre
        F2.TextBox7.Text = "CAJA01"
        F2.Button1.PerformClick()
        F2.Button3.PerformClick()
        Esperar(100)
        F2.Close()
        ' Only the first-start notice and the vendor's unreachable servers may speak.
        For Each m In Mensajes
            Assert.True(m.Contains("No hay una conexión activa") OrElse m.Contains("No such host is known"), m)
        Next
        VigilarMensajes()
        Return Cadena
    End Function

    Public Function TextoMensajes() As String
        SyncLock Mensajes
            Return String.Join(vbLf, Mensajes)
        End SyncLock
    End Function

    ''' <summary>Lets the forms of this thread process their messages for a while.</summary>
    Public Sub Esperar(ms As Integer)
        Dim Fin = Date.Now.AddMilliseconds(ms)
        Do While Date.Now < Fin
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
    End Sub
End Module
