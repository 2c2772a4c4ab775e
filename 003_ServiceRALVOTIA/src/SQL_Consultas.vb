' Runs the service's SQL Server reads and writes. Each function first calls ValidarConex, which
' loads the connection string into ConxSQL and opens the shared cnn, then runs its command on its
' own connection built from ConxSQL. Table and field readers put failures into ErrorLog, while
' ConsultarCNX and the two update functions return an empty string on success or the error text
' with the SQL. The document queries combine a sales view with a purchases view, so one call
' covers both sides, and the updates pick SAFACT or SACOMP from the document type.
Imports System.Data.SqlClient
Imports System.Net.Http
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json

Module SQL_Consultas

    ''' <summary>
    ''' Refilled by ValidarConex on every call, and each query function builds its own SqlConnection
    ''' from it, so a changed UDL takes effect on the next call.
    ''' </summary>
    Public ConxSQL As String = ""
    ''' <summary>
    ''' Shared connection that ValidarConex closes and reopens on each call. ConsultarCNX and
    ''' MostrarConfigMELNEREX2 close it in their Finally blocks; the remaining query functions leave
    ''' it open.
    ''' </summary>
    Public cnn As New SqlConnection

    ''' <summary>
    ''' Reads the connection string from the third line of ConexApp.udl beside the executable (after
    ''' its 20-character provider part), sets ConxSQL and opens cnn. Returns "" or the error text.
    ''' </summary>
    Function ValidarConex() As String
        Try
            Dim RutaUDL As String = My.Application.Info.DirectoryPath + "\ConexApp.udl"
            If Not System.IO.File.Exists(RutaUDL) Then Throw New ArgumentException("No existe archivo de conexion SQL (ConexApp.udl)!!!")
            Dim Lineas As String() = System.IO.File.ReadAllLines(RutaUDL)
            ' The file must have exactly three lines, and the connection string is taken from the
            ' third one, index 2.
            If Lineas.Length <> 3 Then Throw New ArgumentException("Archivo de Conexion no valido . . .")
            ' Mid is 1-based, so characters 21 onward are kept. A third line of 20 or fewer
            ' characters gives an empty ConxSQL, which makes Open throw and the error text be
            ' returned.
            ConxSQL = Mid(Lineas(2), 21, Len(Lineas(2)))
            ' The connection is closed first because ConnectionString cannot be changed on an open
            ' SqlConnection.
            If cnn.State = ConnectionState.Open Then cnn.Close()
            cnn.ConnectionString = ConxSQL
            cnn.Open()
            Return ""
        Catch ex As Exception
            Return "Error con archivo UDL . . ." & vbNewLine & ex.Message
        End Try
    End Function

    Public DiasLOF As Integer   ' DIAS DE VIGENCIA certificado digital
    Public FechaExpRALVOTIA As Date

    ''' <summary>
    ''' Looks up the licence row for LicenciaSaint_F and loads its expiry into FechaExpRALVOTIA.
    ''' Returns an empty string on success, including when no row matches, or else the error text
    ''' followed by the query.
    ''' </summary>
    Function ConsultarCNX(ByRef LicenciaSaint_F As String) As String
        Dim CadenaCNX As String = ""
        ' USE switches the session to the RALVOTIA database before the read, whatever database the
        ' UDL names.
        Dim sSQL As String = "USE RALVOTIA
    SELECT TOP (1) * FROM RalvotiaCNX WHERE CNX=@CNX"

        Try
            ' CadenaCNX first holds the ValidarConex result, then the decrypted text. It is
            ' cleared at the end so that success returns an empty string.
            CadenaCNX = ValidarConex()
            If CadenaCNX <> "" Then Throw New ArgumentException(CadenaCNX & vbNewLine & ConxSQL)

            Using cn As New SqlConnection(ConxSQL)
                Using cmd As New SqlCommand(sSQL, cn)
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = 1800
                    ' If() turns a Nothing licence into an empty string, because a parameter whose
                    ' value is Nothing would be treated as not supplied.
                    cmd.Parameters.AddWithValue("@CNX", If(LicenciaSaint_F, ""))
                    cn.Open()

                    Using dr As SqlDataReader = cmd.ExecuteReader(CommandBehavior.SingleRow)
                        If (dr.Read()) Then
                            ' L1 is passed through Desencriptar and split on single spaces, and
                            ' the third token is parsed as the expiry date. Fewer than three
                            ' tokens, or a token that will not parse, throws and becomes the
                            ' returned error text.
                            CadenaCNX = Desencriptar(dr("L1").ToString)

                            Dim FechasModulo As String() = Split(CadenaCNX, " ")
                            FechaExpRALVOTIA = Convert.ToDateTime(FechasModulo(2))
                        End If
                    End Using
                End Using
            End Using

            CadenaCNX = ""
        Catch ex As Exception
            CadenaCNX = "Error al mostrar CNX ! ! !" & vbNewLine & ex.Message & vbNewLine & " * * *" & vbNewLine & sSQL & vbNewLine & " * * *" & vbNewLine
        Finally
            ' Closes the shared cnn that ValidarConex opened; the query itself used its own
            ' connection cn.
            If cnn.State = ConnectionState.Open Then cnn.Close()
        End Try

        Return CadenaCNX
    End Function

    Function VerCampoSACONF(ByRef Nombre_Campo As String) As String
        Dim ResulSql As String = ""
        Dim Valor_Campo As String = ""
        ' The column name is bracket-quoted with every ] doubled, so a name holding spaces or
        ' brackets still forms one identifier. The value comes from the first SACONF row read.
        Dim sSQL = "SET DATEFORMAT YMD;
    SELECT TOP (1) [" & Replace(Nombre_Campo, "]", "]]") & "] FROM SACONF WITH(NOLOCK)"

        Try
            ResulSql = ValidarConex()
            If ResulSql <> "" Then Throw New ArgumentException(ResulSql & vbNewLine & ConxSQL)

            Using cn As New SqlConnection(ConxSQL)
                Using cmd As New SqlCommand(sSQL, cn)
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = 1800
                    cn.Open()

                    Using dr As SqlDataReader = cmd.ExecuteReader(CommandBehavior.SingleRow)
                        If (dr.Read()) Then
                            ' The column is looked up by the caller's name without brackets. If
                            ' SACONF has no rows the result stays empty.
                            Valor_Campo = dr(Nombre_Campo).ToString
                        End If
                    End Using
                End Using
            End Using

            ' Clears ErrorLog on success, so a message from an earlier failure does not linger.
            ErrorLog = ""
            Return Valor_Campo
        Catch ex As Exception
            ErrorLog = "Error al leer SACONF" & vbNewLine & ex.Message & vbNewLine & " * * *" & vbNewLine & sSQL & vbNewLine & " * * *" & vbNewLine
            Return False
        End Try
    End Function

    Function MostrarFACTURAS_VC(ByRef CambiaEst_F As Integer) As DataTable
        ' Default list of CodigoNCF values whose rows are left out of both views.
        Dim CondNCFNO As String = "AND CodigoNCF NOT IN(1,2,4,80,108,200)"
        Dim ResulSql As String = "", Filtro As String = "", TipsDocVC As String = "'E31','E32','E33','E34','E41','E43','E44','E45','E46'"

        ' With CambiaEst_F = 1 the list swaps 108 for 120 and also drops rows whose CodigoNCF is 0
        ' with no CodSegNCF. Any other value keeps the default list.
        If CambiaEst_F = 1 Then CondNCFNO = "AND (CodigoNCF NOT IN (1,2,4,80,120,200)) AND NOT (CodigoNCF = 0 AND ISNULL(CodSegNCF,'') = '')"

        ' Both views get the same prefix and code filter and are joined with UNION ALL, so
        ' duplicates are kept and both views must expose matching columns. Rows are sorted newest
        ' FechaE first.
        Filtro = "SET DATEFORMAT YMD;
        SELECT * FROM(
                        SELECT * FROM VW_ADM_eNCF_SAFACT_RALVOTIA WITH (NOLOCK) 
                        WHERE   PrefixNCF IN(" & TipsDocVC & ") 
                            " & CondNCFNO & "
                    UNION ALL
                        SELECT * FROM VW_ADM_eNCF_SACOMP_RALVOTIA WITH (NOLOCK) 
                        WHERE   PrefixNCF IN(" & TipsDocVC & ") 
                            " & CondNCFNO & "
                    ) A
        ORDER BY FechaE DESC"

        Try
            ResulSql = ValidarConex()
            If ResulSql <> "" Then Throw New ArgumentException(ResulSql & vbNewLine & ConxSQL)

            Using cn As New SqlConnection(ConxSQL)
                Using cmd As New SqlCommand(Filtro, cn)
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = 1800
                    cn.Open()

                    Using da As New SqlDataAdapter(cmd)
                        Using dt As New DataTable
                            da.Fill(dt)
                            Return dt
                        End Using
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ErrorLog = "Error mostrando FACTURAS VC" & vbNewLine & ex.Message & vbNewLine & " * * *" & vbNewLine & Filtro & vbNewLine & " * * *" & vbNewLine
            Return Nothing
        End Try
    End Function

    Function MostrarSAITEMDOC(ByRef TipoDoc_F As String, NumeroD_F As String, CodigoCP_F As String) As DataTable
        Dim sSQL As String = "", ResulSql As String = ""
        Dim Filtro As String = "", Filtro2 As String = "", Filtro3 As String = ""

        ' An empty argument omits both its filter and its parameter, which keeps placeholders and
        ' parameters paired; Nothing counts as empty in VB string comparison. If all three are
        ' empty, every row of both views is returned. IN with one parameter matches a single
        ' value, so a comma list is compared as one string.
        If TipoDoc_F <> "" Then Filtro = "AND TipoDoc IN(@TipoDoc) "
        If NumeroD_F <> "" Then Filtro2 = "AND NumeroD =@NumeroD "
        If CodigoCP_F <> "" Then Filtro3 = "AND Codigo =@Codigo "

        ' (1=1) lets each optional filter begin with AND. For example, with only NumeroD given,
        ' both SELECTs read WHERE (1=1) AND NumeroD =@NumeroD, and the combined rows come out
        ' ordered by NroLinea.
        sSQL = "SET DATEFORMAT YMD;
	SELECT * FROM(
			    SELECT * FROM VW_ADM_eNCF_SAITEMFAC_RALVOTIA WITH (NOLOCK) WHERE (1=1) " & Filtro & Filtro2 & Filtro3 & "
		    UNION ALL
			    SELECT * FROM VW_ADM_eNCF_SAITEMCOM_RALVOTIA WITH (NOLOCK) WHERE (1=1) " & Filtro & Filtro2 & Filtro3 & "
                ) A
	ORDER BY NroLinea"

        Try
            ResulSql = ValidarConex()
            If ResulSql <> "" Then Throw New ArgumentException(ResulSql & vbNewLine & ConxSQL)

            Using cn As New SqlConnection(ConxSQL)
                Using cmd As New SqlCommand(sSQL, cn)
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = 1800
                    ' Parameters are added only for non-empty arguments, matching the placeholders
                    ' built above.
                    If TipoDoc_F <> "" Then cmd.Parameters.AddWithValue("@TipoDoc", TipoDoc_F)
                    If NumeroD_F <> "" Then cmd.Parameters.AddWithValue("@NumeroD", NumeroD_F)
                    If CodigoCP_F <> "" Then cmd.Parameters.AddWithValue("@Codigo", CodigoCP_F)
                    cn.Open()

                    Using da As SqlDataAdapter = New SqlDataAdapter(cmd)
                        Using dt As DataTable = New DataTable()
                            da.Fill(dt)
                            Return dt
                        End Using
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ErrorLog = "Error mostrando SAITEM_RALVOTIA ! ! !" & vbNewLine & ex.Message & vbNewLine & " * * *" & vbNewLine & sSQL & vbNewLine & " * * *" & vbNewLine
            Return Nothing
        End Try
    End Function

    Function MostrarSAIPAFDOC(ByRef TipoDoc_F As String, NumeroD_F As String, CodigoCP_F As String) As DataTable
        Dim sSQL As String = "", ResulSql As String = ""
        Dim Filtro As String = "", Filtro2 As String = "", Filtro3 As String = ""

        ' Uses the same optional filters and parameter pairing as MostrarSAITEMDOC.
        If TipoDoc_F <> "" Then Filtro = "AND TipoDoc IN(@TipoDoc) "
        If NumeroD_F <> "" Then Filtro2 = "AND NumeroD =@NumeroD "
        If CodigoCP_F <> "" Then Filtro3 = "AND Codigo =@Codigo "

        ' Unlike the item query, only rows with Monto above zero are kept, and no sort order is
        ' applied.
        sSQL = "SET DATEFORMAT YMD;
	SELECT * FROM(
			    SELECT * FROM VW_ADM_eNCF_SAIPAVTA_RALVOTIA WITH (NOLOCK) WHERE (Monto>0) " & Filtro & Filtro2 & Filtro3 & "
		    UNION ALL
			    SELECT * FROM VW_ADM_eNCF_SAIPACOM_RALVOTIA WITH (NOLOCK) WHERE (Monto>0) " & Filtro & Filtro2 & Filtro3 & "
                ) A"

        Try
            ResulSql = ValidarConex()
            If ResulSql <> "" Then Throw New ArgumentException(ResulSql & vbNewLine & ConxSQL)

            Using cn As New SqlConnection(ConxSQL)
                Using cmd As New SqlCommand(sSQL, cn)
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = 1800
                    If TipoDoc_F <> "" Then cmd.Parameters.AddWithValue("@TipoDoc", TipoDoc_F)
                    If NumeroD_F <> "" Then cmd.Parameters.AddWithValue("@NumeroD", NumeroD_F)
                    If CodigoCP_F <> "" Then cmd.Parameters.AddWithValue("@Codigo", CodigoCP_F)
                    cn.Open()

                    Using da As SqlDataAdapter = New SqlDataAdapter(cmd)
                        Using dt As DataTable = New DataTable()
                            da.Fill(dt)
                            Return dt
                        End Using
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ErrorLog = "Error mostrando SAIPA_RALVOTIA" & vbNewLine & ex.Message & vbNewLine & " * * *" & vbNewLine & sSQL & vbNewLine & " * * *" & vbNewLine
            Return Nothing
        End Try
    End Function

    Function MostrarSATAXFDOC(ByRef TipoDoc_F As String, NumeroD_F As String, CodigoCP_F As String) As DataTable
        'Genera una tabla con los datos de impuestos recolectados en SATAXDOC - LUEGO EN SACUENTA - GTOS
        Dim sSQL As String = "", ResulSql As String = ""
        Dim Filtro As String = "", Filtro2 As String = "", Filtro3 As String = ""

        If TipoDoc_F <> "" Then Filtro = "AND TipoDoc IN(@TipoDoc) "
        If NumeroD_F <> "" Then Filtro2 = "AND NumeroD =@NumeroD "
        If CodigoCP_F <> "" Then Filtro3 = "AND Codigo =@Codigo "

        ' NroLinea is generated over the combined sales and purchase rows, numbered from 1 in
        ' descending CodTaxs order.
        sSQL = "SET DATEFORMAT YMD;
	SELECT ROW_NUMBER() OVER(ORDER BY CodTaxs DESC) AS NroLinea,* FROM(
			    SELECT * FROM VW_ADM_eNCF_SATAXVTA_RALVOTIA WITH (NOLOCK) WHERE (1=1) " & Filtro & Filtro2 & Filtro3 & "
		    UNION ALL
			    SELECT * FROM VW_ADM_eNCF_SATAXCOM_RALVOTIA WITH (NOLOCK) WHERE (1=1) " & Filtro & Filtro2 & Filtro3 & "
            ) A"

        Try
            ResulSql = ValidarConex()
            If ResulSql <> "" Then Throw New ArgumentException(ResulSql & vbNewLine & ConxSQL)

            Using cn As New SqlConnection(ConxSQL)
                Using cmd As New SqlCommand(sSQL, cn)
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = 1800
                    If TipoDoc_F <> "" Then cmd.Parameters.AddWithValue("@TipoDoc", TipoDoc_F)
                    If NumeroD_F <> "" Then cmd.Parameters.AddWithValue("@NumeroD", NumeroD_F)
                    If CodigoCP_F <> "" Then cmd.Parameters.AddWithValue("@Codigo", CodigoCP_F)
                    cn.Open()

                    Using da As SqlDataAdapter = New SqlDataAdapter(cmd)
                        Using dt As DataTable = New DataTable()
                            da.Fill(dt)
                            Return dt
                        End Using
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ErrorLog = "Error mostrando SATAXDOC_RALVOTIA" & vbNewLine & ex.Message & vbNewLine & " * * *" & vbNewLine & sSQL & vbNewLine & " * * *" & vbNewLine
            Return Nothing
        End Try
    End Function

    Function ModificarFacturaProcesada(ByRef CodSegNCF_F As String, CodigoNCF_F As String, StatusNCF_F As String, FechaFNCF_F As String, FechaENCF_F As String, NumeroNCF_F As String, TipoDoc_F As String, CodigoCP_F As String) As String
        ' Codes 118 and 113 are stored as 80. The String argument is compared numerically, so an
        ' empty or non-numeric code raises an exception before the Try and reaches the caller
        ' instead of the returned text.
        If CodigoNCF_F = 118 Or CodigoNCF_F = 113 Then CodigoNCF_F = 80

        Dim ResulSql As String = "", ScriptSQL As String = "", Tabla As String = "", TipoComFAC As String = "", CodCPFAC As String = ""
        Dim NewStatus As String = "", Filtro2 As String = "", FechaFNCF As String = "", FechaENCF As String = ""
        Dim FecENCF As String() = Split(FechaENCF_F, "-")
        ' The status is cut to its first 100 characters.
        NewStatus = Mid(StatusNCF_F, 1, 100)

        ' Dates are rebuilt only when both are given; otherwise both parameters go out as empty
        ' strings. Reading each input as A-B-C, FechaENCF becomes the date part of C, then B, then
        ' A, and FechaFNCF adds C's time. So dd-MM-yyyy hh:mm:ss becomes yyyyMMdd and yyyyMMdd
        ' hh:mm:ss. Input without those separators throws before the Try.
        If FechaENCF_F <> "" AndAlso FechaFNCF_F <> "" Then
            FechaENCF = Split(FecENCF(2), " ")(0) & FecENCF(1) & FecENCF(0)
            Dim FecFFac As String() = Split(FechaFNCF_F, "-")
            Dim HoraFFac As String() = Split(FecFFac(2), " ")
            FechaFNCF = HoraFFac(0) & FecFFac(1) & FecFFac(0) & " " & HoraFFac(1)
        End If

        If TipoDoc_F = "H" OrElse TipoDoc_F = "I" Then
            Tabla = "SACOMP" : TipoComFAC = "TipoCom" : CodCPFAC = "CodProv"
        Else
            Tabla = "SAFACT" : TipoComFAC = "TipoFac" : CodCPFAC = "CodClie"
        End If

        ' When a security code is given, the update applies only if no other document in the same
        ' table already holds it; the target document holding it does not block. With an empty
        ' code no check is made.
        If CodSegNCF_F <> "" Then Filtro2 = "AND NOT EXISTS (SELECT 1 FROM " & Tabla & " T2 WHERE T2.CodSegNCF = @CodSegNCF AND NOT (T2.NumeroD = @NumeroNCF AND T2." & TipoComFAC & " = @TipoDoc AND T2." & CodCPFAC & " = @CodCP));"

        ' The row is matched on NumeroD equal to the NCF number parameter, plus type and customer
        ' or supplier code. Zero matches update nothing and still return an empty string.
        ScriptSQL = "SET DATEFORMAT YMD;
    UPDATE " & Tabla & " SET 
        FechaFNCF = @FechaFNCF,
        FechaENCF = @FechaENCF,
        CodSegNCF = @CodSegNCF,
        NumeroNCF = @NumeroNCF,
        CodigoNCF = @CodigoNCF,
        StatusNCF = @StatusNCF
    WHERE NumeroD = @NumeroNCF
        AND " & TipoComFAC & " = @TipoDoc
        AND " & CodCPFAC & " = @CodCP
       " & Filtro2

        Try
            ResulSql = ValidarConex()
            If ResulSql <> "" Then Throw New ArgumentException(ResulSql & vbNewLine & ConxSQL)

            Using cn As New SqlConnection(ConxSQL)
                Using cmd As New SqlCommand(ScriptSQL, cn)
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = 1800

                    cmd.Parameters.AddWithValue("@FechaFNCF", FechaFNCF)
                    cmd.Parameters.AddWithValue("@FechaENCF", FechaENCF)
                    cmd.Parameters.AddWithValue("@CodSegNCF", CodSegNCF_F)
                    cmd.Parameters.AddWithValue("@NumeroNCF", NumeroNCF_F)
                    cmd.Parameters.AddWithValue("@CodigoNCF", CodigoNCF_F)
                    cmd.Parameters.AddWithValue("@StatusNCF", NewStatus)
                    cmd.Parameters.AddWithValue("@TipoDoc", TipoDoc_F)
                    cmd.Parameters.AddWithValue("@CodCP", CodigoCP_F)

                    cn.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            Return ""
        Catch ex As Exception
            Return "Error al actualizar StatusNCF en Documento Tipo " & TipoDoc_F & vbNewLine & ex.Message & vbNewLine & " * * *" & vbNewLine & ScriptSQL & vbNewLine & " * * *" & vbNewLine
        End Try
    End Function

    ''' <summary>
    ''' Runs the same update as ModificarFacturaProcesada, with the same code mapping, date
    ''' rebuilding, table choice and duplicate-code guard.
    ''' </summary>
    Function ModificarEstatusFactura(ByRef CodSegNCF_F As String, CodigoNCF_F As String, StatusNCF_F As String, FechaFNCF_F As String, FechaENCF_F As String, NumeroNCF_F As String, TipoDoc_F As String, CodigoCP_F As String) As String
        If CodigoNCF_F = 118 Or CodigoNCF_F = 113 Then CodigoNCF_F = 80
        Dim ResulSql As String = "", ScriptSQL As String = "", Tabla As String = "", TipoComFAC As String = "", CodCPFAC As String = ""
        Dim NewStatus As String = "", Filtro2 As String = "", FechaFNCF As String = "", FechaENCF As String = ""
        Dim FecENCF As String() = Split(FechaENCF_F, "-")
        NewStatus = Mid(StatusNCF_F, 1, 100)

        If FechaENCF_F <> "" AndAlso FechaFNCF_F <> "" Then
            FechaENCF = Split(FecENCF(2), " ")(0) & FecENCF(1) & FecENCF(0)
            Dim FecFFac As String() = Split(FechaFNCF_F, "-")
            Dim HoraFFac As String() = Split(FecFFac(2), " ")
            FechaFNCF = HoraFFac(0) & FecFFac(1) & FecFFac(0) & " " & HoraFFac(1)
        End If

        If TipoDoc_F = "H" OrElse TipoDoc_F = "I" Then
            Tabla = "SACOMP" : TipoComFAC = "TipoCom" : CodCPFAC = "CodProv"
        Else
            Tabla = "SAFACT" : TipoComFAC = "TipoFac" : CodCPFAC = "CodClie"
        End If

        If CodSegNCF_F <> "" Then Filtro2 = "AND NOT EXISTS (SELECT 1 FROM " & Tabla & " T2 WHERE T2.CodSegNCF = @CodSegNCF AND NOT (T2.NumeroD = @NumeroNCF AND T2." & TipoComFAC & " = @TipoDoc AND T2." & CodCPFAC & " = @CodCP));"
        ScriptSQL = "SET DATEFORMAT YMD;
    UPDATE " & Tabla & " SET 
        FechaFNCF = @FechaFNCF,
        FechaENCF = @FechaENCF,
        CodSegNCF = @CodSegNCF,
        NumeroNCF = @NumeroNCF,
        CodigoNCF = @CodigoNCF,
        StatusNCF = @StatusNCF
    WHERE NumeroD = @NumeroNCF
        AND " & TipoComFAC & " = @TipoDoc
        AND " & CodCPFAC & " = @CodCP
       " & Filtro2

        Try
            ResulSql = ValidarConex()
            If ResulSql <> "" Then Throw New ArgumentException(ResulSql & vbNewLine & ConxSQL)

            Using cn As New SqlConnection(ConxSQL)
                Using cmd As New SqlCommand(ScriptSQL, cn)
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = 1800

                    cmd.Parameters.AddWithValue("@FechaFNCF", FechaFNCF)
                    cmd.Parameters.AddWithValue("@FechaENCF", FechaENCF)
                    cmd.Parameters.AddWithValue("@CodSegNCF", CodSegNCF_F)
                    cmd.Parameters.AddWithValue("@NumeroNCF", NumeroNCF_F)
                    cmd.Parameters.AddWithValue("@CodigoNCF", CodigoNCF_F)
                    cmd.Parameters.AddWithValue("@StatusNCF", NewStatus)
                    cmd.Parameters.AddWithValue("@TipoDoc", TipoDoc_F)
                    cmd.Parameters.AddWithValue("@CodCP", CodigoCP_F)

                    cn.Open()
                    ' The affected-row count is not used, so a blocked or unmatched update still
                    ' returns an empty string.
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            Return ""
        Catch ex As Exception
            Return "Error al actualizar StatusNCF en Documento Tipo " & TipoDoc_F & vbNewLine & ex.Message & vbNewLine & " * * *" & vbNewLine & ScriptSQL & vbNewLine & " * * *" & vbNewLine
        End Try
    End Function

End Module
