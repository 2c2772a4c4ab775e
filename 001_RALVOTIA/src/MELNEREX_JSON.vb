' Talks to the MELNEREX web service to sign in, look up an RNC, send invoices, query e-CF status
' and cancel sequences. Each call is a blocking JSON POST to an endpoint from My.Settings, chosen
' by a demo flag. Results are not returned as objects. The request functions clear a group of
' Public module fields (MELNEREX_AUT_, _RNC_, _ENV_, _EST_, _ANU_ and the shared MELNEREX_PROC)
' and fill them from the reply, then return an empty string on success or an error text from their
' Catch. The status queries read MELNEREX_AUT_TOKN, so a sign-in has to run before them.
' ActualizarToken uses MELNEREX_TOKEN_FEXP to decide when AutenticacionMELNEREX must sign in
' again.
Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports Newtonsoft.Json.Linq
Imports System.Web.Script.Serialization
Imports System.Data.SqlClient
Imports TableDependency.SqlClient
Imports System.Collections.Generic
Imports Newtonsoft.Json

''' <summary>
''' Public members of a Module are shared by the whole program without qualification. Every caller
''' therefore reads and writes one copy of these result fields, and a later call overwrites what an
''' earlier call left there.
''' </summary>
Module MELNEREX_JSON

    '********************** THKA_AUT ***********************
    Public MELNEREX_AUT_TOKN As String
    ''' <summary>
    ''' With MELNEREX_AUT_TOKN, these hold the last sign-in reply as text: codigo, fechaExpiracion
    ''' and mensaje. Every sign-in function clears all four before its request. After a failure they
    ''' hold only what was read before the error.
    ''' </summary>
    Public MELNEREX_AUT_CODI As String
    Public MELNEREX_AUT_FEXP As String
    Public MELNEREX_AUT_MENS As String


    '********************** MELNEREX_EST *************************
    Public MELNEREX_EST_CSEG As String
    ''' <summary>
    ''' Status results. Estatus_eCF_MELNEREX and Estatus_eNCF_MELNEREX clear and refill them. CSEG,
    ''' FFIR and FECH are filled only when the reply's procesado is true; CODI and MENS are filled
    ''' only when procesado, codigo and mensaje are all present.
    ''' </summary>
    Public MELNEREX_EST_FFIR As String
    Public MELNEREX_EST_FECH As String
    Public MELNEREX_EST_CODI As String
    Public MELNEREX_EST_MENS As String
    Public MELNEREX_EST_JSON As String
    ''' <summary>
    ''' Readable status report. Estatus_eCF_MELNEREX reassigns it at each step, while
    ''' Estatus_eNCF_MELNEREX clears it first and then appends to it.
    ''' </summary>
    Public MELNEREX_EST_OBSE As String

    '********************** MELNEREX_ENV *************************
    Public MELNEREX_ENV_XMLB As String
    ''' <summary>
    ''' Send results. The base64 XML, the security code, the signing date and the issue date are
    ''' filled only for a processed send. CODI and MENS come from every reply that gets parsed far
    ''' enough.
    ''' </summary>
    Public MELNEREX_ENV_CSEG As String
    Public MELNEREX_ENV_FFIR As String
    Public MELNEREX_ENV_FEMI As String
    Public MELNEREX_ENV_CODI As String
    Public MELNEREX_ENV_MENS As String
    ''' <summary>
    ''' First observation of a send, in the form "Cod: x - text". Only Enviar_Factura_eNCF_MELNEREX
    ''' clears or sets it.
    ''' </summary>
    Public MELNEREX_ENV_OBSE As String

    '********************** MELNEREX_RNC *************************
    Public MELNEREX_RNC_RNCE As String
    ''' <summary>
    ''' Lookup results for one queried RNC. Both lookup functions clear them at their start and fill
    ''' them from the reply's rnc, razonSocial, nombreComercial, fechaIncorporacion and estado keys.
    ''' </summary>
    Public MELNEREX_RNC_RZOS As String
    Public MELNEREX_RNC_NOMB As String
    Public MELNEREX_RNC_FEMI As String
    Public MELNEREX_RNC_STAT As String
    Public MELNEREX_RNC_AECO As String
    Public MELNEREX_RNC_MENS As String
    ''' <summary>
    ''' Only Consultar_RNC_MELNEREX_RNC sets this, and it is not among the fields cleared at that
    ''' function's start. A lookup that fails before the reply is read therefore leaves the code
    ''' from an earlier lookup in place.
    ''' </summary>
    Public MELNEREX_RNC_CODI As String

    '********************** MELNEREX_ANU *************************
    Public MELNEREX_ANU_CODI As String
    ''' <summary>
    ''' Cancellation code and message. Both cancellation functions clear them together with
    ''' MELNEREX_PROC before posting.
    ''' </summary>
    Public MELNEREX_ANU_MENS As String

    '********************** MELNEREX_PROCESADO *************************
    Public MELNEREX_PROC As Boolean


    '******************* Para Renovar Automaticamente Token *******************

    Public MELNEREX_TOKEN_FEXP As Date

    ''' <summary>
    ''' Returns an empty string when the token is still valid or was renewed; otherwise returns the
    ''' error text from AutenticacionMELNEREX. Only AutenticacionMELNEREX sets MELNEREX_TOKEN_FEXP, so the other
    ''' sign-in functions never move this renewal clock.
    ''' </summary>
    Function ActualizarToken() As String
        Dim ret = ""

        ' A Date field starts as Nothing, which is its minimum value. On the first call it is set
        ' to the present moment, so the test below is true and a sign-in is forced.
        If MELNEREX_TOKEN_FEXP = Nothing Then
            MELNEREX_TOKEN_FEXP = Now()
        End If

        If MELNEREX_TOKEN_FEXP <= Now() Then
            ret = AutenticacionMELNEREX()
            ' After a renewal, the stored expiry is moved one hour earlier than the service's
            ' fechaExpiracion. The next call therefore signs in again an hour ahead of time.
            ' Example: a service expiry of 15:00 is kept as 14:00, and any call at or after 14:00
            ' renews. A failed sign-in leaves no expiry to move.
            If ret = "" Then MELNEREX_TOKEN_FEXP = DateAdd("h", -1, MELNEREX_TOKEN_FEXP)
        End If

        ActualizarToken = ret
    End Function


    ''' <summary>
    ''' Signs in with the shared Conf_RNCE, Conf_USER and Conf_PASS values, which AutenticacionConf
    ''' and AutenticacionConf_RNC load from the config table. On success it fills the token, the
    ''' reply fields and MELNEREX_TOKEN_FEXP and returns an empty string. A refusal, a non-2xx
    ''' status and a parse error all come back as error text, and nothing is logged.
    ''' </summary>
    Function AutenticacionMELNEREX() As String

        MELNEREX_AUT_MENS = ""
        MELNEREX_AUT_TOKN = ""
        MELNEREX_AUT_FEXP = ""
        MELNEREX_AUT_CODI = ""
        ' The expiry is cleared first, so a failed sign-in leaves it as Nothing. The next
        ' ActualizarToken call then resets it to now and tries again.
        MELNEREX_TOKEN_FEXP = Nothing

        Try

            MELNEREX_AUT_TOKN = ""

            'VALIDAR SERIALIZACION
            If Conf_RNCE = "" Or Conf_USER = "" Or Conf_PASS = "" Or Conf_DEMO = "" Then
                ' Conf_DEMO is part of this check because it selects the endpoint just below.
                Throw New ArgumentException("Sin datos de conexión en tabla config MELNEREX")
            End If

            'CREAR INSTANCIA API
            Dim API_WEB As HttpClient = New HttpClient()

            'SELECCIONAR URL DE API DEMO/PRODUCCION
            Dim URL_API As String
            ' Conf_DEMO is text, and comparing it with 0 converts it to a number. "0" picks the
            ' non-demo setting and any other numeric value picks the demo one. Text that is not a
            ' number makes the comparison throw, and the Catch reports it.
            If Conf_DEMO = 0 Then
                URL_API = My.Settings.ApiMELNEREX_Autenticacion
            Else
                URL_API = My.Settings.ApiMELNEREX_Demo_Autenticacion
            End If


            'FORZAR TLSV1.2
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

            'CREATE JSON
            Dim JsonData As New JObject
            ' The body sent is {"rnc", "usuario", "clave"}. JObject.ToString writes it indented,
            ' which is still valid JSON.
            JsonData.Add("rnc", Conf_RNCE)
            JsonData.Add("usuario", Conf_USER)
            JsonData.Add("clave", Conf_PASS)

            'ENVIAR CONSULTA
            Dim API_RES As HttpResponseMessage = API_WEB.PostAsync(URL_API, New StringContent(JsonData.ToString(), Encoding.UTF8, "application/json")).Result
            ' The POST above waits on .Result until the reply arrives. A transport failure
            ' surfaces as an AggregateException, whose Message is the general wrapper text rather
            ' than the inner cause.
            If API_RES.IsSuccessStatusCode Then

                Dim JsonStr As String = API_RES.Content.ReadAsStringAsync().Result

                '******** DESERIALIZAR JSON
                JsonStr = "[" & JsonStr & "]"
                ' The reply object is wrapped in brackets so that JavaScriptSerializer reads it as
                ' a list holding one dictionary. The loops below turn that list into a DataTable
                ' with one column per key and one row per dictionary, so row 0 is the reply
                ' itself.
                Dim jss As New JavaScriptSerializer()
                Dim dt As New DataTable()
                Dim dr As DataRow

                Dim dic_lst = jss.Deserialize(Of List(Of Dictionary(Of String, Object)))(JsonStr)

                'CREAR COLUMNAS
                For jrow = 0 To dic_lst(0).Keys.Count - 1
                    ' Columns come from the first dictionary's keys only; with the single wrapped
                    ' object every key gets a column. Columns added by name are of type String, so
                    ' numbers and booleans are stored as text, e.g. a JSON true becomes "True".
                    dt.Columns.Add(dic_lst(0).Keys(jrow).ToString)
                Next

                'LLENAR DATA TABLE
                For irow = 0 To dic_lst.Count - 1
                    dr = dt.NewRow()
                    For jrow = 0 To dic_lst(irow).Keys.Count - 1
                        dr(dic_lst(irow).Keys(jrow)) = dic_lst(irow)(dic_lst(irow).Keys(jrow))
                    Next
                    dt.Rows.Add(dr)
                Next

                ' Reading a column the reply did not contain throws ArgumentException, so codigo
                ' and mensaje must always be present. The token and fechaExpiracion are read only
                ' after codigo has proved to be "0".
                If dt.Rows.Count > 0 Then

                    MELNEREX_AUT_CODI = dt.Rows(0)("codigo").ToString
                    MELNEREX_AUT_MENS = dt.Rows(0)("mensaje").ToString

                    ' Only codigo "0" counts as success. Any other code raises mensaje as the
                    ' error message.
                    If MELNEREX_AUT_CODI <> "0" Then
                        Throw New ArgumentException(MELNEREX_AUT_MENS)
                    Else
                        MELNEREX_AUT_TOKN = dt.Rows(0)("token").ToString
                        MELNEREX_AUT_FEXP = dt.Rows(0)("fechaExpiracion").ToString
                        ' CDate parses the expiry text in the current culture. If that fails, the
                        ' token field is already filled, but the function returns error text and
                        ' MELNEREX_TOKEN_FEXP stays Nothing.
                        MELNEREX_TOKEN_FEXP = CDate(MELNEREX_AUT_FEXP)


                    End If

                End If

            Else
                Dim JsonStr As String = API_RES.Content.ReadAsStringAsync().Result
                Throw New ArgumentException(JsonStr)
            End If

            AutenticacionMELNEREX = ""

        Catch ex As Exception
            ' ActualizarToken treats any non-empty return as failure, so this banner plus
            ' ex.Message is the whole failure signal.
            AutenticacionMELNEREX = vbNewLine & " * * * Error al enviar petición de autenticación * * *" & vbNewLine & ex.Message

        End Try

    End Function

    ''' <summary>
    ''' Loads the connection values from the first row of the config table into the shared Conf_
    ''' fields, then signs in. Masked copies of the request and the reply are written to the given
    ''' box through LogStatusSync. The box is passed ByRef but is only handed on to LogStatusSync.
    ''' </summary>
    Function AutenticacionConf(ByRef RichTextBox As RichTextBox) As String

        Dim LOG_DESC = ""

        MELNEREX_AUT_MENS = ""
        MELNEREX_AUT_TOKN = ""
        MELNEREX_AUT_FEXP = ""
        MELNEREX_AUT_CODI = ""

        Try
            '*********************************************************
            'VALIDAR Y CARGAR DATOS A VARIABLES
            MELNEREX_AUT_TOKN = ""

            Dim dtConfig = MELNEREX_Config.MostrarConfigMELNEREX()

            ' Conf_DEMO receives the EsDemo column as text. These shared values are reused later
            ' by AutenticacionMELNEREX, Consultar_RNC_MELNEREX_RNC and Estatus_eNCF_MELNEREX, so
            ' loading them here also prepares those calls.
            Conf_RNCE = dtConfig(0)("TokenRNC").ToString
            Conf_USER = dtConfig(0)("TokenUser").ToString
            Conf_PASS = dtConfig(0)("TokenPass").ToString
            Conf_DEMO = dtConfig(0)("EsDemo").ToString

            'VALIDAR SERIALIZACION
            If Conf_RNCE = "" Or Conf_USER = "" Or Conf_PASS = "" Then
                Throw New ArgumentException("Sin datos de conexión en MELNEREX")
            End If

            '*********************************************************
            'SOLICITUD AUTENTICACION

            'CREAR INSTANCIA API
            Dim API_WEB As HttpClient = New HttpClient()

            'SELECCIONAR URL DE API DEMO/PRODUCCION
            Dim URL_API As String
            If Conf_DEMO = 0 Then
                URL_API = My.Settings.ApiMELNEREX_Autenticacion
            Else
                URL_API = My.Settings.ApiMELNEREX_Demo_Autenticacion
            End If


            'FORZAR TLSV1.2
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

            'CREATE JSON
            Dim JsonData As New JObject
            ' JsonData carries the real password and is the body that gets sent.
            JsonData.Add("rnc", Conf_RNCE)
            JsonData.Add("usuario", Conf_USER)
            JsonData.Add("clave", Conf_PASS)


            '******* LOG
            Dim JsonDataLog As New JObject
            ' This separate logging copy repeats rnc and usuario but puts asterisks in clave, so
            ' the logged request does not show the password.
            JsonDataLog.Add("rnc", Conf_RNCE)
            JsonDataLog.Add("usuario", Conf_USER)
            JsonDataLog.Add("clave", "********")

            LOG_DESC = "******************* Request AUTENTICACION *******************" & vbNewLine & JsonDataLog.ToString()
            LogStatusSync(LOG_DESC, RichTextBox)


            'ENVIAR CONSULTA
            Dim API_RES As HttpResponseMessage = API_WEB.PostAsync(URL_API, New StringContent(JsonData.ToString(), Encoding.UTF8, "application/json")).Result
            If API_RES.IsSuccessStatusCode Then

                Dim JsonStr As String = API_RES.Content.ReadAsStringAsync().Result

                '******* LOG
                Dim JsonLog As JObject = JObject.Parse(JsonStr)
                ' The reply is parsed a second time with JObject for logging only. The token is
                ' overwritten in that copy, so JsonStr, which the table is built from, still holds
                ' the real token. A reply that is not a JSON object makes JObject.Parse throw
                ' here, before any field is set.
                If JsonLog("token") IsNot Nothing Then JsonLog("token") = "********"
                LOG_DESC = "******************* Response AUTENTICACION*******************" & vbNewLine & JsonLog.ToString()
                LogStatusSync(LOG_DESC, RichTextBox)

                '******** DESERIALIZAR JSON
                JsonStr = "[" & JsonStr & "]"
                Dim jss As New JavaScriptSerializer()
                Dim dt As New DataTable()
                Dim dr As DataRow

                Dim dic_lst = jss.Deserialize(Of List(Of Dictionary(Of String, Object)))(JsonStr)

                'CREAR COLUMNAS
                For jrow = 0 To dic_lst(0).Keys.Count - 1
                    dt.Columns.Add(dic_lst(0).Keys(jrow).ToString)
                Next

                'LLENAR DATA TABLE
                For irow = 0 To dic_lst.Count - 1
                    dr = dt.NewRow()
                    For jrow = 0 To dic_lst(irow).Keys.Count - 1
                        dr(dic_lst(irow).Keys(jrow)) = dic_lst(irow)(dic_lst(irow).Keys(jrow))
                    Next
                    dt.Rows.Add(dr)
                Next

                If dt.Rows.Count > 0 Then


                    ' Codigo is stored but not checked here, so a refused sign-in still returns an
                    ' empty string. MELNEREX_AUT_CODI and MELNEREX_AUT_TOKN tell whether a token was issued.
                    ' MELNEREX_TOKEN_FEXP is not set.
                    MELNEREX_AUT_CODI = dt.Rows(0)("codigo").ToString
                    MELNEREX_AUT_MENS = dt.Rows(0)("mensaje").ToString
                    MELNEREX_AUT_TOKN = dt.Rows(0)("token").ToString
                    MELNEREX_AUT_FEXP = dt.Rows(0)("fechaExpiracion").ToString

                End If

            Else
                Throw New ArgumentException(API_RES.Content.ReadAsStringAsync().Result)
            End If

            AutenticacionConf = ""
        Catch ex As Exception

            ' MELNEREX_AUT_MENS is appended so that a service message read before the failure stays in
            ' the report.
            LOG_DESC = vbNewLine & " * * * Error al enviar petición de autenticación * * *" & vbNewLine & ex.Message & vbNewLine & MELNEREX_AUT_MENS
            LogStatusSync(LOG_DESC, RichTextBox)

            ' The same text that was logged is returned, so the caller gets both the log line and
            ' the failure signal.
            AutenticacionConf = LOG_DESC

        End Try


    End Function

    ''' <summary>
    ''' Same config load and sign-in as AutenticacionConf, but nothing is logged and codigo is
    ''' checked. Success returns an empty string, and Consultar_RNC_MELNEREX_RNC relies on that to
    ''' go on with its lookup.
    ''' </summary>
    Function AutenticacionConf_RNC() As String

        Dim LOG_DESC = ""

        MELNEREX_AUT_MENS = ""
        MELNEREX_AUT_TOKN = ""
        MELNEREX_AUT_FEXP = ""
        MELNEREX_AUT_CODI = ""

        Try
            '*********************************************************
            'VALIDAR Y CARGAR DATOS A VARIABLES
            MELNEREX_AUT_TOKN = ""

            Dim dtConfig = MELNEREX_Config.MostrarConfigMELNEREX()

            Conf_RNCE = dtConfig(0)("TokenRNC").ToString
            Conf_USER = dtConfig(0)("TokenUser").ToString
            Conf_PASS = dtConfig(0)("TokenPass").ToString
            Conf_DEMO = dtConfig(0)("EsDemo").ToString

            'VALIDAR SERIALIZACION
            If Conf_RNCE = "" Or Conf_USER = "" Or Conf_PASS = "" Then
                Throw New ArgumentException("Sin datos de conexión en MELNEREX")
            End If

            '*********************************************************
            'SOLICITUD AUTENTICACION

            'CREAR INSTANCIA API
            Dim API_WEB As HttpClient = New HttpClient()

            'SELECCIONAR URL DE API DEMO/PRODUCCION
            Dim URL_API As String
            If Conf_DEMO = 0 Then
                URL_API = My.Settings.ApiMELNEREX_Autenticacion
            Else
                URL_API = My.Settings.ApiMELNEREX_Demo_Autenticacion
            End If


            'FORZAR TLSV1.2
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

            'CREATE JSON
            Dim JsonData As New JObject
            JsonData.Add("rnc", Conf_RNCE)
            JsonData.Add("usuario", Conf_USER)
            JsonData.Add("clave", Conf_PASS)

            'ENVIAR CONSULTA
            Dim API_RES As HttpResponseMessage = API_WEB.PostAsync(URL_API, New StringContent(JsonData.ToString(), Encoding.UTF8, "application/json")).Result
            If API_RES.IsSuccessStatusCode Then

                Dim JsonStr As String = API_RES.Content.ReadAsStringAsync().Result
                '******** DESERIALIZAR JSON
                JsonStr = "[" & JsonStr & "]"
                Dim jss As New JavaScriptSerializer()
                Dim dt As New DataTable()
                Dim dr As DataRow

                Dim dic_lst = jss.Deserialize(Of List(Of Dictionary(Of String, Object)))(JsonStr)

                'CREAR COLUMNAS
                For jrow = 0 To dic_lst(0).Keys.Count - 1
                    dt.Columns.Add(dic_lst(0).Keys(jrow).ToString)
                Next

                'LLENAR DATA TABLE
                For irow = 0 To dic_lst.Count - 1
                    dr = dt.NewRow()
                    For jrow = 0 To dic_lst(irow).Keys.Count - 1
                        dr(dic_lst(irow).Keys(jrow)) = dic_lst(irow)(dic_lst(irow).Keys(jrow))
                    Next
                    dt.Rows.Add(dr)
                Next

                If dt.Rows.Count > 0 Then


                    MELNEREX_AUT_CODI = dt.Rows(0)("codigo").ToString
                    MELNEREX_AUT_MENS = dt.Rows(0)("mensaje").ToString
                    ' A refusal raises mensaje, and the Catch appends MELNEREX_AUT_MENS as well,
                    ' so the service text appears twice. Example: mensaje "x" gives the banner
                    ' line, then "x", then "x" again.
                    If MELNEREX_AUT_CODI <> "0" Then Throw New ArgumentException(MELNEREX_AUT_MENS)
                    MELNEREX_AUT_TOKN = dt.Rows(0)("token").ToString
                    MELNEREX_AUT_FEXP = dt.Rows(0)("fechaExpiracion").ToString

                End If

            Else
                Throw New ArgumentException(API_RES.Content.ReadAsStringAsync().Result)
            End If


            ' Nothing inside the Try assigns LOG_DESC, so reaching this line returns an empty
            ' string.
            AutenticacionConf_RNC = LOG_DESC

        Catch ex As Exception

            LOG_DESC = "Error al enviar petición de autenticación ! ! !" & vbNewLine & ex.Message & vbNewLine & MELNEREX_AUT_MENS
            AutenticacionConf_RNC = LOG_DESC

        End Try


    End Function

    ''' <summary>
    ''' Signs in with the credentials and demo flag passed in instead of the Conf_ fields, and
    ''' leaves the Conf_ fields untouched. Masked request and reply are logged as in
    ''' AutenticacionConf. Codigo is stored but not checked, so a refused sign-in still returns an
    ''' empty string, and callers must look at MELNEREX_AUT_CODI and MELNEREX_AUT_TOKN.
    ''' </summary>
    Function EnvioAutenticacion(ByRef RNC_F As String, User_F As String, Pass_F As String, EsDemo_F As Integer, RichTextBox As RichTextBox) As String

        Dim LOG_DESC = ""

        MELNEREX_AUT_MENS = ""
        MELNEREX_AUT_TOKN = ""
        MELNEREX_AUT_FEXP = ""
        MELNEREX_AUT_CODI = ""

        Try

            '*********************************************************
            'SOLICITUD AUTENTICACION

            MELNEREX_AUT_TOKN = ""

            'CREAR INSTANCIA API
            Dim API_WEB As HttpClient = New HttpClient()

            'CARGAR VARIABLES
            Dim RNC As String = RNC_F
            Dim User As String = User_F
            Dim Pass As String = Pass_F


            'SELECCIONAR URL DE API DEMO/PRODUCCION
            Dim URL_API As String
            ' EsDemo_F is an Integer here, so no text conversion happens: 0 selects the non-demo
            ' endpoint and any other value the demo endpoint.
            If EsDemo_F = 0 Then
                URL_API = My.Settings.ApiMELNEREX_Autenticacion
            Else
                URL_API = My.Settings.ApiMELNEREX_Demo_Autenticacion
            End If

            'FORZAR TLSV1.2
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

            'CREATE JSON
            Dim JsonData As New JObject
            JsonData.Add("rnc", RNC)
            JsonData.Add("usuario", User)
            JsonData.Add("clave", Pass)

            '******* LOG
            Dim JsonDataLog As New JObject
            JsonDataLog.Add("rnc", RNC)
            JsonDataLog.Add("usuario", User)
            JsonDataLog.Add("clave", "********")

            LOG_DESC = "******************* Request AUTENTICACION *******************" & vbNewLine & JsonDataLog.ToString()
            LogStatusSync(LOG_DESC, RichTextBox)

            'ENVIAR CONSULTA
            Dim API_RES As HttpResponseMessage = API_WEB.PostAsync(URL_API, New StringContent(JsonData.ToString(), Encoding.UTF8, "application/json")).Result
            If API_RES.IsSuccessStatusCode Then

                Dim JsonStr As String = API_RES.Content.ReadAsStringAsync().Result

                '******* LOG
                Dim JsonLog As JObject = JObject.Parse(JsonStr)
                ' The token is masked only in the parsed copy, as in AutenticacionConf. The table
                ' below is built from the unmasked JsonStr.
                If JsonLog("token") IsNot Nothing Then JsonLog("token") = "********"
                LOG_DESC = "******************* Response AUTENTICACION *******************" & vbNewLine & JsonLog.ToString()
                LogStatusSync(LOG_DESC, RichTextBox)

                '******** DESERIALIZAR JSON
                JsonStr = "[" & JsonStr & "]"
                Dim jss As New JavaScriptSerializer()
                Dim dt As New DataTable()
                Dim dr As DataRow

                Dim dic_lst = jss.Deserialize(Of List(Of Dictionary(Of String, Object)))(JsonStr)

                'CREAR COLUMNAS
                For jrow = 0 To dic_lst(0).Keys.Count - 1
                    dt.Columns.Add(dic_lst(0).Keys(jrow).ToString)
                Next

                'LLENAR DATA TABLE
                For irow = 0 To dic_lst.Count - 1
                    dr = dt.NewRow()
                    For jrow = 0 To dic_lst(irow).Keys.Count - 1
                        dr(dic_lst(irow).Keys(jrow)) = dic_lst(irow)(dic_lst(irow).Keys(jrow))
                    Next
                    dt.Rows.Add(dr)
                Next

                If dt.Rows.Count > 0 Then

                    MELNEREX_AUT_CODI = dt.Rows(0)("codigo").ToString
                    MELNEREX_AUT_MENS = dt.Rows(0)("mensaje").ToString
                    MELNEREX_AUT_TOKN = dt.Rows(0)("token").ToString
                    MELNEREX_AUT_FEXP = dt.Rows(0)("fechaExpiracion").ToString

                End If

            Else
                Throw New ArgumentException(API_RES.Content.ReadAsStringAsync().Result)
            End If

            EnvioAutenticacion = ""


        Catch ex As Exception

            LOG_DESC = vbNewLine & " * * * Error al enviar petición de autenticación * * *" & vbNewLine & ex.Message & vbNewLine & MELNEREX_AUT_MENS
            LogStatusSync(LOG_DESC, RichTextBox)

            EnvioAutenticacion = LOG_DESC

        End Try


    End Function

    ''' <summary>
    ''' Signs in again from the config table on every call, then looks up RNC_Clie_F. On success it
    ''' fills the MELNEREX_RNC_ fields and ApiDGII.API_RNC_DET. Returns an empty string, or the error
    ''' text.
    ''' </summary>
    Function Consultar_RNC_MELNEREX_RNC(ByRef RNC_Clie_F As String) As String

        Dim LOG_DESC = ""

        MELNEREX_RNC_MENS = ""
        MELNEREX_RNC_RNCE = ""
        MELNEREX_RNC_RZOS = ""
        MELNEREX_RNC_NOMB = ""
        MELNEREX_RNC_FEMI = ""
        MELNEREX_RNC_STAT = ""
        MELNEREX_RNC_AECO = ""

        Try
            ' This sign-in reloads the Conf_ fields and replaces MELNEREX_AUT_TOKN. Its error text
            ' is raised again, so it ends up nested under this function's own "Error al Consultar
            ' RNC" heading.
            LOG_DESC = AutenticacionConf_RNC()
            If LOG_DESC <> "" Then
                Throw New ArgumentException(LOG_DESC)
            End If

            '*********************************************************
            'SOLICITUD RNC
            'CREAR INSTANCIA API
            Dim API_WEB As HttpClient = New HttpClient()

            'SELECCIONAR URL DE API DEMO/PRODUCCION
            Dim URL_API As String
            ' Conf_DEMO is the value AutenticacionConf_RNC has just reloaded, so the lookup goes
            ' to the same environment as the sign-in.
            If Conf_DEMO = 0 Then
                URL_API = My.Settings.ApiMELNEREX_ConsultaRNC
            Else
                URL_API = My.Settings.ApiMELNEREX_Demo_ConsultaRNC
            End If


            'FORZAR TLSV1.2
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

            'CREATE JSON
            Dim JsonData As New JObject
            ' The body pairs the fresh token and the caller's own RNC from the config with the RNC
            ' to look up.
            JsonData.Add("token", MELNEREX_AUT_TOKN)
            JsonData.Add("rnc", Conf_RNCE)
            JsonData.Add("rncConsultar", RNC_Clie_F)


            Dim API_RES As HttpResponseMessage = API_WEB.PostAsync(URL_API, New StringContent(JsonData.ToString(), Encoding.UTF8, "application/json")).Result
            If API_RES.IsSuccessStatusCode Then

                Dim JsonStr As String = API_RES.Content.ReadAsStringAsync().Result

                'serialize JSON
                Dim serialiser As New JavaScriptSerializer
                ' This reply is read as a plain dictionary, without the DataTable wrapping. A
                ' missing key raises KeyNotFoundException, and the Catch turns it into error text.
                Dim dtin As Dictionary(Of String, Object) = serialiser.Deserialize(Of Dictionary(Of String, Object))(JsonStr)

                MELNEREX_RNC_CODI = dtin("codigo").ToString
                MELNEREX_RNC_MENS = dtin("mensaje").ToString

                ' Only codigo "0" fills the result fields and ApiDGII.API_RNC_DET. Any other code
                ' raises the service's mensaje.
                If MELNEREX_RNC_CODI = "0" Then
                    MELNEREX_RNC_RNCE = dtin("rnc").ToString
                    MELNEREX_RNC_RZOS = dtin("razonSocial").ToString
                    MELNEREX_RNC_NOMB = dtin("nombreComercial").ToString
                    MELNEREX_RNC_FEMI = dtin("fechaIncorporacion").ToString
                    MELNEREX_RNC_STAT = dtin("estado").ToString


                    ' ApiDGII.API_RNC_DET gets a copy of the same values. STATUS holds the service
                    ' message and TIPO_CONS is set to "Online".
                    ApiDGII.API_RNC_DET.RNC = MELNEREX_RNC_RNCE
                    ApiDGII.API_RNC_DET.NOMBRE_SOCIAL = MELNEREX_RNC_RZOS
                    ApiDGII.API_RNC_DET.NOMBRE_COMERCIAL = MELNEREX_RNC_NOMB
                    ApiDGII.API_RNC_DET.FECHA_REG = MELNEREX_RNC_FEMI
                    ApiDGII.API_RNC_DET.ESTADO = MELNEREX_RNC_STAT
                    ' Economic activity is not read from this response, so it is always blank
                    ' here, and MELNEREX_RNC_AECO stays empty.
                    ApiDGII.API_RNC_DET.ACT_ECONOMICA = ""
                    ApiDGII.API_RNC_DET.STATUS = MELNEREX_RNC_MENS
                    ApiDGII.API_RNC_DET.TIPO_CONS = "Online"

                Else
                    Throw New ArgumentException(MELNEREX_RNC_MENS)
                End If


            Else
                LOG_DESC = API_RES.Content.ReadAsStringAsync().Result

                ' The body is parsed only when it starts and ends like a JSON object or array;
                ' otherwise the raw text becomes the error. An array body passes this test but
                ' cannot be read into a dictionary, so the deserializer's own exception message
                ' replaces it.
                If (LOG_DESC.StartsWith("{") AndAlso LOG_DESC.EndsWith("}")) OrElse (LOG_DESC.StartsWith("[") AndAlso LOG_DESC.EndsWith("]")) Then
                    Dim serialiser As New JavaScriptSerializer
                    Dim dtin As Dictionary(Of String, Object) = serialiser.Deserialize(Of Dictionary(Of String, Object))(LOG_DESC)
                    If dtin.ContainsKey("errors") Then
                        Dim dtErrors As Dictionary(Of String, Object) = DirectCast(dtin("errors"), Dictionary(Of String, Object))
                        If dtErrors.ContainsKey("RNCConsultar") Then
                            Dim rncConsultarList As Object = dtErrors("RNCConsultar")
                            ' JavaScriptSerializer returns JSON arrays as ArrayList, and the
                            ' Object() branch covers the other array form. Either way only the
                            ' first message under errors.RNCConsultar is kept. Example:
                            ' {"errors":{"RNCConsultar":["a","b"]}} leaves LOG_DESC as "a". Any
                            ' other error shape keeps the full body.
                            If TypeOf rncConsultarList Is ArrayList Then
                                LOG_DESC = DirectCast(rncConsultarList, ArrayList)(0).ToString()
                            ElseIf TypeOf rncConsultarList Is Object() Then
                                LOG_DESC = DirectCast(rncConsultarList, Object())(0).ToString()
                            End If
                        End If
                    End If
                End If

                Throw New ArgumentException(LOG_DESC)

            End If

            ' LOG_DESC still holds the empty string returned by the sign-in, so success returns an
            ' empty string.
            Consultar_RNC_MELNEREX_RNC = LOG_DESC

        Catch ex As Exception

            ' No service text is added beyond ex.Message. For a refusal that is mensaje; for a
            ' failed sign-in it is the whole nested sign-in error text.
            LOG_DESC = "Error al Consultar RNC ! ! !" & vbNewLine & ex.Message
            Consultar_RNC_MELNEREX_RNC = LOG_DESC

        End Try


    End Function

    'Consultar(Function): Consultar estado actual de un RNC
    Function Consultar_RNC_MELNEREX(RNC_F As String, RNC_Clie_F As String, Token_F As String, EsDemo_F As Integer, RichTextBox As RichTextBox) As String

        ' Uses the token and RNC given by the caller; no sign-in happens here. Codigo is not
        ' checked, so a refusal still returns an empty string, with the service's text in
        ' MELNEREX_RNC_MENS. MELNEREX_RNC_CODI is not set.
        Dim LOG_DESC = ""


        MELNEREX_RNC_MENS = ""
        MELNEREX_RNC_RNCE = ""
        MELNEREX_RNC_RZOS = ""
        MELNEREX_RNC_NOMB = ""
        MELNEREX_RNC_FEMI = ""
        MELNEREX_RNC_STAT = ""
        MELNEREX_RNC_AECO = ""

        Try

            '*********************************************************
            'SOLICITUD CONSULTAR RNC

            'CREAR INSTANCIA API
            Dim API_WEB As HttpClient = New HttpClient()

            'SELECCIONAR URL DE API DEMO/PRODUCCION
            Dim URL_API As String
            If EsDemo_F = 0 Then
                URL_API = My.Settings.ApiMELNEREX_ConsultaRNC
            Else
                URL_API = My.Settings.ApiMELNEREX_Demo_ConsultaRNC
            End If


            'FORZAR TLSV1.2
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

            'CREATE JSON
            Dim JsonData As New JObject
            ' The request carries Token_F as given. Only the logging copy built next masks it.
            JsonData.Add("token", Token_F)
            JsonData.Add("rnc", RNC_F)
            JsonData.Add("rncConsultar", RNC_Clie_F)


            '******* LOG
            Dim JsonDataLog As New JObject
            JsonDataLog.Add("token", "********")
            JsonDataLog.Add("rnc", RNC_F)
            JsonDataLog.Add("rncConsultar", RNC_Clie_F)

            LOG_DESC = "*******************Request CONSULTAR RNC*******************" & vbNewLine & JsonDataLog.ToString()
            LogStatusSync(LOG_DESC, RichTextBox)

            'ENVIAR CONSULTA
            Dim API_RES As HttpResponseMessage = API_WEB.PostAsync(URL_API, New StringContent(JsonData.ToString(), Encoding.UTF8, "application/json")).Result
            If API_RES.IsSuccessStatusCode Then

                Dim JsonStr As String = API_RES.Content.ReadAsStringAsync().Result

                '******* LOG
                LOG_DESC = "*******************Response CONSULTAR RNC*******************" & vbNewLine & JsonStr
                ' The response is logged in full and unmasked, before any key is read.
                LogStatusSync(LOG_DESC, RichTextBox)


                '******** DESERIALIZAR JSON
                JsonStr = "[" & JsonStr & "]"
                Dim jss As New JavaScriptSerializer()
                Dim dt As New DataTable()
                Dim dr As DataRow

                Dim dic_lst = jss.Deserialize(Of List(Of Dictionary(Of String, Object)))(JsonStr)

                'CREAR COLUMNAS
                For jrow = 0 To dic_lst(0).Keys.Count - 1
                    dt.Columns.Add(dic_lst(0).Keys(jrow).ToString)
                Next

                'LLENAR DATA TABLE
                For irow = 0 To dic_lst.Count - 1
                    dr = dt.NewRow()
                    For jrow = 0 To dic_lst(irow).Keys.Count - 1
                        dr(dic_lst(irow).Keys(jrow)) = dic_lst(irow)(dic_lst(irow).Keys(jrow))
                    Next
                    dt.Rows.Add(dr)
                Next

                If dt.Rows.Count > 0 Then

                    ' mensaje is read first and every later key must exist. A reply that lacks rnc
                    ' or razonSocial ends in the Catch with mensaje already stored, and that
                    ' mensaje is appended to the error text.
                    MELNEREX_RNC_MENS = dt.Rows(0)("mensaje").ToString
                    MELNEREX_RNC_RNCE = dt.Rows(0)("rnc").ToString
                    MELNEREX_RNC_RZOS = dt.Rows(0)("razonSocial").ToString
                    MELNEREX_RNC_NOMB = dt.Rows(0)("nombreComercial").ToString
                    MELNEREX_RNC_FEMI = dt.Rows(0)("fechaIncorporacion").ToString
                    MELNEREX_RNC_STAT = dt.Rows(0)("estado").ToString

                End If

            Else
                Throw New ArgumentException(API_RES.Content.ReadAsStringAsync().Result)
            End If

            Consultar_RNC_MELNEREX = ""

        Catch ex As Exception

            LOG_DESC = vbNewLine & " * * * Error al Consultar RNC * * *" & vbNewLine & ex.Message & vbNewLine & MELNEREX_RNC_MENS
            LogStatusSync(LOG_DESC, RichTextBox)

            Consultar_RNC_MELNEREX = LOG_DESC

        End Try


    End Function

    'Enviar(Function): Envía la secuencia JSON de la factura, la devolución o el ingreso al servidor remoto.
    'Enviar_eNCF_MELNEREX : Enviar e-NCF 
    Function Enviar_eNCF_MELNEREX(ByRef JsonFactura_F As String, EsDemo_F As Integer, RichTextBox As RichTextBox) As String

        ' The invoice JSON is posted unchanged; this function adds no token. The return value is
        ' empty even when procesado is false. MELNEREX_PROC, MELNEREX_ENV_CODI and MELNEREX_ENV_MENS carry the
        ' outcome.
        Dim LOG_DESC = ""


        ' MELNEREX_ENV_OBSE is not among the fields cleared here, so it keeps whatever an earlier
        ' send left in it.
        MELNEREX_ENV_XMLB = ""
        MELNEREX_ENV_CSEG = ""
        MELNEREX_ENV_FFIR = ""
        MELNEREX_ENV_FEMI = ""
        MELNEREX_ENV_CODI = ""
        MELNEREX_ENV_MENS = ""
        MELNEREX_PROC = False


        Try

            '*********************************************************
            'SOLICITUD ENVIO

            'CREAR INSTANCIA API
            Dim API_WEB As HttpClient = New HttpClient()

            'SELECCIONAR URL DE API DEMO/PRODUCCION
            Dim URL_API As String
            If EsDemo_F = 0 Then
                URL_API = My.Settings.ApiMELNEREX_Enviar
            Else
                URL_API = My.Settings.ApiMELNEREX_Demo_Enviar
            End If

            'FORZAR TLSV1.2
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12


            'ENVIAR FACTURA
            Dim API_RES As HttpResponseMessage = API_WEB.PostAsync(URL_API, New StringContent(JsonFactura_F, Encoding.UTF8, "application/json")).Result
            If API_RES.IsSuccessStatusCode Then

                Dim JsonStr As String = API_RES.Content.ReadAsStringAsync().Result

                '******* LOG
                LOG_DESC = "******************* Response ENVIAR FACTURA *******************" & vbNewLine & JsonStr
                ' The whole reply is logged, including xmlBase64.
                LogStatusSync(LOG_DESC, RichTextBox)

                '******** DESERIALIZAR JSON
                JsonStr = "[" & JsonStr & "]"
                Dim jss As New JavaScriptSerializer()
                Dim dt As New DataTable()
                Dim dr As DataRow

                Dim dic_lst = jss.Deserialize(Of List(Of Dictionary(Of String, Object)))(JsonStr)

                'CREAR COLUMNAS
                For jrow = 0 To dic_lst(0).Keys.Count - 1
                    dt.Columns.Add(dic_lst(0).Keys(jrow).ToString)
                Next

                'LLENAR DATA TABLE
                For irow = 0 To dic_lst.Count - 1
                    dr = dt.NewRow()
                    For jrow = 0 To dic_lst(irow).Keys.Count - 1
                        dr(dic_lst(irow).Keys(jrow)) = dic_lst(irow)(dic_lst(irow).Keys(jrow))
                    Next
                    dt.Rows.Add(dr)
                Next

                If dt.Rows.Count > 0 Then

                    ' procesado arrives as a JSON boolean and is stored in the string column as
                    ' "True" or "False". Assigning it to MELNEREX_PROC converts it back to
                    ' Boolean; text that cannot be read as a Boolean throws InvalidCastException,
                    ' which the Catch reports.
                    MELNEREX_PROC = dt.Rows(0)("procesado").ToString
                    MELNEREX_ENV_CODI = dt.Rows(0)("codigo").ToString
                    MELNEREX_ENV_MENS = dt.Rows(0)("mensaje").ToString

                    ' The document fields are read only for a processed send, so a rejected
                    ' invoice leaves them empty. For a processed send all four keys must exist, or
                    ' the column lookup throws.
                    If MELNEREX_PROC = True Then
                        MELNEREX_ENV_XMLB = dt.Rows(0)("xmlBase64").ToString
                        MELNEREX_ENV_CSEG = dt.Rows(0)("codigoSeguridad").ToString
                        MELNEREX_ENV_FFIR = dt.Rows(0)("fechaFirma").ToString
                        MELNEREX_ENV_FEMI = dt.Rows(0)("fechaEmision").ToString
                    End If

                End If

            Else
                Throw New ArgumentException(API_RES.Content.ReadAsStringAsync().Result)
            End If

            Enviar_eNCF_MELNEREX = ""

        Catch ex As Exception

            ' mensaje is included whenever the failure came after it was read. Example: a
            ' processed reply without xmlBase64 fails at that lookup, and the error text ends with
            ' the service's message.
            LOG_DESC = vbNewLine & " * * * Error al enviar FACTURA * * *" & vbNewLine & ex.Message & vbNewLine & MELNEREX_ENV_MENS
            LogStatusSync(LOG_DESC, RichTextBox)

            Enviar_eNCF_MELNEREX = LOG_DESC

        End Try


    End Function
    ''' <summary>
    ''' Posts the caller's invoice JSON unchanged and reads the reply as a dictionary in which every
    ''' document field is optional. It keeps the first observation and builds a readable error from
    ''' a non-2xx body. Only a not-processed outcome is logged, and its Catch returns the error text
    ''' without logging it.
    ''' </summary>
    Function Enviar_Factura_eNCF_MELNEREX(ByRef JsonFactura_F As String, EsDemo_F As Integer, NumeroNCF_F As String, RichTextBox As RichTextBox) As String

        Dim LOG_DESC = ""


        MELNEREX_ENV_XMLB = ""
        MELNEREX_ENV_CSEG = ""
        MELNEREX_ENV_FFIR = ""
        MELNEREX_ENV_FEMI = ""
        MELNEREX_ENV_CODI = ""
        MELNEREX_ENV_MENS = ""
        MELNEREX_ENV_OBSE = ""
        MELNEREX_PROC = False


        Try

            '*********************************************************
            'SOLICITUD ENVIO

            'CREAR INSTANCIA API
            Dim API_WEB As HttpClient = New HttpClient()

            'SELECCIONAR URL DE API DEMO/PRODUCCION
            Dim URL_API As String
            If EsDemo_F = 0 Then
                URL_API = My.Settings.ApiMELNEREX_Enviar
            Else
                URL_API = My.Settings.ApiMELNEREX_Demo_Enviar
            End If

            'FORZAR TLSV1.2
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12


            'ENVIAR FACTURA
            Dim API_RES As HttpResponseMessage = API_WEB.PostAsync(URL_API, New StringContent(JsonFactura_F, Encoding.UTF8, "application/json")).Result

            If API_RES.IsSuccessStatusCode Then

                Dim JsonStr As String = API_RES.Content.ReadAsStringAsync().Result
                LOG_DESC = "******* ENVIANDO FACTURA " & JSON_FACTURA.NumeroNCF & vbNewLine & JsonStr

                Dim serialiser As New JavaScriptSerializer
                Dim dtin As Dictionary(Of String, Object) = serialiser.Deserialize(Of Dictionary(Of String, Object))(JsonStr)
                ' Outcome fields are taken only when all three keys exist. Otherwise MELNEREX_PROC
                ' stays False and the invoice counts as not processed.
                If dtin.ContainsKey("procesado") And dtin.ContainsKey("codigo") And dtin.ContainsKey("mensaje") Then
                    ' The three values are taken together. procesado is converted from its text
                    ' "True" or "False" to Boolean on assignment.
                    MELNEREX_PROC = dtin("procesado").ToString
                    MELNEREX_ENV_CODI = dtin("codigo").ToString
                    MELNEREX_ENV_MENS = dtin("mensaje").ToString
                End If
                ' Observations must deserialize as an ArrayList, which is how JavaScriptSerializer
                ' returns a JSON array, and only the first entry is kept. The reply is parsed
                ' again with JObject to index into it. Example:
                ' "observaciones":[{"codigo":3,"mensaje":"m"}] gives MELNEREX_ENV_OBSE = "Cod: 3 -
                ' m".
                If dtin.ContainsKey("observaciones") AndAlso CType(dtin("observaciones"), ArrayList).Count > 0 Then
                    Dim json As JObject = JObject.Parse(JsonStr)
                    Dim C_cod = CType(json("observaciones")(0)("codigo"), String)
                    Dim C_msg = json("observaciones")(0)("mensaje").ToString
                    MELNEREX_ENV_OBSE = "Cod: " & C_cod & " - " & C_msg
                End If

                If MELNEREX_PROC = True Then
                    ' Absent keys give empty strings here instead of throwing, unlike in
                    ' Enviar_eNCF_MELNEREX.
                    MELNEREX_ENV_XMLB = If(dtin.ContainsKey("xmlBase64"), dtin("xmlBase64").ToString(), "")
                    MELNEREX_ENV_CSEG = If(dtin.ContainsKey("codigoSeguridad"), dtin("codigoSeguridad").ToString(), "")
                    MELNEREX_ENV_FFIR = If(dtin.ContainsKey("fechaFirma"), dtin("fechaFirma").ToString(), "")
                    MELNEREX_ENV_FEMI = If(dtin.ContainsKey("fechaEmision"), dtin("fechaEmision").ToString(), "")
                Else
                    ' A not-processed reply is not treated as an error. The code and message are
                    ' only logged, and the function still returns an empty string.
                    Dim M_error As String = "Cod: " & MELNEREX_ENV_CODI & vbNewLine & "Mensaje: " & MELNEREX_ENV_MENS
                    LogStatusSync(M_error, RichTextBox)
                End If

            Else

                LOG_DESC = API_RES.Content.ReadAsStringAsync().Result

                ' The error body must be JSON. If it is not, the deserializer's exception message
                ' becomes ex.Message in place of the body.
                Dim serialiser As New JavaScriptSerializer
                Dim dtin As Dictionary(Of String, Object) = serialiser.Deserialize(Of Dictionary(Of String, Object))(LOG_DESC)
                If dtin.ContainsKey("mensaje") Then
                    ' codigo must be present whenever mensaje is, or this line throws
                    ' KeyNotFoundException. When the body also has errors, the text built next
                    ' replaces this one.
                    LOG_DESC = "Cod: " & dtin("codigo").ToString() & vbNewLine & "Mensaje: " & dtin("mensaje").ToString()
                End If
                If dtin.ContainsKey("errors") Then
                    Dim dtErrors As Dictionary(Of String, Object) = DirectCast(dtin("errors"), Dictionary(Of String, Object))
                    Dim dtMsg As String = ""
                    ' Each key of errors is a field name holding a list of messages, and each
                    ' message becomes its own line. Example: status 400 with errors
                    ' {"Items":["a","b"]} gives "Cod: 400", then "Mensaje: Items → a", then "Items
                    ' → b".
                    For Each kvp As KeyValuePair(Of String, Object) In dtErrors
                        Dim Icode As String = kvp.Key
                        Dim Imsgs As ArrayList = CType(kvp.Value, ArrayList)
                        ' Recorrer la lista de mensajes
                        For Each msg In Imsgs
                            dtMsg &= Icode & " → " & msg.ToString() & vbNewLine
                        Next
                    Next
                    LOG_DESC = "Cod: " & dtin("status").ToString() & vbNewLine & "Mensaje: " & dtMsg
                End If
                Throw New ArgumentException(LOG_DESC)

            End If

            Enviar_Factura_eNCF_MELNEREX = ""

        Catch ex As Exception

            ' NumeroNCF_F appears only here, naming the invoice in the error text.
            LOG_DESC = vbNewLine & " * * * Error al enviar FACTURA " & NumeroNCF_F & " * * *" & vbNewLine & ex.Message
            Enviar_Factura_eNCF_MELNEREX = LOG_DESC

        End Try


    End Function

    'Estatus: Muestra el estado que tiene una secuencia siendo (01,32,34), en el servidor remoto.
    'Estatus_eCF_MELNEREX : Consultar Estatus e-CF(ENCF)
    Function Estatus_eCF_MELNEREX(ByRef RNC_F As String, eCF_F As String, EsDemo_F As Integer, RichTextBox As RichTextBox) As String

        ' Uses the shared MELNEREX_AUT_TOKN, so a sign-in must have filled it first. Logs the request
        ' with the token masked, then the processed flag, the summary and any observations.
        ' Returns an empty string, or the error text.
        Dim LOG_DESC = ""


        ' MELNEREX_EST_OBSE is not cleared here. Every path that parses a reply reassigns it, but
        ' a failure before any reply is read leaves the previous report in place.
        MELNEREX_EST_CSEG = ""
        MELNEREX_EST_FFIR = ""
        MELNEREX_EST_FECH = ""
        MELNEREX_EST_CODI = ""
        MELNEREX_EST_MENS = ""
        MELNEREX_PROC = False


        Try

            '*********************************************************
            'SOLICITUD CONSULTAR ESTATUS

            'CREAR INSTANCIA API
            Dim API_WEB As HttpClient = New HttpClient()

            'SELECCIONAR URL DE API DEMO/PRODUCCION
            Dim URL_API As String
            If EsDemo_F = 0 Then
                URL_API = My.Settings.ApiMELNEREX_Estatus
            Else
                URL_API = My.Settings.ApiMELNEREX_Demo_Estatus
            End If

            'FORZAR TLSV1.2
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

            'CREATE JSON
            Dim JsonData As New JObject
            ' The token is whatever the last sign-in left in MELNEREX_AUT_TOKN. A sign-in that
            ' ended in an error before the token was read leaves it empty.
            JsonData.Add("token", MELNEREX_AUT_TOKN)
            JsonData.Add("rnc", RNC_F)
            JsonData.Add("documento", eCF_F)

            '******* LOG
            Dim JsonDataLog As New JObject
            JsonDataLog.Add("token", "********")
            JsonDataLog.Add("rnc", RNC_F)
            JsonDataLog.Add("documento", eCF_F)

            LOG_DESC = "******************* Request ESTATUS *******************" & vbNewLine & JsonDataLog.ToString()
            LogStatusSync(LOG_DESC, RichTextBox)

            'ENVIAR CONSULTA
            Dim API_RES As HttpResponseMessage = API_WEB.PostAsync(URL_API, New StringContent(JsonData.ToString(), Encoding.UTF8, "application/json")).Result
            If API_RES.IsSuccessStatusCode Then

                Dim JsonStr As String = API_RES.Content.ReadAsStringAsync().Result

                '******* LOG
                LOG_DESC = "******************* Response ESTATUS *******************"
                ' Only the heading is logged for the reply. The body is summarised in the lines
                ' below instead of being shown raw.
                LogStatusSync(LOG_DESC, RichTextBox)

                Dim serialiser As New JavaScriptSerializer
                Dim dtin As Dictionary(Of String, Object) = serialiser.Deserialize(Of Dictionary(Of String, Object))(JsonStr)
                ' Outcome fields are taken only when all three keys exist; otherwise MELNEREX_PROC
                ' stays False.
                If dtin.ContainsKey("procesado") And dtin.ContainsKey("codigo") And dtin.ContainsKey("mensaje") Then
                    MELNEREX_PROC = dtin("procesado").ToString
                    MELNEREX_EST_CODI = dtin("codigo").ToString
                    MELNEREX_EST_MENS = dtin("mensaje").ToString
                End If

                ' This line is logged even when the three keys were missing, in which case it
                ' shows False.
                LOG_DESC = "Procesado: " + MELNEREX_PROC.ToString
                LogStatusSync(LOG_DESC, RichTextBox)

                If MELNEREX_PROC Then

                    MELNEREX_EST_CSEG = If(dtin.ContainsKey("codigoSeguridad"), dtin("codigoSeguridad").ToString(), "")
                    MELNEREX_EST_FFIR = If(dtin.ContainsKey("fechaFirma"), dtin("fechaFirma").ToString(), "")
                    MELNEREX_EST_FECH = If(dtin.ContainsKey("fechaEmision"), dtin("fechaEmision").ToString(), "")

                    MELNEREX_EST_OBSE = "Cod eCF: " + MELNEREX_EST_CODI + vbNewLine + "Mensaje: " + MELNEREX_EST_MENS + vbNewLine + "Cod Seg: " + MELNEREX_EST_CSEG + vbNewLine + "Fecha Firm: " + MELNEREX_EST_FFIR + vbNewLine + "Fecha Fact: " + MELNEREX_EST_FECH
                    LogStatusSync(MELNEREX_EST_OBSE, RichTextBox)
                Else
                    MELNEREX_EST_OBSE = "Cod eCF: " + MELNEREX_EST_CODI + vbNewLine + "Mensaje: " + MELNEREX_EST_MENS
                    LogStatusSync(MELNEREX_EST_OBSE, RichTextBox)
                End If

                If dtin.ContainsKey("observaciones") Then
                    Dim Observaciones As ArrayList = CType(dtin("observaciones"), ArrayList)
                    Dim ObserList = ""
                    For Each item As Object In Observaciones
                        ' Each observation must be a JSON object with both codigo and mensaje, and
                        ' entries whose mensaje is empty are skipped. Example: one entry with an
                        ' empty mensaje and one with codigo 5 and mensaje "m" give only the lines
                        ' " * Cod: 5" and " * Mensaje: m".
                        Dim Iobser As Dictionary(Of String, Object) = item
                        Dim Icod = Iobser("codigo").ToString
                        Dim Imsg = Iobser("mensaje").ToString
                        If Imsg <> "" Then
                            ObserList &= " * Cod: " & Icod & vbNewLine & " * Mensaje: " & Imsg & vbNewLine
                        End If
                    Next
                    If ObserList <> "" Then
                        ' When observations exist, they replace the summary in MELNEREX_EST_OBSE, which
                        ' was already logged.
                        MELNEREX_EST_OBSE = "Observaciones:" & vbNewLine & ObserList
                        LogStatusSync(MELNEREX_EST_OBSE, RichTextBox)
                    End If
                End If

            Else

                LOG_DESC = API_RES.Content.ReadAsStringAsync().Result

                Dim serialiser As New JavaScriptSerializer
                Dim dtin As Dictionary(Of String, Object) = serialiser.Deserialize(Of Dictionary(Of String, Object))(LOG_DESC)

                If dtin.ContainsKey("mensaje") Then
                    MELNEREX_EST_OBSE = "Cod: " & dtin("codigo").ToString() & vbNewLine & "Mensaje: " & dtin("mensaje").ToString()
                    LogStatusSync(MELNEREX_EST_OBSE, RichTextBox)
                End If

                ' status is read from the top level of the body, next to errors. If it is missing,
                ' the lookup throws, and that exception's message replaces the body in the error
                ' text.
                If dtin.ContainsKey("errors") Then
                    Dim dtErrors As Dictionary(Of String, Object) = DirectCast(dtin("errors"), Dictionary(Of String, Object))
                    Dim dtMsg As String = ""
                    For Each kvp As KeyValuePair(Of String, Object) In dtErrors
                        Dim Icode As String = kvp.Key
                        Dim Imsgs As ArrayList = CType(kvp.Value, ArrayList)
                        ' Recorrer la lista de mensajes
                        For Each msg In Imsgs
                            dtMsg &= Icode & " → " & msg.ToString() & vbNewLine
                        Next
                    Next
                    MELNEREX_EST_OBSE = "Cod: " & dtin("status").ToString() & vbNewLine & "Mensaje: " & dtMsg
                    LogStatusSync(MELNEREX_EST_OBSE, RichTextBox)
                End If

                ' The raw response body, not the formatted MELNEREX_EST_OBSE, becomes the exception
                ' message.
                Throw New ArgumentException(LOG_DESC)

            End If

            Estatus_eCF_MELNEREX = ""

        Catch ex As Exception

            LOG_DESC = vbNewLine & " * * * Error al consultar estatus de e-CF * * *" & vbNewLine & ex.Message
            LogStatusSync(LOG_DESC, RichTextBox)

            Estatus_eCF_MELNEREX = LOG_DESC

        End Try


    End Function
    ''' <summary>
    ''' Status check for eNCF_F under Conf_RNCE and the shared token, with no log box. All output
    ''' accumulates in MELNEREX_EST_OBSE: a heading, the result lines, then observations.
    ''' </summary>
    Function Estatus_eNCF_MELNEREX(ByRef eNCF_F As String, EsDemo_F As Integer) As String

        ' Needs Conf_RNCE loaded by AutenticacionConf or AutenticacionConf_RNC and a current token
        ' in MELNEREX_AUT_TOKN. Nothing is logged; the caller reads MELNEREX_EST_OBSE and the
        ' return value.
        Dim LOG_DESC = ""


        MELNEREX_EST_JSON = ""
        MELNEREX_EST_CSEG = ""
        MELNEREX_EST_FFIR = ""
        MELNEREX_EST_FECH = ""
        MELNEREX_EST_CODI = ""
        MELNEREX_EST_MENS = ""
        MELNEREX_EST_OBSE = ""
        MELNEREX_PROC = False


        Try

            '*********************************************************
            'SOLICITUD CONSULTAR ESTATUS

            'CREAR INSTANCIA API
            Dim API_WEB As HttpClient = New HttpClient()

            'SELECCIONAR URL DE API DEMO/PRODUCCION
            Dim URL_API As String
            If EsDemo_F = 0 Then
                URL_API = My.Settings.ApiMELNEREX_Estatus
            Else
                URL_API = My.Settings.ApiMELNEREX_Demo_Estatus
            End If

            'FORZAR TLSV1.2
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

            'CREATE JSON
            Dim JsonData As New JObject
            ' Unlike Estatus_eCF_MELNEREX, the issuer RNC comes from the shared Conf_RNCE, not
            ' from a parameter.
            JsonData.Add("token", MELNEREX_AUT_TOKN)
            JsonData.Add("rnc", Conf_RNCE)
            JsonData.Add("documento", eNCF_F)


            'ENVIAR CONSULTA
            Dim API_RES As HttpResponseMessage = API_WEB.PostAsync(URL_API, New StringContent(JsonData.ToString(), Encoding.UTF8, "application/json")).Result
            If API_RES.IsSuccessStatusCode Then

                Dim JsonStr As String = API_RES.Content.ReadAsStringAsync().Result

                Dim serialiser As New JavaScriptSerializer
                Dim dtin As Dictionary(Of String, Object) = serialiser.Deserialize(Of Dictionary(Of String, Object))(JsonStr)
                If dtin.ContainsKey("procesado") And dtin.ContainsKey("codigo") And dtin.ContainsKey("mensaje") Then
                    MELNEREX_PROC = dtin("procesado").ToString
                    MELNEREX_EST_CODI = dtin("codigo").ToString
                    MELNEREX_EST_MENS = dtin("mensaje").ToString
                End If

                ' The report opens with a heading line that names the processed flag and the
                ' queried document, followed by a line break. Later parts are appended to it.
                MELNEREX_EST_OBSE = "Procesado: " & MELNEREX_PROC.ToString & "  eCF: " & eNCF_F & vbNewLine

                If MELNEREX_PROC Then

                    MELNEREX_EST_CSEG = If(dtin.ContainsKey("codigoSeguridad"), dtin("codigoSeguridad").ToString(), "")
                    MELNEREX_EST_FFIR = If(dtin.ContainsKey("fechaFirma"), dtin("fechaFirma").ToString(), "")
                    MELNEREX_EST_FECH = If(dtin.ContainsKey("fechaEmision"), dtin("fechaEmision").ToString(), "")

                    MELNEREX_EST_OBSE &= "Cod eCF: " + MELNEREX_EST_CODI + vbNewLine + "Mensaje: " + MELNEREX_EST_MENS + vbNewLine + "Cod Seg: " + MELNEREX_EST_CSEG + vbNewLine + "Fecha Firm: " + MELNEREX_EST_FFIR + vbNewLine + "Fecha Fact: " + MELNEREX_EST_FECH
                Else
                    MELNEREX_EST_OBSE &= "Cod eCF: " + MELNEREX_EST_CODI + vbNewLine + "Mensaje: " + MELNEREX_EST_MENS
                End If

                If dtin.ContainsKey("observaciones") Then
                    Dim Observaciones As ArrayList = CType(dtin("observaciones"), ArrayList)
                    Dim ObserList = ""
                    For Each item As Object In Observaciones
                        Dim Iobser As Dictionary(Of String, Object) = item
                        Dim Icod = Iobser("codigo").ToString
                        Dim Imsg = Iobser("mensaje").ToString
                        If Imsg <> "" Then
                            ObserList &= " * Cod: " & Icod & vbNewLine & " * Mensaje: " & Imsg & vbNewLine
                        End If
                    Next
                    If ObserList <> "" Then
                        ' Observations are appended after a line break and an "Observaciones:"
                        ' line, with the list passed through QuitarSalto first.
                        MELNEREX_EST_OBSE &= vbNewLine & "Observaciones:" & vbNewLine & QuitarSalto(ObserList)
                    End If
                End If

            Else

                LOG_DESC = API_RES.Content.ReadAsStringAsync().Result

                Dim serialiser As New JavaScriptSerializer
                Dim dtin As Dictionary(Of String, Object) = serialiser.Deserialize(Of Dictionary(Of String, Object))(LOG_DESC)

                If dtin.ContainsKey("mensaje") Then
                    ' On an HTTP error, the formatted text is appended to the report. A mensaje
                    ' block and an errors block can both appear, one after the other.
                    MELNEREX_EST_OBSE &= "Cod: " & dtin("codigo").ToString() & vbNewLine & "Mensaje: " & dtin("mensaje").ToString() & vbNewLine
                End If

                If dtin.ContainsKey("errors") Then
                    Dim dtErrors As Dictionary(Of String, Object) = DirectCast(dtin("errors"), Dictionary(Of String, Object))
                    Dim dtMsg As String = ""
                    For Each kvp As KeyValuePair(Of String, Object) In dtErrors
                        Dim Icode As String = kvp.Key
                        Dim Imsgs As ArrayList = CType(kvp.Value, ArrayList)
                        ' Recorrer la lista de mensajes
                        For Each msg In Imsgs
                            dtMsg &= Icode & " → " & msg.ToString() & vbNewLine
                        Next
                    Next
                    MELNEREX_EST_OBSE &= "Cod: " & dtin("status").ToString() & vbNewLine & "Mensaje: " & dtMsg
                End If

                ' The raw body is raised as the error, while the readable summary stays in
                ' MELNEREX_EST_OBSE for the caller.
                Throw New ArgumentException(LOG_DESC)

            End If

            Estatus_eNCF_MELNEREX = ""

        Catch ex As Exception

            ' The error text goes back through the return value only, since this function takes no
            ' log box.
            LOG_DESC = vbNewLine & " * * * Error al consultar estatus de e-NCF * * *" & vbNewLine & MELNEREX_EST_JSON & vbNewLine & ex.Message
            Estatus_eNCF_MELNEREX = LOG_DESC

        End Try


    End Function

    'Anular: Anula la secuencia JSON en el servidor remoto.
    Function Enviar_Anulacion_eNCF_MELNEREX(ByRef JsonAnulacion_F As String, EsDemo_F As Integer, RichTextBox As RichTextBox) As String

        ' Posts the caller's cancellation JSON unchanged and logs the raw reply. procesado, codigo
        ' and mensaje are then read from the wrapped DataTable row, and all three must be present.
        Dim LOG_DESC = ""

        MELNEREX_ANU_CODI = ""
        MELNEREX_ANU_MENS = ""
        MELNEREX_PROC = False

        Try

            '*********************************************************
            'SOLICITUD ANULACION

            'CREAR INSTANCIA API
            Dim API_WEB As HttpClient = New HttpClient()

            'SELECCIONAR URL DE API DEMO/PRODUCCION
            Dim URL_API As String
            If EsDemo_F = 0 Then
                URL_API = My.Settings.ApiMELNEREX_Anular
            Else
                URL_API = My.Settings.ApiMELNEREX_Demo_Anular
            End If

            'FORZAR TLSV1.2
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

            'ANULAR DOCUMENTO
            Dim API_RES As HttpResponseMessage = API_WEB.PostAsync(URL_API, New StringContent(JsonAnulacion_F, Encoding.UTF8, "application/json")).Result
            If API_RES.IsSuccessStatusCode Then

                Dim JsonStr As String = API_RES.Content.ReadAsStringAsync().Result

                '******* LOG
                LOG_DESC = "******************* Response ANULAR FACTURA *******************" & vbNewLine & JsonStr
                LogStatusSync(LOG_DESC, RichTextBox)

                '******** DESERIALIZAR JSON
                JsonStr = "[" & JsonStr & "]"
                Dim jss As New JavaScriptSerializer()
                Dim dt As New DataTable()
                Dim dr As DataRow

                Dim dic_lst = jss.Deserialize(Of List(Of Dictionary(Of String, Object)))(JsonStr)

                'CREAR COLUMNAS
                For jrow = 0 To dic_lst(0).Keys.Count - 1
                    dt.Columns.Add(dic_lst(0).Keys(jrow).ToString)
                Next

                'LLENAR DATA TABLE
                For irow = 0 To dic_lst.Count - 1
                    dr = dt.NewRow()
                    For jrow = 0 To dic_lst(irow).Keys.Count - 1
                        dr(dic_lst(irow).Keys(jrow)) = dic_lst(irow)(dic_lst(irow).Keys(jrow))
                    Next
                    dt.Rows.Add(dr)
                Next

                If dt.Rows.Count > 0 Then

                    ' procesado is stored as "True" or "False" text and converted back to Boolean
                    ' on assignment.
                    MELNEREX_PROC = dt.Rows(0)("procesado").ToString
                    MELNEREX_ANU_CODI = dt.Rows(0)("codigo").ToString
                    MELNEREX_ANU_MENS = dt.Rows(0)("mensaje").ToString


                    If MELNEREX_PROC = True Then
                        ' A processed cancellation replaces the service's code and message with
                        ' this fixed pair, and the integer 80 is stored in the String field as
                        ' "80". A rejected cancellation keeps the service's own values.
                        MELNEREX_ANU_CODI = 80
                        MELNEREX_ANU_MENS = "Secuencia Anulada"
                    End If
                End If

            Else
                Throw New ArgumentException(API_RES.Content.ReadAsStringAsync().Result)
            End If

            Enviar_Anulacion_eNCF_MELNEREX = ""

        Catch ex As Exception

            ' mensaje is appended when it was read before the failure, e.g. a reply whose
            ' procesado text cannot be converted.
            LOG_DESC = vbNewLine & " * * * Error al ANULAR FACTURA * * *" & vbNewLine & ex.Message & vbNewLine & MELNEREX_ANU_MENS
            LogStatusSync(LOG_DESC, RichTextBox)

            Enviar_Anulacion_eNCF_MELNEREX = LOG_DESC

        End Try

    End Function

    ''' <summary>
    ''' Same request as Enviar_Anulacion_eNCF_MELNEREX, but logs a one-block summary naming NumeroD_F
    ''' instead of the raw response.
    ''' </summary>
    Function MELNEREX_Enviar_Anulacion_eNCF(ByRef JsonAnulacion_F As String, EsDemo_F As Integer, NumeroD_F As String, RichTextBox As RichTextBox) As String

        Dim LOG_DESC = ""

        MELNEREX_ANU_CODI = ""
        MELNEREX_ANU_MENS = ""
        MELNEREX_PROC = False

        Try

            '*********************************************************
            'SOLICITUD ANULACION

            'CREAR INSTANCIA API
            Dim API_WEB As HttpClient = New HttpClient()

            'SELECCIONAR URL DE API DEMO/PRODUCCION
            Dim URL_API As String
            If EsDemo_F = 0 Then
                URL_API = My.Settings.ApiMELNEREX_Anular
            Else
                URL_API = My.Settings.ApiMELNEREX_Demo_Anular
            End If

            'FORZAR TLSV1.2
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

            'ANULAR DOCUMENTO
            Dim API_RES As HttpResponseMessage = API_WEB.PostAsync(URL_API, New StringContent(JsonAnulacion_F, Encoding.UTF8, "application/json")).Result
            If API_RES.IsSuccessStatusCode Then

                Dim JsonStr As String = API_RES.Content.ReadAsStringAsync().Result

                '******** DESERIALIZAR JSON
                JsonStr = "[" & JsonStr & "]"
                Dim jss As New JavaScriptSerializer()
                Dim dt As New DataTable()
                Dim dr As DataRow

                Dim dic_lst = jss.Deserialize(Of List(Of Dictionary(Of String, Object)))(JsonStr)

                'CREAR COLUMNAS
                For jrow = 0 To dic_lst(0).Keys.Count - 1
                    dt.Columns.Add(dic_lst(0).Keys(jrow).ToString)
                Next

                'LLENAR DATA TABLE
                For irow = 0 To dic_lst.Count - 1
                    dr = dt.NewRow()
                    For jrow = 0 To dic_lst(irow).Keys.Count - 1
                        dr(dic_lst(irow).Keys(jrow)) = dic_lst(irow)(dic_lst(irow).Keys(jrow))
                    Next
                    dt.Rows.Add(dr)
                Next

                If dt.Rows.Count > 0 Then

                    MELNEREX_PROC = dt.Rows(0)("procesado").ToString
                    MELNEREX_ANU_CODI = dt.Rows(0)("codigo").ToString
                    MELNEREX_ANU_MENS = dt.Rows(0)("mensaje").ToString

                    ' The summary is built from the service's values here and rebuilt below when
                    ' processed. The log therefore shows either the service code and message or
                    ' the fixed 80 pair, never both.
                    LOG_DESC = "******* ANULANDO FACTURA " & NumeroD_F & " *******" & vbNewLine & "Codigo: " & MELNEREX_ANU_CODI & vbNewLine & "Status: " & MELNEREX_ANU_MENS


                    If MELNEREX_PROC = True Then
                        MELNEREX_ANU_CODI = 80
                        MELNEREX_ANU_MENS = "Secuencia Anulada"
                        LOG_DESC = "******* ANULANDO FACTURA " & NumeroD_F & " *******" & vbNewLine & "Codigo: " & MELNEREX_ANU_CODI & vbNewLine & "Status: " & MELNEREX_ANU_MENS
                    End If

                End If

                ' The summary is logged after a dashed separator line.
                LOG_DESC = "---------------------------------------------------------------" & vbNewLine & LOG_DESC
                LogStatusSync(LOG_DESC, RichTextBox)

            Else
                Throw New ArgumentException(API_RES.Content.ReadAsStringAsync().Result)
            End If

            MELNEREX_Enviar_Anulacion_eNCF = ""

        Catch ex As Exception

            ' On failure the raw error is logged instead of the summary, followed by any mensaje
            ' already read.
            LOG_DESC = vbNewLine & " * * * Error al ANULAR FACTURA * * *" & vbNewLine & ex.Message & vbNewLine & MELNEREX_ANU_MENS
            LogStatusSync(LOG_DESC, RichTextBox)

            MELNEREX_Enviar_Anulacion_eNCF = LOG_DESC

        End Try

    End Function


End Module
