Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Text.Encoding
Imports System.Security.Cryptography
Imports Service_RALVOTIA.Utilitarios
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Web.Script.Serialization

Module MELNEREX_JSON

    Public MELNEREX_AUT_TOKN As String
    Public MELNEREX_AUT_CODI As String
    Public MELNEREX_AUT_FEXP As String
    Public MELNEREX_AUT_MENS As String

    Public MELNEREX_EST_CSEG As String
    Public MELNEREX_EST_FFIR As String
    Public MELNEREX_EST_FECH As String
    Public MELNEREX_EST_CODI As String
    Public MELNEREX_EST_MENS As String
    Public MELNEREX_EST_JSON As String
    Public MELNEREX_EST_OBSE As String

    Public MELNEREX_ENV_XMLB As String
    Public MELNEREX_ENV_CSEG As String
    Public MELNEREX_ENV_FFIR As String
    Public MELNEREX_ENV_FEMI As String
    Public MELNEREX_ENV_CODI As String
    Public MELNEREX_ENV_MENS As String
    Public MELNEREX_PROC As Boolean

    Public MELNEREX_TOKEN_FEXP As Date

    Public Function AutenticacionMELNEREX() As String

        Dim Url_AUT As String
        'Inicializar valores del token
        MELNEREX_AUT_MENS = ""
        MELNEREX_AUT_TOKN = ""
        MELNEREX_AUT_FEXP = ""
        MELNEREX_AUT_CODI = ""
        MELNEREX_TOKEN_FEXP = Nothing

        Try

            'Verificar que se hayan cargado los datos de configuración del API MELNEREX (Demo o producción) en la tabla config
            'De ser necesario el token se genera automáticamente, es necesario contar con usuario, clave y rnc enrolados
            MELNEREX_AUT_TOKN = ""
            If Conf_RNCE = "" Or Conf_USER = "" Or Conf_PASS = "" Then
                Throw New ArgumentException("Sin datos de conexión en tabla config MELNEREX")
            End If

            'Crear nuevo cliente para gestionar token y envío de facturas
            Using httpClient As New HttpClient()

                'Cargar Url de autenticación según sea Demo/Producción MELNEREX
                Url_AUT = If(Conf_DEMO = 0, My.Settings.ApiMELNEREX_Autenticacion, My.Settings.ApiMELNEREX_Demo_Autenticacion)

                'Añadir protocolo de seguridad para la comunicación http
                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                '#########################################
                ''''''' Generar y Gestionar Token ''''''''
                '#########################################

                'Las credenciales utilizadas para generar el token satisfactoriamente son:
                '- Usuario, clave y rnc enrolados con RALVOTIA
                Dim jsonToken As JObject = New JObject()
                jsonToken.Add("rnc", Conf_RNCE)
                jsonToken.Add("usuario", Conf_USER)
                jsonToken.Add("clave", Conf_PASS)

                'Se procede a hacer la petición http para obtener el token
                Using httpResponse As HttpResponseMessage = httpClient.PostAsync(Url_AUT, New StringContent(jsonToken.ToString, Encoding.UTF8, "application/json")).Result

                    'Verificar la respuesta a la petición de obtención del token de autenticación
                    'Generar el token de autenticación para enviar la factura
                    If httpResponse.IsSuccessStatusCode Then
                        Dim JsonResult As String = httpResponse.Content.ReadAsStringAsync().Result

                        'Envolver el Json en corchetes para hacerlo compatible con la conversión en DataTable
                        JsonResult = "[" + JsonResult + "]"

                        'Convertir string json en objeto datatable
                        Dim Serializer As New JavaScriptSerializer
                        Dim tblStatus As New DataTable
                        Dim tblStatusRow As DataRow
                        Dim tblStatusList As List(Of Dictionary(Of String, Object)) = Serializer.Deserialize(Of List(Of Dictionary(Of String, Object)))(JsonResult)

                        For i As Integer = 0 To tblStatusList(0).Keys.Count() - 1
                            tblStatus.Columns.Add(tblStatusList(0).Keys(i).ToString)
                        Next
                        For i As Integer = 0 To tblStatusList.Count() - 1
                            tblStatusRow = tblStatus.NewRow
                            For j As Integer = 0 To tblStatusList(i).Keys.Count() - 1
                                tblStatusRow(tblStatusList(i).Keys(j)) = tblStatusList(i).Item(tblStatusList(i).Keys(j))
                            Next
                            tblStatus.Rows.Add(tblStatusRow)
                        Next

                        'Recogiendo datos de respuesta
                        If tblStatus.Rows.Count > 0 Then
                            MELNEREX_AUT_CODI = tblStatus.Rows(0)("codigo").ToString
                            MELNEREX_AUT_MENS = tblStatus.Rows(0)("mensaje").ToString
                            If MELNEREX_AUT_CODI <> "0" Then
                                Throw New ArgumentException(MELNEREX_AUT_MENS)
                            End If

                            'Capturar el token de respuesta
                            MELNEREX_AUT_TOKN = tblStatus.Rows(0)("token").ToString
                            MELNEREX_AUT_FEXP = tblStatus.Rows(0)("fechaExpiracion").ToString
                            MELNEREX_TOKEN_FEXP = System.Convert.ToDateTime(MELNEREX_AUT_FEXP)
                        End If
                    Else
                        Throw New ArgumentException(httpResponse.Content.ReadAsStringAsync().Result)
                    End If
                End Using
            End Using

            Return ""

        Catch ex As Exception
            Return vbCrLf + " * * * Error al enviar petición de autenticación * * *" + vbCrLf + ex.Message
        End Try

    End Function

    Public Function Enviar_Factura_eNCF_MELNEREX(ByRef JsonFactura_F As String, EsDemo_F As String, NumeroNCF_F As String) As String

        Dim Url_ENV As String
        Dim httpResponse As HttpResponseMessage
        Dim JsonResult As String
        Dim LogStatus As String

        'Inicializar variables
        '---------------------------------------
        'Estatus del envío MELNEREX (Aceptado o Rechazado)

        LogStatus = ""
        MELNEREX_ENV_XMLB = ""
        MELNEREX_ENV_CSEG = ""
        MELNEREX_ENV_FFIR = ""
        MELNEREX_ENV_FEMI = ""
        MELNEREX_ENV_CODI = ""
        MELNEREX_ENV_MENS = ""
        MELNEREX_PROC = False

        Try

            'Crear nuevo cliente para gestionar el envío de la factura
            Using httpClient As New HttpClient()

                'Cargar Url de envío de factura según sea Demo/Producción MELNEREX
                Url_ENV = If(EsDemo_F = 0, My.Settings.ApiMELNEREX_Enviar, My.Settings.ApiMELNEREX_Demo_Enviar)

                'Añadir protocolo de seguridad para la comunicación http
                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                'Se procede a hacer la petición http para enviar la factura
                httpResponse = httpClient.PostAsync(Url_ENV, New StringContent(JsonFactura_F.ToString, Encoding.UTF8, "application/json")).Result
                Using httpResponse

                    'Verificar la respuesta a la petición para el envío de la factura y recoger los datos de respuesta
                    If httpResponse.IsSuccessStatusCode Then
                        JsonResult = httpResponse.Content.ReadAsStringAsync().Result

                        LogStatus = "******************* Response ENVIAR FACTURA " + JSON_FACTURA_SERV.NumeroNCF + " *******************" + vbCrLf + JsonResult

                        'Envolver el Json en corchetes para hacerlo compatible con la conversión en DataTable
                        JsonResult = "[" + JsonResult + "]"

                        'Convertir string json en objeto datatable
                        Dim Serializer As New JavaScriptSerializer
                        Dim tblStatus As New DataTable
                        Dim tblStatusRow As DataRow
                        Dim tblStatusList As List(Of Dictionary(Of String, Object)) = Serializer.Deserialize(Of List(Of Dictionary(Of String, Object)))(JsonResult)

                        For i As Integer = 0 To tblStatusList(0).Keys.Count() - 1
                            tblStatus.Columns.Add(tblStatusList(0).Keys(i).ToString)
                        Next
                        For i As Integer = 0 To tblStatusList.Count() - 1
                            tblStatusRow = tblStatus.NewRow
                            For j As Integer = 0 To tblStatusList(i).Keys.Count() - 1
                                tblStatusRow(tblStatusList(i).Keys(j)) = tblStatusList(i).Item(tblStatusList(i).Keys(j))
                            Next
                            tblStatus.Rows.Add(tblStatusRow)
                        Next

                        If tblStatus.Rows.Count > 0 Then

                            MELNEREX_PROC = tblStatus.Rows(0)("procesado").ToString
                            MELNEREX_ENV_CODI = tblStatus.Rows(0)("codigo").ToString
                            MELNEREX_ENV_MENS = tblStatus.Rows(0)("mensaje").ToString

                            If MELNEREX_PROC Then
                                MELNEREX_ENV_XMLB = tblStatus.Rows(0)("xmlBase64").ToString
                                MELNEREX_ENV_CSEG = tblStatus.Rows(0)("codigoSeguridad").ToString
                                MELNEREX_ENV_FFIR = tblStatus.Rows(0)("fechaFirma").ToString
                                MELNEREX_ENV_FEMI = tblStatus.Rows(0)("fechaEmision").ToString

                            Else
                                LogStatusSync(LogStatus)
                                GuardarLog(NumeroNCF_F, 3)

                            End If
                        End If

                    Else
                        Throw New ArgumentException(httpResponse.Content.ReadAsStringAsync().Result)
                    End If
                End Using
            End Using


            Return ""

        Catch ex As Exception
            MELNEREX_ENV_XMLB = ""
            MELNEREX_ENV_CSEG = ""
            MELNEREX_ENV_FFIR = ""
            MELNEREX_ENV_FEMI = ""

            LogStatus = vbCrLf + " * * * Error al enviar FACTURA " + NumeroNCF_F + " * * *" + vbCrLf + ex.Message

            Enviar_Factura_eNCF_MELNEREX = LogStatus

        End Try

    End Function

    Public Function Estatus_eNCF_MELNEREX(ByRef eNCF_F As String, EsDemo_F As String) As String

        Dim Url_EST As String
        Dim httpResponse As HttpResponseMessage
        Dim JsonTrackResult As String

        'Estatus del envío MELNEREX (Aceptado o Rechazado)
        MELNEREX_EST_JSON = ""
        MELNEREX_EST_CSEG = ""
        MELNEREX_EST_FFIR = ""
        MELNEREX_EST_FECH = ""
        MELNEREX_EST_CODI = ""
        MELNEREX_EST_MENS = ""
        MELNEREX_EST_OBSE = ""
        MELNEREX_PROC = False

        Try

            'Crear nuevo cliente para gestionar estatus de factura eNCF
            Using httpClient As New HttpClient()

                'Cargar Url de envío de estatus según sea Demo/Producción MELNEREX
                Url_EST = If(EsDemo_F = 0, My.Settings.ApiMELNEREX_Estatus, My.Settings.ApiMELNEREX_Demo_Estatus)

                'Añadir protocolo de seguridad para la comunicación http
                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                'Definir cuerpo (body) de la petición para el estatus online
                Dim jsonTrack As JObject = New JObject()
                jsonTrack.Add("token", MELNEREX_AUT_TOKN)
                jsonTrack.Add("rnc", Conf_RNCE)
                jsonTrack.Add("documento", eNCF_F)

                'Copia de la petición sin el token para el log
                Dim jsonTrackLog As JObject = CType(jsonTrack.DeepClone(), JObject)
                jsonTrackLog("token") = "****"

                MELNEREX_EST_JSON = "******************* Request ESTATUS *******************" + vbCrLf + jsonTrackLog.ToString + vbCrLf

                'Petición para obtener el estatus de envío de la factura eNCF
                httpResponse = httpClient.PostAsync(Url_EST, New StringContent(jsonTrack.ToString, Encoding.UTF8, "application/json")).Result
                Using httpResponse

                    If httpResponse.IsSuccessStatusCode Then

                        JsonTrackResult = httpResponse.Content.ReadAsStringAsync().Result

                        MELNEREX_EST_JSON += "******************* Response ESTATUS *******************"

                        Dim Json_Status As String = JsonTrackResult

                        'Convertir string json en objeto
                        Dim Serializer As New JavaScriptSerializer

                        '21/08/2023
                        ' CÓDIGO ACTUALIZADO POR FALLA GENERADA A FECHA 20/08/2023
                        'Ya no se envolverá el string JSON entre corchetes para ser convertido como un arreglo JSON.
                        'Según nueva documentación el response no se devuelve entre corchetes, adicionalmente no devuelve un array
                        'Se deserializara normalmente con JavaScriptSerializer
                        Dim tblStatus As Dictionary(Of String, Object) = Serializer.Deserialize(Of Dictionary(Of String, Object))(Json_Status)

                        'Recogiendo datos de respuesta
                        If tblStatus.ContainsKey("procesado") And tblStatus.ContainsKey("codigo") And tblStatus.ContainsKey("mensaje") Then
                            MELNEREX_PROC = tblStatus("procesado").ToString
                            MELNEREX_EST_CODI = tblStatus("codigo").ToString
                            MELNEREX_EST_MENS = tblStatus("mensaje").ToString
                        End If

                        If tblStatus.ContainsKey("observaciones") AndAlso CType(tblStatus("observaciones"), ArrayList).Count > 0 Then
                            Dim JsonTrackResultO As JObject = JObject.Parse(Json_Status)
                            Dim MELNEREX_EST_CODO As String = CStr(JsonTrackResultO("observaciones")(0)("codigo"))
                            Dim MELNEREX_EST_MENO As String = JsonTrackResultO("observaciones")(0)("mensaje").ToString
                            If MELNEREX_EST_MENO <> "" Then
                                MELNEREX_EST_OBSE = "Codigo:    " + MELNEREX_EST_CODO + vbCrLf + "Observación: " + MELNEREX_EST_MENO
                            End If
                        End If

                        If MELNEREX_PROC Then
                            If tblStatus.ContainsKey("codigoSeguridad") And tblStatus.ContainsKey("fechaFirma") And tblStatus.ContainsKey("fechaEmision") Then
                                MELNEREX_EST_CSEG = tblStatus("codigoSeguridad").ToString
                                MELNEREX_EST_FFIR = tblStatus("fechaFirma").ToString
                                MELNEREX_EST_FECH = tblStatus("fechaEmision").ToString

                            End If
                        End If


                        'Guardar archivo log y gestionar mantenimiento archivos log
                        '----------------------------------------
                        If MELNEREX_EST_OBSE <> "" Then
                            MELNEREX_EST_JSON = MELNEREX_EST_JSON + vbCrLf + "Procesado: " + MELNEREX_PROC.ToString + vbCrLf + "Estatus:   " + MELNEREX_EST_CODI + vbCrLf + "Mensaje:   " + MELNEREX_EST_MENS + vbCrLf + MELNEREX_EST_OBSE
                            LogStatusSync(MELNEREX_EST_JSON)
                            GuardarLog(eNCF_F, 1)
                        End If

                    Else
                        Throw New ArgumentException(httpResponse.Content.ReadAsStringAsync().Result)
                    End If
                End Using
            End Using


            Return ""

        Catch ex As Exception
            MELNEREX_EST_CSEG = ""
            MELNEREX_EST_FFIR = ""
            MELNEREX_EST_FECH = ""

            Return vbCrLf + " * * * Error al consultar estatus de e-NCF * * *" + vbCrLf + MELNEREX_EST_JSON + vbCrLf + ex.Message
        End Try

    End Function

End Module
