' Looks up a taxpayer RNC either in a local pipe-delimited text file or through the MELNEREX_JSON
' online lookup, and downloads and unpacks that local file from a configured URL. Consultar_RNC is
' the entry point: it clears the shared API_RNC_DET record, normalizes the RNC with LimpiaRNC,
' then calls ConsultarArchivo_RNC when the file at RutaArchRNC exists and local mode is requested,
' or the online lookup otherwise. Results reach callers through API_RNC_DET, while the local
' lookup returns only error text. Descargar_RNC_DGII_WEB refreshes the file that
' ConsultarArchivo_RNC reads, at the same RutaArchRNC path.
Imports System.IO
Imports System.IO.Compression

Module ApiDGII

    ''' <summary>
    ''' Shared result record that every lookup overwrites, so callers must read its values before
    ''' the next call to Consultar_RNC.
    ''' </summary>
    Public API_RNC_DET As New DatosRncDet
    ''' <summary>
    ''' Fixed path of the local RNC file, used by both the local lookup and the download, so
    ''' changing it moves both.
    ''' </summary>
    Public RutaArchRNC As String = "C:\SOLDANEX\DGII_RNC.TXT"

    ''' <summary>
    ''' ESTA FUNCION RETORNA EL STATUS DE LA CONSULTA DEL RNC INGRESADO
    ''' </summary>
    Public Function Consultar_RNC(ByRef RNC_F As String, ByVal EsLocal As Integer) As String

        Dim RESPUESTA As String = ""

        ' Only nine properties are cleared here, so RESP_ASIG, CANT_DISP, CANT_ASIG, Business_name
        ' and State keep whatever an earlier lookup left until a lookup sets them again.
        API_RNC_DET.RNC = ""
        API_RNC_DET.NOMBRE_SOCIAL = ""
        API_RNC_DET.NOMBRE_COMERCIAL = ""
        API_RNC_DET.ACT_ECONOMICA = ""
        API_RNC_DET.FECHA_REG = ""
        API_RNC_DET.ESTADO = ""
        API_RNC_DET.TIPO_PAGO = ""
        API_RNC_DET.TIPO_CONS = ""
        API_RNC_DET.STATUS = ""

        ' RNC_F is ByRef, so the caller's variable is replaced with the cleaned value:
        ' "101-23456-7" comes back as "101234567".
        RNC_F = LimpiaRNC(RNC_F)

        ' The local file is used only when it exists and EsLocal is exactly 1, and any other
        ' EsLocal value or a missing file sends the query online. And evaluates both sides, so
        ' File.Exists runs even when EsLocal is not 1.
        If File.Exists(RutaArchRNC) And EsLocal = 1 Then
            RESPUESTA = ConsultarArchivo_RNC(RNC_F)
        Else
            RESPUESTA = MELNEREX_JSON.Consultar_RNC_MELNEREX_RNC(RNC_F)
        End If

        Return RESPUESTA
    End Function

    ''' <summary>
    ''' Trims surrounding whitespace, then removes every dot, comma, hyphen and space, so " 1-01.23
    ''' 456,7 " becomes "101234567". Nothing yields "", which the local lookup rejects as blank.
    ''' Letters and other characters stay and fail the numeric check later.
    ''' </summary>
    Public Function LimpiaRNC(ByVal RNC_F As String) As String

        If RNC_F Is Nothing Then
            Return ""
        Else
            Return RNC_F.Trim().Replace(".", "").Replace(",", "").Replace("-", "").Replace(" ", "")
        End If

    End Function

    Public Function ConsultarArchivo_RNC(ByRef RNC_F As String) As String


        ' Never throws. Any failure returns text starting with "Error al consultar RNC" followed
        ' by the reason. Success returns "", as the online lookup does, with the data in API_RNC_DET.
        Dim RESPUESTA As String = ""

        Try

            If File.Exists(RutaArchRNC) Then

                If RNC_F = "" Then
                    Throw New Exception("RNC en blanco!!!")
                End If

                If Not IsNumeric(RNC_F) Then
                    Throw New Exception("Solo se admiten numeros en RNC!!!")
                End If

                ' Checks run in the order blank, numeric, length, so "abc" reports the numeric
                ' error, not the length one. Nine characters is the minimum, and longer values
                ' pass and must match a line's first field exactly.
                If RNC_F.Length < 9 Then
                    Throw New Exception("RNC No tiene la cantidad de digitos necesario para realizar consulta!!!")
                End If

                ' Encoding.Default reads the file in the machine's ANSI code page, so accented
                ' names decode correctly only if the file uses that code page.
                Dim reader As New System.IO.StreamReader(RutaArchRNC, System.Text.Encoding.Default)


                Dim RNC_TXT As String = ""
                Dim NOMBRE_SOCIAL_TXT As String = ""
                Dim NOMBRE_COMERCIAL_TXT As String = ""
                Dim ACT_ECONOMICA_TXT As String = ""
                Dim CATEGORIA_TXT As String = ""
                Dim REGIMEN_PAGO_TXT As String = ""
                Dim ESTATUS_TXT As String = ""

                Dim FACTURA_ELECTRONICA_TXT As String = ""

                Dim FECHA_REGISTRO_TXT As String = ""
                Dim ESTADO_TXT As String = ""
                Dim TIPO_PAGO_TXT As String = ""

                Do

                    Dim line As String = reader.ReadLine()

                    If line Is Nothing Then
                        Exit Do
                    End If

                    ' The trailing pipe in the prefix stops a shorter RNC from matching a longer
                    ' one: "101234567" does not match a line that begins "1012345678|".
                    If Not line.StartsWith(RNC_F + "|") Then
                        Continue Do
                    End If

                    ' Split gives one more field than there are pipes, so a usable line has
                    ' exactly ten pipes.
                    Dim fields As String() = Split(line, "|")

                    ' Expected order is 0 RNC, 1 social name, 2 trade name, 3 economic activity, 8
                    ' registration date, 9 state and 10 payment type. Fields 4 to 7 are read but
                    ' not copied to the record.
                    If fields.LongCount = 11 Then
                        RNC_TXT = Trim(fields(0))
                        NOMBRE_SOCIAL_TXT = Trim(fields(1))
                        NOMBRE_COMERCIAL_TXT = Trim(fields(2))
                        ACT_ECONOMICA_TXT = Trim(fields(3))
                        CATEGORIA_TXT = Trim(fields(4))
                        REGIMEN_PAGO_TXT = Trim(fields(5))
                        ESTATUS_TXT = Trim(fields(6))

                        FACTURA_ELECTRONICA_TXT = Trim(fields(7))

                        FECHA_REGISTRO_TXT = Trim(fields(8))
                        ESTADO_TXT = Trim(fields(9))
                        TIPO_PAGO_TXT = Trim(fields(10))

                        API_RNC_DET.RNC = RNC_TXT
                        API_RNC_DET.NOMBRE_SOCIAL = NOMBRE_SOCIAL_TXT
                        API_RNC_DET.NOMBRE_COMERCIAL = NOMBRE_COMERCIAL_TXT
                        API_RNC_DET.ACT_ECONOMICA = ACT_ECONOMICA_TXT
                        API_RNC_DET.FECHA_REG = FECHA_REGISTRO_TXT
                        API_RNC_DET.ESTADO = ESTADO_TXT
                        API_RNC_DET.TIPO_PAGO = TIPO_PAGO_TXT
                        ' TIPO_CONS and RESP_ASIG mark the result as coming from the local file,
                        ' so callers can tell it apart from an online answer.
                        API_RNC_DET.TIPO_CONS = "Local"
                        API_RNC_DET.RESP_ASIG = "Cant. Consultas Ilimitadas"
                        API_RNC_DET.STATUS = ESTADO_TXT
                        API_RNC_DET.STATUS = "RNC Valido..."

                        ' RESPUESTA only acts as a found flag for the check after the loop; the
                        ' function still returns "" on success.
                        RESPUESTA = API_RNC_DET.RNC & "|" & API_RNC_DET.NOMBRE_SOCIAL & "|" & API_RNC_DET.NOMBRE_COMERCIAL & "|" & API_RNC_DET.ACT_ECONOMICA & "|" & API_RNC_DET.FECHA_REG & "|" & API_RNC_DET.ESTADO & "|" & API_RNC_DET.TIPO_PAGO & "|" & API_RNC_DET.TIPO_CONS & "|" & API_RNC_DET.RESP_ASIG

                    End If

                    ' The scan stops at the first line with the RNC prefix even if it lacks 11
                    ' fields; then RESPUESTA stays empty and the not-found error is raised. Lines
                    ' after that first match are never read.
                    Exit Do

                Loop

                reader.Close()

                If RESPUESTA = "" Then
                    Throw New Exception("No se encontraron datos registrados de este contribuyente.!!!")
                End If


            Else
                Throw New Exception("No se encontro archivo: " & RutaArchRNC)
            End If

            Return ""

        Catch ex As Exception

            ' The result has two lines, the fixed heading and then the reason, for example the
            ' missing file path.
            RESPUESTA = "Error al consultar RNC" & vbNewLine & ex.Message
            Return RESPUESTA

        End Try

    End Function


    ''' <summary>
    ''' Downloads a ZIP from My.Settings.ApiDGII_DescargaRNC to C:\SOLDANEX\DGII_RNC.zip, checks
    ''' that it is a ZIP, extracts DGII_RNC.TXT over RutaArchRNC and deletes the ZIP. It blocks the
    ''' caller's thread, so the Refresh calls are what repaint the label while the message loop is
    ''' stalled. Errors are not thrown; they are written to the label.
    ''' </summary>
    Public Sub Descargar_RNC_DGII_WEB(ByRef ProgressBar As ProgressBar, TEXTO1 As Label)

        Dim LinkDescarga As String = My.Settings.ApiDGII_DescargaRNC
        Dim savePath As String = IO.Path.Combine("C:\SOLDANEX", "DGII_RNC.zip")

        Dim RutaArchTxt As String = RutaArchRNC

        Try
            TEXTO1.Text = ""
            TEXTO1.Refresh()

            ProgressBar.Visible = True
            ProgressBar.Style = ProgressBarStyle.Continuous

            ' Habilitar TLS 1.2 para https
            Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

            ' Creates C:\SOLDANEX when missing and does nothing when it already exists.
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(savePath))

            Dim handler As New Net.Http.HttpClientHandler() With {
            .AllowAutoRedirect = True,
            .AutomaticDecompression = Net.DecompressionMethods.GZip Or Net.DecompressionMethods.Deflate
        }


            Using client As New Net.Http.HttpClient(handler)
                client.Timeout = TimeSpan.FromMinutes(5)
                client.DefaultRequestHeaders.UserAgent.ParseAdd("Mozilla/5.0 (Windows NT 10.0; WinForms) VB-Downloader/1.0")
                client.DefaultRequestHeaders.Accept.ParseAdd("*/*")

                ' Importante: solo leer cabeceras hasta que la respuesta inicial llegue
                Using resp As Net.Http.HttpResponseMessage = client.GetAsync(LinkDescarga, Net.Http.HttpCompletionOption.ResponseHeadersRead).Result

                    resp.EnsureSuccessStatusCode()

                    ' Tamaño si lo brinda el servidor
                    Dim totalBytes As Long = If(resp.Content.Headers.ContentLength.HasValue, resp.Content.Headers.ContentLength.Value, -1)

                    ' The bar is determinate only when the server sends a length that fits an
                    ' Integer Maximum. For example, 300,000,000 bytes shows progress, while a
                    ' missing length (-1) or one above 2,147,483,647 falls back to Marquee.
                    If totalBytes > 0 AndAlso totalBytes <= Int32.MaxValue Then
                        ProgressBar.Minimum = 0
                        ProgressBar.Maximum = CInt(totalBytes)
                    Else
                        ProgressBar.Style = ProgressBarStyle.Marquee
                    End If

                    Using stream As IO.Stream = resp.Content.ReadAsStreamAsync().Result
                        Using fs As New IO.FileStream(savePath, IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.None, 81920, IO.FileOptions.SequentialScan)
                            ' Reads in 81,920-byte chunks, the same size as the FileStream buffer
                            ' above.
                            Dim buffer(81919) As Byte
                            Dim readBytes As Int32
                            Dim totalRead As Long = 0

                            Do
                                readBytes = stream.Read(buffer, 0, buffer.Length)
                                If readBytes <= 0 Then Exit Do
                                fs.Write(buffer, 0, readBytes)
                                totalRead += readBytes

                                If totalBytes > 0 AndAlso totalBytes <= Int32.MaxValue Then
                                    ' Math.Min keeps Value within Maximum if the body runs longer
                                    ' than the announced length, where setting it past Maximum
                                    ' would throw.
                                    ProgressBar.Value = Math.Min(CInt(totalRead), ProgressBar.Maximum)
                                    TEXTO1.Text = $"{totalRead:N0} / {totalBytes:N0} bytes descargados . . ."

                                Else
                                    TEXTO1.Text = $"{totalRead:N0} bytes descargados . . ."

                                End If

                                TEXTO1.Refresh()

                            Loop
                            ' Flush(True) pushes the bytes to disk before the file is reopened for
                            ' the signature check.
                            fs.Flush(True)
                        End Using
                    End Using
                End Using
            End Using

            ' Validación de firma ZIP ("PK")
            Dim sig As Byte() = New Byte(3) {}
            Using fs As New IO.FileStream(savePath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
                If fs.Length < 4 Then Throw New IO.InvalidDataException("El archivo descargado es demasiado pequeño para ser un ZIP válido . . .")
                fs.Read(sig, 0, 4)
            End Using
            ' ZIP files begin with the bytes "PK", so an HTML page saved under the .zip name is
            ' rejected here instead of failing inside ZipFile.OpenRead.
            If sig(0) <> AscW("P"c) OrElse sig(1) <> AscW("K"c) Then
                Throw New IO.InvalidDataException("El servidor no devolvió un ZIP (posible HTML/redirección) . . .")
            End If

            TEXTO1.Text = TEXTO1.Text & vbNewLine & "Descarga completa. Abriendo ZIP . . ."
            TEXTO1.Refresh()

            Dim copiado As Boolean = False
            Using zip As ZipArchive = ZipFile.OpenRead(savePath)
                For Each entry In zip.Entries
                    ' Takes the first entry whose path ends in DGII_RNC.TXT, ignoring case, so
                    ' "datos/dgii_rnc.txt" also matches; all later entries are skipped.
                    If entry.FullName.EndsWith("DGII_RNC.TXT", StringComparison.OrdinalIgnoreCase) Then

                        Dim outDir As String = IO.Path.GetDirectoryName(RutaArchTxt)
                        If outDir <> "" AndAlso Not IO.Directory.Exists(outDir) Then
                            IO.Directory.CreateDirectory(outDir)
                        End If

                        ' The old file is deleted first, so if extraction then fails no local file
                        ' remains and Consultar_RNC falls back to the online lookup.
                        If IO.File.Exists(RutaArchTxt) Then IO.File.Delete(RutaArchTxt)

                        entry.ExtractToFile(RutaArchTxt, True)

                        TEXTO1.Text = TEXTO1.Text & vbNewLine & "Copiando archivo . . ." & vbNewLine & entry.FullName
                        TEXTO1.Refresh()

                        copiado = True
                        Exit For
                    End If
                Next
            End Using

            ' Success is reported only when an entry matched and the target file now exists.
            If copiado AndAlso IO.File.Exists(RutaArchTxt) Then
                TEXTO1.Text = TEXTO1.Text & vbNewLine & "Tarea finalizada con éxito . . ."
            Else
                TEXTO1.Text = TEXTO1.Text & vbNewLine & "No se encontró DGII_RNC.TXT dentro del ZIP . . ."
            End If

        Catch ex As Exception
            ' Replaces the progress text instead of appending to it, so only the error shows.
            TEXTO1.Text = "Error descargando archivo DGII . . ." & vbNewLine & ex.Message
        Finally
            ' Limpieza del zip temporal
            Try
                ' Runs after both success and failure, so the ZIP does not remain, and a failed
                ' delete is swallowed so it cannot replace the outcome already shown.
                Dim ZipDescargado As String = System.IO.Path.Combine("C:\SOLDANEX", "DGII_RNC.zip")
                If IO.File.Exists(ZipDescargado) Then IO.File.Delete(ZipDescargado)
            Catch
            End Try
            ProgressBar.Visible = False
            ProgressBar.Style = ProgressBarStyle.Continuous
        End Try

    End Sub

End Module
