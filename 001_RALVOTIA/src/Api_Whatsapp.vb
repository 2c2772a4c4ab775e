' Sends WhatsApp template messages that carry a PDF document header through an HTTP API whose base
' URL comes from application settings. CargarMedios uploads the file and stores its media id and
' name in module fields. Json_Plantilla_WhatsApp reads those fields to build the message JSON and
' stores it in API_WHAT_JSON_MSG, which EnviarApiWhatsapp then posts, so the three must run in
' that order. Each step returns an empty string on success, or the error text, which it also
' stores in ErrorWhatsApp. The two EnviarWhatsApp_ wrappers run the chain and stop at the first
' error, and a separate function posts an audit record of a send.
Imports System.IO
Imports System.Net.Http.Headers
Imports Newtonsoft.Json.Linq
Imports System.Net
Imports System.Net.Http
Imports System.Web.Script.Serialization
Imports System

Module Api_Whatsapp

#Region "Variables Publicas"
    ''' <summary>
    ''' State shared by the send chain: each low-level function resets ErrorWhatsApp first,
    ''' CargarMedios fills the media id and file name, Json_Plantilla_WhatsApp reads those and fills
    ''' the JSON message, and EnviarApiWhatsapp reads that message.
    ''' </summary>
    Public ErrorWhatsApp, API_WHAT_ID_MEDIA, API_WHAT_FIL_NAME, API_WHAT_JSON_MSG As String

#End Region

    ''' <summary>
    ''' Posts the prepared API_WHAT_JSON_MSG as a message from the sender id PH_F using access token
    ''' TK_F, returning "" on success or the error text.
    ''' </summary>
    Function EnviarApiWhatsapp(ByRef PH_F As String, TK_F As String) As String

        ErrorWhatsApp = ""
        Try

            ' Json_Plantilla_WhatsApp clears this field before building, so a failed or skipped
            ' build stops the send here; in VB an unset (Nothing) string also compares equal to
            ' "".
            If API_WHAT_JSON_MSG = "" Then Throw New ArgumentException("No existe una plantilla disponible para enviar mensaje ! ! !")

            Dim bearerToken As String = "Bearer " & TK_F
            ' No separator is inserted, so the setting must end with one: a setting ending in "/"
            ' plus PH_F "123" gives ".../123/messages".
            Dim apiUrl As String = My.Settings.ApiWhatsApp & PH_F & "/messages"

            Dim client As New HttpClient()

            Dim response As New HttpResponseMessage()
            Dim request As New HttpRequestMessage(HttpMethod.Post, apiUrl)
            ' Sets the process-wide protocol to TLS 1.2 before the request is sent; it affects
            ' every later connection in the process.
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
            request.Headers.Add("Authorization", bearerToken)
            request.Content = New StringContent(API_WHAT_JSON_MSG)
            request.Content.Headers.ContentType = New MediaTypeHeaderValue("application/json")

            ' Blocks until the response arrives; a transport failure surfaces as an exception
            ' caught below.
            response = client.SendAsync(request).Result

            If response.IsSuccessStatusCode = False Then
                ' The API's response body becomes the error text, so the caller sees the server's
                ' own error description.
                Throw New ArgumentException(response.Content.ReadAsStringAsync.Result)
            End If

            Return ""
        Catch ex As Exception
            ErrorWhatsApp = "Error al enviar mensaje Api WhatsApp ! ! !" & vbNewLine & ex.Message
            Return ErrorWhatsApp
        End Try


    End Function
    ''' <summary>
    ''' Uploads the file at RutaArch_F as a WhatsApp document and, on success, keeps its media id
    ''' and base name for the next message build.
    ''' </summary>
    Function CargarMedios(ByRef Phone_F As String, Token_F As String, RutaArch_F As String) As String

        ErrorWhatsApp = ""
        ' Cleared up front so that a failed upload leaves them empty instead of still holding a
        ' previous file's id.
        API_WHAT_ID_MEDIA = ""
        API_WHAT_FIL_NAME = ""

        Try

            Dim bearerToken As String = "Bearer " & Token_F
            Dim apiUrl As String = My.Settings.ApiWhatsApp & Phone_F & "/media"
            Dim filePath As String = RutaArch_F

            Dim client As New HttpClient()

            Dim response As New HttpResponseMessage()
            Dim request As New HttpRequestMessage(HttpMethod.Post, apiUrl)
            Dim content As New MultipartFormDataContent()

            If System.IO.File.Exists(filePath) = False Then
                Throw New ArgumentException("Ruta de archivo no existe ! ! !")
            End If

            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
            Dim fileContent As New ByteArrayContent(File.ReadAllBytes(filePath))
            ' The part is always labelled application/pdf, whatever the file's real extension.
            fileContent.Headers.Add("Content-Type", "application/pdf")
            content.Add(fileContent, "file", Path.GetFileName(filePath))
            content.Add(New StringContent("document"), "type")
            content.Add(New StringContent("whatsapp"), "messaging_product")
            request.Headers.Add("Authorization", bearerToken)
            request.Content = content
            response = client.SendAsync(request).Result

            If response.IsSuccessStatusCode = True Then

                Dim responseContent As String = response.Content.ReadAsStringAsync.Result
                ' Wrapping the single JSON object in brackets makes it a one-element array, so it
                ' deserializes as a list: {"id":"987"} becomes [{"id":"987"}] and element 0 gives
                ' "987"; a reply without "id" throws and is reported below.
                responseContent = "[" & responseContent & "]"
                Dim serializer As New JavaScriptSerializer()
                Dim responseList As List(Of Dictionary(Of String, Object)) = serializer.Deserialize(Of List(Of Dictionary(Of String, Object)))(responseContent)
                API_WHAT_ID_MEDIA = responseList(0)("id").ToString()
                ' Name without extension: a path ending in Factura.pdf stores "Factura", later
                ' sent as the document's filename.
                API_WHAT_FIL_NAME = Path.GetFileNameWithoutExtension(filePath)
            Else
                Throw New ArgumentException(response.Content.ReadAsStringAsync.Result)
            End If
            Return ""
        Catch ex As Exception
            ErrorWhatsApp = "Error al subir archivo a Whatsapp ! ! !" & vbNewLine & ex.Message
            Return ErrorWhatsApp
        End Try


    End Function
    ''' <summary>
    ''' Builds the template message for recipient TLF_F and template PLN_F in language "es". Its
    ''' header is always a document that uses the id and name from the last CargarMedios call, and
    ''' P1–P5 are the body text parameters.
    ''' </summary>
    Function Json_Plantilla_WhatsApp(ByRef TLF_F As String, PLN_F As String, P1 As String, P2 As String, P3 As String, P4 As String, P5 As String) As String

        ErrorWhatsApp = ""
        ' Cleared first so that a failure here leaves nothing stale for EnviarApiWhatsapp to send.
        API_WHAT_JSON_MSG = ""

        Try

            Dim JsonWhatsApp As New JObject 'Json maestro
            Dim jsonTemplate As New JObject
            Dim jsonComponenteCabecera As New JObject
            Dim JsonComponentTipoCuerpo As New JObject
            Dim jsonComponentParamsCabec As New JObject

            Dim ComponentesPri As New JArray
            Dim ComponentsParamsCabec As New JArray
            Dim ComponentsParamsCuerpo As New JArray


            JsonWhatsApp.Add("messaging_product", "whatsapp")
            JsonWhatsApp.Add("recipient_type", "individual")
            JsonWhatsApp.Add("to", TLF_F)
            JsonWhatsApp.Add("type", "template")

            jsonTemplate.Add("name", PLN_F)
            jsonTemplate.Add("language", New JObject From {{"code", "es"}})
            jsonComponenteCabecera.Add("type", "header")

            jsonComponentParamsCabec.Add("type", "document")
            jsonComponentParamsCabec.Add("document", New JObject From {{"id", API_WHAT_ID_MEDIA}, {"filename", API_WHAT_FIL_NAME}})
            ComponentsParamsCabec.Add(jsonComponentParamsCabec)
            jsonComponenteCabecera.Add("parameters", ComponentsParamsCabec)

            JsonComponentTipoCuerpo.Add("type", "body")

            ' "NA" drops a parameter and later ones move up a position: with P2 = "NA", P3 becomes
            ' the second body parameter.
            If P1 <> "NA" Then ComponentsParamsCuerpo.Add(New JObject From {{"type", "text"}, {"text", P1}})
            If P2 <> "NA" Then ComponentsParamsCuerpo.Add(New JObject From {{"type", "text"}, {"text", P2}})
            If P3 <> "NA" Then ComponentsParamsCuerpo.Add(New JObject From {{"type", "text"}, {"text", P3}})
            If P4 <> "NA" Then ComponentsParamsCuerpo.Add(New JObject From {{"type", "text"}, {"text", P4}})
            If P5 <> "NA" Then ComponentsParamsCuerpo.Add(New JObject From {{"type", "text"}, {"text", P5}})
            JsonComponentTipoCuerpo.Add("parameters", ComponentsParamsCuerpo)

            ComponentesPri.Add(jsonComponenteCabecera)
            ComponentesPri.Add(JsonComponentTipoCuerpo)

            jsonTemplate.Add("components", ComponentesPri)
            JsonWhatsApp.Add("template", jsonTemplate)

            API_WHAT_JSON_MSG = JsonWhatsApp.ToString

            Return ""
        Catch ex As Exception
            ErrorWhatsApp = "Error al cargar Json Plantilla ! ! !" & vbNewLine & ex.Message
            Return ErrorWhatsApp
        End Try


    End Function
    ''' <summary>
    ''' Test send that attaches a PDF expected in the application's startup folder. It checks
    ''' ErrorWhatsApp after each step because the steps' return values are ignored, and it wraps any
    ''' error in its own prefix.
    ''' </summary>
    Function EnviarWhatsApp_Prueba(ByRef PH_F As String, TK_f As String, PL_F As String, TLF_F As String, P1 As String, P2 As String, P3 As String, P4 As String, P5 As String) As String

        Try
            Dim RutArch As String = Path.Combine(Application.StartupPath, "Info WhatsApp Business.pdf")

            ' CargarMedios repeats this existence check, but this one gives the missing path in
            ' its message.
            If System.IO.File.Exists(RutArch) = False Then Throw New ArgumentException("No existe el archivo en la ruta especificada:" & vbNewLine & RutArch)

            CargarMedios(PH_F, TK_f, RutArch)
            If ErrorWhatsApp <> "" Then Throw New ArgumentException(ErrorWhatsApp)

            Json_Plantilla_WhatsApp(TLF_F, PL_F, P1, P2, P3, P4, P5)
            If ErrorWhatsApp <> "" Then Throw New ArgumentException(ErrorWhatsApp)

            EnviarApiWhatsapp(PH_F, TK_f)
            If ErrorWhatsApp <> "" Then Throw New ArgumentException(ErrorWhatsApp)

            Return ""
        Catch ex As Exception
            Return "Error al enviar mensaje de pruebas ! ! !" & vbNewLine & ex.Message
        End Try

    End Function
    ''' <summary>
    ''' Same chain as the test send, but with the caller's file path RT; AC equal to "0" marks the
    ''' template inactive and aborts before any request, and any other value proceeds.
    ''' </summary>
    Function EnviarWhatsApp_App(ByRef PH_F As String, TK_f As String, PL_F As String, TLF_F As String, P1 As String, P2 As String, P3 As String, P4 As String, P5 As String, RT As String, AC As String) As String

        Try

            If AC = "0" Then Throw New ArgumentException("Plantilla de WhatsApp no activa")

            CargarMedios(PH_F, TK_f, RT)
            If ErrorWhatsApp <> "" Then Throw New ArgumentException(ErrorWhatsApp)

            Json_Plantilla_WhatsApp(TLF_F, PL_F, P1, P2, P3, P4, P5)
            If ErrorWhatsApp <> "" Then Throw New ArgumentException(ErrorWhatsApp)

            EnviarApiWhatsapp(PH_F, TK_f)
            If ErrorWhatsApp <> "" Then Throw New ArgumentException(ErrorWhatsApp)

            Return ""
        Catch ex As Exception
            Return "Error al enviar mensaje ! ! !" & vbNewLine & ex.Message
        End Try

    End Function
    ''' <summary>
    ''' Posts an audit record of a send to a fixed endpoint, combining license and user code from
    ''' settings with the sender id, template, file name and destination phone. Because it resets
    ''' ErrorWhatsApp, calling it after a send replaces that send's error text.
    ''' </summary>
    Function EnviarAudiWhatsapp(ByRef PH_F As String, PL_F As String, FN_F As String, TF_f As String) As String

        ErrorWhatsApp = ""
        Try

            Dim apiUrl As String = "https://renlabex.com/api/enviosWhatsapp"

            Dim client As New HttpClient()

            Dim Response As New HttpResponseMessage()
            Dim request As New HttpRequestMessage(HttpMethod.Post, apiUrl)

            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

            Dim jsonRequest As New Newtonsoft.Json.Linq.JObject()
            jsonRequest.Add("LicenSaint", My.Settings.LicenSaintClient)
            jsonRequest.Add("DescripApp", "FULLEDITION")
            jsonRequest.Add("ApiPhone", PH_F)
            jsonRequest.Add("ApiTemplates", PL_F)
            jsonRequest.Add("EnvCodUsua", My.Settings.CodUsua)
            jsonRequest.Add("EnvFileName", FN_F)
            jsonRequest.Add("EnvPhone", TF_f)
            request.Content = New StringContent(jsonRequest.ToString())
            request.Content.Headers.ContentType = New MediaTypeHeaderValue("application/json")

            Response = client.SendAsync(request).Result


            ' A non-success status makes the response body the error text, as in the other
            ' requests.
            If Response.IsSuccessStatusCode = False Then Throw New ArgumentException(Response.Content.ReadAsStringAsync.Result)

            Return ""
        Catch ex As Exception
            ErrorWhatsApp = "Error al enviar auditoria Api RenlaBex ! ! !" & vbNewLine & ex.Message
            Return ErrorWhatsApp
        End Try


    End Function
End Module
