' Stand-in for the Windows Script Host shell object (COM ProgId "WScript.Shell"): only what the
' Actualizador's CrearAccesoD uses. CreateShortcut gives a shortcut whose Save writes its
' properties to the named file as a desktop entry (text), not as a binary .lnk.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace WScript

    <ComVisible(True), ProgId("WScript.Shell")>
    Public Class Shell
        Public Function CreateShortcut(PathLink As String) As WshShortcut
            Return New WshShortcut With {.FullName = PathLink}
        End Function
    End Class

    Public Class WshShortcut
        Public Property FullName As String
        Public Property TargetPath As String = ""
        Public Property IconLocation As String = ""
        Public Property Description As String = ""
        Public Property WindowStyle As Integer = 1

        Public Sub Save()
            File.WriteAllText(FullName, "[Desktop Entry]" & vbLf & "Type=Application" & vbLf &
                              "Name=" & Path.GetFileNameWithoutExtension(FullName.Replace("\"c, "/"c)) & vbLf &
                              "Comment=" & Description & vbLf & "Exec=mono """ & TargetPath & """" & vbLf &
                              "Icon=" & IconLocation & vbLf & "X-WindowStyle=" & WindowStyle & vbLf)
        End Sub
    End Class
End Namespace
