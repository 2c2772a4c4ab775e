' Builds electronic invoice documents as JSON from database rows, sends them through MELNEREX_JSON
' and writes the service's answers back through SQL_Consultas. SincronizarFact checks the licence
' and then calls EnviarFacturasPendientes. That method loads the pending documents and, for each
' one, loads its items, payments and taxes, has VerJsonFactura assemble the payload from the
' MELNEREX_* builder functions, and posts it. SincronizaEstatus_Fact is a second pass that asks
' for the status of documents already sent. Errors travel through shared strings rather than
' exceptions: SQL_Consultas and the send calls fill ErrorLog, the builders fill ErrorNCF, and each
' caller tests them right after the call. Answers arrive in MELNEREX_JSON fields, so
' LimpiarDatosEnvio and LimpiarDatosEstatus clear those fields around every document to keep one
' document's answer from being recorded against the next.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Module JSON_FACTURA_SERV

    ''' <summary>
    ''' Time of the next licence check. Date.MinValue means no check has run yet, so
    ''' VerificarLicencia treats the check as due and afterwards moves this value forward in 12-hour
    ''' steps from the previous due time.
    ''' </summary>
    Public FECHA_VEN_APP As Date
    ''' <summary>
    ''' Key of the document being processed, taken from the current row by EnviarFacturasPendientes.
    ''' NumeroD also goes into that method's outer error message.
    ''' </summary>
    Dim NumeroD As String
    Dim TipoDoc As String
    Dim CodigoCP As String
    Dim CodEsta As String

    ''' <summary>
    ''' Payload text built by VerJsonFactura for the current document. It is reset to empty at the
    ''' start of each build, so an empty value after the call means nothing was built.
    ''' </summary>
    Public Json_Fact_eNCF As String

    ''' <summary>
    ''' Header values of the current document, filled from its row by MELNEREX_EncabFac. NumeroNCF
    ''' is also set earlier, to the NumeroD value, so log entries name a document before the header
    ''' is built.
    ''' </summary>
    Public CodigoNCF As String
    Public CodSegNCF As String
    Public TipDocNCF As String
    Public NumeroNCF As String
    Public PrefixNCF As String
    Public PrefixNCFM As String
    Public FechaVNCF As String
    Public TipPagNCF As String
    Public FechaVFAC As String
    Public FechaENCF As String
    Public DiasCrNCF As String
    Public DiasNCFM As String

    ''' <summary>
    ''' Error channel of the JSON builders. Each builder sets it to empty on success or to a message
    ''' on failure, and VerJsonFactura tests it after every call.
    ''' </summary>
    Dim ErrorNCF As String

    ''' <summary>
    ''' Returns empty text when no refresh is needed, otherwise whatever AutenticacionMELNEREX
    ''' returns. On an exception it returns a message with both dates instead of throwing.
    ''' </summary>
    Public Function ActualizarToken() As String
        Dim Token As String = ""
        ' An unset expiry is made equal to now, so the first call always reaches the refresh
        ' branch below.
        If MELNEREX_TOKEN_FEXP = Date.MinValue Then
            MELNEREX_TOKEN_FEXP = Now
        End If
        Dim FechaAct As Date = Now
        Dim FechaTOK As Date = MELNEREX_TOKEN_FEXP
        Try
            ' A refresh happens only once the stored expiry is at or before the current time.
            If FechaTOK <= FechaAct Then
                Token = MELNEREX_JSON.AutenticacionMELNEREX()
                MELNEREX_TOKEN_FEXP = DateAdd("h", -1, FechaTOK)
            End If

            Return Token

        Catch ex As Exception
            Return "Error Actualizando Token" & vbCrLf & "Fecha Actual: " & FechaAct & vbCrLf & "Fecha Token: " & FechaTOK & vbCrLf & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Entry point for one send cycle: licence check first, then EnviarFacturasPendientes. Returns
    ''' empty text on success or the error text.
    ''' </summary>
    Public Function SincronizarFact() As String
        Try : ErrorLog = ""
            NumeroNCF = ""
            ErrorLog = VerificarLicencia()
            ' VerificarLicencia returns text instead of throwing. A non-empty result is logged and
            ' turned into an exception, so the catch below builds the returned message.
            If ErrorLog <> "" Then GuardarLogFact(ErrorLog, "", 4) : Throw New ArgumentException(ErrorLog)
            Return EnviarFacturasPendientes()
        Catch ex As Exception
            ' Clears any answer values left by a partial send before reporting.
            LimpiarDatosEnvio()
            ErrorLog = "Error al Sincronizar factura  " & NumeroD & vbCrLf & ex.Message
            Return ErrorLog
        End Try
    End Function

    ''' <summary>
    ''' The send part of SincronizarFact, run once its licence check passes: sends the pending
    ''' documents and writes the provider's answers back. Returns "" or the error text.
    ''' </summary>
    Public Function EnviarFacturasPendientes() As String
        Try : ErrorLog = ""
            Dim DT_FACTU As New DataTable
            Dim DT_ITEMS As New DataTable
            Dim DT_TAXES As New DataTable
            Dim DT_FORPG As New DataTable
            Dim DT_COTHK As New DataTable

            DT_COTHK = MELNEREX_Config.MostrarConfigMELNEREX()
            ' MostrarConfigMELNEREX and the SQL_Consultas calls report failure through the shared
            ' ErrorLog, not through their return value, so ErrorLog is tested after each call.
            If ErrorLog <> "" Then Throw New ArgumentException(ErrorLog)

            ErrorLog = ActualizarToken()
            ' Any non-empty text from ActualizarToken counts as a failure here, including the
            ' value it passes up from AutenticacionMELNEREX.
            If ErrorLog <> "" Then Throw New ArgumentException(ErrorLog)


            ' The value 0 selects the set of documents this send pass works on.
            ' SincronizaEstatus_Fact passes 1 to the same query.
            Dim CambiaEst As Integer = 0
            DT_FACTU = SQL_Consultas.MostrarFACTURAS_VC(CambiaEst)
            If ErrorLog <> "" Then Throw New ArgumentException(ErrorLog)

            If DT_FACTU.Rows.Count > 0 Then
                For Each FI As DataRow In DT_FACTU.Rows
                    Try
                        ' Answer fields are cleared before each document so an earlier answer is
                        ' never written against this one.
                        LimpiarDatosEnvio()
                        ' The row is copied into a one-row table with the same columns because
                        ' every builder reads the document from row 0 of the table it receives.
                        Dim FA As DataTable = DT_FACTU.Clone() ' clone the structure 
                        FA.ImportRow(FI) ' import the row you want 

                        ' NumeroNCF starts as NumeroD so that failures logged before the header is
                        ' built still name the document. MELNEREX_EncabFac later overwrites it
                        ' with the NumeroNCF column.
                        NumeroNCF = FA(0).Item("NumeroD").ToString
                        NumeroD = FA(0).Item("NumeroD").ToString
                        TipoDoc = FA(0).Item("TipoDoc").ToString
                        CodigoCP = FA(0).Item("Codigo").ToString
                        CodEsta = FA(0).Item("CodEsta").ToString

                        CodigoNCF = FA(0).Item("CodigoNCF").ToString
                        CodSegNCF = FA(0).Item("CodSegNCF").ToString
                        ' Only rows whose CodigoNCF is "0" or "120" and that have no security code
                        ' yet are sent. Any other row is passed over without a log entry. For
                        ' example, CodigoNCF "120" with an empty CodSegNCF is sent, but the same
                        ' row with a filled CodSegNCF is skipped.
                        If (CodigoNCF = "0" Or CodigoNCF = "120") And CodSegNCF = "" Then
                            ' Each detail query reports through ErrorLog. On failure the error is
                            ' logged against this document and the loop moves to the next row, so
                            ' one bad document does not stop the batch.
                            DT_ITEMS = SQL_Consultas.MostrarSAITEMDOC(TipoDoc, NumeroD, CodigoCP)
                            If ErrorLog <> "" Then GuardarLogFact(ErrorLog, NumeroNCF, 2) : Continue For
                            DT_FORPG = SQL_Consultas.MostrarSAIPAFDOC(TipoDoc, NumeroD, CodigoCP)
                            If ErrorLog <> "" Then GuardarLogFact(ErrorLog, NumeroNCF, 2) : Continue For
                            DT_TAXES = SQL_Consultas.MostrarSATAXFDOC(TipoDoc, NumeroD, CodigoCP)
                            If ErrorLog <> "" Then GuardarLogFact(ErrorLog, NumeroNCF, 2) : Continue For

                            ErrorLog = VerJsonFactura(FA, DT_FORPG, DT_COTHK, DT_TAXES, DT_ITEMS)
                            If ErrorLog <> "" Then GuardarLogFact(ErrorLog, NumeroNCF, 2) : Continue For

                            ' VerJsonFactura can return empty text without building anything, so
                            ' the payload itself is checked before sending.
                            If Json_Fact_eNCF = "" Then ErrorLog = "No existe información para cargar este documento ! ! !" : GuardarLogFact(ErrorLog, NumeroNCF, 2) : Continue For
                            ' The payload is posted with MELNEREX_Config.Conf_DEMO passed through
                            ' unchanged. The answer arrives in the MELNEREX_ENV_* fields that are
                            ' read below.
                            ErrorLog = MELNEREX_JSON.Enviar_Factura_eNCF_MELNEREX(Json_Fact_eNCF, MELNEREX_Config.Conf_DEMO, NumeroNCF)

                            ' On a send error the answer fields are cleared, so nothing from a
                            ' partial answer is stored.
                            If ErrorLog <> "" Then GuardarLogFact(ErrorLog, NumeroNCF, 2) : LimpiarDatosEnvio() : Continue For
                            ' For answer codes "108", "118" and "200", the code and message are
                            ' stored with an empty security code and no dates.
                            If MELNEREX_JSON.MELNEREX_ENV_CODI = "108" Or MELNEREX_JSON.MELNEREX_ENV_CODI = "118" Or MELNEREX_JSON.MELNEREX_ENV_CODI = "200" Then
                                Dim CodSegVacio = ""
                                ErrorLog = SQL_Consultas.ModificarFacturaProcesada(CodSegVacio, MELNEREX_JSON.MELNEREX_ENV_CODI, MELNEREX_JSON.MELNEREX_ENV_MENS, "", "", NumeroD, TipoDoc, CodigoCP)
                                If ErrorLog <> "" Then GuardarLogFact(ErrorLog, NumeroNCF, 5)
                            End If
                            ' When the answer carries a security code, it is stored together with
                            ' the signature and emission dates. If the answer has one of the codes
                            ' above and also a security code, both updates run, and this one runs
                            ' last.
                            If MELNEREX_JSON.MELNEREX_ENV_CSEG <> "" Then
                                ErrorLog = SQL_Consultas.ModificarFacturaProcesada(MELNEREX_JSON.MELNEREX_ENV_CSEG, MELNEREX_JSON.MELNEREX_ENV_CODI, MELNEREX_JSON.MELNEREX_ENV_MENS, MELNEREX_JSON.MELNEREX_ENV_FFIR, MELNEREX_JSON.MELNEREX_ENV_FEMI, NumeroD, TipoDoc, CodigoCP)
                                If ErrorLog <> "" Then GuardarLogFact(ErrorLog, NumeroNCF, 5)
                            End If

                        End If
                        ' The answer fields are cleared again after each document, whichever
                        ' branch ran.
                        LimpiarDatosEnvio()

                    Catch ex As Exception
                        ' An unexpected exception for one row is logged under that row's number,
                        ' and the loop continues with the next row.
                        LimpiarDatosEnvio()
                        Dim mensaje As String = "Error recorriendo facturas ! ! !" & vbCrLf & ex.Message
                        GuardarLogFact(mensaje, NumeroNCF, 2)
                    End Try
                Next
            End If

            Return ""

        Catch ex As Exception
            LimpiarDatosEnvio()
            ErrorLog = "Error al Sincronizar factura  " & NumeroD & vbCrLf & ex.Message
            Return ErrorLog
        End Try
    End Function

    ''' <summary>
    ''' Status pass: for each document returned by MostrarFACTURAS_VC(1), it asks the service for
    ''' the status by NumeroD and stores the answer through ModificarEstatusFactura. Returns empty
    ''' text, or an error that names the last document reached.
    ''' </summary>
    Public Function SincronizaEstatus_Fact() As String
        Dim NFactura As String = ""
        Try : ErrorLog = ""
            Dim DT_FACTU As New DataTable

            Dim DT_COTHK = MELNEREX_Config.MostrarConfigMELNEREX()
            If ErrorLog <> "" Then Throw New ArgumentException(ErrorLog)

            ErrorLog = ActualizarToken()
            If ErrorLog <> "" Then Throw New ArgumentException(ErrorLog)

            Dim CambiaEst As Integer = 1
            DT_FACTU = SQL_Consultas.MostrarFACTURAS_VC(CambiaEst)
            If ErrorLog <> "" Then Throw New ArgumentException(ErrorLog)

            If DT_FACTU.Rows.Count > 0 Then
                For Each FI As DataRow In DT_FACTU.Rows
                    ' Row values go into locals here rather than into the module fields used by
                    ' the send pass, so this pass leaves those fields untouched.
                    Dim TipoDoc = FI.Item("TipoDoc").ToString()
                    Dim CodigoCP = FI.Item("Codigo").ToString()
                    NFactura = FI.Item("NumeroD").ToString()
                    Try
                        ' Status fields are cleared before each query so an earlier document's
                        ' answer cannot be stored for this one.
                        LimpiarDatosEstatus()
                        If NFactura <> "" Then
                            ' If the query fails, the error is logged and the next row is tried.
                            ' Rows with an empty NumeroD never reach this call.
                            ErrorLog = MELNEREX_JSON.Estatus_eNCF_MELNEREX(NFactura, MELNEREX_Config.Conf_DEMO)
                            If ErrorLog <> "" Then GuardarLogFact(ErrorLog, NFactura, 2) : Continue For
                            ' The values stored here are the MELNEREX_EST_* fields filled by the
                            ' query just made.
                            ErrorLog = SQL_Consultas.ModificarEstatusFactura(MELNEREX_JSON.MELNEREX_EST_CSEG, MELNEREX_JSON.MELNEREX_EST_CODI, MELNEREX_JSON.MELNEREX_EST_MENS, MELNEREX_JSON.MELNEREX_EST_FFIR, MELNEREX_JSON.MELNEREX_EST_FECH, NFactura, TipoDoc, CodigoCP)
                            If ErrorLog <> "" Then GuardarLogFact(ErrorLog, NFactura, 2)
                        End If
                        LimpiarDatosEstatus()

                    Catch ex As Exception
                        LimpiarDatosEstatus()
                        Dim mensaje As String = "Error recorriendo facturas ! ! !" & vbCrLf & ex.Message
                        GuardarLogFact(mensaje, NFactura, 2)
                    End Try
                Next
            End If
            LimpiarDatosEstatus()
            Return ""
        Catch ex As Exception
            ' NFactura is declared outside the Try so this message can name the document being
            ' worked on when the failure happened.
            ErrorLog = "Error actualizando factura  " & NFactura & vbCrLf & ex.Message
            Return ErrorLog
        End Try
    End Function

    ''' <summary>
    ''' Clears the send-answer fields of MELNEREX_JSON that EnviarFacturasPendientes reads after
    ''' each post.
    ''' </summary>
    Public Sub LimpiarDatosEnvio()
        MELNEREX_ENV_CSEG = ""
        MELNEREX_ENV_CODI = ""
        MELNEREX_ENV_MENS = ""
        MELNEREX_ENV_FFIR = ""
        MELNEREX_ENV_FEMI = ""
    End Sub
    ''' <summary>
    ''' Clears the status-answer fields of MELNEREX_JSON that SincronizaEstatus_Fact stores.
    ''' </summary>
    Public Sub LimpiarDatosEstatus()
        MELNEREX_EST_CSEG = ""
        MELNEREX_EST_CODI = ""
        MELNEREX_EST_MENS = ""
        MELNEREX_EST_FFIR = ""
        MELNEREX_EST_FECH = ""
    End Sub

    ''' <summary>
    ''' Builds the identificacionDocumento object from row 0 of the document table and from the
    ''' payment rows, filling the module's NCF header fields along the way. PrefixNCF decides which
    ''' keys appear. On failure it returns Nothing and sets ErrorNCF.
    ''' </summary>
    Public Function MELNEREX_EncabFac(ByRef DT_Factura As DataTable, DT_FormasPag As DataTable) As JObject
        Dim JSON_EncabFac As New JObject 'Creating an object
        Try
            ' The payment list is built before the prefix rules below, which may replace it with
            ' Nothing.
            Dim TablaFormasPago As JArray = FormasPagoJson(DT_FormasPag)
            Dim Indicador As String = ""
            Dim IndicadorMontoGrav As String = "0"

            NumeroNCF = DT_Factura(0).Item("NumeroNCF").ToString
            PrefixNCF = DT_Factura(0).Item("PrefixNCF").ToString
            TipPagNCF = DT_Factura(0).Item("TipPagNCF").ToString
            FechaVNCF = DT_Factura(0).Item("FechaVNCF").ToString
            FechaVFAC = DT_Factura(0).Item("FechaVFAC").ToString
            FechaENCF = DT_Factura(0).Item("FechaENCF").ToString
            DiasCrNCF = DT_Factura(0).Item("DiasCrNCF").ToString
            DiasNCFM = DT_Factura(0).Item("DiasNCFM").ToString
            ' Only the first three characters of the modified document's number are kept, which
            ' gives the prefix compared against "E44" below.
            PrefixNCFM = Mid(DT_Factura(0).Item("NumeroNCFM").ToString, 1, 3)

            ' Characters two to five of the prefix are used, so a three-character prefix such as
            ' "E31" gives "31".
            TipDocNCF = Mid(PrefixNCF, 2, 4)
            ' A filled value gets a suffix, so "30" becomes "30 Dias". An empty value becomes
            ' Nothing.
            DiasCrNCF = If(DiasCrNCF <> "", DiasCrNCF & " Dias", Nothing)

            ' Only for prefix E34, indicadorNotaCredito becomes "1" when DiasNCFM is above 30 and
            ' "0" otherwise: 45 gives "1" and 30 gives "0". An empty or non-numeric DiasNCFM makes
            ' Convert.ToDecimal throw, and the header fails. For other prefixes the indicator
            ' stays empty text.
            If PrefixNCF = "E34" Then
                Indicador = If(Convert.ToDecimal(DiasNCFM) > 30, 1, 0)
            End If

            ' Values set to Nothing here are still added below. Json.NET writes such keys with a
            ' null value instead of leaving them out.
            If PrefixNCF = "E32" Or PrefixNCF = "E34" Then FechaVNCF = Nothing
            If PrefixNCF = "E34" Then DiasCrNCF = Nothing
            If PrefixNCF = "E34" Then TablaFormasPago = Nothing
            ' The gravado indicator becomes null for E44 documents and for documents whose
            ' modified number starts with E44.
            If PrefixNCF = "E44" Or PrefixNCFM = "E44" Then IndicadorMontoGrav = Nothing

            JSON_EncabFac.Add("tipoDocumento", TipDocNCF)
            JSON_EncabFac.Add("ncf", NumeroNCF)
            JSON_EncabFac.Add("fechaVencimientoSecuencia", FechaVNCF)
            JSON_EncabFac.Add("indicadorNotaCredito", Indicador)
            ' E41 and E43 documents get neither the deferred-send flag nor the income type.
            If PrefixNCF <> "E41" And PrefixNCF <> "E43" Then
                JSON_EncabFac.Add("indicadorEnvioDiferido", "1")
                JSON_EncabFac.Add("tipoIngresos", "01")
            End If
            ' E43 documents get no payment block at all.
            If PrefixNCF <> "E43" Then
                JSON_EncabFac.Add("fechaLimitePago", FechaVFAC)
                JSON_EncabFac.Add("indicadorMontoGravado", IndicadorMontoGrav)
                JSON_EncabFac.Add("tipoPago", TipPagNCF)
                JSON_EncabFac.Add("terminoPago", DiasCrNCF)
                JSON_EncabFac.Add("tablaFormasPago", TablaFormasPago)
            End If

            ErrorNCF = ""
            Return JSON_EncabFac
        Catch ex As Exception
            ErrorNCF = "Error en MELNEREX_EncabFac" & vbCrLf & ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Turns each payment row into a {forma, monto} object. A missing or empty table gives an empty
    ''' array, not Nothing.
    ''' </summary>
    Public Function FormasPagoJson(ByRef DT_FormasPago As DataTable) As JArray 'Forma de Pago Encabezado de factura .Facturar En Directo - Linea 2/62.
        Dim ArrayFormaPag As New JArray

        Try

            If DT_FormasPago IsNot Nothing Then
                If DT_FormasPago.Rows.Count > 0 Then
                    For Each FpRw As DataRow In DT_FormasPago.Rows

                        Dim FORMAPAG = FpRw("TipoPag").ToString()
                        ' The amount is sent as text with every comma replaced by a dot, so
                        ' "1500,75" becomes "1500.75".
                        Dim MONTO = Replace(FpRw("Monto").ToString(), ",", ".")

                        Dim JSON_FormPag As New JObject
                        JSON_FormPag.Add("forma", FORMAPAG)
                        JSON_FormPag.Add("monto", MONTO)

                        ArrayFormaPag.Add(JSON_FormPag)

                    Next
                End If
            End If

            ErrorNCF = ""
            Return ArrayFormaPag

        Catch ex As Exception
            ErrorNCF = "Error en MELNEREX_EncabFac" & vbCrLf & ex.Message
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Builds the emisor object. Issuer data come from row 0 of the configuration table, and
    ''' document data such as seller, internal numbers, zone and date come from row 0 of the
    ''' document table.
    ''' </summary>
    Public Function MELNEREX_EmisorFE(ByRef DT_Emisor As DataTable, DT_FACT As DataTable) As JObject
        Dim JSON_EmisorFE As New JObject 'Creating an object
        Try
            Dim tokenRNC As String = DT_Emisor(0).Item("TokenRNC").ToString
            Dim RazonSocial As String = DT_Emisor(0).Item("RazonSocial").ToString
            Dim NombreComer As String = DT_Emisor(0).Item("NombreComer").ToString
            Dim Sucursal As String = DT_Emisor(0).Item("CodSucu").ToString
            Dim Direccion As String = DT_Emisor(0).Item("Direcion").ToString
            Dim Provincia As String = DT_Emisor(0).Item("CodProv").ToString
            Dim Municipio As String = DT_Emisor(0).Item("CodMuni").ToString
            Dim Correo As String = DT_Emisor(0).Item("Email").ToString
            Dim WebSite As String = DT_Emisor(0).Item("PagWeb").ToString
            Dim ActEconom As String = DT_Emisor(0).Item("ActEconom").ToString

            Dim Vendedor As String = DT_FACT(0).Item("CodVend").ToString
            Dim NroUnico = DT_FACT(0).Item("NroUnico").ToString
            Dim NroOC = DT_FACT(0).Item("ONumero").ToString
            Dim CodZona = DT_FACT(0).Item("CodZona").ToString
            Dim FechaENCF = DT_FACT(0).Item("FechaENCF").ToString
            Dim PrefixNCF = DT_FACT(0).Item("PrefixNCF").ToString

            ' For E34 documents the order number is cleared before it reaches SoloNumeros below.
            If PrefixNCF = "E34" Then
                NroOC = ""
            End If

            JSON_EmisorFE.Add("rnc", tokenRNC)
            JSON_EmisorFE.Add("razonSocial", RazonSocial)
            JSON_EmisorFE.Add("nombreComercial", NombreComer)
            JSON_EmisorFE.Add("sucursal", Sucursal)
            JSON_EmisorFE.Add("direccion", Direccion)
            JSON_EmisorFE.Add("provincia", Provincia)
            JSON_EmisorFE.Add("municipio", Municipio)
            JSON_EmisorFE.Add("correo", Correo)
            JSON_EmisorFE.Add("webSite", WebSite)
            JSON_EmisorFE.Add("fechaEmision", FechaENCF)

            ' The sales block is left out for E41 and E43, the same prefixes excluded in the
            ' header.
            If PrefixNCF <> "E41" And PrefixNCF <> "E43" Then
                JSON_EmisorFE.Add("actividadEconomica", ActEconom)
                JSON_EmisorFE.Add("codigoVendedor", Vendedor)
                JSON_EmisorFE.Add("numeroFacturaInterna", SoloNumeros(NroUnico))
                JSON_EmisorFE.Add("numeroPedidoInterno", SoloNumeros(NroOC))
                JSON_EmisorFE.Add("zonaVenta", CodZona)
            End If


            ErrorNCF = ""
            Return JSON_EmisorFE
        Catch ex As Exception
            ErrorNCF = "Error en MELNEREX_EmisorFE" & vbCrLf & ex.Message
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Builds the comprador object from the client columns of row 0. For E43 documents it returns
    ''' Nothing, which appears as a null comprador in the payload.
    ''' </summary>
    Public Function MELNEREX_ClienteFE(ByRef DT_FACT As DataTable) As JObject
        Dim JSON_CompradorFE As New JObject 'Creating an object
        Try
            Dim rnc As String = DT_FACT(0).Item("CLIE_RNC").ToString
            Dim RazonSocial As String = DT_FACT(0).Item("CLIE_RZO").ToString
            Dim Contacto As String = DT_FACT(0).Item("CLIE_REP").ToString
            Dim Email As String = DT_FACT(0).Item("CLIE_EMA").ToString
            ' Address, phone and order number are cut to 100, 12 and 20 characters with Mid, which
            ' returns shorter text unchanged.
            Dim Direcci As String = Mid(Trim(DT_FACT(0).Item("CLIE_DIR").ToString), 1, 100)
            Dim Telefon As String = Mid(DT_FACT(0).Item("CLIE_TLF").ToString, 1, 12)
            Dim FechaEnt As String = DT_FACT(0).Item("FechaENCF").ToString
            Dim NumeOrde As String = Mid(DT_FACT(0).Item("OrdenC").ToString, 1, 20)
            Dim CodiInte As String = DT_FACT(0).Item("Codigo").ToString
            Dim EnvEmail = DT_FACT(0).Item("EnvEmail").ToString()

            Dim PrefixNCF = DT_FACT(0).Item("PrefixNCF").ToString
            Dim PrefixNCFM = DT_FACT(0).Item("PrefixNCFM").ToString
            Dim TipoCLIE = DT_FACT(0).Item("CLIE_TCLI").ToString
            ' TOT_FACT must parse as a decimal. Otherwise the conversion throws and the whole
            ' buyer block fails.
            Dim TotalFactura = Convert.ToDecimal(DT_FACT(0).Item("TOT_FACT").ToString)

            ' Mail is requested only when EnvEmail is not "0" and an email address exists. For
            ' example, "1" with an email gives "SI", "1" without one gives "NO", and "0" always
            ' gives "NO".
            EnvEmail = If(EnvEmail = "0", "NO", If(Email = "", "NO", "SI"))
            ' For E32 documents, or documents modifying an E32, the buyer RNC is blanked when the
            ' total is under 250000. A total of 249999.99 blanks it; 250000 keeps it.
            If (PrefixNCF = "E32" Or PrefixNCFM = "E32") And TotalFactura < 250000 Then rnc = ""

            JSON_CompradorFE.Add("rnc", rnc)
            JSON_CompradorFE.Add("razonSocial", RazonSocial)
            JSON_CompradorFE.Add("contacto", Contacto)
            JSON_CompradorFE.Add("correo", Email)
            JSON_CompradorFE.Add("direccion", Direcci)
            JSON_CompradorFE.Add("pais", "REPUBLICA DOMINICANA")
            ' The delivery date is left out for E41 and E43.
            If PrefixNCF <> "E41" And PrefixNCF <> "E43" Then JSON_CompradorFE.Add("fechaEntrega", FechaEnt)
            JSON_CompradorFE.Add("numeroOrden", SoloNumeros(NumeOrde))
            JSON_CompradorFE.Add("codigoInterno", CodiInte)
            JSON_CompradorFE.Add("envioMail", EnvEmail)

            ErrorNCF = ""

            ' For E43 the object is built and then discarded. ErrorNCF is already empty at this
            ' point, so VerJsonFactura does not treat the Nothing as a failure.
            If PrefixNCF = "E43" Then
                JSON_CompradorFE = Nothing
            End If
            Return JSON_CompradorFE
        Catch ex As Exception
            ErrorNCF = "Error en MELNEREX_ClienteFE" & vbCrLf & ex.Message
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Builds the totales object. Amount columns are sent as text with commas turned into dots. Tax
    ''' rows add per-rate ITBIS keys and a list of additional taxes, and prefix rules then decide
    ''' which totals appear.
    ''' </summary>
    Public Function MELNEREX_TotalFacFE(ByRef DT_FACT As DataTable, DT_TAXE As DataTable) As JObject
        Dim JSON_TotalFacFE As New JObject 'Creating an object
        Try
            ' If Fletes, RetenIVA or RetenISR holds non-numeric text, these conversions throw and
            ' the whole block fails.
            Dim Fletes = Convert.ToDecimal(DT_FACT(0).Item("Fletes").ToString)
            Dim MontoGravadoTotal As String = Replace(DT_FACT(0).Item("TGravable").ToString, ",", ".")
            Dim MontoExento As String = Replace(DT_FACT(0).Item("TExento").ToString, ",", ".")
            Dim TotalITBIS As String = Replace(DT_FACT(0).Item("MtoTax").ToString, ",", ".")
            Dim MontoTotal As String = Replace(DT_FACT(0).Item("TOT_FACT").ToString, ",", ".")
            Dim TotalITBISRetenido As String = Replace(DT_FACT(0).Item("RetenIVA").ToString, ",", ".")
            Dim TotalISRRetencion As String = Replace(DT_FACT(0).Item("RetenISR").ToString, ",", ".")

            Dim PrefixNCF = DT_FACT(0).Item("PrefixNCF").ToString
            Dim NumeroNCFM = Mid(DT_FACT(0).Item("NumeroNCFM").ToString, 1, 3)
            Dim RetenIVA = Convert.ToDecimal(DT_FACT(0).Item("RetenIVA").ToString)
            Dim RetenISR = Convert.ToDecimal(DT_FACT(0).Item("RetenISR").ToString)


            ' E43 documents skip all tax rows and the gravado and ITBIS totals, so they get only
            ' montoExento and montoTotal.
            If PrefixNCF <> "E43" Then

                If DT_TAXE IsNot Nothing Then
                    If DT_TAXE.Rows.Count > 0 Then

                        ' Each OTROIM row adds its own entry to this list, and montoImpuestoAdicional
                        ' carries the sum of their amounts.
                        Dim ArrayIMPAdic As New JArray
                        Dim MontoIMPAdic As Decimal = 0

                        For Each TX As DataRow In DT_TAXE.Rows

                            Dim MontoGravadoI As String = Replace(TX("TGravable").ToString, ",", ".")
                            Dim OtrosImpuestos As String = Replace(TX("Monto").ToString, ",", ".")
                            Dim ncf_taxa As String = TX("ITBIS_NCF").ToString
                            Dim mtoitnf_taxa As String = TX("MTOIT_NCF").ToString
                            Dim codTaxs As String = TX("CodTaxs").ToString

                            ' Each ITBIS_NCF value from ITBIS1 to ITBIS3 fills its own numbered
                            ' set of keys with that row's rate, base and tax amount.
                            If ncf_taxa = "ITBIS1" Then
                                ' JObject.Add throws when the key already exists. Two tax rows
                                ' with the same ITBIS_NCF value make this throw, and the whole
                                ' invoice then fails through ErrorNCF.
                                JSON_TotalFacFE.Add("itbiS1", mtoitnf_taxa)
                                JSON_TotalFacFE.Add("montoGravadoI1", MontoGravadoI)
                                JSON_TotalFacFE.Add("totalITBIS1", OtrosImpuestos)
                            End If
                            If ncf_taxa = "ITBIS2" Then
                                JSON_TotalFacFE.Add("itbiS2", mtoitnf_taxa)
                                JSON_TotalFacFE.Add("montoGravadoI2", MontoGravadoI)
                                JSON_TotalFacFE.Add("totalITBIS2", OtrosImpuestos)
                            End If
                            If ncf_taxa = "ITBIS3" Then
                                JSON_TotalFacFE.Add("itbiS3", mtoitnf_taxa)
                                JSON_TotalFacFE.Add("montoGravadoI3", MontoGravadoI)
                                JSON_TotalFacFE.Add("totalITBIS3", OtrosImpuestos)
                            End If

                            If ncf_taxa = "OTROIM" Then
                                Dim JSON_IMPAdic As New JObject 'Creating an object
                                JSON_IMPAdic.Add("TipoImpuesto", codTaxs)
                                JSON_IMPAdic.Add("TasaImpuestoAdicional", mtoitnf_taxa)
                                JSON_IMPAdic.Add("OtrosImpuestosAdicionales", OtrosImpuestos)
                                ' The running sum parses the raw column text with the current
                                ' culture, not the dot-formatted copy above.
                                MontoIMPAdic += Convert.ToDecimal(TX("Monto").ToString)
                                ' Indexer assignment replaces the key, whereas Add would throw.
                                ' The total is therefore rewritten after every OTROIM row: with
                                ' Monto values worth 100 and 18.5, the key holds 100 after the
                                ' first row and 118.5 after the second.
                                JSON_TotalFacFE("montoImpuestoAdicional") = Replace(MontoIMPAdic.ToString, ",", ".")

                                ArrayIMPAdic.Add(JSON_IMPAdic)
                                ' The list is reassigned in the same way, so the key always holds
                                ' the one array with every entry added so far.
                                JSON_TotalFacFE("impuestosAdicionales") = ArrayIMPAdic
                            End If
                        Next
                    End If
                End If
                ' For E44 documents, or documents modifying an E44, the whole total is reported as
                ' exempt and the gravado and ITBIS totals are sent as null. A total of "1180.00"
                ' gives montoExento "1180.00".
                If PrefixNCF = "E44" Or NumeroNCFM = "E44" Then MontoExento = MontoTotal
                If PrefixNCF = "E44" Or NumeroNCFM = "E44" Then MontoGravadoTotal = Nothing
                If PrefixNCF = "E44" Or NumeroNCFM = "E44" Then TotalITBIS = Nothing

                JSON_TotalFacFE.Add("montoGravadoTotal", MontoGravadoTotal)
                JSON_TotalFacFE.Add("totalITBIS", TotalITBIS)
            End If
            JSON_TotalFacFE.Add("montoExento", MontoExento)
            JSON_TotalFacFE.Add("montoTotal", MontoTotal)

            ' Only E41 documents carry the withheld ITBIS and ISR totals.
            If PrefixNCF = "E41" Then
                JSON_TotalFacFE.Add("TotalITBISRetenido", TotalITBISRetenido)
                JSON_TotalFacFE.Add("TotalISRRetencion", TotalISRRetencion)
            End If

            ErrorNCF = ""
            Return JSON_TotalFacFE
        Catch ex As Exception
            ErrorNCF = "Error en MELNEREX_TotalFacFE" & vbCrLf & ex.Message
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Builds one detallesItems entry per item row. A missing or empty table gives an empty array.
    ''' Each entry holds an internal code table, the billing indicator, name, quantity, unit price
    ''' and line amount as text.
    ''' </summary>
    Public Function MELNEREX_ItemsFacFE(ByRef DT_IFACT As DataTable) As JArray
        Dim ArrayTHKITEM As New JArray
        Try
            If DT_IFACT IsNot Nothing Then
                If DT_IFACT.Rows.Count > 0 Then


                    For Each IT As DataRow In DT_IFACT.Rows

                        Dim JSON_ITEMFE As New JObject 'Creating an object

                        Dim JSON_RTN_AGT As New JObject

                        ' A non-numeric Fletes, RetenIVA or RetenISR makes these conversions throw
                        ' and fails the whole item list.
                        Dim FletesIT = Convert.ToDecimal(IT("Fletes").ToString)
                        Dim RetenIVA = Convert.ToDecimal(IT("RetenIVA").ToString)
                        Dim RetenISR = Convert.ToDecimal(IT("RetenISR").ToString)

                        Dim LineaIT As String = IT("NroLinea").ToString
                        Dim ItemIT As String = IT("CodItem").ToString
                        Dim FactINDIC As String = IT("INDIC_NCF").ToString
                        ' The item name is cut to its first 80 characters.
                        Dim DescripItemIT1 As String = Mid(IT("Descrip1").ToString, 1, 80)
                        Dim SerieIT As String = IT("EsServ").ToString
                        ' Numbers are sent as text with commas turned into dots, as in the totals.
                        Dim CantidadIT As String = Replace(IT("Cantidad").ToString, ",", ".")
                        Dim PreciolinIT As String = Replace(IT("Precio").ToString, ",", ".")
                        Dim TotalitemIT As String = Replace(IT("TotalItem").ToString, ",", ".")
                        Dim RetenIVAIT As String = Replace(IT("RetenIVA").ToString, ",", ".")
                        Dim RetenISRIT As String = Replace(IT("RetenISR").ToString, ",", ".")

                        Dim PrefixNCF = IT("PrefixNCF").ToString
                        Dim NumeroNCFM = IT("PrefixNCFM").ToString

                        Dim CodOtrsIM = IT("CodOtrI").ToString

                        ' E43 and E44 documents, and documents modifying an E44, get billing
                        ' indicator "4" whatever the row holds.
                        If PrefixNCF = "E43" Or PrefixNCF = "E44" Or NumeroNCFM = "E44" Then FactINDIC = "4"

                        Dim JSON_TABLACODIGOS As New JObject
                        JSON_TABLACODIGOS.Add("tipo", "INTERNO")
                        JSON_TABLACODIGOS.Add("codigo", ItemIT)

                        JSON_ITEMFE.Add("numeroLinea", LineaIT)
                        JSON_ITEMFE.Add("tablaCodigos", New JArray(JSON_TABLACODIGOS))

                        JSON_ITEMFE.Add("indicadorFacturacion", FactINDIC)
                        JSON_ITEMFE.Add("nombre", DescripItemIT1)
                        JSON_ITEMFE.Add("indicadorBienoServicio", SerieIT)
                        JSON_ITEMFE.Add("cantidad", CantidadIT)
                        JSON_ITEMFE.Add("unidadMedida", "43")
                        JSON_ITEMFE.Add("precioUnitario", PreciolinIT)
                        JSON_ITEMFE.Add("Monto", TotalitemIT)


                        ' Only E41 items carry a withholding object with the row's ITBIS and ISR
                        ' amounts.
                        If PrefixNCF = "E41" Then
                            JSON_RTN_AGT.Add("IndicadorAgente", "1")
                            JSON_RTN_AGT.Add("MontoITBIS", RetenIVAIT)
                            JSON_RTN_AGT.Add("MontoISR", RetenISRIT)
                            JSON_ITEMFE.Add("Retencion", JSON_RTN_AGT)
                        End If

                        ' The additional-tax table is attached only when the line has freight
                        ' above zero and a tax code. Fletes 50 with CodOtrI filled adds it; Fletes
                        ' 0 does not.
                        If FletesIT > 0 And CodOtrsIM <> "" Then
                            Dim JSON_TABLAADICIONALES As New JObject
                            JSON_TABLAADICIONALES.Add("TipoImpuesto", CodOtrsIM)
                            JSON_ITEMFE.Add("tablaImpuestoAdicional", New JArray(JSON_TABLAADICIONALES))
                        End If
                        ArrayTHKITEM.Add(JSON_ITEMFE)
                    Next
                End If
            End If

            ErrorNCF = ""
            Return ArrayTHKITEM
        Catch ex As Exception
            ErrorNCF = "Error en MELNEREX_ItemsFacFE" & vbCrLf & ex.Message
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Builds descuentosORecargos from the tax rows, the same table MELNEREX_TotalFacFE reads. Rows
    ''' that do not qualify are skipped, and if none qualify the result is an empty array.
    ''' </summary>
    Public Function MELNEREX_DesctosFE(ByRef DT_TAXES As DataTable) As JArray
        Dim ArrayTHKDESCT As New JArray
        Try
            If DT_TAXES IsNot Nothing Then
                If DT_TAXES.Rows.Count > 0 Then

                    For Each TX As DataRow In DT_TAXES.Rows

                        Dim JSON_DESCTOFE As New JObject 'Creating an object

                        Dim LineaTX As String = TX("NroLinea").ToString
                        Dim DESCTOTX As String = Replace(TX("Descto").ToString, ",", ".")
                        Dim FactINDIC As String = TX("INDIC_NCF").ToString
                        Dim CodTaxs As String = TX("ITBIS_NCF").ToString
                        ' Descto must parse as a decimal, or the whole list fails.
                        Dim MontoDescto = Convert.ToDecimal(TX("Descto").ToString())

                        ' A row becomes a discount only when Descto is above zero and INDIC_NCF is
                        ' not "99". Descto 25 with indicator "1" is included; Descto 0, or
                        ' indicator "99", is not.
                        If MontoDescto > 0 And FactINDIC <> "99" Then
                            JSON_DESCTOFE.Add("NumeroLinea", LineaTX)
                            JSON_DESCTOFE.Add("TipoAjuste", "D")
                            ' The description carries the row's ITBIS_NCF value, not a text label.
                            JSON_DESCTOFE.Add("Descripcion", CodTaxs)
                            JSON_DESCTOFE.Add("TipoValor", "$")
                            JSON_DESCTOFE.Add("Monto", DESCTOTX)
                            JSON_DESCTOFE.Add("IndicadorFacturacion", FactINDIC)

                            ArrayTHKDESCT.Add(JSON_DESCTOFE)

                        End If

                    Next

                End If

            End If

            ErrorNCF = ""
            Return ArrayTHKDESCT

        Catch ex As Exception
            ErrorNCF = "Error en MELNEREX_DesctosFE" & vbCrLf & ex.Message
            Return Nothing
        End Try
    End Function
    'Parametros de la factura a Modificar NCF

    Public Function MELNEREX_NCFNotaCredFE(ByRef DT_FACT As DataTable) As JObject
        ' Builds informacionReferencia, which points at the document being modified. Only E33 and
        ' E34 documents with a filled NumeroNCFM get it. Every other case returns Nothing, which
        ' becomes a null reference block in the payload.
        Dim JSON_NCFModfFE As New JObject 'Creating an object
        Try
            Dim NCF_Mod = DT_FACT(0).Item("NumeroNCF").ToString()
            Dim NumeroNCFM = DT_FACT(0).Item("NumeroNCFM").ToString()
            Dim FechaNCFM = DT_FACT(0).Item("FechaNCFM").ToString()
            Dim PrefixDoc = DT_FACT(0).Item("PrefixNCF").ToString()

            If (PrefixDoc = "E33" Or PrefixDoc = "E34") And NumeroNCFM <> "" Then
                JSON_NCFModfFE.Add("NCFModificado", NumeroNCFM)
                JSON_NCFModfFE.Add("FechaNCFModificado", FechaNCFM)
                JSON_NCFModfFE.Add("CodigoModificacion", "3")
                JSON_NCFModfFE.Add("RazonModificacion", "Nota de Credito")
            Else
                JSON_NCFModfFE = Nothing
            End If
            ErrorNCF = ""
            Return JSON_NCFModfFE

        Catch ex As Exception
            ErrorNCF = "Error en MELNEREX_NCFNotaCredFE" & vbCrLf & ex.Message
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Collects the ten note columns of row 0 as {Campo, Valor} pairs, trims each value and keeps
    ''' only the non-empty ones, in column order. If only Notas1 and Notas3 hold text, the array has
    ''' two entries, named Notas1 and Notas3.
    ''' </summary>
    Public Function MELNEREX_ObservacFE(ByRef DT_FACT As DataTable) As JArray
        Dim ArrayTHKOBSERVAC As New JArray
        Try
            Dim Observa1 As String = Trim(DT_FACT(0).Item("Notas1").ToString)
            Dim Observa2 As String = Trim(DT_FACT(0).Item("Notas2").ToString)
            Dim Observa3 As String = Trim(DT_FACT(0).Item("Notas3").ToString)
            Dim Observa4 As String = Trim(DT_FACT(0).Item("Notas4").ToString)
            Dim Observa5 As String = Trim(DT_FACT(0).Item("Notas5").ToString)
            Dim Observa6 As String = Trim(DT_FACT(0).Item("Notas6").ToString)
            Dim Observa7 As String = Trim(DT_FACT(0).Item("Notas7").ToString)
            Dim Observa8 As String = Trim(DT_FACT(0).Item("Notas8").ToString)
            Dim Observa9 As String = Trim(DT_FACT(0).Item("Notas9").ToString)
            Dim Observa10 As String = Trim(DT_FACT(0).Item("Notas10").ToString)

            Dim JSON_OBSERVAC1 As New JObject
            JSON_OBSERVAC1.Add("Campo", "Notas1")
            JSON_OBSERVAC1.Add("Valor", Observa1)

            Dim JSON_OBSERVAC2 As New JObject
            JSON_OBSERVAC2.Add("Campo", "Notas2")
            JSON_OBSERVAC2.Add("Valor", Observa2)

            Dim JSON_OBSERVAC3 As New JObject
            JSON_OBSERVAC3.Add("Campo", "Notas3")
            JSON_OBSERVAC3.Add("Valor", Observa3)

            Dim JSON_OBSERVAC4 As New JObject
            JSON_OBSERVAC4.Add("Campo", "Notas4")
            JSON_OBSERVAC4.Add("Valor", Observa4)

            Dim JSON_OBSERVAC5 As New JObject
            JSON_OBSERVAC5.Add("Campo", "Notas5")
            JSON_OBSERVAC5.Add("Valor", Observa5)

            Dim JSON_OBSERVAC6 As New JObject
            JSON_OBSERVAC6.Add("Campo", "Notas6")
            JSON_OBSERVAC6.Add("Valor", Observa6)

            Dim JSON_OBSERVAC7 As New JObject
            JSON_OBSERVAC7.Add("Campo", "Notas7")
            JSON_OBSERVAC7.Add("Valor", Observa7)

            Dim JSON_OBSERVAC8 As New JObject
            JSON_OBSERVAC8.Add("Campo", "Notas8")
            JSON_OBSERVAC8.Add("Valor", Observa8)

            Dim JSON_OBSERVAC9 As New JObject
            JSON_OBSERVAC9.Add("Campo", "Notas9")
            JSON_OBSERVAC9.Add("Valor", Observa9)

            Dim JSON_OBSERVAC10 As New JObject
            JSON_OBSERVAC10.Add("Campo", "Notas10")
            JSON_OBSERVAC10.Add("Valor", Observa10)

            ' Objects for all ten notes are always built; this filter decides which of them are
            ' sent.
            If Observa1 <> "" Then ArrayTHKOBSERVAC.Add(JSON_OBSERVAC1)
            If Observa2 <> "" Then ArrayTHKOBSERVAC.Add(JSON_OBSERVAC2)
            If Observa3 <> "" Then ArrayTHKOBSERVAC.Add(JSON_OBSERVAC3)
            If Observa4 <> "" Then ArrayTHKOBSERVAC.Add(JSON_OBSERVAC4)
            If Observa5 <> "" Then ArrayTHKOBSERVAC.Add(JSON_OBSERVAC5)
            If Observa6 <> "" Then ArrayTHKOBSERVAC.Add(JSON_OBSERVAC6)
            If Observa7 <> "" Then ArrayTHKOBSERVAC.Add(JSON_OBSERVAC7)
            If Observa8 <> "" Then ArrayTHKOBSERVAC.Add(JSON_OBSERVAC8)
            If Observa9 <> "" Then ArrayTHKOBSERVAC.Add(JSON_OBSERVAC9)
            If Observa10 <> "" Then ArrayTHKOBSERVAC.Add(JSON_OBSERVAC10)

            ErrorNCF = ""
            Return ArrayTHKOBSERVAC


        Catch ex As Exception
            ErrorNCF = "Error en MELNEREX_ObservacFE" & vbCrLf & ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Assembles the full payload into Json_Fact_eNCF and returns empty text or an error. It calls
    ''' the builders in order, each reading row 0 of the document table, and stops at the first one
    ''' that leaves ErrorNCF set. A missing or empty document table returns empty text with no
    ''' payload, and the caller checks for that separately.
    ''' </summary>
    Public Function VerJsonFactura(ByRef DT_Factura As DataTable, DT_FormasPag As DataTable, DT_ConfMELNEREX As DataTable, DT_Taxes As DataTable, DT_Items As DataTable) As String
        ' Both shared outputs are reset first, so a failure here never leaves the previous
        ' document's payload in place.
        ErrorNCF = "" : Json_Fact_eNCF = ""
        Try
            If DT_Factura IsNot Nothing Then
                If DT_Factura.Rows.Count > 0 Then
                    NumeroNCF = DT_Factura(0).Item("NumeroNCF").ToString
                    ' Only documents whose NumeroNCF starts with "E" are built. Any other number
                    ' becomes an error.
                    If Mid(DT_Factura(0).Item("NumeroNCF").ToString, 1, 1) = "E" Then
                        Dim JSON_InvoiFE As New JObject
                        Dim objArrayTHKITEM As New JArray
                        Dim objArrayTHKDESCT As New JArray
                        Dim objArrayTHKOBSERVAC As New JArray
                        Dim objJSON_EncabFac As New JObject
                        Dim objJSON_EmisorFE As New JObject
                        Dim objJSON_CompradorFE As New JObject
                        Dim objJSON_TotalFacFE As New JObject
                        Dim objJSON_NCFModfFE As New JObject

                        ' ErrorNCF is tested after each builder because the builders return
                        ' Nothing on failure instead of throwing.
                        objJSON_EncabFac = MELNEREX_EncabFac(DT_Factura, DT_FormasPag)
                        If ErrorNCF <> "" Then Throw New ArgumentException(ErrorNCF)
                        objJSON_EmisorFE = MELNEREX_EmisorFE(DT_ConfMELNEREX, DT_Factura)
                        If ErrorNCF <> "" Then Throw New ArgumentException(ErrorNCF)
                        objJSON_CompradorFE = MELNEREX_ClienteFE(DT_Factura)
                        If ErrorNCF <> "" Then Throw New ArgumentException(ErrorNCF)
                        objJSON_TotalFacFE = MELNEREX_TotalFacFE(DT_Factura, DT_Taxes)
                        If ErrorNCF <> "" Then Throw New ArgumentException(ErrorNCF)

                        objArrayTHKITEM = MELNEREX_ItemsFacFE(DT_Items)
                        If ErrorNCF <> "" Then Throw New ArgumentException(ErrorNCF)
                        objArrayTHKOBSERVAC = MELNEREX_ObservacFE(DT_Factura)
                        If ErrorNCF <> "" Then Throw New ArgumentException(ErrorNCF)
                        objArrayTHKDESCT = MELNEREX_DesctosFE(DT_Taxes)
                        If ErrorNCF <> "" Then Throw New ArgumentException(ErrorNCF)
                        objJSON_NCFModfFE = MELNEREX_NCFNotaCredFE(DT_Factura)
                        If ErrorNCF <> "" Then Throw New ArgumentException(ErrorNCF)

                        ' The header sections are nested under encabezado. A builder that returned
                        ' Nothing, such as the buyer for E43, is added as null.
                        Dim JSON_Enc As New JObject
                        JSON_Enc.Add("identificacionDocumento", objJSON_EncabFac)
                        JSON_Enc.Add("emisor", objJSON_EmisorFE)
                        JSON_Enc.Add("comprador", objJSON_CompradorFE)
                        JSON_Enc.Add("totales", objJSON_TotalFacFE)

                        Dim JSON_Fact As New JObject

                        JSON_Fact.Add("encabezado", JSON_Enc)
                        JSON_Fact.Add("detallesItems", objArrayTHKITEM)
                        JSON_Fact.Add("descuentosORecargos", objArrayTHKDESCT)
                        JSON_Fact.Add("observaciones", objArrayTHKOBSERVAC)
                        JSON_Fact.Add("informacionReferencia", objJSON_NCFModfFE)

                        ' The token is copied from MELNEREX_AUT_TOKN at build time, so the payload
                        ' carries whatever value that field holds when this document is built.
                        JSON_InvoiFE.Add("Token", MELNEREX_AUT_TOKN)
                        JSON_InvoiFE.Add("documentoElectronico", JSON_Fact)

                        ' JObject.ToString writes Json.NET's indented format.
                        Json_Fact_eNCF = JSON_InvoiFE.ToString
                    Else
                        ' The message is thrown at once and reaches the caller wrapped in the
                        ' catch block's prefix.
                        ErrorNCF = "******************* FACTURA NO VALIDA e-NCF *******************" & vbCrLf & "Esta factura no es un comprobante electronico ! ! !"
                        If ErrorNCF <> "" Then Throw New ArgumentException(ErrorNCF)
                    End If

                End If

            End If
            Return ""
        Catch ex As Exception
            ErrorNCF = "Error al Mostrar SAFACT" & vbCrLf & ex.Message
            Return ErrorNCF
        End Try
    End Function

    ''' <summary>
    ''' Checks the licence at most once per 12-hour window and returns empty text at once between
    ''' checks. When a check is due, it may recheck the serial and the connection, then recomputes
    ''' the days left and fails when none remain. Errors come back as text that includes the expiry
    ''' date.
    ''' </summary>
    Public Function VerificarLicencia() As String
        Try
            ' An unset check time is made equal to now, so the first call always runs the check.
            If FECHA_VEN_APP = Date.MinValue Then FECHA_VEN_APP = Now
            Dim FechaAct As Date = Now
            Dim FechaVen As Date = FECHA_VEN_APP
            If FechaVen <= FechaAct Then
                ' The serial and the connection are rechecked only when DiasLOF is zero or
                ' negative.
                If SQL_Consultas.DiasLOF <= 0 Then
                    ' Verificar que este conectando a la base correcta ! ! !
                    Dim NSeri As String
                    NSeri = SQL_Consultas.VerCampoSACONF("NroSerial")
                    If ErrorLog <> "" Then Throw New ArgumentException(ErrorLog)
                    ErrorLog = SQL_Consultas.ConsultarCNX(NSeri)
                    If ErrorLog <> "" Then Throw New ArgumentException(ErrorLog)

                End If
                Dim LocFech As Date = Now
                ' Counts whole days from now to FechaExpRALVOTIA. An expiry ten days ahead gives
                ' 10 and passes. An expiry less than a day ahead, or in the past, gives 0 or less
                ' and fails.
                SQL_Consultas.DiasLOF = CInt(DateDiff(DateInterval.Day, LocFech, SQL_Consultas.FechaExpRALVOTIA))
                If SQL_Consultas.DiasLOF <= 0 Then Throw New ArgumentException("Licencia RALVOTIA Vencida" & vbCrLf)
                ' The next check is set 12 hours after the previous due time, not 12 hours after
                ' now.
                FECHA_VEN_APP = DateAdd("h", 12, FechaVen)
            End If
            Return ""
        Catch ex As Exception
            Return "Error verificando licencia ! ! !" & vbCrLf & "Fecha Expiración: " & SQL_Consultas.FechaExpRALVOTIA & vbCrLf & ex.Message
        End Try
    End Function


End Module
