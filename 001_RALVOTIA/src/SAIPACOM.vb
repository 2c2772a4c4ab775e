''' <summary>
''' Builds and reads a SQL Server view that turns each SACOMP purchase header into one row per
''' payment-form code, with the amount paid that way. Rebuilding means calling
''' Borrar_Vista_eNCF_SAIPACOM and then Crear_Vista_eNCF_SAIPACOM, because CREATE VIEW fails when
''' the view already exists; both use the shared cnn set up by Conexion(). The two Mostrar functions
''' query the view on their own connection, optionally filtered by document number and by a list of
''' types, and return a DataTable or Nothing on error.
''' </summary>
Module SAIPACOM
    Public Sub Borrar_Vista_eNCF_SAIPACOM()
        ' ExecuteNonQuery runs on the shared cnn, so Conexion() must come first; the Finally block
        ' closes cnn again whether the drop worked or not.
        Conexion()
        Dim SQL As String = "IF EXISTS (SELECT * FROM sysobjects WHERE name='VW_ADM_eNCF_SAIPACOM_RALVOTIA') 
    BEGIN
        DROP VIEW [dbo].[VW_ADM_eNCF_SAIPACOM_RALVOTIA]
    END"
        Dim cmd As New SqlClient.SqlCommand(SQL, cnn)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al borrar Vista VW_ADM_eNCF_SAIPACOM_RALVOTIA", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If cnn.State = ConnectionState.Open Then cnn.Close()
        End Try
    End Sub
    Public Sub Crear_Vista_eNCF_SAIPACOM()
        Conexion()
        ' The inner query unpivots the five payment columns into rows, tags each with an
        ' intermediate code (Credito 94, CancelE 0, CancelC 92, CancelT 3, CancelA 6) and drops
        ' amounts not above zero. The OUTER APPLY maps that code to 1-8, and GROUP BY sums amounts
        ' landing on the same code: CancelC 30 plus CancelT 20 both give code 2, so they become
        ' one row with Monto 50.00, while CancelE 100 gives its own row with TipoPag 1.
        Dim SQL As String = "CREATE VIEW VW_ADM_eNCF_SAIPACOM_RALVOTIA WITH ENCRYPTION AS
    SELECT 
        P.TipoPag,
        CAST(SUM(MontoPag) AS DECIMAL(16,2)) AS Monto,
        NumeroD,TipoCom TipoDoc,CodProv AS Codigo
    FROM (
        SELECT MontoPag, NumeroD, TipoCom, CodProv, TipoPagoSAINT.TipoPag AS TipoPagS
        FROM SACOMP WITH (NOLOCK)
        UNPIVOT (MontoPag FOR TipoPago IN (Credito, CancelE, CancelC, CancelT, CancelA)) AS Unpivoted
        CROSS APPLY (
            SELECT 
                CASE TipoPago
                    WHEN 'Credito' THEN 94
                    WHEN 'CancelE' THEN 0
                    WHEN 'CancelC' THEN 92
                    WHEN 'CancelT' THEN 3
                    WHEN 'CancelA' THEN 6
                END AS TipoPag
        ) AS TipoPagoSAINT
        WHERE MontoPag > 0
    ) AS T
	OUTER APPLY (SELECT 
		TipoPag=CASE 
					WHEN TipoPagS=0 THEN 1           --Efectivo
					WHEN TipoPagS IN (3,5,92) THEN 2 --Transferencia, Deposito, Cheque
					WHEN TipoPagS IN (1,2) THEN 3    --Tarjeta de Débito/Crédito
					WHEN TipoPagS=94 THEN 4          --Venta a Crédito
					WHEN TipoPagS=9 THEN 5           --Bonos o Certificados de regalo
					WHEN TipoPagS=10 THEN 6          --Permuta
					WHEN TipoPagS=6 THEN 7           --Nota de crédito
					ELSE 8                           --Otras Formas de pago
				END) AS P
    GROUP BY P.TipoPag, NumeroD, TipoCom, CodProv;"
        Dim cmd As New SqlClient.SqlCommand(SQL, cnn)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al crear Vista VW_ADM_eNCF_SAIPACOM_RALVOTIA", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If cnn.State = ConnectionState.Open Then cnn.Close()
        End Try
    End Sub
    Private Function ParametrosTipoFac(cmd As SqlClient.SqlCommand, TipoFac_Doc As String) As String
        Dim valores As String() = TipoFac_Doc.Split(New String() {"','"}, StringSplitOptions.None)
        Dim nombres(valores.Length - 1) As String
        For i As Integer = 0 To valores.Length - 1
            nombres(i) = "@TipoFac" & i.ToString()
            cmd.Parameters.AddWithValue(nombres(i), valores(i))
        Next
        Return "AND TipoFac IN(" & String.Join(",", nombres) & ") "
    End Function
    Public Function MostrarFORMASPAGOCOM(ByRef TipoFac_Doc As String, NumeroD_Doc As String) As DataTable
        Dim WHERE_NumeroD As String = ""
        ' The clause and its @NumeroD value are added under the same test, so the placeholder
        ' never appears without its parameter.
        If NumeroD_Doc <> "" Then WHERE_NumeroD = "AND NumeroD =@NumeroD "

        Try
            Using cn As New SqlClient.SqlConnection(Conex.ConxSQL)
                cn.Open()
                Conex.cmd = New SqlClient.SqlCommand("SET DATEFORMAT YMD;
    SELECT * FROM VW_ADM_eNCF_SAIPACOM_RALVOTIA WHERE (Monto>0) " & WHERE_NumeroD)
                Conex.cmd.Connection = cn
                If TipoFac_Doc <> "" Then Conex.cmd.CommandText &= ParametrosTipoFac(Conex.cmd, TipoFac_Doc)
                If NumeroD_Doc <> "" Then Conex.cmd.Parameters.AddWithValue("@NumeroD", NumeroD_Doc)
                Dim CMDTimeout As Integer = 1800
                With Conex.cmd
                    .CommandType = CommandType.Text
                    .CommandTimeout = CMDTimeout
                End With

                ' For this SELECT batch ExecuteNonQuery returns -1, which converts to True, so the
                ' adapter branch is taken and Fill runs the query again to load the rows.
                If Conex.cmd.ExecuteNonQuery Then
                    Using ds As New DataTable
                        Using sd As New SqlClient.SqlDataAdapter(Conex.cmd)
                            sd.Fill(ds)
                            Return ds
                        End Using
                    End Using
                Else
                    Return Nothing
                End If
            End Using
        Catch ex As Exception
            ' Callers get Nothing after the message box and must check for it before reading rows.
            MessageBox.Show(ex.Message, "Error al Mostrar VW_ADM_eNCF_SAIPACOM_RALVOTIA", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        Finally
            If cnn.State = ConnectionState.Open Then cnn.Close()
        End Try
    End Function
    Public Function MostrarSAIPACOM(ByRef TipoFac_Doc As String, NumeroD_Doc As String) As DataTable
        Dim WHERE_NumeroD As String = ""
        If NumeroD_Doc <> "" Then WHERE_NumeroD = "AND NumeroD =@NumeroD "

        Try
            Using cn As New SqlClient.SqlConnection(Conex.ConxSQL)
                cn.Open()
                Conex.cmd = New SqlClient.SqlCommand("SET DATEFORMAT YMD;
    SELECT * FROM VW_ADM_eNCF_SAIPACOM_RALVOTIA WITH (NOLOCK) WHERE (Monto>0) " & WHERE_NumeroD)
                Conex.cmd.Connection = cn
                If TipoFac_Doc <> "" Then Conex.cmd.CommandText &= ParametrosTipoFac(Conex.cmd, TipoFac_Doc)
                If NumeroD_Doc <> "" Then Conex.cmd.Parameters.AddWithValue("@NumeroD", NumeroD_Doc)
                Dim CMDTimeout As Integer = 1800
                With Conex.cmd
                    .CommandType = CommandType.Text
                    .CommandTimeout = CMDTimeout
                End With

                If Conex.cmd.ExecuteNonQuery Then
                    Using ds As New DataTable
                        Using sd As New SqlClient.SqlDataAdapter(Conex.cmd)
                            sd.Fill(ds)
                            Return ds
                        End Using
                    End Using
                Else
                    Return Nothing
                End If
            End Using
        Catch ex As Exception
            ' No dialog here: the message replaces whatever Utilitarios.ErrorLog held, so this
            ' path needs no user interaction.
            Utilitarios.ErrorLog = "Error mostrando VW_ADM_eNCF_SAIPACOM_RALVOTIA" & vbCrLf & ex.Message
            Return Nothing
        Finally
            If cnn.State = ConnectionState.Open Then cnn.Close()
        End Try
    End Function
End Module
