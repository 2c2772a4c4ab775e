Imports System.Data.SqlClient

Public Class Form1
    ''' <summary>
    ''' Sets the program's version, loads the active connection profile (none: opens Form2 to set
    ''' one up) and updates the database when it was installed with an older version.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        With My.Application.Info.Version
            Conex.IdVersion = .Major & "." & .Minor & "." & .Build
        End With
        Panel1.Visible = False
        ProgressBar1.Visible = False
        Label3.Visible = False
        If Conex.CadConexDLL() = "" Then
            MsgBox("No hay una conexión activa a base de datos" & vbCr & "Configure la conexión para continuar", MsgBoxStyle.Information, "Conexión Base Datos")
            Form2.Show()
            Exit Sub
        End If
        Dim DT As DataTable = Conex.MostrarParamInstal()
        If DT IsNot Nothing AndAlso DT.Rows.Count > 0 Then
            If CInt(DT.Rows(0).Item("IdVersion")) < CInt(Replace(Conex.IdVersion, ".", "")) Then
                Instalacion.Programar(ProgressBar1, Label3, Panel1)
            End If
        End If
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim Resultado As String = IniciarSesion(TextBox1.Text, TextBox2.Text)
        If Resultado <> "" Then
            MsgBox(Resultado, MsgBoxStyle.Exclamation, "Inicio de sesión")
            Exit Sub
        End If
        TextBox2.Text = ""
        Form5.Show()
        Me.Hide()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Checks the user and password against SSUSRS (Password holds EncriptarSha256 of the password)
    ''' and saves the user's settings. Returns "" on success or the reason for refusing.
    ''' </summary>
    Public Function IniciarSesion(ByVal Usuario_F As String, ByVal Clave_F As String) As String
        Try
            If Trim(Usuario_F) = "" Or Clave_F = "" Then Throw New ArgumentException("Indique usuario y clave ! ! !")
            Using cn As New SqlConnection(Conex.ConxSQL)
                Using cm As New SqlCommand("SELECT Descrip, Level, Password FROM SSUSRS WHERE CodUsua=@CodUsua", cn)
                    cm.Parameters.AddWithValue("@CodUsua", Trim(Usuario_F))
                    cn.Open()
                    Using dr As SqlDataReader = cm.ExecuteReader()
                        If Not dr.Read() Then Throw New ArgumentException("Usuario no registrado ! ! !")
                        If IsDBNull(dr("Password")) Then Throw New ArgumentException("Usuario sin clave asignada ! ! !")
                        If dr("Password").ToString <> Encriptacion.EncriptarSha256(Clave_F) Then Throw New ArgumentException("Clave incorrecta ! ! !")
                        My.Settings.CodUsua = Trim(Usuario_F)
                        My.Settings.DesUsua = dr("Descrip").ToString
                        My.Settings.CodNivl = dr("Level").ToString
                        My.Settings.DesNivl = If(CInt(dr("Level")) = 1, "Directiva", "Usuario")
                        My.Settings.Save()
                    End Using
                End Using
            End Using
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
End Class
