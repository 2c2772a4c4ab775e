''' <summary>
''' Talks to a remote licensing service over HTTPS. Two lookups fetch a client record and a
''' product/licence record and copy the first returned row into the shared objects API_CLIE_BT and
''' API_PROD_BT. Two insert functions post client or product fields and check only the reply's
''' status, and ObtenerHoraApi asks the server for the current time in the machine's zone. Each of
''' the five request functions sets the process-wide TLS options, posts a JSON body with a bearer
''' header, blocks until the reply arrives and turns any exception into text instead of letting it
''' escape. The string-returning functions give an empty string on success and an error message
''' otherwise, while ObtenerHoraApi reports through its MsgErr argument.
''' </summary>
Module ApiOBREMEX
    ''' <summary>
    ''' Single shared instance that API_BT_Ver_Cliente overwrites on every call. Fields are assigned
    ''' one by one, so a call that throws midway leaves earlier properties with new values and later
    ''' ones with values from a previous lookup. Nothing here synchronises concurrent calls.
    ''' </summary>
    Public API_CLIE_BT As DatosClientBT = New DatosClientBT
    ''' <summary>
    ''' Shared product/licence record filled by API_BT_Ver_Producto with the same overwrite-in-place
    ''' behaviour as API_CLIE_BT.
    ''' </summary>
    Public API_PROD_BT As DatosProducBT = New DatosProducBT
    ''' <summary>
    ''' Looks up one client and fills API_CLIE_BT from the first element of the JSON array returned.
    ''' The result is an empty string on success or a message starting with a line break on any
    ''' failure.
    ''' </summary>
    Public Function API_BT_Ver_Cliente(ByRef ID_Client_F As String, ByVal EsCanal_F As String) As String

        Try
            ' Forzar el uso de TLS 1.2
            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
            System.Net.ServicePointManager.Expect100Continue = False

            ' A fresh client is built on each call, so no connection state is shared between
            ' calls.
            Dim httpClient = New Net.Http.HttpClient()

            Dim ApiUrl As String = "https://licencias.example/Api_App/api_ver_clien.php"
            Dim Token As String = "Bearer <API_TOKEN>"

            ' Crear el cuerpo de la solicitud JSON
            Dim requestBody = New Newtonsoft.Json.Linq.JObject()
            ' Keys are sent exactly as written and must match what the server expects.
            requestBody.Add("ID_Client", ID_Client_F)
            requestBody.Add("EsCanal", EsCanal_F)

            Dim request = New Net.Http.HttpRequestMessage(Net.Http.HttpMethod.Post, ApiUrl)
            request.Headers.Add("Authorization", Token)  ' Agregar el token
            request.Content = New Net.Http.StringContent(requestBody.ToString())
            request.Content.Headers.ContentType = New Net.Http.Headers.MediaTypeHeaderValue("application/json")

            ' Recibir la respuesta
            Dim response As Net.Http.HttpResponseMessage = httpClient.SendAsync(request).Result
            ' A non-success HTTP status skips all parsing and goes to the Else branch, which
            ' throws the response body as the message.
            If response.IsSuccessStatusCode Then
                ' Leer el contenido de la respuesta
                Dim responseBody As String = response.Content.ReadAsStringAsync().Result
                responseBody = responseBody
                Dim jss As New System.Web.Script.Serialization.JavaScriptSerializer
                Dim dt As New DataTable()
                Dim dr As DataRow
                ' The body must be a JSON array of objects. An empty array fails at lst(0) below
                ' and a non-array body fails here, and both are caught and returned as error text.
                Dim lst As List(Of Dictionary(Of String, Object)) = jss.Deserialize(Of List(Of Dictionary(Of String, Object)))(responseBody)

                ' Columns come only from the first object's keys, in its key order. For example,
                ' [{"estatus":"ok","ID_Client":"7"}] yields the columns estatus and ID_Client.
                For i As Integer = 0 To lst(0).Keys.Count - 1
                    dt.Columns.Add(lst(0).Keys(i).ToString())
                Next
                For i As Integer = 0 To lst.Count - 1
                    dr = dt.NewRow()
                    For j As Integer = 0 To lst(i).Keys.Count - 1
                        ' Writing to a column name that the first object lacked throws, so every
                        ' later object must use a subset of the first object's keys.
                        dr(lst(i).Keys(j)) = lst(i)(lst(i).Keys(j))
                    Next
                    dt.Rows.Add(dr)
                Next
                If dt.Rows.Count > 0 Then
                    Dim TtCliente = dt.Rows(0)
                    API_CLIE_BT.Estatus = TtCliente.Item("estatus").ToString
                    API_CLIE_BT.Mensaje = TtCliente.Item("mensaje").ToString
                    ' Exact, case-sensitive comparison: only the lowercase "error" aborts here.
                    ' The thrown message is the server's own mensaje, and the remaining properties
                    ' keep their old values.
                    If API_CLIE_BT.Estatus = "error" Then Throw New ArgumentException(API_CLIE_BT.Mensaje)
                    ' Each Item lookup throws if the reply lacks that key, which ends the copy at
                    ' that field and returns an error string.
                    API_CLIE_BT.ID_Client = TtCliente.Item("ID_Client").ToString
                    API_CLIE_BT.IdFiscal = TtCliente.Item("IdFiscal").ToString
                    API_CLIE_BT.Descrip = TtCliente.Item("Descrip").ToString
                    API_CLIE_BT.Direc = TtCliente.Item("Direc").ToString
                    API_CLIE_BT.Telf = TtCliente.Item("Telf").ToString
                    API_CLIE_BT.TelCel = TtCliente.Item("TelCel").ToString
                    API_CLIE_BT.Email = TtCliente.Item("Email").ToString
                    API_CLIE_BT.Ciudad = TtCliente.Item("Ciudad").ToString
                    API_CLIE_BT.Estado = TtCliente.Item("Estado").ToString
                    API_CLIE_BT.Pais = TtCliente.Item("Pais").ToString
                    API_CLIE_BT.Represent = TtCliente.Item("Represent").ToString
                    ' CDate parses using the current culture, so the server's date text must be
                    ' readable in the machine's regional format or the call fails here.
                    API_CLIE_BT.FechaAct = CDate(TtCliente.Item("FechaAct").ToString)
                    API_CLIE_BT.EsCanal = TtCliente.Item("EsCanal").ToString
                    API_CLIE_BT.Status = TtCliente.Item("Status").ToString
                    API_CLIE_BT.Observacion = TtCliente.Item("Observacion").ToString
                End If
            Else
                ' Manejar caso donde la solicitud no fue exitosa
                Throw New ArgumentException(response.Content.ReadAsStringAsync().Result)
            End If
            ' An empty string is the success signal.
            Return ""
        Catch ex As Exception
            ' The message is prefixed with a line break and a banner so it can be appended to
            ' other text.
            Return vbCrLf & " * * * Error al consultar cliente de autenticación * * *" & vbCrLf & ex.Message
        End Try
    End Function

    ' Consultar validaciones API producto
    Public Function API_BT_Ver_Producto(ByRef LicenSaint_F As String, ByVal SeriProd_F As String) As String

        ' Same request, parse and copy sequence as API_BT_Ver_Cliente, but for one licence
        ' identified by LicenSaint and SeriProd, filling API_PROD_BT.
        Try
            ' Forzar el uso de TLS 1.2
            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
            System.Net.ServicePointManager.Expect100Continue = False

            Dim httpClient = New Net.Http.HttpClient()

            Dim ApiUrl As String = "https://licencias.example/Api_App/api_ver_prod.php"
            Dim Token As String = "Bearer <API_TOKEN>"

            ' Crear el cuerpo de la solicitud JSON
            Dim requestBody = New Newtonsoft.Json.Linq.JObject()
            requestBody.Add("LicenSaint", LicenSaint_F)
            requestBody.Add("SeriProd", SeriProd_F)

            ' The request is built the same way as in the client lookup; only the URL and the two
            ' body keys differ.
            Dim request = New Net.Http.HttpRequestMessage(Net.Http.HttpMethod.Post, ApiUrl)
            request.Headers.Add("Authorization", Token)  ' Agregar el token
            request.Content = New Net.Http.StringContent(requestBody.ToString())
            request.Content.Headers.ContentType = New Net.Http.Headers.MediaTypeHeaderValue("application/json")

            ' Recibir la respuesta
            Dim response As Net.Http.HttpResponseMessage = httpClient.SendAsync(request).Result
            If response.IsSuccessStatusCode Then
                ' Leer el contenido de la respuesta
                Dim responseBody As String = response.Content.ReadAsStringAsync().Result
                responseBody = responseBody
                Dim jss As New System.Web.Script.Serialization.JavaScriptSerializer
                Dim dt As New DataTable()
                Dim dr As DataRow
                ' Again expects a JSON array and copies only its first element. The same rules
                ' apply for an empty array, missing keys and extra keys in later elements.
                Dim lst As List(Of Dictionary(Of String, Object)) = jss.Deserialize(Of List(Of Dictionary(Of String, Object)))(responseBody)

                For i As Integer = 0 To lst(0).Keys.Count - 1
                    dt.Columns.Add(lst(0).Keys(i).ToString())
                Next
                For i As Integer = 0 To lst.Count - 1
                    dr = dt.NewRow()
                    For j As Integer = 0 To lst(i).Keys.Count - 1
                        dr(lst(i).Keys(j)) = lst(i)(lst(i).Keys(j))
                    Next
                    dt.Rows.Add(dr)
                Next
                If dt.Rows.Count > 0 Then
                    Dim TtProduct = dt.Rows(0)
                    API_PROD_BT.Estatus = TtProduct.Item("estatus").ToString
                    API_PROD_BT.Mensaje = TtProduct.Item("mensaje").ToString
                    ' Case-sensitive, exactly as in the client lookup.
                    If API_PROD_BT.Estatus = "error" Then Throw New ArgumentException(API_PROD_BT.Mensaje)
                    API_PROD_BT.ID_Client = TtProduct.Item("ID_Client").ToString
                    API_PROD_BT.ID_Canal = TtProduct.Item("ID_Canal").ToString
                    API_PROD_BT.Producto = TtProduct.Item("Producto").ToString
                    ' CInt throws on non-numeric text, which turns the whole lookup into an error
                    ' string. Fractional text such as "2.5" is rounded rather than rejected.
                    API_PROD_BT.VersProd = CInt(TtProduct.Item("VersProd").ToString)
                    API_PROD_BT.SeriProd = TtProduct.Item("SeriProd").ToString
                    API_PROD_BT.FechaInst = ConvertDate(TtProduct.Item("FechaInst").ToString)
                    API_PROD_BT.FechaIni = ConvertDate(TtProduct.Item("FechaIni").ToString)
                    API_PROD_BT.FechaFin = ConvertDate(TtProduct.Item("FechaFin").ToString)
                    API_PROD_BT.UltValidac = ConvertDate(TtProduct.Item("UltValidac").ToString)
                    ' Depends on FechaFin having been assigned two lines above, so this line must
                    ' stay after it. The value is the number of days from now until FechaFin and
                    ' becomes negative once that date has passed.
                    API_PROD_BT.DiasLic = CInt(DateDiff(DateInterval.Day, Now, API_PROD_BT.FechaFin))
                    API_PROD_BT.LicenSaint = TtProduct.Item("LicenSaint").ToString
                    API_PROD_BT.KeySaint = TtProduct.Item("KeySaint").ToString
                    API_PROD_BT.BaseDatos = TtProduct.Item("BaseDatos").ToString
                    API_PROD_BT.MesCurso = TtProduct.Item("MesCurso").ToString
                    API_PROD_BT.Estacion = TtProduct.Item("Estacion").ToString
                    ' Converted with CInt, so it is subject to the same numeric rules as VersProd.
                    API_PROD_BT.TipoLic = CInt(TtProduct.Item("TipoLic").ToString)
                    API_PROD_BT.Consultor = TtProduct.Item("Consultor").ToString
                    ' Last field copied; reaching it means every key above was present and
                    ' convertible.
                    API_PROD_BT.ValApiSaint = CInt(TtProduct.Item("ValApiSaint").ToString())
                End If
            Else
                ' Manejar caso donde la solicitud no fue exitosa
                Throw New ArgumentException(response.Content.ReadAsStringAsync().Result)
            End If
            ' Empty string again means success.
            Return ""
        Catch ex As Exception
            Return vbCrLf & " * * * Error al consultar API producto * * *" & vbCrLf & ex.Message
        End Try
    End Function

    ' Guardar consulta del API cliente
    Public Function API_BT_Insertar_Cliente(ByRef P1 As String, P2 As String,
                                        P3 As String, P4 As String,
                                        P5 As String, P6 As String,
                                        P7 As String, P8 As String,
                                        P9 As String, P10 As String,
                                        P11 As String) As String
        ' Stays empty if the reply has no estatus key, and that case is treated as success.
        Dim estatus As String = ""
        Dim mensaje As String = ""

        Try

            ' Forzar el uso de TLS 1.2
            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
            System.Net.ServicePointManager.Expect100Continue = False

            Dim httpClient = New Net.Http.HttpClient()

            ' Sends the eleven client fields and checks only whether the server replied with an
            ' error status.
            Dim ApiUrl As String = "https://licencias.example/Api_App/api_insert_update_clien.php"
            Dim Token As String = "Bearer <API_TOKEN>"

            ' Crear el cuerpo de la solicitud JSON
            Dim requestBody = New Newtonsoft.Json.Linq.JObject()
            ' P1 to P11 map positionally to these keys, so callers must pass the arguments in
            ' exactly this order.
            requestBody.Add("ID_Client", P1)
            requestBody.Add("IdFiscal", P2)
            requestBody.Add("Descrip", P3)
            requestBody.Add("Direc", P4)
            requestBody.Add("Telf", P5)
            requestBody.Add("TelCel", P6)
            requestBody.Add("Email", P7)
            requestBody.Add("Ciudad", P8)
            requestBody.Add("Estado", P9)
            requestBody.Add("Pais", P10)
            requestBody.Add("Represent", P11)

            Dim request = New Net.Http.HttpRequestMessage(Net.Http.HttpMethod.Post, ApiUrl)
            request.Headers.Add("Authorization", Token)  ' Agregar el token
            request.Content = New Net.Http.StringContent(requestBody.ToString())
            request.Content.Headers.ContentType = New Net.Http.Headers.MediaTypeHeaderValue("application/json")

            ' Recibir la respuesta
            Dim response As Net.Http.HttpResponseMessage = httpClient.SendAsync(request).Result
            If response.IsSuccessStatusCode Then
                ' Leer el contenido de la respuesta
                Dim responseBody As String = response.Content.ReadAsStringAsync().Result
                responseBody = responseBody
                Dim jss As New System.Web.Script.Serialization.JavaScriptSerializer
                ' Unlike the lookups, this reply is parsed as a single JSON object, not an array.
                Dim lst As Dictionary(Of String, Object) = jss.Deserialize(Of Dictionary(Of String, Object))(responseBody)
                If lst.ContainsKey("estatus") Then estatus = lst.Item("estatus").ToString
                If lst.ContainsKey("mensaje") Then mensaje = lst.Item("mensaje").ToString
                ' Case-insensitive here, so "Error" or "ERROR" also aborts. Any other status, or
                ' none at all, counts as success.
                If estatus.ToLower = "error" Then Throw New ArgumentException(mensaje)
            Else
                ' Manejar caso donde la solicitud no fue exitosa
                Throw New ArgumentException(response.Content.ReadAsStringAsync().Result)
            End If
            Return ""
        Catch ex As Exception
            ' Unlike the lookups, the message has no leading line break.
            Return " * * * Error en API_BT_Insertar_Cliente * * *" & vbCrLf & ex.Message
        End Try
    End Function

    ' Guardar consulta del API producto
    Public Function API_BT_Insertar_Producto(ByRef P1 As String, P2 As String,
                                        P3 As String, P4 As String,
                                        P5 As String, P6 As String,
                                        P7 As String, P8 As String,
                                        P9 As String, P10 As String,
                                        P11 As String) As String
        Dim estatus As String = ""
        Dim mensaje As String = ""

        Try

            ' Forzar el uso de TLS 1.2
            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
            System.Net.ServicePointManager.Expect100Continue = False

            Dim httpClient = New Net.Http.HttpClient()

            ' Same flow as API_BT_Insertar_Cliente, posting product fields to a different
            ' endpoint.
            Dim ApiUrl As String = "https://licencias.example/Api_App/api_insert_update_prod.php"
            Dim Token As String = "Bearer <API_TOKEN>"

            ' Crear el cuerpo de la solicitud JSON
            Dim requestBody = New Newtonsoft.Json.Linq.JObject()

            ' The order differs from the client insert: here P1 is ID_Canal and P2 is ID_Client.
            ' VersProd is sent as a JSON string, not a number.
            requestBody.Add("ID_Canal", P1)
            requestBody.Add("ID_Client", P2)
            requestBody.Add("Producto", P3)
            requestBody.Add("SeriProd", P4)
            requestBody.Add("VersProd", P5)
            requestBody.Add("LicenSaint", P6)
            requestBody.Add("KeySaint", P7)
            requestBody.Add("BaseDatos", P8)
            requestBody.Add("MesCurso", P9)
            requestBody.Add("Estacion", P10)
            requestBody.Add("Consultor", P11)

            Dim request = New Net.Http.HttpRequestMessage(Net.Http.HttpMethod.Post, ApiUrl)
            request.Headers.Add("Authorization", Token)  ' Agregar el token
            request.Content = New Net.Http.StringContent(requestBody.ToString())
            request.Content.Headers.ContentType = New Net.Http.Headers.MediaTypeHeaderValue("application/json")

            ' Recibir la respuesta
            Dim response As Net.Http.HttpResponseMessage = httpClient.SendAsync(request).Result
            If response.IsSuccessStatusCode Then
                ' Leer el contenido de la respuesta
                Dim responseBody As String = response.Content.ReadAsStringAsync().Result
                responseBody = responseBody
                Dim jss As New System.Web.Script.Serialization.JavaScriptSerializer
                Dim lst As Dictionary(Of String, Object) = jss.Deserialize(Of Dictionary(Of String, Object))(responseBody)
                If lst.ContainsKey("estatus") Then estatus = lst.Item("estatus").ToString
                If lst.ContainsKey("mensaje") Then mensaje = lst.Item("mensaje").ToString
                ' Same case-insensitive status check as the client insert.
                If estatus.ToLower = "error" Then Throw New ArgumentException(mensaje)
            Else
                ' Manejar caso donde la solicitud no fue exitosa
                Throw New ArgumentException(response.Content.ReadAsStringAsync().Result)
            End If
            Return ""
        Catch ex As Exception
            ' Returned as a plain message for the caller to show or log.
            Return " * * * Error en API_BT_Insertar_Producto * * *" & vbCrLf & ex.Message
        End Try
    End Function

    ' Obtener fecha y hora del servidor API
    Public Function ObtenerHoraApi(ByRef MsgErr As String) As DateTime
        ' Nothing for a DateTime is DateTime.MinValue, which is also what the function returns on
        ' failure.
        Dim Fecha_Hora As DateTime = Nothing
        Dim estatus As String = ""
        Dim mensaje As String = ""
        Dim hora_local As String = ""

        Try
            ' Forzar el uso de TLS 1.2
            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
            System.Net.ServicePointManager.Expect100Continue = False

            Dim httpClient = New Net.Http.HttpClient()

            Dim ApiUrl As String = "https://licencias.example/Api_App/api_obtener_hora.php"
            Dim Token As String = "Bearer <API_TOKEN>"

            ' Zona horaria local del cliente (ej. "America/Caracas")
            Dim zonaLocal As String = ConvertirZonaHoraria_A_IANA(TimeZoneInfo.Local.Id)
            ' Built by string concatenation; the zone names produced by
            ' ConvertirZonaHoraria_A_IANA contain no quotes, so the JSON stays valid.
            Dim requestBody As String = "{""timezone"":""" & zonaLocal & """}"

            Dim request = New Net.Http.HttpRequestMessage(Net.Http.HttpMethod.Post, ApiUrl)
            request.Headers.Add("Authorization", Token)
            request.Content = New Net.Http.StringContent(requestBody.ToString())
            request.Content.Headers.ContentType = New Net.Http.Headers.MediaTypeHeaderValue("application/json")

            Dim response = httpClient.SendAsync(request).Result
            If response.IsSuccessStatusCode Then
                Dim responseBody = response.Content.ReadAsStringAsync().Result
                responseBody = responseBody

                Dim jss As New System.Web.Script.Serialization.JavaScriptSerializer
                Dim lst = jss.Deserialize(Of Dictionary(Of String, Object))(responseBody)

                If lst.ContainsKey("estatus") Then estatus = lst("estatus").ToString()
                If lst.ContainsKey("mensaje") Then mensaje = lst("mensaje").ToString()
                ' Case-insensitive status check, as in the insert functions.
                If estatus.ToLower = "error" Then Throw New ArgumentException(mensaje)

                ' If hora_local is absent, the empty string makes the conversion below throw,
                ' which sets MsgErr.
                If lst.ContainsKey("hora_local") Then hora_local = lst("hora_local").ToString()
                If lst.ContainsKey("hora_utc") Then Dim hora_utc = lst("hora_utc").ToString()
                If lst.ContainsKey("zona_horaria") Then Dim zona = lst("zona_horaria").ToString()

                ' Convert.ToDateTime parses using the current culture, so the server's format must
                ' be readable on this machine.
                Fecha_Hora = Convert.ToDateTime(hora_local)
            Else
                Throw New ArgumentException(response.Content.ReadAsStringAsync().Result)
            End If
            ' Cleared on success, so callers can tell success from failure by an empty MsgErr
            ' rather than by testing the returned date.
            MsgErr = ""
            Return Fecha_Hora
        Catch ex As Exception
            MsgErr = " * * * Error al ObtenerHoraApi * * *" & vbCrLf & ex.Message
            ' Returns DateTime.MinValue together with a non-empty MsgErr.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Maps a Windows time-zone ID to an IANA name by exact, case-sensitive lookup in a table
    ''' rebuilt on every call. For example, "Venezuela Standard Time" gives "America/Caracas", while
    ''' any ID not listed, such as "Argentina Standard Time", gives "UTC".
    ''' </summary>
    Public Function ConvertirZonaHoraria_A_IANA(ByVal WindowsZone As String) As String
        Dim mapa As New Dictionary(Of String, String) From {
            {"Eastern Standard Time", "America/New_York"},
            {"Central Standard Time", "America/Chicago"},
            {"Mountain Standard Time", "America/Denver"},
            {"Pacific Standard Time", "America/Los_Angeles"},
            {"Venezuela Standard Time", "America/Caracas"},
            {"SA Western Standard Time", "America/La_Paz"},
            {"SA Pacific Standard Time", "America/Bogota"},
            {"SA Eastern Standard Time", "America/Cayenne"},
            {"Atlantic Standard Time", "America/Halifax"},
            {"Greenwich Standard Time", "Europe/London"},
            {"Romance Standard Time", "Europe/Paris"},
            {"W. Europe Standard Time", "Europe/Berlin"},
            {"Central Europe Standard Time", "Europe/Budapest"},
            {"Eastern Europe Standard Time", "Europe/Bucharest"},
            {"E. Europe Standard Time", "Europe/Minsk"},
            {"Israel Standard Time", "Asia/Jerusalem"},
            {"Arab Standard Time", "Asia/Riyadh"},
            {"Arabian Standard Time", "Asia/Dubai"},
            {"India Standard Time", "Asia/Kolkata"},
            {"China Standard Time", "Asia/Shanghai"},
            {"Tokyo Standard Time", "Asia/Tokyo"}
        }

        If mapa.ContainsKey(WindowsZone) Then
            Return mapa(WindowsZone)
        Else
            Return "UTC"
        End If
    End Function

End Module

''' <summary>
''' Holds the fields of one client lookup. Each property is filled from the response key of the same
''' name, except FechaAct, which is parsed with CDate.
''' </summary>
Class DatosClientBT
    ''' <summary>
    ''' Holds the server's status text; the lookup treats an exact "error" as failure.
    ''' </summary>
    Public Property Estatus As String
    Public Property Mensaje As String
    Public Property ID_Client As String
    Public Property IdFiscal As String
    Public Property Descrip As String
    Public Property Direc As String
    Public Property Telf As String
    Public Property TelCel As String
    Public Property Email As String
    Public Property Ciudad As String
    Public Property Estado As String
    Public Property Pais As String
    Public Property Represent As String
    ''' <summary>
    ''' Parsed with the current culture, as are all dates in this module.
    ''' </summary>
    Public Property FechaAct As DateTime
    Public Property EsCanal As String
    Public Property Status As String
    Public Property Observacion As String
End Class
