' Registers the installation with a cloud service and checks licences. InsertarClienteNube and
' InsertarProductoNube combine company rows from SACONF, values ApiSaintWeb has already loaded and
' Form2 fields, then send them through ApiOBREMEX. ValidarLicencia confirms internet access and
' the product. When the product requires it, it also compares the Saint licence expiry with the
' later of API time and the PC clock. It then hands over to ValidarLicenciaAPP, which works from
' the CNX record. Failures come back as message text or appear in dialogs and are never rethrown.
Imports System.Data.SqlClient

Module Licencia

    ''' <summary>
    ''' Needs ApiSaintWeb.ApiSaint to be loaded already. Address and email fall back to the API
    ''' values when the company row leaves them blank.
    ''' </summary>
    Public Sub InsertarClienteNube()
        Dim msj As String = ""
        Try
            Dim EmpresaSaint As DataTable = SACONF.MostrarSACONF(My.Settings.CodSucu)
            Dim RegSaint As DataTable = SACONF.MostrarRegionesSACONF(My.Settings.CodSucu)
            ' A missing company row sets msj and throws, so the catch shows this text. Error text
            ' returned by the API is shown the same way.
            If EmpresaSaint.Rows.Count = 0 Then msj = "No existe información de empresa en base de datos . . ."
            If msj <> "" Then Throw New ArgumentException(msj)
            Dim IdFiscal As String = ApiSaintWeb.ApiSaint.IdFiscal
            Dim NumIdFiscal As String = ApiSaintWeb.ApiSaint.IdFiscal
            Dim RazonSocial As String = ApiSaintWeb.ApiSaint.Descrip
            Dim CiudadDomFiscal As String = Trim(EmpresaSaint.Rows(0).Item("Direc1").ToString() & " " & EmpresaSaint.Rows(0).Item("Direc2").ToString())
            CiudadDomFiscal = If(CiudadDomFiscal = "", ApiSaintWeb.ApiSaint.Direc, CiudadDomFiscal)
            Dim TelDomFiscal As String = Trim(EmpresaSaint.Rows(0).Item("Telef").ToString())
            Dim TelDomFiscalServ As String = ApiSaintWeb.ApiSaint.Telef
            Dim DirCorreoElectronicoServ As String = Trim(EmpresaSaint.Rows(0).Item("Email").ToString())
            DirCorreoElectronicoServ = If(DirCorreoElectronicoServ = "", ApiSaintWeb.ApiSaint.Email, DirCorreoElectronicoServ)
            Dim ProvinciaDomFiscal As String = Trim(RegSaint.Rows(0).Item("Ciudad").ToString())
            Dim SectorDomFiscal As String = Trim(RegSaint.Rows(0).Item("Estado").ToString())
            Dim CargoContacto As String = Form2.ComboBox1.Text
            Dim ContactoEmp As String = Form2.TextBox6.Text

            msj = ApiOBREMEX.API_BT_Insertar_Cliente(IdFiscal, NumIdFiscal, RazonSocial, CiudadDomFiscal, TelDomFiscal, TelDomFiscalServ,
                                                     DirCorreoElectronicoServ, ProvinciaDomFiscal, SectorDomFiscal,
                                                     CargoContacto, ContactoEmp)
            If msj <> "" Then Throw New ArgumentException(msj)
        Catch ex As Exception
            ' Failures are shown here and not rethrown, so Programar continues with its next
            ' stage.
            MsgBox(msj, MsgBoxStyle.Exclamation)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Builds the product record from the company row, Form2 fields, settings and this station's
    ''' Estacion. The version is IdVersion without dots, so "1.3.0" is sent as "130".
    ''' </summary>
    Public Sub InsertarProductoNube()
        Dim msj As String = ""
        Try
            Dim EmpresaSaint As DataTable = SACONF.MostrarSACONF(My.Settings.CodSucu)
            If EmpresaSaint.Rows.Count = 0 Then msj = "No existe información de empresa en base de datos . . ."
            If msj <> "" Then Throw New ArgumentException(msj)
            Dim IdFiscalPropietario As String = Form2.TextBox6.Text
            Dim IdFiscalCliente As String = Trim(EmpresaSaint.Rows(0).Item("NroSerial").ToString())
            Dim NomSistema As String = "RALVOTIA"
            Dim VerTabla As String = My.Settings.Serial
            Dim Version As String = Replace(IdVersion, ".", "")
            Dim KeySerial As String = Trim(EmpresaSaint.Rows(0).Item("NroSerial").ToString())
            Dim LicenSaintClient As String = Trim(EmpresaSaint.Rows(0).Item("KeySerial").ToString())
            Dim NomProducto As String = Form2.TextBox2.Text
            Dim MesVencimiento As String = EmpresaSaint.Rows(0).Item("MesCurso").ToString()
            Dim KeyHD As String = Estacion
            Dim CorreoContacto As String = Form2.Label20.Text

            msj = ApiOBREMEX.API_BT_Insertar_Producto(IdFiscalPropietario, IdFiscalCliente, NomSistema, VerTabla, Version,
                                                      KeySerial, LicenSaintClient, NomProducto, MesVencimiento, KeyHD,
                                                      CorreoContacto)
            If msj <> "" Then Throw New ArgumentException(msj)
        Catch ex As Exception
            MsgBox(msj, MsgBoxStyle.Exclamation)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Proposes a date no earlier than the latest sale (TipoFac 'A'), the latest purchase (TipoCom
    ''' 'H'), the server clock or this PC's clock. COALESCE puts the later clock in place of a
    ''' missing sale or purchase date. For example, with the PC at 10:00, the server at 09:58 and
    ''' the last sale at 10:05, the result is 10:05.
    ''' </summary>
    Public Function VerFechaSaint() As Date
        Conexion()
        Dim sSql As String =
"SET DATEFORMAT YMD;
DECLARE @ServerNow DATETIME = SYSDATETIME();
DECLARE @ClientNow DATETIME = @HoraPCNow;
DECLARE @FechaMax  DATETIME = CASE WHEN @ClientNow  > @ServerNow THEN @ClientNow  ELSE @ServerNow  END;
---------------------------------------------------------------------------------------------------------
	;WITH 
		MaxV AS (SELECT MAX(FechaE) AS MaxFecha FROM SAFACT WITH (READUNCOMMITTED) WHERE TipoFac = 'A'),
		MaxC AS (SELECT MAX(FechaE) AS MaxFecha	FROM SACOMP WITH (READUNCOMMITTED) WHERE TipoCom = 'H')
	SELECT MAX(J.D) AS FechaPropuesta FROM MaxV VTA
		CROSS JOIN MaxC COM
		CROSS APPLY (VALUES
						(COALESCE(VTA.MaxFecha, @FechaMax)),
						(COALESCE(COM.MaxFecha, @FechaMax)),
						(@FechaMax)
					) AS J(D);"
        Dim HoraPcNow As DateTime = DateTime.Now

        Try
            Using cmd As New SqlClient.SqlCommand(sSql, cnn)
                cmd.CommandType = CommandType.Text
                cmd.CommandTimeout = 130
                ' The PC time is sent as a parameter so the query can compare it with SYSDATETIME
                ' on the server.
                cmd.Parameters.Add("@HoraPCNow", SqlDbType.DateTime).Value = HoraPcNow
                Dim obj = cmd.ExecuteScalar()
                If obj IsNot Nothing AndAlso obj IsNot DBNull.Value Then
                    Return CDate(obj)
                Else
                    ' When the scalar is Nothing or DBNull, the PC time is returned.
                    Return HoraPcNow
                End If
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al ver fecha Saint", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' On error it returns Nothing, which for Date is the minimum date value.
            Return Nothing
        Finally
            ' Closes cnn after both success and failure, but only if it is open.
            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If
        End Try

    End Function
    ''' <summary>
    ''' Returns the later of API time and the PC clock, so a PC clock set back cannot move the date
    ''' before the API's. On failure it returns the minimum date.
    ''' </summary>
    Public Function FechaActualAPI() As Date
        Dim msj As String = ""
        Try
            Dim FechaAct As Date = ApiOBREMEX.ObtenerHoraApi(msj)
            If msj <> "" Then Throw New ArgumentException(msj)
            Dim FechaPC As Date = Date.Now
            Return If(FechaAct >= FechaPC, FechaAct, FechaPC)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al ver fecha actual", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns "" when the licence is valid; any other text is a message to show. The Saint expiry
    ''' check runs only when ValApiSaint is "1" and Api_Status is "0". Every other path goes
    ''' straight to ValidarLicenciaAPP.
    ''' </summary>
    Public Function ValidarLicencia() As String
        Dim MsjReturn As String
        Dim Mensaje As String = ""
        Try
            Dim LicenSaintClient As String = My.Settings.LicenSaintClient
            If Not ConexionInternet() Then Throw New ArgumentException("Sin Conexión a internet para validar licencia revise y vuelva a intentar ! ! !")
            Mensaje = ApiOBREMEX.API_BT_Ver_Producto(LicenSaintClient, My.Settings.Serial)
            If Mensaje <> "" Then Throw New ArgumentException(Mensaje)
            If ApiOBREMEX.API_PROD_BT.ValApiSaint = "1" Then
                Mensaje = ApiSaintWeb.ConsultarApiSaint(LicenSaintClient)
                If Mensaje <> "" Then Throw New ArgumentException(Mensaje)
                If ApiSaintWeb.Api_Status = "0" Then
                    Dim FechaExp As Date = ApiSaintWeb.ApiSaint.FechaExp
                    Dim FechaAct As Date = FechaActualAPI()
                    FechaExp = If(Not IsDate(ApiSaintWeb.ApiSaint.FechaExp), FechaAct, ApiSaintWeb.ApiSaint.FechaExp)
                    ' Strict comparison: an expiry equal to the current date and time is still
                    ' accepted.
                    If FechaExp < FechaAct Then
                        Mensaje = ApiSaintWeb.ApiSaint.Datos & vbNewLine & vbNewLine & "Licencia Saint Vencida" & vbNewLine & "Caduco el día " & FechaExp & vbNewLine & "Debe actualizar la misma para seguir disfrutando de este producto"
                        Throw New ArgumentException(Mensaje)
                    Else
                        Mensaje = ValidarLicenciaAPP(LicenSaintClient)
                    End If
                Else
                    Mensaje = ValidarLicenciaAPP(LicenSaintClient)
                End If
            Else
                Mensaje = ValidarLicenciaAPP(LicenSaintClient)
            End If
            MsjReturn = Mensaje
        Catch ex As Exception
            ' Every failure, including messages turned into exceptions above, is returned with
            ' this heading in front.
            MsjReturn = "Error al consultar licencia ! ! !" & vbNewLine & ex.Message
        End Try

        Return MsjReturn
    End Function
    ''' <summary>
    ''' Reads the CNX record for the licence. If it has no licence data, InsertarRegCNX creates it
    ''' and the record is read again.
    ''' </summary>
    Public Function ValidarLicenciaAPP(ByRef LIC_SAINT_F As String) As String
        Dim Mensaje As String = ""
        Try
            Mensaje = ConsultarCNX(LIC_SAINT_F)
            If Mensaje <> "" Then Throw New ArgumentException(Mensaje)
            If CNX.DatosLicencia = "" Then
                InsertarRegCNX()
                Mensaje = ConsultarCNX(LIC_SAINT_F)
                If Mensaje <> "" Then Throw New ArgumentException(Mensaje)
            End If
            ' Days are checked only when the stored licence matches the one passed in; otherwise
            ' "" is returned with no day check.
            If CNX.LicenciaGuardada = LIC_SAINT_F Then
                InsertarRegCNX()
                Mensaje = ConsultarCNX(LIC_SAINT_F)
                If Mensaje <> "" Then Throw New ArgumentException(Mensaje)
                Dim DiasNum As Integer = CNX.DiasLicApp
                Dim Lic As String = ""
                ' TipoLic "0" adds "Demo " to the messages.
                If CNX.TipoLic = "0" Then Lic = "Demo "
                ' With zero or fewer days left, the expired message is returned. With more, a
                ' dialog is shown and "" is returned; for example, 15 days shows "15 Dias
                ' disponible".
                If DiasNum <= 0 Then
                    Mensaje = "Licencia de APP vencida" & vbNewLine & "Licencia " & Lic & "Vencida Llame a su representante Saint para su activación ! ! !"
                Else
                    MsgBox("Licencia " & Lic & "validada correctamente!!!" & vbNewLine &
                        DiasNum & " Dias disponible", MsgBoxStyle.Information)
                    Mensaje = ""
                End If
            End If
            Return Mensaje
        Catch ex As Exception
            ' Exceptions become returned text, so callers only check whether the string is empty.
            Return ex.Message
        End Try

    End Function

End Module
