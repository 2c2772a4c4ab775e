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
