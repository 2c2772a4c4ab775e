' Runs the SQL Server reads and writes behind the document screens, each database call opening its
' own connection from ConxSQL and closing it on exit. The four Mostrar..._VC queries start from a
' fixed WHERE condition, append an AND clause for each non-empty filter, run the same filters
' against two views joined by UNION ALL, and bind every value as a parameter, with comma-separated
' lists expanded by ParametrosLista. Read failures show a message box and return Nothing, while
' the two update functions return "" on success or error text. CrearClienteBasico reports its
' outcome through the shared ErrorQuery field, and the two dependency fields at the end pair with
' the cleanup routine for the same two tables.
Imports System.Data.SqlClient
Imports System.Security.Cryptography.X509Certificates
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json
Imports TableDependency.SqlClient
Imports TableDependency.SqlClient.Base.Enums
Imports System.Drawing.Imaging

Module SAINT_CONSOLIDADO
    ''' <summary>
    ''' Outcome code from the last CrearClienteBasico call: 0 when the query fails or yields no row,
    ''' 1001 after an insert, 1004 after an update of an existing client.
    ''' </summary>
    Public ErrorQuery As Integer
    Private Function ParametrosLista(ByVal Prefijo As String, ByVal Valores As String, ByVal Parametros As System.Collections.Generic.List(Of SqlParameter)) As String
        Dim Nombres As New System.Collections.Generic.List(Of String)
        For Each Valor As String In Valores.Split(","c)
            ' Numbering from the count of names already produced keeps each name unique within one
            ' call.
            Dim Nombre As String = Prefijo + Nombres.Count.ToString()
            Nombres.Add(Nombre)
            ' Trims spaces, then single quotes, then spaces again, so " ' C ' " becomes "C"; an
            ' empty item, such as the middle one in "A,,B", becomes an empty-string parameter.
            Parametros.Add(New SqlParameter(Nombre, Valor.Trim().Trim("'"c).Trim()))
        Next
        Return String.Join(",", Nombres)
    End Function
    ''' <summary>
    ''' Returns header rows from both views that match every non-empty filter, newest FechaE first,
    ''' or Nothing after showing the error.
    ''' </summary>
    Function MostrarFACTURAS_VC(ByRef Codigo_F As String, ByVal TipoDoc_F As String, ByVal NumeroD_F As String, ByVal TipoComp_F As String, ByVal Filtro_F As String, ByVal CodUsua_F As String, ByVal CodEsta_F As String, ByVal FechaDesde As String, ByVal FechaHasta As String) As DataTable
        Dim Condicion As String = ""
        Dim ConFiltro As String = ""
        Dim Condicion_TipDocu As String = ""
        Dim Condicion_NumerDocu As String = ""
        Dim Condicion_CodUsua As String = ""
        Dim Condicion_PrefixNCF As String = ""
        Dim Cond_CodEsta As String = ""
        Dim Cond_cabecera_Fechas As String = ""
        Dim Cond_SELECT_Fechas As String = ""
        Dim ParamsLista As New System.Collections.Generic.List(Of SqlParameter)

        ' In VB a Nothing string compares equal to "", so a Nothing filter adds no clause here,
        ' and the If(...,"") below still binds a non-null value.
        If CodEsta_F <> "" Then Cond_CodEsta = "AND A.CodEsta =@CodEsta "
        If Codigo_F <> "" Then Condicion = "AND A.Codigo =@Codigo "
        ' Filtro is a prefix match: "12" finds rows whose NumeroD, Codigo or Descrip starts with
        ' 12.
        If Filtro_F <> "" Then ConFiltro = "AND (A.NumeroD LIKE @Filtro+'%' OR A.Codigo LIKE @Filtro+'%' OR A.Descrip LIKE @Filtro+'%')  "
        ' TipoDoc_F and TipoComp_F may hold several comma-separated values, and each value becomes
        ' its own parameter.
        If TipoDoc_F <> "" Then Condicion_TipDocu = "AND A.TipoDoc IN(" + ParametrosLista("@TipoDoc", TipoDoc_F, ParamsLista) + ") "
        If NumeroD_F <> "" Then Condicion_NumerDocu = "AND A.NumeroD =@NumeroD "
        If CodUsua_F <> "" Then Condicion_CodUsua = "AND A.CodUsua=@CodUsua "
        If TipoComp_F <> "" Then Condicion_PrefixNCF = "AND A.PrefixNCF IN(" + ParametrosLista("@TipoComp", TipoComp_F, ParamsLista) + ") "
        ' The date range applies only when both ends are given; with just one of them, no date
        ' filter is used.
        If FechaDesde <> "" And FechaHasta <> "" Then
            ' Under SET DATEFORMAT YMD the texts are read as year-month-day; the appended times
            ' make the range run from the first second of the start day to 23:59:59 of the end
            ' day, both ends inclusive.
            Cond_cabecera_Fechas = vbCrLf + "DECLARE @FECHAD AS DATETIME=@FechaDesde+' 00:00:00'" + vbCrLf + "DECLARE @FECHAH AS DATETIME=@FechaHasta+' 23:59:59'"
            Cond_SELECT_Fechas = "AND (FechaE>=@FECHAD AND FechaE<=@FECHAH)"
        End If

        Dim Cadena As String = ""
        ' Both branches use SELECT *, so UNION ALL needs the two views to yield the same number of
        ' compatible columns in the same order; the filter text is pasted identically into each
        ' branch.
        Cadena = "SET DATEFORMAT YMD;" + Cond_cabecera_Fechas + vbCrLf + "" +
            "	SELECT * FROM(" + vbCrLf + "" +
            "			SELECT * FROM VW_ADM_eNCF_SAFACT_RALVOTIA A WITH (NOLOCK) WHERE (1=1)  " + vbCrLf + "                " + Cond_SELECT_Fechas + Cond_CodEsta + Condicion + ConFiltro + Condicion_CodUsua + Condicion_TipDocu + Condicion_NumerDocu + Condicion_PrefixNCF + vbCrLf + "" +
            "		UNION ALL" + vbCrLf + "" +
            "			SELECT * FROM VW_ADM_eNCF_SACOMP_RALVOTIA A WITH (NOLOCK) WHERE (1=1)  " + vbCrLf + "                " + Cond_SELECT_Fechas + Cond_CodEsta + Condicion + ConFiltro + Condicion_CodUsua + Condicion_TipDocu + Condicion_NumerDocu + Condicion_PrefixNCF + "" + vbCrLf + "" +
            "		)A " + vbCrLf + "    ORDER BY A.FechaE DESC"
        Try
            Using Conex As New SqlClient.SqlConnection(ConxSQL)
                Using Comando As New SqlClient.SqlCommand(Cadena, Conex)
                    Comando.CommandType = CommandType.Text
                    ' 1800 seconds, that is 30 minutes, before the command times out.
                    Comando.CommandTimeout = 1800
                    ' Each scalar parameter is bound even when its clause was not added; SQL
                    ' Server ignores a parameter the text never references.
                    Comando.Parameters.AddWithValue("@CodEsta", If(CodEsta_F, ""))
                    Comando.Parameters.AddWithValue("@Codigo", If(Codigo_F, ""))
                    Comando.Parameters.AddWithValue("@Filtro", If(Filtro_F, ""))
                    Comando.Parameters.AddWithValue("@NumeroD", If(NumeroD_F, ""))
                    Comando.Parameters.AddWithValue("@CodUsua", If(CodUsua_F, ""))
                    Comando.Parameters.AddWithValue("@FechaDesde", If(FechaDesde, ""))
                    Comando.Parameters.AddWithValue("@FechaHasta", If(FechaHasta, ""))
                    ' ParamsLista holds the numbered list parameters created while the conditions
                    ' above were built, so their names match the IN(...) text.
                    Comando.Parameters.AddRange(ParamsLista.ToArray())
                    Conex.Open()
                    Using da As New SqlClient.SqlDataAdapter(Comando)
                        Using dt As New DataTable
                            da.Fill(dt)
                            Return dt
                        End Using
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' ErrorLog keeps the failure text for later use besides the message box.
            ErrorLog = "Error al Mostrar FACTURAS_VC" + vbCrLf + ex.Message
            MessageBox.Show(ex.Message, "Error al Mostrar FACTURAS_VC", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Line items from both item views for the given filters, ordered by NroLinea across the union,
    ''' so rows from the two views interleave by line number; with all three filters empty every
    ''' item row is returned.
    ''' </summary>
    Function MostrarSAITEM_VC(ByRef TipoDoc_F As String, ByVal NumeroD_F As String, ByVal Codigo_F As String) As DataTable
        Dim Condicion As String = ""
        Dim Condicion_TipDocu As String = ""
        Dim Condicion_NumerDocu As String = ""
        Dim ParamsLista As New System.Collections.Generic.List(Of SqlParameter)
        If Codigo_F <> "" Then Condicion = "AND Codigo =@Codigo "
        If TipoDoc_F <> "" Then Condicion_TipDocu = "AND TipoDoc IN(" + ParametrosLista("@TipoDoc", TipoDoc_F, ParamsLista) + ") "
        If NumeroD_F <> "" Then Condicion_NumerDocu = "AND NumeroD =@NumeroD "
        Dim Cadena As String = ""
        Cadena = "SET DATEFORMAT YMD;" + vbCrLf + "" +
            "	SELECT * FROM(" + vbCrLf + "" +
            "			SELECT * FROM VW_ADM_eNCF_SAITEMFAC_RALVOTIA WITH (NOLOCK) WHERE (1=1) " + Condicion_TipDocu + Condicion_NumerDocu + Condicion + vbCrLf + "" +
            "		UNION ALL" + vbCrLf + "" +
            "			SELECT * FROM VW_ADM_eNCF_SAITEMCOM_RALVOTIA WITH (NOLOCK) WHERE (1=1) " + Condicion_TipDocu + Condicion_NumerDocu + Condicion + vbCrLf + "" +
            "		) A " + vbCrLf + "	ORDER BY NroLinea"
        Try
            Using Conex As New SqlClient.SqlConnection(ConxSQL)
                Using Comando As New SqlClient.SqlCommand(Cadena, Conex)
                    Comando.CommandType = CommandType.Text
                    Comando.CommandTimeout = 1800
                    Comando.Parameters.AddWithValue("@Codigo", If(Codigo_F, ""))
                    ' Codigo and NumeroD are matched exactly, unlike the prefix Filtro of the
                    ' header query.
                    Comando.Parameters.AddWithValue("@NumeroD", If(NumeroD_F, ""))
                    Comando.Parameters.AddRange(ParamsLista.ToArray())
                    Conex.Open()
                    Using da As New SqlClient.SqlDataAdapter(Comando)
                        Using dt As New DataTable
                            da.Fill(dt)
                            Return dt
                        End Using
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ErrorLog = "Error al Mostrar SAITEM_VC" + vbCrLf + ex.Message
            MessageBox.Show(ex.Message, "Error al Mostrar SAITEM_VC", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Only rows with Monto greater than zero are kept, and with no ORDER BY the row order is
    ''' whatever the server returns.
    ''' </summary>
    Function MostrarSAIPA_VC(ByRef TipoDoc_F As String, ByVal NumeroD_F As String, ByVal Codigo_F As String) As DataTable
        Dim Condicion As String = ""
        Dim Condicion_TipDocu As String = ""
        Dim Condicion_NumerDocu As String = ""
        Dim ParamsLista As New System.Collections.Generic.List(Of SqlParameter)
        If Codigo_F <> "" Then Condicion = "AND Codigo=@Codigo "
        If NumeroD_F <> "" Then Condicion_NumerDocu = "AND NumeroD =@NumeroD "
        If TipoDoc_F <> "" Then Condicion_TipDocu = "AND TipoDoc IN(" + ParametrosLista("@TipoDoc", TipoDoc_F, ParamsLista) + ") "
        Dim Cadena As String = ""
        Cadena = "SET DATEFORMAT YMD;" + vbCrLf + "" +
            "	SELECT * FROM(" + vbCrLf + "" +
            "			SELECT * FROM VW_ADM_eNCF_SAIPAVTA_RALVOTIA WITH (NOLOCK) WHERE (Monto>0) " + Condicion_TipDocu + Condicion_NumerDocu + Condicion + vbCrLf + "" +
            "		UNION ALL" + vbCrLf + "" +
            "			SELECT * FROM VW_ADM_eNCF_SAIPACOM_RALVOTIA WITH (NOLOCK) WHERE (Monto>0) " + Condicion_TipDocu + Condicion_NumerDocu + Condicion + vbCrLf + "" +
            "		)A "
        Try
            Using Conex As New SqlClient.SqlConnection(ConxSQL)
                Using Comando As New SqlClient.SqlCommand(Cadena, Conex)
                    Comando.CommandType = CommandType.Text
                    Comando.CommandTimeout = 1800
                    Comando.Parameters.AddWithValue("@Codigo", If(Codigo_F, ""))
                    Comando.Parameters.AddWithValue("@NumeroD", If(NumeroD_F, ""))
                    Comando.Parameters.AddRange(ParamsLista.ToArray())
                    Conex.Open()
                    Using da As New SqlClient.SqlDataAdapter(Comando)
                        Using dt As New DataTable
                            da.Fill(dt)
                            Return dt
                        End Using
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ErrorLog = "Error al Mostrar SAIPA_VC" + vbCrLf + ex.Message
            MessageBox.Show(ex.Message, "Error al Mostrar SAIPA_VC", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' ROW_NUMBER assigns NroLinea 1, 2, 3 and so on over the combined rows in descending CodTaxs
    ''' order, so the numbering spans both views instead of restarting per view.
    ''' </summary>
    Function MostrarSATAX_VC(ByRef TipoDoc_F As String, ByVal NumeroD_F As String, ByVal Codigo_F As String) As DataTable
        Dim Condicion As String = ""
        Dim Condicion_TipDocu As String = ""
        Dim Condicion_NumerDocu As String = ""
        Dim ParamsLista As New System.Collections.Generic.List(Of SqlParameter)
        If Codigo_F <> "" Then Condicion = "AND Codigo=@Codigo "
        If TipoDoc_F <> "" Then Condicion_TipDocu = "AND TipoDoc IN(" + ParametrosLista("@TipoDoc", TipoDoc_F, ParamsLista) + ") "
        If NumeroD_F <> "" Then Condicion_NumerDocu = "AND NumeroD =@NumeroD "
        Dim Cadena As String = ""
        Cadena = "SET DATEFORMAT YMD;" + vbCrLf + "" +
            "	SELECT ROW_NUMBER() OVER(ORDER BY CodTaxs DESC) AS NroLinea,* FROM(" + vbCrLf + "" +
            "			SELECT * FROM VW_ADM_eNCF_SATAXVTA_RALVOTIA WITH (NOLOCK) WHERE (1=1) " + Condicion_TipDocu + Condicion_NumerDocu + Condicion + vbCrLf + "" +
            "		UNION ALL" + vbCrLf + "" +
            "			SELECT * FROM VW_ADM_eNCF_SATAXCOM_RALVOTIA WITH (NOLOCK) WHERE (1=1) " + Condicion_TipDocu + Condicion_NumerDocu + Condicion + vbCrLf + "" +
            "		)A "
        Try
            Using Conex As New SqlClient.SqlConnection(ConxSQL)
                Using Comando As New SqlClient.SqlCommand(Cadena, Conex)
                    Comando.CommandType = CommandType.Text
                    Comando.CommandTimeout = 1800
                    Comando.Parameters.AddWithValue("@Codigo", If(Codigo_F, ""))
                    Comando.Parameters.AddWithValue("@NumeroD", If(NumeroD_F, ""))
                    Comando.Parameters.AddRange(ParamsLista.ToArray())
                    Conex.Open()
                    Using da As New SqlClient.SqlDataAdapter(Comando)
                        Using dt As New DataTable
                            da.Fill(dt)
                            Return dt
                        End Using
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ErrorLog = "Error al Mostrar SATAX_VC" + vbCrLf + ex.Message
            MessageBox.Show(ex.Message, "Error al Mostrar SATAX_VC", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Writes the NCF values onto rows whose NumeroD equals NumeroNCF_F and whose type and client
    ''' or supplier columns match, choosing the table from TipoDoc_F. Returns "" when the statement
    ''' runs, or error text holding the SQL that failed.
    ''' </summary>
    Function ModificarFacturaProcesada(ByRef CodSegNCF_F As String, ByVal CodigoNCF_F As String, ByVal StatusNCF_F As String, ByVal FechaFNCF_F As String, ByVal FechaENCF_F As String, ByVal NumeroNCF_F As String, ByVal TipoDoc_F As String, ByVal CodigoCP_F As String) As String
        ' The comparison is numeric, so a padded value such as "0118" is also mapped; an empty code is 0.
        If Val(CodigoNCF_F) = 118 Or Val(CodigoNCF_F) = 113 Then
            CodigoNCF_F = "80"
        End If

        Dim ConsultaExisteNumero As String = ""

        ' StatusNCF is cut to its first 100 characters, and Nothing becomes "".
        Dim StatusNCF_F2 As String = Mid(If(StatusNCF_F, ""), 1, 100)

        Dim FechaENCF_F2 As String = ""
        Dim FechaFNCF_F2 As String = ""

        ' Both dates must be present, or both stay "". Each is read as day-month-year split by
        ' dashes: "DD-MM-YYYY hh:mm:ss" gives FechaENCF "YYYYMMDD" with no time and FechaFNCF
        ' "YYYYMMDD hh:mm:ss". The FechaFNCF text needs a time after a space for AnioHoraF_(1) to
        ' exist; otherwise the exception is raised here, before the Try.
        If FechaENCF_F <> "" AndAlso FechaFNCF_F <> "" Then
            Dim FechaE_ As String() = Split(FechaENCF_F, "-")
            FechaENCF_F2 = Split(FechaE_(2), " ")(0) + FechaE_(1) + FechaE_(0)

            Dim FechaF_ As String() = Split(FechaFNCF_F, "-")
            Dim AnioHoraF_ As String() = Split(FechaF_(2), " ")
            FechaFNCF_F2 = AnioHoraF_(0) + FechaF_(1) + FechaF_(0) + " " + AnioHoraF_(1)
        End If

        Dim Tabla As String = ""
        Dim CpTipoDoc As String = ""
        Dim CpProveedor As String = ""
        ' "H" and "I" route to SACOMP keyed by TipoCom and CodProv; every other type goes to
        ' SAFACT keyed by TipoFac and CodClie. Table and column names enter the SQL only from
        ' these literals.
        Select Case TipoDoc_F
            Case "H", "I"
                Tabla = "SACOMP"
                CpTipoDoc = "TipoCom"
                CpProveedor = "CodProv"
            Case Else
                Tabla = "SAFACT"
                CpTipoDoc = "TipoFac"
                CpProveedor = "CodClie"
        End Select
        ' With a CodSegNCF given, the UPDATE runs only if no other row of the same table already
        ' holds that code; the NOT(...) excludes the target row itself, so sending the same code
        ' again to the same document still updates it. An empty CodSegNCF adds no such check.
        If CodSegNCF_F <> "" Then
            ConsultaExisteNumero = "AND NOT EXISTS (SELECT 1 FROM " + Tabla + " T2 WHERE T2.CodSegNCF = @CodSegNCF AND NOT (T2.NumeroD = @NumeroNCF AND T2." + CpTipoDoc + " = @TipoDoc AND T2." + CpProveedor + " = @CodCP));"
        End If

        ' NumeroNCF_F serves twice: as the NumeroD key that finds the row and as the value written
        ' to NumeroNCF.
        Dim Cadena As String = "SET DATEFORMAT YMD;
    UPDATE " + Tabla + " SET 
        FechaFNCF = @FechaFNCF,
        FechaENCF = @FechaENCF,
        CodSegNCF = @CodSegNCF,
        NumeroNCF = @NumeroNCF,
        CodigoNCF = @CodigoNCF,
        StatusNCF = @StatusNCF
    WHERE NumeroD = @NumeroNCF
        AND " + CpTipoDoc + " = @TipoDoc
        AND " + CpProveedor + " = @CodCP
       " + ConsultaExisteNumero

        Try
            Using Conex As New SqlConnection(ConxSQL)
                Using Comando As New SqlCommand(Cadena, Conex)
                    Comando.CommandType = CommandType.Text
                    Comando.CommandTimeout = 1800
                    Comando.Parameters.AddWithValue("@FechaFNCF", FechaFNCF_F2)
                    Comando.Parameters.AddWithValue("@FechaENCF", FechaENCF_F2)
                    Comando.Parameters.AddWithValue("@CodSegNCF", CodSegNCF_F)
                    Comando.Parameters.AddWithValue("@NumeroNCF", NumeroNCF_F)
                    Comando.Parameters.AddWithValue("@CodigoNCF", CodigoNCF_F)
                    Comando.Parameters.AddWithValue("@StatusNCF", StatusNCF_F2)
                    Comando.Parameters.AddWithValue("@TipoDoc", TipoDoc_F)
                    Comando.Parameters.AddWithValue("@CodCP", CodigoCP_F)
                    Conex.Open()
                    Comando.ExecuteNonQuery()
                End Using
            End Using
            ' The row count from ExecuteNonQuery is not checked, so a blocked duplicate or an
            ' unmatched key also returns "".
            Return ""
        Catch ex As Exception
            ' The error text embeds the full SQL between star lines, so the caller can show
            ' exactly what ran.
            Return "Error al actualizar StatusNCF en Documento Tipo " + TipoDoc_F + vbCrLf + ex.Message + vbCrLf + " * * *" + vbCrLf + Cadena + vbCrLf + " * * *" + vbCrLf
        End Try
    End Function
    ''' <summary>
    ''' There is no WHERE clause, so every row of RalvotiaConfigMELNEREX gets the flag. Returns "" on
    ''' success, otherwise the error text.
    ''' </summary>
    Function ModificarActServConf(ByRef ActServ_F As Integer) As String
        Dim Cad_UPDATE As String = ""
        Cad_UPDATE = "SET DATEFORMAT YMD;" + vbCrLf + "    UPDATE RalvotiaConfigMELNEREX SET ServAct=@ServAct"
        Try
            Using Conex As New SqlConnection(ConxSQL)
                Using Comando As New SqlCommand(Cad_UPDATE, Conex)
                    Comando.CommandType = CommandType.Text
                    Comando.CommandTimeout = 1800
                    Comando.Parameters.AddWithValue("@ServAct", ActServ_F)
                    Conex.Open()
                    Comando.ExecuteNonQuery()
                End Using
            End Using
            Return ""
        Catch ex As Exception
            Return "Error al actualizar ServAct en RalvotiaConfigMELNEREX . . ." + vbCrLf + ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Inserts a client, or updates the phone and email of an existing CodClie, then confirms in an
    ''' information box; errors go to a message box and are not rethrown.
    ''' </summary>
    Sub CrearClienteBasico(ByRef CodClie_F As String, ByVal Descrip_F As String, ByVal Telef_F As String, ByVal Email_F As String)
        ' Reset first, so a failure or an empty result leaves 0 instead of the previous call's
        ' code.
        ErrorQuery = 0
        ' For an existing client only Telef and Email change, and an empty new value keeps the
        ' stored one, while Descrip is left as it is. A new client gets ID3 equal to CodClie, with
        ' Activo and EsMoneda set to 1. The final SELECT returns 1004 or 1001 as ERROR, with the
        ' given Descrip.
        Dim Cad_INSERT As String = "SET DATEFORMAT YMD;
    DECLARE 
        @NUMERRORS INT;
    IF EXISTS(SELECT 1 FROM SACLIE WHERE CodClie=@CodClie)
	    BEGIN
		    UPDATE SACLIE SET 
			    Telef=IIF(@Telef='',Telef,@Telef),
			    Email=IIF(@Email='',Email,@Email)
		    WHERE CodClie=@CodClie
            SET @NUMERRORS=1004;
	    END
    ELSE
	    BEGIN 
		    INSERT INTO SACLIE(CodClie,Descrip,ID3,Activo,EsMoneda,Telef,Email) VALUES(@CodClie,@Descrip,@CodClie,1,1,@Telef,@Email)
	        SET @NUMERRORS=1001;
        END;
    SELECT @NUMERRORS AS ERROR,@Descrip AS Descrip"
        Try
            Using Conex As New SqlConnection(ConxSQL)
                Using Comando As New SqlCommand(Cad_INSERT, Conex)
                    Comando.CommandType = CommandType.Text
                    Comando.CommandTimeout = 1800
                    Comando.Parameters.AddWithValue("@CodClie", CadSQL(CodClie_F))
                    Comando.Parameters.AddWithValue("@Descrip", CadSQL(Descrip_F))
                    Comando.Parameters.AddWithValue("@Telef", CadSQL(Telef_F))
                    Comando.Parameters.AddWithValue("@Email", CadSQL(Email_F))
                    Conex.Open()
                    Using reader = Comando.ExecuteReader(CommandBehavior.SingleRow)
                        If reader.Read() Then
                            ' The ERROR text is converted implicitly into the Integer field.
                            ErrorQuery = reader("ERROR").ToString
                        End If
                    End Using
                End Using
            End Using
            ' Any other code, including 0, shows no confirmation.
            If ErrorQuery = 1004 Then
                MsgBox("Cliente " + Descrip_F + " actualizado con éxito", MsgBoxStyle.Information + MsgBoxStyle.OkOnly)
            ElseIf ErrorQuery = 1001 Then
                MsgBox("Cliente " + Descrip_F + " creado con éxito", MsgBoxStyle.Information + MsgBoxStyle.OkOnly)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al crear cliente ! ! !", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub
    ''' <summary>
    ''' With an empty code the (1=1) base adds no filter, and every client row is returned.
    ''' </summary>
    Function MostrarSACLIE(ByRef CodClie_F As String) As DataTable
        Dim Cadena As String = ""
        Dim Condicion_CodClie As String = ""
        If CodClie_F <> "" Then Condicion_CodClie = "AND CodClie =@CodClie "
        Cadena = "SET DATEFORMAT YMD;" + vbCrLf + "	SELECT * FROM SACLIE WHERE (1=1) " + Condicion_CodClie
        Try
            Using Conex As New SqlClient.SqlConnection(ConxSQL)
                Using Comando As New SqlClient.SqlCommand(Cadena, Conex)
                    Comando.CommandType = CommandType.Text
                    Comando.CommandTimeout = 1800
                    Comando.Parameters.AddWithValue("@CodClie", If(CodClie_F, ""))
                    Conex.Open()
                    Using da As New SqlClient.SqlDataAdapter(Comando)
                        Using dt As New DataTable
                            da.Fill(dt)
                            Return dt
                        End Using
                    End Using
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al Mostrar clientes ! ! !", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Runs the cleanup procedure for SAFACT and then SACOMP, and shows the informational messages
    ''' the server sent back, which is an empty box when there were none.
    ''' </summary>
    Sub LimpiarRecursosSqlTableDependency()
        Dim Cadena As String = ""
        Cadena = "SET DATEFORMAT YMD;
    EXEC dbo.SP_Limpiar_SqlTableDependency_PorTabla @TableName = 'SAFACT';
    EXEC dbo.SP_Limpiar_SqlTableDependency_PorTabla @TableName = 'SACOMP';"
        Dim InfoMessage As String = ""
        Try
            Using Conex As New SqlConnection(ConxSQL)
                Using Comando As New SqlCommand(Cadena, Conex)
                    Comando.CommandType = CommandType.Text
                    Comando.CommandTimeout = 1800
                    ' The handler is attached before Open and ExecuteNonQuery, so messages printed
                    ' during both procedures are collected; InfoMessage carries only low-severity
                    ' messages, while errors surface as the exception caught below.
                    AddHandler Conex.InfoMessage, Sub(sender, e)
                                                      For Each err As SqlError In e.Errors
                                                          InfoMessage += err.Message & vbCrLf
                                                      Next
                                                  End Sub
                    Conex.Open()
                    Comando.ExecuteNonQuery()
                    MsgBox(InfoMessage, MsgBoxStyle.Information)
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show("Error limpiando recursos SqlTableDependency:" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' The single As String applies to both names in the list.
    ''' </summary>
    Public CodigoCP, TipoDoc As String
    ''' <summary>
    ''' Change watchers whose row types are SAFACT and SACOMP; SqlTableDependency maps row
    ''' properties to table columns by name, and LimpiarRecursosSqlTableDependency targets the same
    ''' two table names.
    ''' </summary>
    Public Dep1 As SqlTableDependency(Of SAFACT)
    Public Dep2 As SqlTableDependency(Of SACOMP)

End Module
