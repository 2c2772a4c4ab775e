' Turns invoice data held in DataTables into the JSON request bodies for electronic invoices and
' cancellations, using Newtonsoft JObject and JArray. VerJsonFactura and ArmarJsonFactura call the
' section builders in a fixed order: identification, issuer, buyer, totals, items, observations,
' discounts and reference. They check ErrorNCF after each call and throw on the first failure. The
' sections are nested under an encabezado object, wrapped with the token from
' MELNEREX_JSON.MELNEREX_AUT_TOKN, and stored as text in Json_Fact_eCF. Which keys each section
' gets depends on the three-character prefix in PrefixNCF, and sometimes on the prefix of the
' modified document. The two cancellation builders take plain parameters instead of tables and
' write Json_Anul_eCF.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Web.Services
Imports System.Windows.Forms
Imports System.Linq
Imports Newtonsoft

Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl


''' <summary>
''' Builders for the electronic-invoice JSON documents. Each MELNEREX_ builder reads only row 0 of the
''' invoice table. On success it clears ErrorNCF. On failure it puts a message in ErrorNCF and
''' returns Nothing. The callers check ErrorNCF right after every call, so a builder that skips
''' either step breaks the error chain. All state lives in module fields shared by every caller, so
''' only one document can be built at a time.
''' </summary>
Module JSON_FACTURA


    'NUEVO

    Public Json_Fact_eCF As String
    ''' <summary>
    ''' Holds the cancellation request text from the last cancellation build. Both cancellation
    ''' builders empty it first, so it stays empty when a build fails. Json_Fact_eCF, just above,
    ''' works the same way for invoices: both invoice assemblers empty it on entry and only fill it
    ''' once every section has been built.
    ''' </summary>
    Public Json_Anul_eCF As String


    'Encabezado
    Public TipDocNCF As String
    ''' <summary>
    ''' Set from row 0 by MELNEREX_EncabFac, and set again by ArmarJsonFactura before the prefix
    ''' check, which later puts it in its success log line.
    ''' </summary>
    Public NumeroNCF As String
    Public PrefixNCF As String
    ''' <summary>
    ''' Not the PrefixNCFM column. It is the first three characters of NumeroNCFM, so an empty
    ''' NumeroNCFM gives an empty prefix and no E44 match.
    ''' </summary>
    Public PrefixNCFM As String
    Public FechaVNCF As String
    Public TipPagNCF As String
    Public FechaVFAC As String
    Public FechaENCF As String
    Public DiasCrNCF As String
    ''' <summary>
    ''' Kept as text, but it is converted to Decimal when the prefix is E34, so for those documents
    ''' it must hold a number.
    ''' </summary>
    Public DiasNCFM As String

    Public CodigoNCF As String
    Public CodSegNCF As String
    ''' <summary>
    ''' A module-level Dim is Private, so only this module reads this status; outside callers get
    ''' the text through the assemblers' return values. An empty string means the last builder
    ''' succeeded.
    ''' </summary>
    Dim ErrorNCF As String

    ''' <summary>
    ''' Builds the identificacionDocumento section from row 0 of DT_Factura and the payment rows in
    ''' DT_FormasPag. It also copies the header values into the module fields above, so those fields
    ''' describe the last invoice processed.
    ''' </summary>
    Function MELNEREX_EncabFac(ByRef DT_Factura As DataTable, DT_FormasPag As DataTable) As JObject

        Dim i_JObject As New JObject
        Try


            ' Payment forms are built first because FormasPagoJson sets ErrorNCF itself. If it
            ' fails, the next line returns Nothing with that message still in place for the
            ' caller's check.
            Dim jsonFormasPago As JArray = FormasPagoJson(DT_FormasPag)
            If ErrorNCF <> "" Then Return Nothing

            Dim IndicadorNotaCredito As String = ""
            ' Starts at "0". Only the E44 rule below can turn it into Nothing, which is serialized
            ' as JSON null.
            Dim IndicadorMontoGravado As String = "0"



            NumeroNCF = DT_Factura(0)("NumeroNCF").ToString
            PrefixNCF = DT_Factura(0)("PrefixNCF").ToString
            TipPagNCF = DT_Factura(0)("TipPagNCF").ToString
            FechaVNCF = DT_Factura(0)("FechaVNCF").ToString
            FechaVFAC = DT_Factura(0)("FechaVFAC").ToString
            FechaENCF = DT_Factura(0)("FechaENCF").ToString
            DiasCrNCF = DT_Factura(0)("DiasCrNCF").ToString
            DiasNCFM = DT_Factura(0)("DiasNCFM").ToString
            ' Mid on a value shorter than three characters returns what is there, so a short or
            ' empty NumeroNCFM never throws here.
            PrefixNCFM = Mid(DT_Factura(0)("NumeroNCFM").ToString, 1, 3)

            ' Drops the leading letter of the prefix, so for example "E31" becomes "31". Mid with
            ' a length past the end simply returns the remaining characters.
            TipDocNCF = Mid(PrefixNCF, 2, 4)


            ' A credit term of "30" becomes "30 Dias". An empty term becomes Nothing, so
            ' terminoPago is written as null rather than as an empty string.
            DiasCrNCF = If(DiasCrNCF = "", Nothing, DiasCrNCF & " Dias")

            ' The If returns the integers 1 or 0, which become the strings "1" or "0". For
            ' example, DiasNCFM "45" gives 45 > 30, so "1". An empty or non-numeric DiasNCFM makes
            ' Convert.ToDecimal throw, and the Catch turns that into ErrorNCF.
            If PrefixNCF = "E34" Then IndicadorNotaCredito = If((Convert.ToDecimal(DiasNCFM) > 30), 1, 0)

            ' These overrides run after the row values are read and before any key is added, so
            ' the keys below still appear, but with null values: E32 and E34 lose the sequence
            ' expiry date, E34 loses the term and the payment table, and E44 loses the
            ' taxed-amount indicator.
            If PrefixNCF = "E32" Or PrefixNCF = "E34" Then FechaVNCF = Nothing
            If PrefixNCF = "E34" Then DiasCrNCF = Nothing
            If PrefixNCF = "E34" Then jsonFormasPago = Nothing
            If PrefixNCF = "E44" Or PrefixNCFM = "E44" Then IndicadorMontoGravado = Nothing

            i_JObject.Add("tipoDocumento", TipDocNCF)
            i_JObject.Add("ncf", NumeroNCF)
            i_JObject.Add("fechaVencimientoSecuencia", FechaVNCF)
            i_JObject.Add("indicadorNotaCredito", IndicadorNotaCredito)
            ' E41 and E43 leave out the deferred-send and income-type keys. E43 also leaves out
            ' the five payment keys below, so its section ends with only tipoDocumento, ncf,
            ' fechaVencimientoSecuencia and indicadorNotaCredito.
            If PrefixNCF <> "E41" And PrefixNCF <> "E43" Then i_JObject.Add("indicadorEnvioDiferido", "1")
            If PrefixNCF <> "E41" And PrefixNCF <> "E43" Then i_JObject.Add("tipoIngresos", "01")
            If PrefixNCF <> "E43" Then i_JObject.Add("fechaLimitePago", FechaVFAC)
            If PrefixNCF <> "E43" Then i_JObject.Add("indicadorMontoGravado", IndicadorMontoGravado)
            If PrefixNCF <> "E43" Then i_JObject.Add("tipoPago", TipPagNCF)
            If PrefixNCF <> "E43" Then i_JObject.Add("terminoPago", DiasCrNCF)
            If PrefixNCF <> "E43" Then i_JObject.Add("tablaFormasPago", jsonFormasPago)

            ' Cleared only after every key is added. Any exception above skips this line and
            ' leaves the Catch message in ErrorNCF.
            ErrorNCF = ""

            ' The function name is assigned rather than returned, so the Catch can replace the
            ' result with Nothing.
            MELNEREX_EncabFac = i_JObject

        Catch ex As Exception
            ErrorNCF = "Error en MELNEREX_EncabFac" & vbCrLf & ex.Message
            MELNEREX_EncabFac = Nothing
        End Try


    End Function


    ''' <summary>
    ''' Makes one {forma, monto} object per payment row. A Nothing or empty table gives an empty
    ''' array, not Nothing, so the payment table is still written as [] unless MELNEREX_EncabFac
    ''' removes it for E34.
    ''' </summary>
    Public Function FormasPagoJson(ByRef DT_FormasPago As DataTable) As JArray

        Dim i_jarr As New JArray

        Try

            If DT_FormasPago IsNot Nothing Then
                If DT_FormasPago.Rows.Count > 0 Then
                    For Each oRowFormaPago As DataRow In DT_FormasPago.Rows
                        Dim LaForma As String = oRowFormaPago("TipoPag").ToString
                        ' Amounts are sent as text with the comma swapped for a dot, so "1500,50"
                        ' becomes "1500.50". No number parsing takes place, so this step cannot
                        ' fail on format.
                        Dim LaMonto As String = Replace(oRowFormaPago("Monto").ToString, ",", ".")

                        Dim jsonFormaPago As New JObject

                        jsonFormaPago.Add("forma", LaForma)
                        jsonFormaPago.Add("monto", LaMonto)

                        i_jarr.Add(jsonFormaPago)

                    Next

                End If
            End If

            ' Clearing ErrorNCF here also resets any message left by earlier work, which is why
            ' MELNEREX_EncabFac can check it straight after this call.
            ErrorNCF = ""
            Return i_jarr

        Catch ex As Exception
            ErrorNCF = "Error en MELNEREX_EncabFac" & vbCrLf & ex.Message
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Builds the emisor section. Static issuer data comes from row 0 of DT_Emisor, and the seller,
    ''' internal numbers, zone, date and prefix come from row 0 of the invoice table. The assemblers
    ''' pass the configuration table first.
    ''' </summary>
    Function MELNEREX_EmisorFE(ByRef DT_Emisor As DataTable, DT_FACT As DataTable) As JObject

        Dim i_JObject As New JObject
        Try


            Dim tokenRNC As String = DT_Emisor(0)("TokenRNC").ToString
            Dim razonSocialEmisor As String = DT_Emisor(0)("RazonSocial").ToString
            Dim nombreComercialEmisor As String = DT_Emisor(0)("NombreComer").ToString
            Dim sucursalEmisor As String = DT_Emisor(0)("CodSucu").ToString
            Dim direccionEmisor As String = DT_Emisor(0)("Direcion").ToString
            Dim provinciaEmisor As String = DT_Emisor(0)("CodProv").ToString
            Dim municipioEmisor As String = DT_Emisor(0)("CodMuni").ToString
            Dim correoEmisor As String = DT_Emisor(0)("Email").ToString
            Dim webSiteEmisor As String = DT_Emisor(0)("PagWeb").ToString
            Dim actividadEconEmisor As String = DT_Emisor(0)("ActEconom").ToString
            Dim codigoVendedor As String = DT_FACT(0)("CodVend").ToString
            Dim numFactIntern As String = DT_FACT(0)("NroUnico").ToString
            Dim PedidoInterno As String = DT_FACT(0)("ONumero").ToString
            Dim zonaVentaEmi As String = DT_FACT(0)("CodZona").ToString
            Dim fechaEmisionEMI As String = DT_FACT(0)("FechaENCF").ToString
            Dim PrefixNCFEm As String = DT_FACT(0)("PrefixNCF").ToString

            ' For E34, PedidoInterno is blanked before SoloNumeros sees it, so numeroPedidoInterno
            ' is built from an empty string.
            If PrefixNCFEm = "E34" Then PedidoInterno = ""


            ' rnc is filled from the configuration column TokenRNC, not from the invoice row.
            i_JObject.Add("rnc", tokenRNC)
            i_JObject.Add("razonSocial", razonSocialEmisor)
            i_JObject.Add("nombreComercial", nombreComercialEmisor)
            i_JObject.Add("sucursal", sucursalEmisor)
            i_JObject.Add("direccion", direccionEmisor)
            i_JObject.Add("provincia", provinciaEmisor)
            i_JObject.Add("municipio", municipioEmisor)
            i_JObject.Add("correo", correoEmisor)
            i_JObject.Add("webSite", webSiteEmisor)
            i_JObject.Add("fechaEmision", fechaEmisionEMI)
            ' E41 and E43 leave out all five internal fields, activity, seller, invoice number,
            ' order number and zone, so those two types get only the ten common keys.
            If PrefixNCFEm <> "E41" And PrefixNCFEm <> "E43" Then i_JObject.Add("actividadEconomica", actividadEconEmisor)
            If PrefixNCFEm <> "E41" And PrefixNCFEm <> "E43" Then i_JObject.Add("codigoVendedor", codigoVendedor)
            If PrefixNCFEm <> "E41" And PrefixNCFEm <> "E43" Then i_JObject.Add("numeroFacturaInterna", SoloNumeros(numFactIntern))
            If PrefixNCFEm <> "E41" And PrefixNCFEm <> "E43" Then i_JObject.Add("numeroPedidoInterno", SoloNumeros(PedidoInterno))
            If PrefixNCFEm <> "E41" And PrefixNCFEm <> "E43" Then i_JObject.Add("zonaVenta", zonaVentaEmi)
            ErrorNCF = ""

            MELNEREX_EmisorFE = i_JObject

        Catch ex As Exception
            ErrorNCF = "Error en MELNEREX_EmisorFE" & vbCrLf & ex.Message
            MELNEREX_EmisorFE = Nothing
        End Try


    End Function


    ''' <summary>
    ''' Builds the comprador section from the CLIE_ columns of invoice row 0. Text fields are cut to
    ''' fixed lengths, the send-mail flag is derived, and for some types the buyer RNC is dropped.
    ''' </summary>
    Function MELNEREX_ClienteFE(ByRef DT_FACT As DataTable) As JObject

        Dim i_JObject As New JObject
        Try

            Dim RNCCliente As String = DT_FACT(0)("CLIE_RNC").ToString
            Dim razonSCliente As String = DT_FACT(0)("CLIE_RZO").ToString
            Dim contactoCliente As String = DT_FACT(0)("CLIE_REP").ToString
            Dim correoCliente As String = DT_FACT(0)("CLIE_EMA").ToString
            ' The address is trimmed before it is cut to 100 characters, so leading spaces do not
            ' use up the limit. The phone number is cut to 12 and the order number to 20
            ' characters.
            Dim direccionCliente As String = Mid(Trim(DT_FACT(0)("CLIE_DIR").ToString), 1, 100)
            Dim telfCliente As String = Mid(DT_FACT(0)("CLIE_TLF").ToString, 1, 12)
            Dim fechEntrega As String = DT_FACT(0)("FechaENCF").ToString
            Dim numOrden As String = Mid(DT_FACT(0)("OrdenC").ToString, 1, 20)
            Dim codigoInterClie As String = DT_FACT(0)("Codigo").ToString
            Dim envioMail As String = DT_FACT(0)("EnvEmail").ToString
            Dim PrefixNCFclie As String = DT_FACT(0)("PrefixNCF").ToString
            Dim PrefixNCFMclie As String = DT_FACT(0)("PrefixNCFM").ToString
            Dim tipoCliente As String = DT_FACT(0)("CLIE_TCLI").ToString


            ' TOT_FACT must convert to Decimal. An empty value throws, and the Catch reports it.
            Dim montoTotal = Convert.ToDecimal(DT_FACT(0)("TOT_FACT").ToString)

            ' "0" always gives "NO". Any other flag gives "SI" only when an email exists. For
            ' example, flag "1" with an empty CLIE_EMA gives "NO".
            envioMail = If(envioMail = "0", "NO", If(correoCliente = "", "NO", "SI"))

            'Si es empresa y el monto total de la factura < 250 000 pesos el campo usuario se deja en blanco
            If (PrefixNCFclie = "E32" Or PrefixNCFMclie = "E32") And (montoTotal < 250000) Then RNCCliente = ""

            'Agregar objeto generado al objeto general.
            i_JObject.Add("rnc", RNCCliente)
            i_JObject.Add("razonSocial", razonSCliente)
            i_JObject.Add("contacto", contactoCliente)
            i_JObject.Add("correo", correoCliente)
            i_JObject.Add("direccion", direccionCliente)
            ' The country is a fixed literal and is not read from any column.
            i_JObject.Add("pais", "REPUBLICA DOMINICANA")
            ' fechaEntrega reuses the e-NCF issue date FechaENCF. E41 and E43 leave it out.
            If PrefixNCFclie <> "E41" And PrefixNCFclie <> "E43" Then i_JObject.Add("fechaEntrega", fechEntrega)
            ' numeroOrden passes through SoloNumeros after the 20-character cut, so the cut
            ' applies to the raw column text.
            i_JObject.Add("numeroOrden", SoloNumeros(numOrden))
            i_JObject.Add("codigoInterno", codigoInterClie)
            i_JObject.Add("envioMail", envioMail)

            ErrorNCF = ""
            ' For E43 the whole object is discarded after ErrorNCF is cleared. The caller sees
            ' success and writes comprador as null.
            If PrefixNCFclie = "E43" Then i_JObject = Nothing
            MELNEREX_ClienteFE = i_JObject

        Catch ex As Exception
            ErrorNCF = "Error en MELNEREX_ClienteFE" & vbCrLf & ex.Message
            MELNEREX_ClienteFE = Nothing
        End Try


    End Function

    ''' <summary>
    ''' Builds the totales section. The ITBIS, additional-tax, taxed, exempt and ITBIS-total keys
    ''' are skipped for E43. montoExento and montoTotal are written for every type, and the
    ''' retention totals only for E41. Amounts are sent as text with commas replaced by dots.
    ''' </summary>
    Function MELNEREX_TotalFacFE(ByRef DT_FACT As DataTable, DT_TAXE As DataTable) As JObject

        Dim i_JObject As New JObject
        Try

            ' Fletes, RetenIVA and RetenISR are also converted to Decimal below. An empty or
            ' non-numeric value in any of them throws, and the Catch reports it, even though the
            ' JSON uses the text forms.
            Dim Monto_Fletes = CDec(DT_FACT(0)("Fletes").ToString)
            Dim MontoGravadoTOTAL = Replace(DT_FACT(0)("TGravable").ToString, ",", ".")
            Dim MontoExento = Replace(DT_FACT(0)("TExento").ToString, ",", ".")
            Dim totalITBIS = Replace(DT_FACT(0)("MtoTax").ToString, ",", ".")
            Dim montoTotal = Replace(DT_FACT(0)("TOT_FACT").ToString, ",", ".")
            Dim MontoPAG = Replace(DT_FACT(0)("Monto").ToString, ",", ".")

            Dim RetenIVA As String = Replace(DT_FACT(0)("RetenIVA").ToString, ",", ".")
            Dim RetenISR As String = Replace(DT_FACT(0)("RetenISR").ToString, ",", ".")


            'Factura del Grupo directo
            Dim PrefixNCFclie As String = DT_FACT(0)("PrefixNCF").ToString
            ' Here the modified prefix is cut from NumeroNCFM. MELNEREX_ClienteFE and MELNEREX_ItemsFacFE
            ' read a PrefixNCFM column instead. The E32 and E44 rules only agree if both sources
            ' hold the same prefix.
            Dim PrefixNCFMclie As String = Mid(DT_FACT(0)("NumeroNCFM").ToString, 1, 3)
            Dim ItbisRetenido As Decimal = Convert.ToDecimal(DT_FACT(0)("RetenIVA").ToString)
            Dim IsrRetencion As Decimal = Convert.ToDecimal(DT_FACT(0)("RetenISR").ToString)


            'Si es bienes el objeto se genera completito
            If PrefixNCFclie <> "E43" Then


                'Valores vacios
                If Not DT_TAXE Is Nothing Then
                    ' Each tax row adds keys straight to the totals object. A second row with the
                    ' same ITBIS_NCF value would try to add the same key again, so JObject.Add
                    ' would throw and the Catch would report it.
                    If DT_TAXE.Rows.Count > 0 Then

                        Dim ImpuestosJ As New JObject

                        For Each oTAXE As DataRow In DT_TAXE.Rows

                            Dim MontoGravado = Replace(oTAXE("TGravable").ToString, ",", ".")
                            Dim TotalImpu = Replace(oTAXE("Monto").ToString, ",", ".")
                            Dim TIPOITBIS = oTAXE("ITBIS_NCF").ToString
                            Dim MTOITBIS = oTAXE("MTOIT_NCF").ToString
                            Dim COD_TAX = oTAXE("CodTaxs").ToString

                            ' ITBIS1 to ITBIS3 each produce a rate, a taxed base and a tax amount
                            ' taken from that row. A row whose ITBIS_NCF matches none of the four
                            ' values listed adds nothing.
                            If TIPOITBIS = "ITBIS1" Then
                                i_JObject.Add("itbiS1", MTOITBIS)
                                i_JObject.Add("montoGravadoI1", MontoGravado)
                                i_JObject.Add("totalITBIS1", TotalImpu)
                            End If

                            If TIPOITBIS = "ITBIS2" Then
                                i_JObject.Add("itbiS2", MTOITBIS)
                                i_JObject.Add("montoGravadoI2", MontoGravado)
                                i_JObject.Add("totalITBIS2", TotalImpu)
                            End If

                            If TIPOITBIS = "ITBIS3" Then
                                i_JObject.Add("itbiS3", MTOITBIS)
                                i_JObject.Add("montoGravadoI3", MontoGravado)
                                i_JObject.Add("totalITBIS3", TotalImpu)
                            End If


                            ' ImpuestosJ is created once, before the loop. A second OTROIM row
                            ' would therefore add duplicate keys to it and throw. With one OTROIM
                            ' row the tax is written both as montoImpuestoAdicional and as a
                            ' one-element impuestosAdicionales array.
                            If TIPOITBIS = "OTROIM" Then
                                ImpuestosJ.Add("TipoImpuesto", COD_TAX)

                                ImpuestosJ.Add("TasaImpuestoAdicional", MTOITBIS)

                                ImpuestosJ.Add("OtrosImpuestosAdicionales", TotalImpu)
                                i_JObject.Add("montoImpuestoAdicional", TotalImpu)
                                i_JObject.Add("impuestosAdicionales", New JArray From {ImpuestosJ})
                            End If


                        Next

                    End If
                End If


                'Esto es cuando el documento es de tipo E44
                If PrefixNCFclie = "E44" Or PrefixNCFMclie = "E44" Then
                    ' For E44, or an E44 modified document, the whole invoice total is reported as
                    ' exempt. For example, TOT_FACT "1180,00" gives montoExento "1180.00" whatever
                    ' TExento holds.
                    MontoExento = montoTotal
                End If

                'Esto es cuando el documento es de tipo E44
                If PrefixNCFclie = "E44" Or PrefixNCFMclie = "E44" Then MontoGravadoTOTAL = Nothing
                If PrefixNCFclie = "E44" Or PrefixNCFMclie = "E44" Then totalITBIS = Nothing


                'Agregar objeto generado al objeto general.
                i_JObject.Add("montoGravadoTotal", MontoGravadoTOTAL)
                i_JObject.Add("totalITBIS", totalITBIS)

            End If

            ' These two keys are added after the E43 check, so an E43 totals object has exactly
            ' montoExento and montoTotal.
            i_JObject.Add("montoExento", MontoExento)
            i_JObject.Add("montoTotal", montoTotal)

            'Esto es cuando es tipo E41
            If PrefixNCFclie = "E41" Then
                ' Retention totals are sent only for E41 and come straight from the invoice row.
                ' They should match the per-line Retencion amounts built in MELNEREX_ItemsFacFE.
                i_JObject.Add("TotalITBISRetenido", RetenIVA)
                i_JObject.Add("TotalISRRetencion", RetenISR)
            End If


            ErrorNCF = ""
            'Agregar objeto generado al objeto general.
            MELNEREX_TotalFacFE = i_JObject

        Catch ex As Exception
            ErrorNCF = "Error en MELNEREX_TotalFacFE" & vbCrLf & ex.Message
            MELNEREX_TotalFacFE = Nothing
        End Try


    End Function


    ''' <summary>
    ''' Builds one detallesItems entry per row of DT_IFACT. Each row carries its own PrefixNCF and
    ''' PrefixNCFM columns, so the type rules are applied line by line. A Nothing or empty table
    ''' gives an empty array.
    ''' </summary>
    Function MELNEREX_ItemsFacFE(ByRef DT_IFACT As DataTable) As JArray

        Dim i_jarr As New JArray

        Try

            If Not DT_IFACT Is Nothing Then
                If DT_IFACT.Rows.Count > 0 Then

                    For Each oRowITEMFACT As DataRow In DT_IFACT.Rows

                        Dim ItemsJObject As New JObject
                        Dim RetencionJ As New JObject

                        ' Fletes and both retention columns must convert to Decimal on every line.
                        ' One bad value fails the whole item array through the Catch.
                        Dim monto_Fletes = Convert.ToDecimal(oRowITEMFACT("Fletes").ToString)
                        Dim MontoRetenIVA As Decimal = Convert.ToDecimal(oRowITEMFACT("RetenIVA").ToString)
                        Dim MontoRetenISR As Decimal = Convert.ToDecimal(oRowITEMFACT("RetenISR").ToString)

                        'Valores que necesitamos
                        Dim nroLine As String = oRowITEMFACT("NroLinea").ToString
                        Dim codigoItem As String = oRowITEMFACT("CodItem").ToString
                        Dim INDIC_NCF As String = oRowITEMFACT("INDIC_NCF").ToString
                        ' The description is cut to its first 80 characters, and the remaining
                        ' text is dropped.
                        Dim DescripItem As String = Mid(oRowITEMFACT("Descrip1").ToString, 1, 80)
                        Dim EsServ As String = oRowITEMFACT("EsServ").ToString
                        Dim cantidadItem As String = Replace(oRowITEMFACT("Cantidad").ToString, ",", ".")
                        Dim PrecioItem As String = Replace(oRowITEMFACT("Precio").ToString, ",", ".")
                        Dim montoItemC As String = Replace(oRowITEMFACT("TotalItem").ToString, ",", ".")
                        Dim RetenIVA As String = Replace(oRowITEMFACT("RetenIVA").ToString, ",", ".")
                        Dim RetenISR As String = Replace(oRowITEMFACT("RetenISR").ToString, ",", ".")


                        'Factura del Grupo directo
                        Dim PrefixNCFclie As String = oRowITEMFACT("PrefixNCF").ToString
                        Dim PrefixNCFMclie As String = oRowITEMFACT("PrefixNCFM").ToString
                        ' CodOtrI is the additional-tax code for this line. It is only used when
                        ' the line also has Fletes above zero.
                        Dim CodOtrI As String = oRowITEMFACT("CodOtrI").ToString


                        'Si es bienes el objeto se genera completito
                        If PrefixNCFclie = "E43" Or PrefixNCFclie = "E44" Or PrefixNCFMclie = "E44" Then INDIC_NCF = "4"

                        'Creando el objeto json para armar la factura
                        Dim CodigosJobject As New JObject
                        ' Each line gets a single code entry of type INTERNO that carries the item
                        ' code.
                        CodigosJobject.Add("tipo", "INTERNO")
                        CodigosJobject.Add("codigo", codigoItem)

                        ItemsJObject.Add("numeroLinea", nroLine)
                        ItemsJObject.Add("tablaCodigos", New JArray From {CodigosJobject})
                        ' This is the row's INDIC_NCF, except for E43, E44 or an E44 modified
                        ' document, where it was overwritten with "4" just above.
                        ItemsJObject.Add("indicadorFacturacion", INDIC_NCF)
                        ItemsJObject.Add("nombre", DescripItem)
                        ItemsJObject.Add("indicadorBienoServicio", EsServ)
                        ItemsJObject.Add("cantidad", cantidadItem)
                        ' Every line is sent with the same fixed unit code whatever the item is.
                        ' Quantity, price and amount keep the dot-for-comma text form.
                        ItemsJObject.Add("unidadMedida", "43")
                        ItemsJObject.Add("precioUnitario", PrecioItem)
                        ItemsJObject.Add("Monto", montoItemC)


                        'Esto es cuando el documento es de tipo E41
                        If PrefixNCFclie = "E41" Then

                            ' For E41 each line gets a Retencion object with the agent flag "1"
                            ' and that line's ITBIS and ISR retention text.
                            RetencionJ.Add("IndicadorAgente", "1")
                            RetencionJ.Add("MontoITBIS", RetenIVA)
                            RetencionJ.Add("MontoISR", RetenISR)
                            ItemsJObject.Add("Retencion", RetencionJ)

                        End If

                        'Si la linea del item tiene fletes > 0 y se ha configurado un impuesto adicional lo pongo
                        If monto_Fletes > 0 And (CodOtrI <> "") Then
                            ' Only the tax type is sent for the line, without an amount. Lines
                            ' with no Fletes or no CodOtrI get no tablaImpuestoAdicional key.
                            Dim OTROImpuestosJ As New JObject
                            OTROImpuestosJ.Add("TipoImpuesto", CodOtrI)
                            ItemsJObject.Add("tablaImpuestoAdicional", New JArray From {OTROImpuestosJ})
                        End If

                        'Agregando los objetos generados a sus respectivos objetos.
                        i_jarr.Add(ItemsJObject)
                    Next

                End If
            End If


            ErrorNCF = ""
            Return i_jarr

        Catch ex As Exception
            ErrorNCF = "Error en MELNEREX_ItemsFacFE" & vbCrLf & ex.Message
            Return Nothing
        End Try

    End Function


    ''' <summary>
    ''' The assemblers pass the tax table here, so each tax row is checked for a discount. A row
    ''' becomes a "D" adjustment of type "$" when Descto is above zero and INDIC_NCF is not "99".
    ''' For example, Descto "25,00" with INDIC_NCF "1" gives Monto "25.00"; Descto 0 is skipped.
    ''' </summary>
    Function MELNEREX_DesctosFE(ByRef DT_TAXES As DataTable) As JArray


        Dim i_jarr As New JArray


        Try

            If Not DT_TAXES Is Nothing Then
                If DT_TAXES.Rows.Count > 0 Then

                    For Each oRowRECARGOITBIS As DataRow In DT_TAXES.Rows

                        Dim RecDesItbisJO As New JObject


                        Dim NumLinea As String = oRowRECARGOITBIS("NroLinea").ToString
                        Dim Descto_Valor As String = Replace(oRowRECARGOITBIS("Descto").ToString, ",", ".")
                        Dim INDIC_NCF As String = oRowRECARGOITBIS("INDIC_NCF").ToString
                        Dim ITBIS_NCF As String = oRowRECARGOITBIS("ITBIS_NCF").ToString
                        ' Descto is read twice: as text for the JSON and as a Decimal for the
                        ' test. An empty Descto throws here, and the Catch reports it.
                        Dim Monto_Descto = CDec(oRowRECARGOITBIS("Descto").ToString)

                        If Monto_Descto > 0 And INDIC_NCF <> "99" Then
                            RecDesItbisJO.Add("NumeroLinea", NumLinea)
                            RecDesItbisJO.Add("TipoAjuste", "D")
                            ' Descripcion reuses the ITBIS_NCF label of the tax row rather than
                            ' any description column.
                            RecDesItbisJO.Add("Descripcion", ITBIS_NCF)
                            RecDesItbisJO.Add("TipoValor", "$")
                            RecDesItbisJO.Add("Monto", Descto_Valor)
                            RecDesItbisJO.Add("IndicadorFacturacion", INDIC_NCF)
                            i_jarr.Add(RecDesItbisJO)

                        End If


                    Next

                End If
            End If

            ErrorNCF = ""
            Return i_jarr

        Catch ex As Exception
            ErrorNCF = "Error en MELNEREX_DesctosFE" & vbCrLf & ex.Message
            Return Nothing
        End Try


    End Function

    ''' <summary>
    ''' Builds informacionReferencia, which points to the modified document. It is filled only for
    ''' E33 or E34 rows with a non-empty NumeroNCFM; every other row returns Nothing with ErrorNCF
    ''' cleared, so the reference is written as null.
    ''' </summary>
    Function MELNEREX_NCFNotaCredFE(ByRef DT_FACT As DataTable) As JObject

        Dim i_JObject As New JObject
        Try


            Dim NumeroNCFori As String = DT_FACT(0)("NumeroNCF").ToString
            Dim NumeroNCFMd As String = DT_FACT(0)("NumeroNCFM").ToString
            Dim FechaNCFM As String = DT_FACT(0)("FechaNCFM").ToString
            Dim PrefixNCFclie As String = DT_FACT(0)("PrefixNCF").ToString


            If (PrefixNCFclie = "E33" Or PrefixNCFclie = "E34") And (NumeroNCFMd <> "") Then

                i_JObject.Add("NCFModificado", NumeroNCFMd)
                i_JObject.Add("FechaNCFModificado", FechaNCFM)
                ' The modification code is the same fixed "3" for both E33 and E34. Only
                ' RazonModificacion tells them apart.
                i_JObject.Add("CodigoModificacion", "3")
                ' E33 is labeled "Nota de Debito". The only other value reaching here is E34,
                ' which becomes "Nota de Credito".
                i_JObject.Add("RazonModificacion", If(PrefixNCFclie = "E33", "Nota de Debito", "Nota de Credito"))

            Else : i_JObject = Nothing

            End If

            ErrorNCF = ""
            MELNEREX_NCFNotaCredFE = i_JObject

        Catch ex As Exception
            ErrorNCF = "Error en MELNEREX_NCFNotaCredFE" & vbCrLf & ex.Message
            MELNEREX_NCFNotaCredFE = Nothing
        End Try


    End Function

    ''' <summary>
    ''' Gathers up to ten trimmed footer notes in column order and leaves out blank ones. Campo
    ''' keeps the source column name, so with Notas1 "A", Notas2 "" and Notas3 "B" the array has two
    ''' entries, Notas1 and Notas3, with no renumbering.
    ''' </summary>
    Function MELNEREX_ObservacFE(ByRef DT_FACT As DataTable) As JArray

        Dim i_jarr As New JArray

        Try


            ' Trim runs before the emptiness test, so a note made only of spaces is treated as
            ' blank.
            Dim Notas1 As String = Trim(DT_FACT(0)("Notas1").ToString)
            Dim Notas2 As String = Trim(DT_FACT(0)("Notas2").ToString)
            Dim Notas3 As String = Trim(DT_FACT(0)("Notas3").ToString)
            Dim Notas4 As String = Trim(DT_FACT(0)("Notas4").ToString)
            Dim Notas5 As String = Trim(DT_FACT(0)("Notas5").ToString)
            Dim Notas6 As String = Trim(DT_FACT(0)("Notas6").ToString)
            Dim Notas7 As String = Trim(DT_FACT(0)("Notas7").ToString)
            Dim Notas8 As String = Trim(DT_FACT(0)("Notas8").ToString)
            Dim Notas9 As String = Trim(DT_FACT(0)("Notas9").ToString)
            Dim Notas10 As String = Trim(DT_FACT(0)("Notas10").ToString)


            Dim Notas1Jo As New JObject
            Notas1Jo.Add("Campo", "Notas1")
            Notas1Jo.Add("Valor", Notas1)

            Dim Notas2Jo As New JObject
            Notas2Jo.Add("Campo", "Notas2")
            Notas2Jo.Add("Valor", Notas2)

            Dim Notas3Jo As New JObject
            Notas3Jo.Add("Campo", "Notas3")
            Notas3Jo.Add("Valor", Notas3)

            Dim Notas4Jo As New JObject
            Notas4Jo.Add("Campo", "Notas4")
            Notas4Jo.Add("Valor", Notas4)

            Dim Notas5Jo As New JObject
            Notas5Jo.Add("Campo", "Notas5")
            Notas5Jo.Add("Valor", Notas5)


            Dim Notas6Jo As New JObject
            Notas6Jo.Add("Campo", "Notas6")
            Notas6Jo.Add("Valor", Notas6)


            Dim Notas7Jo As New JObject
            Notas7Jo.Add("Campo", "Notas7")
            Notas7Jo.Add("Valor", Notas7)


            Dim Notas8Jo As New JObject
            Notas8Jo.Add("Campo", "Notas8")
            Notas8Jo.Add("Valor", Notas8)

            Dim Notas9Jo As New JObject
            Notas9Jo.Add("Campo", "Notas9")
            Notas9Jo.Add("Valor", Notas9)

            Dim Notas10Jo As New JObject
            Notas10Jo.Add("Campo", "Notas10")
            Notas10Jo.Add("Valor", Notas10)


            ' The ten objects are all built first, and these tests then decide which ones go into
            ' the array.
            If Notas1 <> "" Then i_jarr.Add(Notas1Jo)
            If Notas2 <> "" Then i_jarr.Add(Notas2Jo)
            If Notas3 <> "" Then i_jarr.Add(Notas3Jo)
            If Notas4 <> "" Then i_jarr.Add(Notas4Jo)
            If Notas5 <> "" Then i_jarr.Add(Notas5Jo)
            If Notas6 <> "" Then i_jarr.Add(Notas6Jo)
            If Notas7 <> "" Then i_jarr.Add(Notas7Jo)
            If Notas8 <> "" Then i_jarr.Add(Notas8Jo)
            If Notas9 <> "" Then i_jarr.Add(Notas9Jo)
            If Notas10 <> "" Then i_jarr.Add(Notas10Jo)


            ErrorNCF = ""
            Return i_jarr

        Catch ex As Exception
            ErrorNCF = "Error en MELNEREX_ObservacFE" & vbCrLf & ex.Message
            Return Nothing
        End Try

    End Function


    'CON EL OBJETO YA ARMADO HACER PETICION SOURCE, GET Y POST
    Function VerJsonFactura(ByRef DT_Factura As DataTable, DT_FormasPag As DataTable, DT_ConfMELNEREX As DataTable, DT_Taxes As DataTable, DT_Items As DataTable, RichTextBox As System.Windows.Forms.RichTextBox) As String
        ' Builds the invoice request and logs it in full to the RichTextBox, which makes it the
        ' preview path. It returns "" on success, on a missing or empty table, and on a non-E
        ' invoice, which is only logged. A builder failure is shown in a MessageBox and its text
        ' is returned.
        Dim ErrMsg As String = ""
        Json_Fact_eCF = ""
        Try

            If Not DT_Factura Is Nothing Then
                If DT_Factura.Rows.Count > 0 Then

                    'Verificando que sea e-Comprobante
                    If Mid(DT_Factura(0)("NumeroNCF").ToString, 1, 1) = "E" Then

                        'Inicio Obteniendo el objeto JSON listo
                        Dim jsonInfoObjectMELNEREX As New JObject
                        Dim jsonDetalleItemsObjectMELNEREX As New JArray
                        Dim jsonObservacionesObjectMELNEREX As New JArray
                        Dim jsonDescuentosORecargoMELNEREX As New JArray

                        Dim jsonEncabezadoFE As New JObject
                        Dim jsonComprobanteFE As New JObject
                        Dim jsonIdentificacionFE As New JObject
                        Dim jsonEmisorFE As New JObject
                        Dim jsonCompradorFE As New JObject
                        Dim jsonTotalesFE As New JObject
                        Dim jsonNCFModFE As New JObject

                        'Rutina que arma el objeto JSON de identificacion de Documento=========================================================================
                        jsonIdentificacionFE = MELNEREX_EncabFac(DT_Factura, DT_FormasPag)
                        ' Each check turns the message left by a builder into an exception. This
                        ' stops the chain at the first failed section and sends control to the
                        ' Catch.
                        If ErrorNCF <> "" Then Throw New System.ArgumentException(ErrorNCF)
                        'Inico Armando el objeto del Emisor=========================================================================
                        jsonEmisorFE = MELNEREX_EmisorFE(DT_ConfMELNEREX, DT_Factura)

                        If ErrorNCF <> "" Then Throw New System.ArgumentException(ErrorNCF)
                        'Fin Armando el objeto del Emisor=========================================================================
                        'Rutina que arma el objeto JSON del comprador===============================================================================
                        jsonCompradorFE = MELNEREX_ClienteFE(DT_Factura)
                        If ErrorNCF <> "" Then Throw New System.ArgumentException(ErrorNCF)
                        ''================================-----------------------------------===
                        ''Rutina que arma el objeto JSON-Totales Factura=============================================================================
                        jsonTotalesFE = MELNEREX_TotalFacFE(DT_Factura, DT_Taxes)
                        If ErrorNCF <> "" Then Throw New System.ArgumentException(ErrorNCF)
                        ''================================-----------------------------------===
                        ''Rutina que arma el objeto JSON el detalle de la factura===============================================================================
                        jsonDetalleItemsObjectMELNEREX = MELNEREX_ItemsFacFE(DT_Items)
                        If ErrorNCF <> "" Then Throw New System.ArgumentException(ErrorNCF)
                        ''================================-----------------------------------===
                        ''Rutina que arma el objeto JSON de Observaciones y Notas del pie de la factura===============================================================================
                        jsonObservacionesObjectMELNEREX = MELNEREX_ObservacFE(DT_Factura)
                        If ErrorNCF <> "" Then Throw New System.ArgumentException(ErrorNCF)
                        ''================================-----------------------------------===
                        ''Rutina que arma el objeto JSON de descuento Fletes al final de la factura si los tiene===============================================================================
                        jsonDescuentosORecargoMELNEREX = MELNEREX_DesctosFE(DT_Taxes)
                        If ErrorNCF <> "" Then Throw New System.ArgumentException(ErrorNCF)
                        ''================================-----------------------------------===

                        'Rutina Informacion de Referencia, si es nota de Credito debe apuntar a la factura madre
                        jsonNCFModFE = MELNEREX_NCFNotaCredFE(DT_Factura)
                        If ErrorNCF <> "" Then Throw New System.ArgumentException(ErrorNCF)
                        ''================================-----------------------------------===
                        'Rutina que arma el objeto JSON de todos los objetos anteriores juntos============================================================================
                        jsonComprobanteFE.Add("identificacionDocumento", jsonIdentificacionFE)
                        jsonComprobanteFE.Add("emisor", jsonEmisorFE)
                        jsonComprobanteFE.Add("comprador", jsonCompradorFE)
                        jsonComprobanteFE.Add("totales", jsonTotalesFE)

                        ' The four header objects sit under encabezado. Items, discounts,
                        ' observations and reference are siblings beside it, and any builder that
                        ' returned Nothing is written there as null.
                        jsonEncabezadoFE.Add("encabezado", jsonComprobanteFE)
                        jsonEncabezadoFE.Add("detallesItems", jsonDetalleItemsObjectMELNEREX)
                        jsonEncabezadoFE.Add("descuentosORecargos", jsonDescuentosORecargoMELNEREX)
                        jsonEncabezadoFE.Add("observaciones", jsonObservacionesObjectMELNEREX)
                        jsonEncabezadoFE.Add("informacionReferencia", jsonNCFModFE)

                        'Objeto que luego se envia al servidor
                        jsonInfoObjectMELNEREX.Add("Token", MELNEREX_JSON.MELNEREX_AUT_TOKN)
                        ' The token is read from MELNEREX_JSON at build time, so the request
                        ' embeds whatever value that field holds right now.
                        jsonInfoObjectMELNEREX.Add("documentoElectronico", jsonEncabezadoFE)
                        'Out del Objeto Armado para enviar
                        Json_Fact_eCF = jsonInfoObjectMELNEREX.ToString

                        'FIN Obteniendo el objeto JSON listo


                        ErrMsg = "******************* Request FACTURA *******************" & vbCrLf & jsonInfoObjectMELNEREX.ToString
                        ' The full request text goes to LogStatusSync together with the
                        ' RichTextBox it was given.
                        LogStatusSync(ErrMsg, RichTextBox)

                    Else
                        ' A non-E invoice is reported as a log entry rather than an error, and the
                        ' function still returns "".
                        ErrMsg = "******************* FACTURA NO VALIDA e-NCF *******************" & vbCrLf & "Esta factura no es un comprobante electronico ! ! !"
                        LogStatusSync(ErrMsg, RichTextBox)
                    End If

                End If
            End If

            Return ""

        Catch ex As Exception

            ErrMsg = "Error al Mostrar SAFACT" & vbCrLf & ex.Message

            ' A failure is shown in a modal MessageBox and also returned as text with the SAFACT
            ' prefix.
            MessageBox.Show(ex.Message, "Error al Mostrar SAFACT", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Return ErrMsg
        End Try

    End Function


    'CON EL OBJETO YA ARMADO HACER PETICION SOURCE, GET 
    Function ArmarJsonFactura(ByRef DT_Factura As DataTable, ByVal DT_FormasPag As DataTable, DT_ConfMELNEREX As DataTable, DT_Taxes As DataTable, DT_Items As DataTable, RichTextBox As System.Windows.Forms.RichTextBox) As String
        ' Builds the same request as VerJsonFactura, but without UI: success logs only the NCF
        ' number, and any failure, including a non-E invoice, comes back as the returned text. It
        ' clears ErrorNCF on entry so the result reflects only this call.
        Dim ErrMsg As String = ""
        ErrorNCF = ""
        Json_Fact_eCF = ""

        Try

            If Not DT_Factura Is Nothing Then
                If DT_Factura.Rows.Count > 0 Then

                    'Validando la secuencia de la factura antes de iniciar 
                    NumeroNCF = DT_Factura(0)("NumeroNCF").ToString
                    'La factura original siempre debe empezar por E
                    'Validamos que sea una factura de e-Comprobante
                    If Mid(DT_Factura(0)("NumeroNCF").ToString, 1, 1) = "E" Then

                        'Inicio Obteniendo el objeto JSON listo
                        Dim jsonInfoObjectMELNEREX As New JObject
                        Dim jsonDetalleItemsObjectMELNEREX As New JArray
                        Dim jsonObservacionesObjectMELNEREX As New JArray
                        Dim jsonDescuentosORecargoMELNEREX As New JArray

                        Dim jsonEncabezadoFE As New JObject
                        Dim jsonComprobanteFE As New JObject
                        Dim jsonIdentificacionFE As New JObject
                        Dim jsonEmisorFE As New JObject
                        Dim jsonCompradorFE As New JObject
                        Dim jsonTotalesFE As New JObject
                        Dim jsonNCFModFE As New JObject


                        'Rutina que arma el objeto JSON de identificacion de Documento=========================================================================
                        jsonIdentificacionFE = MELNEREX_EncabFac(DT_Factura, DT_FormasPag)
                        If ErrorNCF <> "" Then Throw New System.ArgumentException(ErrorNCF)
                        'Inico Armando el objeto del Emisor=========================================================================
                        jsonEmisorFE = MELNEREX_EmisorFE(DT_ConfMELNEREX, DT_Factura)
                        If ErrorNCF <> "" Then Throw New System.ArgumentException(ErrorNCF)
                        'Fin Armando el objeto del Emisor=========================================================================
                        'Rutina que arma el objeto JSON del comprador===============================================================================
                        jsonCompradorFE = MELNEREX_ClienteFE(DT_Factura)
                        If ErrorNCF <> "" Then Throw New System.ArgumentException(ErrorNCF)
                        ''================================-----------------------------------===
                        ''Rutina que arma el objeto JSON-Totales Factura=============================================================================
                        jsonTotalesFE = MELNEREX_TotalFacFE(DT_Factura, DT_Taxes)
                        If ErrorNCF <> "" Then Throw New System.ArgumentException(ErrorNCF)
                        ''================================-----------------------------------===
                        ''Rutina que arma el objeto JSON el detalle de la factura===============================================================================
                        jsonDetalleItemsObjectMELNEREX = MELNEREX_ItemsFacFE(DT_Items)
                        If ErrorNCF <> "" Then Throw New System.ArgumentException(ErrorNCF)

                        ''================================-----------------------------------===
                        ''Rutina que arma el objeto JSON de Observaciones y Notas del pie de la factura===============================================================================
                        jsonObservacionesObjectMELNEREX = MELNEREX_ObservacFE(DT_Factura)
                        If ErrorNCF <> "" Then Throw New System.ArgumentException(ErrorNCF)
                        ''================================-----------------------------------===
                        ''Rutina que arma el objeto JSON de descuento Fletes al final de la factura si los tiene===============================================================================
                        jsonDescuentosORecargoMELNEREX = MELNEREX_DesctosFE(DT_Taxes)
                        If ErrorNCF <> "" Then Throw New System.ArgumentException(ErrorNCF)
                        ''================================-----------------------------------===

                        'Rutina Informacion de Referencia, si es nota de Credito debe apuntar a la factura madre
                        jsonNCFModFE = MELNEREX_NCFNotaCredFE(DT_Factura)
                        If ErrorNCF <> "" Then Throw New System.ArgumentException(ErrorNCF)
                        ''================================-----------------------------------===
                        'Rutina que arma el objeto JSON de todos los objetos anteriores juntos============================================================================
                        jsonComprobanteFE.Add("identificacionDocumento", jsonIdentificacionFE)
                        jsonComprobanteFE.Add("emisor", jsonEmisorFE)
                        jsonComprobanteFE.Add("comprador", jsonCompradorFE)
                        jsonComprobanteFE.Add("totales", jsonTotalesFE)

                        jsonEncabezadoFE.Add("encabezado", jsonComprobanteFE)
                        jsonEncabezadoFE.Add("detallesItems", jsonDetalleItemsObjectMELNEREX)
                        jsonEncabezadoFE.Add("descuentosORecargos", jsonDescuentosORecargoMELNEREX)
                        jsonEncabezadoFE.Add("observaciones", jsonObservacionesObjectMELNEREX)
                        jsonEncabezadoFE.Add("informacionReferencia", jsonNCFModFE)

                        'Objeto que luego se envia al servidor
                        jsonInfoObjectMELNEREX.Add("Token", MELNEREX_JSON.MELNEREX_AUT_TOKN)
                        jsonInfoObjectMELNEREX.Add("documentoElectronico", jsonEncabezadoFE)
                        'Out del Objeto Armado para enviar
                        Json_Fact_eCF = jsonInfoObjectMELNEREX.ToString
                        'FIN Obteniendo el objeto JSON listo

                        'ESTOS SON DATOS PARA MI VALIDAR
                        ErrMsg = "******* Json Armado " & NumeroNCF & " *******"
                        LogStatusSync("---------------------------------------------------------------" & vbCrLf & ErrMsg, RichTextBox)

                    Else
                        ErrorNCF = "******* FACTURA NO VALIDA e-NCF *******" & vbCrLf & "Esta factura no es un comprobante electronico ! ! !"
                        ' The test is always true right after the assignment. The throw sends the
                        ' non-E case to the Catch, which wraps it in the same SAFACT prefix as
                        ' builder errors.
                        If ErrorNCF <> "" Then Throw New System.ArgumentException(ErrorNCF)
                    End If

                End If
            End If

            Return ""

        Catch ex As Exception

            ' The returned text is also left in ErrorNCF, so code inside this module can read the
            ' last failure.
            ErrorNCF = "Error al Mostrar SAFACT" & vbCrLf & ex.Message

            Return ErrorNCF
        End Try

    End Function


    'Anulacion de Documento eCF
    Function MELNEREX_Anulacion(ByRef TokenMELNEREX_F As String, Rnc_MELNEREX As String, NumeroENCF_D_F As String, NumeroENCF_H_F As String, TipoNCF_F As String, RichTextBox As System.Windows.Forms.RichTextBox) As String

        ' Builds a cancellation request for one e-NCF type covering the range NCFDesde to
        ' NCFHasta, then logs it to the RichTextBox. Cantidad is the fixed "01" in both the header
        ' and the single detail line, whatever range is given.
        Dim ErrMsg As String = ""
        Json_Anul_eCF = ""

        Try

            'Inicio Obteniendo el objeto JSON listo
            Dim jsonInfoObjectMELNEREX_AN As New JObject
            Dim jsonAnulacionObjectMELNEREX_AN As New JObject
            Dim jsonEncabezadoObjectMELNEREX_AN As New JObject
            Dim jsonDetalleAnulacionObjectMELNEREX_AN As New JArray
            Dim jsonItemsObjectMELNEREX_AN As New JObject
            'PASO OBJETO ENCABEZADO

            jsonEncabezadoObjectMELNEREX_AN.Add("RNC", Rnc_MELNEREX)
            jsonEncabezadoObjectMELNEREX_AN.Add("Cantidad", "01")
            ' The timestamp comes from the local clock at build time, formatted day-month-year
            ' with a 24-hour time.
            jsonEncabezadoObjectMELNEREX_AN.Add("FechaHoraAnulacioneNCF", Format(Now, "dd-MM-yyyy HH:mm:ss"))


            'PASO OBJETO ITEMS LISTA SERIES A ANULAR
            jsonItemsObjectMELNEREX_AN.Add("NumeroLinea", "1")
            jsonItemsObjectMELNEREX_AN.Add("TipoDocumento", TipoNCF_F)
            ' The range is sent as a single-element array of one from/to pair.
            jsonItemsObjectMELNEREX_AN.Add("TablaSecuenciasAnuladas", New JArray From {New JObject From {
                                  {"NCFDesde", NumeroENCF_D_F},
                                  {"NCFHasta", NumeroENCF_H_F}}})
            jsonItemsObjectMELNEREX_AN.Add("Cantidad", "01")
            'AGREGANDO OBJETOS AL JSONARRAY
            jsonDetalleAnulacionObjectMELNEREX_AN.Add(jsonItemsObjectMELNEREX_AN)

            'PASO OBJETOS DE LISTA JARREGLO A ARMADO DE JOBJECT GENERAL
            jsonAnulacionObjectMELNEREX_AN.Add("Encabezado", jsonEncabezadoObjectMELNEREX_AN)
            jsonAnulacionObjectMELNEREX_AN.Add("DetallesAnulacion", jsonDetalleAnulacionObjectMELNEREX_AN)

            'Objeto que luego se envia al servidor
            jsonInfoObjectMELNEREX_AN.Add("Token", TokenMELNEREX_F)
            jsonInfoObjectMELNEREX_AN.Add("Anulacion", jsonAnulacionObjectMELNEREX_AN)

            Json_Anul_eCF = jsonInfoObjectMELNEREX_AN.ToString
            'FIN Obteniendo el objeto JSON listo

            'Datos para validacion
            ErrMsg = "******************* Request ANULACION *******************" & vbCrLf & jsonInfoObjectMELNEREX_AN.ToString
            LogStatusSync(ErrMsg, RichTextBox)

            ErrorNCF = ""

            ' Success returns "". On failure the Catch leaves the message in ErrorNCF and returns
            ' Nothing instead of text.
            Return ""

        Catch ex As Exception
            ErrorNCF = "Error Anulando Documento . . . " & vbCrLf & ex.Message
            MELNEREX_Anulacion = Nothing
        End Try


    End Function
    'Anulacion de Documento eCF
    ''----------------------------------------------------------------NUEVO 30112023
    Function MELNEREX_ArmarJsonAnular(ByRef TokenMELNEREX_F As String, Rnc_MELNEREX As String, NumeroENCF_D_F As String, NumeroENCF_H_F As String, TipoNCF_F As String) As String


        ' Builds the same cancellation JSON as MELNEREX_Anulacion but logs nothing. Keep both builders
        ' in step when the format changes.
        Json_Anul_eCF = ""

        Try

            'Inicio Obteniendo el objeto JSON listo
            Dim jsonInfoObjectMELNEREX_AN As New JObject
            Dim jsonAnulacionObjectMELNEREX_AN As New JObject
            Dim jsonEncabezadoObjectMELNEREX_AN As New JObject
            Dim jsonDetalleAnulacionObjectMELNEREX_AN As New JArray
            Dim jsonItemsObjectMELNEREX_AN As New JObject
            'PASO OBJETO ENCABEZADO

            jsonEncabezadoObjectMELNEREX_AN.Add("RNC", Rnc_MELNEREX)
            jsonEncabezadoObjectMELNEREX_AN.Add("Cantidad", "01")
            ' As in MELNEREX_Anulacion, the timestamp is taken from the local clock at the moment
            ' the JSON is built.
            jsonEncabezadoObjectMELNEREX_AN.Add("FechaHoraAnulacioneNCF", Format(Now, "dd-MM-yyyy HH:mm:ss"))


            'PASO OBJETO ITEMS LISTA SERIES A ANULAR
            jsonItemsObjectMELNEREX_AN.Add("NumeroLinea", "1")
            jsonItemsObjectMELNEREX_AN.Add("TipoDocumento", TipoNCF_F)
            jsonItemsObjectMELNEREX_AN.Add("TablaSecuenciasAnuladas", New JArray From {New JObject From {
                                  {"NCFDesde", NumeroENCF_D_F},
                                  {"NCFHasta", NumeroENCF_H_F}}})
            jsonItemsObjectMELNEREX_AN.Add("Cantidad", "01")
            'AGREGANDO OBJETOS AL JSONARRAY
            jsonDetalleAnulacionObjectMELNEREX_AN.Add(jsonItemsObjectMELNEREX_AN)

            'PASO OBJETOS DE LISTA JARREGLO A ARMADO DE JOBJECT GENERAL
            jsonAnulacionObjectMELNEREX_AN.Add("Encabezado", jsonEncabezadoObjectMELNEREX_AN)
            jsonAnulacionObjectMELNEREX_AN.Add("DetallesAnulacion", jsonDetalleAnulacionObjectMELNEREX_AN)

            'Objeto que luego se envia al servidor
            jsonInfoObjectMELNEREX_AN.Add("Token", TokenMELNEREX_F)
            jsonInfoObjectMELNEREX_AN.Add("Anulacion", jsonAnulacionObjectMELNEREX_AN)

            ' Only the stored string carries the result. On success the function returns "", and
            ' on failure it returns Nothing with the message in ErrorNCF.
            Json_Anul_eCF = jsonInfoObjectMELNEREX_AN.ToString
            'FIN Obteniendo el objeto JSON listo

            'Datos para validacion
            ErrorNCF = ""
            Return ""

        Catch ex As Exception
            ErrorNCF = "Error Anulando Documento . . . " & vbCrLf & ex.Message
            MELNEREX_ArmarJsonAnular = Nothing
        End Try


    End Function

End Module
