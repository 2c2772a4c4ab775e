Imports System.Net
Imports System.Net.Mail
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Security.Cryptography
Imports System.Data.SqlClient

Module Email_Installer

    Public EmailClient As String
    Public EnvEmail As Integer
    Public EmailSaint As New DatosEmail
    Public RespCorreo As String
    Public Destinatario As String
    Public Asunto As String
    Public CC1 As String
    Public CC2 As String
    Public CO1 As String
    Public CO2 As String
    Public CUERPO As String
    Public MultiCorreo As String

    Public Sub MostrarConfEmailSaint()

        Try
            Conexion()
            Dim queryS As String = "SELECT * FROM SACONF"
            Dim cmd As New SqlCommand(queryS, cnn)
            Dim r As SqlDataReader = cmd.ExecuteReader
            If r.Read Then
                EmailSaint.Host = r("IMailHost").ToString
                EmailSaint.Email = r("IMailUser").ToString
                EmailSaint.Titulo = r("IMailSender").ToString
                EmailSaint.Puerto = r("IMailPort").ToString
                EmailSaint.Password = DesTo64(r("IMailPWD").ToString)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al ver configuracion de email", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If
        End Try

    End Sub

    Public Sub ModificarEmailSaint(ByRef Host As String, Puerto As String, Correo As String, Password As String, Titulo As String)

        Conexion()
        Dim queryS As String = "UPDATE SACONF SET IMailHost=@Host,
                                    IMailPort=@Puerto,
				                    IMailUser=@Correo,
				                    IMailPwd=@Password,
				                    IMailSender=@Titulo"
        Dim cmd As New SqlCommand(queryS, cnn)
        cmd.Parameters.AddWithValue("@Host", If(Host, ""))
        cmd.Parameters.AddWithValue("@Puerto", If(Puerto, ""))
        cmd.Parameters.AddWithValue("@Correo", If(Correo, ""))
        cmd.Parameters.AddWithValue("@Password", If(Password, ""))
        cmd.Parameters.AddWithValue("@Titulo", If(Titulo, ""))
        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al guardar cambios Email Saint", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If
        End Try

    End Sub

    Public Function MiIp() As String
        MiIp = ""
        Dim Ip2 As String = ""
        Dim Ip3 As String = ""

        Dim mIPs As IPAddress()
        Dim ip As IPAddress
        mIPs = System.Net.Dns.GetHostEntry(My.Computer.Name).AddressList
        Ip2 = mIPs.FirstOrDefault(Function(direccion) (direccion.AddressFamily = Sockets.AddressFamily.InterNetwork)).ToString

        Dim mIPss As IPAddress() = System.Net.Dns.GetHostByName(My.Computer.Name).AddressList
        Dim i As Integer
        For i = 0 To mIPss.LongCount - 1
            Ip3 = mIPss(i).ToString
        Next i

        If Net.IPAddress.TryParse(Ip3, ip) Then
            MiIp = Ip3
        Else
            MiIp = Ip2
        End If

    End Function

    Public Function Pais() As String
        Pais = MostrarConeXActiva(My.Settings.ConxSQL).Rows(0)("Pais").ToString
    End Function

    Public Function ValidarCampo_Mail(sMail As String) As String

        ' retorna "1" si el mail es válido, o el mensaje de error si es inválido

        Try
            If Not Regex.IsMatch(sMail,
              "^[_a-z0-9-]+(\.[_a-z0-9-]+)*@[a-z0-9-]+(\.[a-z0-9-]+)*(\.[a-z]{2,4})$") Then
                Return "Dirección de correo electronico no valida," & vbCrLf & "El correo debe tener el formato: nombre@dominio.com, " & vbCrLf & "Por favor seleccione un correo valido"
            End If
            Return "1"
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    Public Sub Enviar_Correo_Installer()
        ServicePointManager.Expect100Continue = False

        Dim MailPuerto As String = "587"

        Dim MailUsuario As String = "notificador@correo.example"
        Dim MailUsuario2 As String = "<MAIL_PASSWORD_CIFRADO>"
        Dim MailContraseña As String = MailUsuario2
        Dim MailServer As String = "smtp.gmail.com"
        Dim MailDesti1 As String = "registro@correo.example"
        Dim MailDestiO1 As String = "soporte@correo.example"
        Dim MailDestiO2 As String = "contacto@proveedor.example"
        Dim MailContraseña2 As String = Encriptacion.Desencriptar(MailContraseña)

        Dim Est, Cli, Dir, Dir2, Dir3, Tel, vers, mcurso, Usu As String
        Dim dtSACON As DataTable
        Dim VCodClie As String = ""

        dtSACON = MostrarSACONF(VCodClie)
        Est = dtSACON.Rows(0).Item("NroSerial").ToString
        Cli = dtSACON.Rows(0).Item("KeySerial").ToString
        Usu = ApiSaintWeb.Api_DescripEmp
        Dir = dtSACON.Rows(0).Item("RIF").ToString & " Api " & ApiSaintWeb.Api_Rif
        Dir2 = dtSACON.Rows(0).Item("Direc1").ToString
        Dir3 = dtSACON.Rows(0).Item("Direc2").ToString
        Tel = dtSACON.Rows(0).Item("Telef").ToString & " Api " & ApiSaintWeb.Api_Telefono
        vers = dtSACON.Rows(0).Item("IdVersion").ToString
        mcurso = dtSACON.Rows(0).Item("MesCurso").ToString
        Dim Mail As String = dtSACON.Rows(0).Item("Email").ToString & " Api " & ApiSaintWeb.Api_Email

        Dim Correo As New MailMessage()
        Dim Emisor As New SmtpClient()

        Try
            Emisor.Credentials = New NetworkCredential(MailUsuario, MailContraseña2)

            Emisor.Host = MailServer
            Emisor.Port = MailPuerto
            Emisor.EnableSsl = True

            Correo.To.Add(MailDesti1)
            Correo.CC.Add(MailDestiO1)
            Correo.CC.Add(MailDestiO2)
            Correo.From = New MailAddress(MailDestiO1, "ONEC", System.Text.Encoding.UTF8)
            Correo.Subject = "Nueva Instalación"
            Correo.SubjectEncoding = System.Text.Encoding.UTF8
            Correo.Body = "La Aplicacón ONEC a Registrado una nueva instalación al cliente:" & vbCrLf & Usu & vbCrLf & Dir & vbCrLf & Dir2 & " " & Dir3 & vbCrLf & Tel & "  Email:  " & Mail & vbCrLf & "Licencia  " & Est & "  Key  " & Cli & vbCrLf & "Versión Saint  " & vers & "  Mes Curso Actual  " & mcurso & "  Estación  " & Estacion & vbCrLf & "Pais " & Pais() & " Api " & ApiSaintWeb.Api_Pais & vbCrLf & "Versión de producto  " & IdVersion & vbCrLf & "Canal Integrador  " & Form2.Label12.Text & vbCrLf & "ID  " & Form2.TextBox6.Text & " Representante  " & Form2.Label20.Text & vbCrLf
            Correo.BodyEncoding = System.Text.Encoding.UTF8
            Correo.Priority = MailPriority.Normal
            Correo.IsBodyHtml = False
            Correo.DeliveryNotificationOptions = System.Net.Mail.DeliveryNotificationOptions.OnFailure

            Emisor.Send(Correo)

        Catch ex As SmtpException
        End Try

    End Sub

    Public Sub Enviar_Correo(ByRef Correo As String, Con_Copia As String, Con_CopiaO As String, Asunto_Email As String, Cuerpo_Email As String, RutaAdjunto As String)
        ServicePointManager.Expect100Continue = False

        MostrarConfEmailSaint()

        Dim ArchivoPDF As String() = Nothing
        ArchivoPDF = Split(RutaAdjunto, "|")

        Dim ArrayCorreo As String() = Nothing
        ArrayCorreo = Split(Correo, ";")

        Dim ArrayCorreoCo As String() = Nothing
        ArrayCorreoCo = Split(Con_Copia, ";")

        Dim ArrayCorreoC0 As String() = Nothing
        ArrayCorreoC0 = Split(Con_CopiaO, ";")

        Dim MailUsuario As String
        Dim MailContraseña As String
        Dim MailPuerto As String
        Dim MailServer As String
        Dim MailTitulo As String

        MailUsuario = EmailSaint.Email
        MailContraseña = EmailSaint.Password
        MailPuerto = EmailSaint.Puerto
        MailServer = EmailSaint.Host
        MailTitulo = EmailSaint.Titulo

        Dim Correo1 As New System.Net.Mail.MailMessage()
        Dim Emisor As New SmtpClient()

        Try

            Emisor.Credentials = New NetworkCredential(MailUsuario, MailContraseña)
            Emisor.Host = MailServer
            Emisor.Port = MailPuerto
            Emisor.EnableSsl = True
            Correo1.From = New MailAddress(MailUsuario, MailTitulo, System.Text.Encoding.UTF8)

            For C As Integer = 0 To ArrayCorreo.LongCount - 1
                Dim ElementoCorreo As String = ArrayCorreo(C)
                If ElementoCorreo <> "" Then
                    Correo1.To.Add(ElementoCorreo)
                End If
            Next

            For C As Integer = 0 To ArrayCorreoCo.LongCount - 1
                Dim ElementoCorreo_Co As String = ArrayCorreoCo(C)
                If ElementoCorreo_Co <> "" Then
                    Correo1.CC.Add(ElementoCorreo_Co)
                End If
            Next

            For C As Integer = 0 To ArrayCorreoC0.LongCount - 1
                Dim ElementoCorreo_Co0 As String = ArrayCorreoC0(C)
                If ElementoCorreo_Co0 <> "" Then
                    Correo1.Bcc.Add(ElementoCorreo_Co0)
                End If
            Next

            If RutaAdjunto <> "" Then
                For F As Integer = 0 To ArchivoPDF.LongCount - 1
                    Dim adjuntos As New System.Net.Mail.Attachment(ArchivoPDF(F))
                    Correo1.Attachments.Add(adjuntos)
                Next
            End If

            Correo1.Subject = Asunto_Email
            Correo1.SubjectEncoding = System.Text.Encoding.UTF8
            Correo1.Body = Cuerpo_Email
            Correo1.BodyEncoding = System.Text.Encoding.UTF8
            Correo1.Priority = MailPriority.Normal
            Correo1.IsBodyHtml = False
            Correo1.DeliveryNotificationOptions = System.Net.Mail.DeliveryNotificationOptions.OnFailure

            Emisor.Send(Correo1)
            Correo1.Attachments.Dispose()
            RespCorreo = "1"

        Catch ex As SmtpException
            Correo1.Attachments.Dispose()
            RespCorreo = ex.Message
        End Try

    End Sub

    Public Function ProbarCorreo(ByRef ServSMTP As String, Puerto As String, CorreoSal As String, Password As String, Titulo As String, CorreoEnt As String) As Boolean

        ServicePointManager.Expect100Continue = False

        Dim Correo As New MailMessage()
        Dim Emisor As New SmtpClient()
        Try
            Emisor.Credentials = New NetworkCredential(CorreoSal, Password)
            Emisor.Host = ServSMTP
            Emisor.Port = Puerto
            If LCase(ServSMTP) Like "*smtp*" Then
                'por seguridad suelen tener ya que el servidor usa SSL
                Emisor.EnableSsl = True
            Else
                Emisor.EnableSsl = False
            End If
            Correo.From = New MailAddress(CorreoSal, Titulo, System.Text.Encoding.UTF8)
            Correo.To.Add(CorreoEnt)
            Correo.Subject = "Prueba"
            Correo.SubjectEncoding = System.Text.Encoding.UTF8
            Correo.Body = "La Aplicacón RALVOTIA a enviado un correo de prueba"
            Correo.BodyEncoding = System.Text.Encoding.UTF8
            Correo.Priority = MailPriority.Normal
            Correo.IsBodyHtml = False
            Correo.DeliveryNotificationOptions = System.Net.Mail.DeliveryNotificationOptions.OnFailure
            Emisor.Send(Correo)
            Return True
        Catch ex As SmtpException
            MessageBox.Show(ex.Message, "Error al comprobar correo", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

End Module

Friend Class DatosEmail
    Property Password As String
    Property Host As String
    Property Puerto As String
    Property Email As String
    Property Titulo As String
End Class
