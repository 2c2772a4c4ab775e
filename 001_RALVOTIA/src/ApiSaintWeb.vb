' Queries the license web service for a serial number and spreads the answer over module-level
' variables and the shared ApiSaint object. ConsultarApiSaint parses the JSON reply twice: first
' as a whole for Status and Message, then the third top-level property's value for company and
' license details. It returns "" on success and error text otherwise, so callers take the data
' from the globals or from ApiSaint.Datos, which holds a readable multi-line summary.
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json.Linq

Module ApiSaintWeb

    ''' <summary>
    ''' Filled by ConsultarApiSaint, and values from an earlier call remain when a later call fails
    ''' partway through.
    ''' </summary>
    Public Api_Status As String
    Public Api_MsgLic As String
    Public Api_Rif As String
    Public Api_DescripEmp As String
    Public Api_DirecEmp As String
    Public Api_Telefono As String
    Public Api_Email As String
    Public Api_Pais As String
    Public Api_ExpLIc As Date
    Public Api_StatusLic As String

    Public ApiSaint As New ConsultaApiSaint
    Public SerJson As New JavaScriptSerializer

    Public Function ConsultarApiSaint(ByRef Licencia As String) As String

        Dim RESPUESTA As String = ""
        Dim MSG_TOKEN As String = ""
        Dim InfoApi As String = ""

        Try

            Dim APIW As New RALVOTIA.ServicioSaint.ServiceClient

            MSG_TOKEN = APIW.GetLicenseBySerial(Licencia, "YOUR_SAINT_API_KEY")

            Dim objson As JObject = JObject.Parse(MSG_TOKEN)
            Dim Lista = objson.Children.ToList
            Dim Cont As Integer
            Dim Token As String = ""

            ' Each JProperty holds one value, so Cont counts properties, and Token takes the third
            ' one's value: with properties A, B and C, Token is C's value as text.
            For Each item As JProperty In Lista
                item.CreateReader()
                Cont += item.Count
                If Cont = 3 Then
                    Token = item.Value.ToString
                End If
            Next

            Dim InfApi As New DatosLicen

            InfApi = SerJson.Deserialize(Of DatosLicen)(MSG_TOKEN)

            Api_Status = InfApi.Status
            Api_MsgLic = InfApi.Message


            InfoApi = "Estatus " & Api_Status & vbNewLine
            InfoApi &= "Mensaje de Api: " & Api_MsgLic & vbNewLine

            ApiSaint.Mensaje = Api_MsgLic
            ApiSaint.StatusConsulta = Api_Status

            ' Only status "0" counts as success; any other status ends the call with a message
            ' built from the status and API message lines.
            If Api_Status <> "0" Then
                Throw New ArgumentException(InfoApi)
            End If

            Dim InfApi2 As New DatosLicen

            ' Token is the third property's value as JSON text, deserialized into the same
            ' DatosLicen type.
            InfApi2 = SerJson.Deserialize(Of DatosLicen)(Token)

            Api_Rif = InfApi2.LegalId
            Api_DescripEmp = InfApi2.LegalName
            Api_DirecEmp = InfApi2.LegalAddress
            Api_Telefono = InfApi2.LegalPhone
            Api_Email = InfApi2.LegalEmail
            Api_Pais = InfApi2.LicenseCountry
            Api_ExpLIc = InfApi2.LicenseExpire
            Api_StatusLic = InfApi2.LicenseStatus


            ApiSaint.IdFiscal = Api_Rif
            ApiSaint.Descrip = Api_DescripEmp
            ApiSaint.Direc = Api_DirecEmp
            ApiSaint.Telef = Api_Telefono
            ApiSaint.Email = Api_Email
            ApiSaint.CodPais = Api_Pais
            ApiSaint.FechaExp = Api_ExpLIc
            ApiSaint.StatusLic = Api_StatusLic


            Dim TEXTO_PAIS As String = ""

            ' Known country codes become names, and an unmatched code is shown as it is.
            If Api_Pais = "58" Then
                TEXTO_PAIS = "Venezuela"
            End If

            If Api_Pais = "57" Then
                TEXTO_PAIS = "Colombia"
            End If

            If Api_Pais = "51" Then
                TEXTO_PAIS = "Perú"
            End If

            If Api_Pais = "809" Then
                TEXTO_PAIS = "República Dominicana"
            End If

            If Api_Pais = "507" Then
                TEXTO_PAIS = "Panamá"
            End If

            If Api_Pais = "505" Then
                TEXTO_PAIS = "Nicaragua"
            End If

            If Api_Pais = "506" Then
                TEXTO_PAIS = "Costa Rica"
            End If

            If Api_Pais = "593" Then
                TEXTO_PAIS = "Ecuador"
            End If

            If Api_Pais = "202" Then
                TEXTO_PAIS = "Internacional"
            End If


            If TEXTO_PAIS = "" Then
                TEXTO_PAIS = Api_Pais
            End If

            ' "0" becomes "0 Inactiva", and any other value keeps its code and gains " Activa", so
            ' "1" becomes "1 Activa". Api_StatusLic keeps this text, while ApiSaint.StatusLic
            ' keeps the raw code set above.
            If Api_StatusLic = "0" Then
                Api_StatusLic = "0 Inactiva"
            Else
                Api_StatusLic = Api_StatusLic & " Activa"
            End If


            InfoApi &= "Empresa " & Api_DescripEmp & vbNewLine
            InfoApi &= "Id Fiscal " & Api_Rif & vbNewLine
            InfoApi &= "Dirección " & Api_DirecEmp & vbNewLine
            InfoApi &= "Telefono " & Api_Telefono & vbNewLine
            InfoApi &= "Email " & Api_Email & vbNewLine
            InfoApi &= "Pais " & TEXTO_PAIS & vbNewLine
            InfoApi &= "Fecha Expiración " & Api_ExpLIc & vbNewLine
            InfoApi &= "Estatus Licencia " & Api_StatusLic

            ApiSaint.Datos = InfoApi


            RESPUESTA = ""

        Catch ex As Exception
            ' The reason follows on a second line; for a non-zero status it is the status and
            ' message text built above.
            RESPUESTA = "Error al consultar licencia ! ! !" & vbNewLine & ex.Message
        End Try

        Return RESPUESTA

    End Function


End Module
