' Builds the SQL Server view that exposes each SAFACT sale document with its client data, fiscal
' receipt (NCF) data and totals, and asks the server to recalculate one invoice. Each routine
' calls Conexion() and then runs a single command on cnn. Its Finally block closes cnn whenever it
' is open, so cnn is not left open between calls. Borrar_Vista_eNCF_SAFACT must run before
' Crear_Vista_eNCF_SAFACT when the view already exists, because CREATE VIEW fails on a name that
' is already in use. Failures are shown in a message box and are not thrown to the caller.
Imports System.Data.SqlClient

Module SAFACT1

#Region "Campos"
    ''' <summary>
    ''' These are public Module fields, so the whole program reads and overwrites one shared copy of
    ''' each value, and only one set of these values can be held at a time.
    ''' </summary>
    Public CodClie As String
    Public ID3 As String
    Public Descrip As String
    Public DirClie As String
    Public Telef As String
    Public Movil As String
    Public Email As String
    Public CodVend As String
    Public CodUsua As String
    Public CodUbic As String
    Public Represent As String
    Public NumeroD As String
    Public NroUnico As String
    Public StatusNCF As String
    Public CodItem As String
    Public NroCtrol_Ult As String
    Public NroCtrol_Pre As String
    Public NroCtrol As String
    Public TipoComp As String
    Public VerComp As String
    Public ModDescrip1 As String
    Public ExistenADE As Integer
    Public EsModifica As Boolean
    Public MtoOpeDescto As Decimal
    Public MtoTotDescto As Decimal
    Public MtoForDescto As Decimal
    Public PorcenDescto As Decimal
    Public NroLinea As String
    Public NroLineaA As String
    Public CantMayor As Decimal
    Public PVP_Clie As String
    Public PVP_Item As String
    Public PVP_Gene As String
    Public PVP_EsClie As String
    Public TipoPVP As String
    Public EsDepUnic As String
    Public OTipo As String
    Public ONumero As String
    Public OTipoM As String
    Public ONumeroM As String
    Public FechaE As String
    Public FechaV As String
    Public FechaI As String
    Public FechaC As String
    Public PeriodoF As String
    Public TotalOpe As Decimal
    Public MtoTotal As Decimal
    Public Monto As Decimal
    Public MtoTax As Decimal
    Public Fletes As Decimal
    Public Descto1 As Decimal
    Public Descto2 As Decimal
    Public PorctDesc1 As Decimal
    Public PorctDesc2 As Decimal
    Public TExento As Decimal
    Public TGravable As Decimal
    Public Contado As Decimal
    Public Credito As Decimal
    Public CancelI As Decimal
    Public CancelA As Decimal
    Public CancelE As Decimal
    Public CancelC As Decimal
    Public CancelT As Decimal
    Public CancelG As Decimal
    Public CancelP As Decimal
    Public Cambio As Decimal
    Public MtoTaxI As Decimal
    Public TotalPrd As Decimal
    Public TotalSrv As Decimal
    Public CostoPrd As Decimal
    Public CostoSrv As Decimal
    Public DesctoP As Decimal
    Public Factor As Decimal
    Public MontoMEx As Decimal
    Public SaldoMEx As Decimal
    Public Descrip1 As String
    Public Descrip2 As String
    Public Descrip3 As String
    Public Descrip4 As String
    Public Descrip5 As String
    Public Descrip6 As String
    Public Descrip7 As String
    Public Descrip8 As String
    Public Descrip9 As String
    Public Descrip10 As String
#End Region

    ''' <summary>
    ''' The view is dropped only when sysobjects has an object with that name, so the call does
    ''' nothing on a database where the view was never created.
    ''' </summary>
    Public Sub Borrar_Vista_eNCF_SAFACT()
        Conexion()
        Dim comando As String = "IF EXISTS (SELECT * FROM sysobjects WHERE name='VW_ADM_eNCF_SAFACT_RALVOTIA') 
    BEGIN
        DROP VIEW [dbo].[VW_ADM_eNCF_SAFACT_RALVOTIA]
    END"
        Dim Borrar As New SqlClient.SqlCommand(comando, cnn)
        Try

            Borrar.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al borrar Vista VW_ADM_eNCF_SAFACT_RALVOTIA", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

            ' This runs after both success and failure, so cnn is closed before the routine
            ' returns either way.
            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If

        End Try
    End Sub

    ''' <summary>
    ''' CREATE VIEW fails if the name still exists, and that failure is only reported, so
    ''' Borrar_Vista_eNCF_SAFACT has to run first. CLIE_TCLI maps TipoCli 0, 1, 4 and 5 to E31, E32,
    ''' E45 and E44, and any other value or a missing client gives E32. J is the document named by
    ''' NumeroR with TipoFac A or B. FechaVNCF falls back to '31-12-' plus the year of FechaE when
    ''' no SACORRELSIS prefix matches. The day counts become 0 when either date is NULL.
    ''' </summary>
    Public Sub Crear_Vista_eNCF_SAFACT()
        Conexion()

        ' Money columns are cast to DECIMAL(16,2). TOT_FACT adds TGravable, TExento, MtoTax and
        ' Fletes, e.g. 100 + 50 + 18 + 5 = 173.00. V finds the first letter in NumeroD and
        ' NumeroR, and P keeps 11 characters from that letter for B or 13 for E. With no letter,
        ' PATINDEX gives 0, the prefix is empty and the whole number is kept. TipoEcf is
        ' characters 2–3 of PrefixNCF only for E documents, e.g. 'E31' gives '31', and '0'
        ' otherwise. TipPagNCF is 1 when Contado > 0 and 2 otherwise.
        Dim comando As String = "CREATE VIEW VW_ADM_eNCF_SAFACT_RALVOTIA WITH ENCRYPTION AS
	SELECT
		A.FechaE,A.NumeroD,A.Descrip,A.TipoFac AS TipoDoc,A.CodClie AS Codigo,A.NroUnico,
		A.CodUsua,A.CodVend,A.CodUbic,A.CodEsta,
		A.OTipo,A.ONumero,A.FechaV,A.ID3,ISNULL(F.TipoCli,1) TipoCli,A.OrdenC,
		F.CodZona,F.Observa,F.TipoPVP,F.LimiteCred,F.PagosA,F.Saldo,F.Movil,
        F.ID3 CLIE_RNC,
        F.Descrip CLIE_RZO,
        F.Represent CLIE_REP,
        F.Email CLIE_EMA,
        F.Telef CLIE_TLF,
        P.CLIE_TCLI,
        ISNULL(F.Direc1,'') +' '+ ISNULL(F.Direc2,'') CLIE_DIR,
        CAST(A.TGravable AS DECIMAL(16,2)) TGravable,
        CAST(A.Monto AS DECIMAL(16,2)) Monto,
        CAST(A.MtoTotal AS DECIMAL(16,2)) MtoTotal,
        CAST(A.MtoTax AS DECIMAL(16,2)) MtoTax,
        CAST(A.Fletes AS DECIMAL(16,2)) Fletes,
        CAST(A.TExento AS DECIMAL(16,2)) TExento,
        CAST(A.TGravable+A.TExento+A.MtoTax+A.Fletes AS DECIMAL(16,2)) TOT_FACT,
        CAST(A.Descto1+A.Descto2 AS DECIMAL(16,2)) DesctoG,
        CAST(A.PorctDesc1+A.PorctDesc2 AS DECIMAL(16,2)) PorctDescG,
        CAST(A.Descto1 AS DECIMAL(16,2)) Descto1,
        CAST(A.Descto2 AS DECIMAL(16,2)) Descto2,
        CAST(A.PorctDesc1 AS DECIMAL(16,2)) PorctDesc1,
        CAST(A.PorctDesc2 AS DECIMAL(16,2)) PorctDesc2,
        CAST(A.RetenIVA AS DECIMAL(16,2)) RetenIVA,
        CAST(A.CancelI  AS DECIMAL(16,2)) RetenISR,
		A.Contado,A.Credito,A.TotalPrd,A.TotalSrv,A.Factor,A.NumeroR,
		A.Notas1,A.Notas2,A.Notas3,A.Notas4,A.Notas5,A.Notas6,A.Notas7,A.Notas8,A.Notas9,A.Notas10,
        IIF(A.Contado>0,1,2) TipPagNCF,
		ISNULL(CONVERT(VARCHAR(10),M.ValHasta,105),CONCAT('31-12-',YEAR(A.FechaE))) FechaVNCF,
        CONVERT(VARCHAR(10),A.FechaV,105) FechaVFAC,
        CONVERT(VARCHAR(10),A.FechaE,105) FechaENCF,
        CONVERT(VARCHAR(10),J.FechaE,105) FechaNCFM,
        ISNULL(DATEDIFF(DAY,A.FechaE,A.FechaV),0) DiasCrNCF,
        ISNULL(DATEDIFF(DAY,J.FechaE,A.FechaE),0) DiasNCFM,
		P.NumeroNCF,
		P.NumeroNCFM,
		A.PrefixNCF,
		A.PrefixNCFM,
        P.TipoComp,
        P.TipoEcf,
        A.CodSegNCF,A.StatusNCF,A.CodigoNCF,K.EnvEmail,K.FechaE FechaS
	FROM SAFACT A WITH (NOLOCK)
		OUTER APPLY (SELECT 
						PrefixIni=SUBSTRING(A.NumeroD,PATINDEX('%[A-Za-z]%', A.NumeroD),1),
						PrefixMod=SUBSTRING(A.NumeroR,PATINDEX('%[A-Za-z]%', A.NumeroR),1),
						LenENCF=PATINDEX('%[A-Za-z]%', A.NumeroD),
						LenNCFM=PATINDEX('%[A-Za-z]%', A.NumeroR)
		) AS V
		LEFT JOIN SACLIE F WITH (NOLOCK) ON F.CodClie=A.CodClie
        LEFT JOIN SAFACT J WITH (NOLOCK) ON J.NumeroD=A.NumeroR AND J.TipoFac IN('A','B') 
        LEFT JOIN RalvotiaConfigMELNEREX K WITH (NOLOCK) ON K.IdConf=1
		LEFT JOIN SACORRELSIS M WITH (NOLOCK) ON M.Prefijo<>'' AND M.Prefijo=A.PrefixNCF
		OUTER APPLY (SELECT
						CLIE_TCLI=CASE 
							WHEN F.TipoCli=0 THEN 'E31'
							WHEN F.TipoCli=1 THEN 'E32'
							WHEN F.TipoCli=4 THEN 'E45'
							WHEN F.TipoCli=5 THEN 'E44'
						ELSE 'E32' END,
						TipoEcf=IIF(V.PrefixIni='E',SUBSTRING(A.PrefixNCF,2,2),'0'),
						NumeroNCF=CASE V.PrefixIni
									WHEN 'B' THEN SUBSTRING(A.NumeroD,V.LenENCF,11)
									WHEN 'E' THEN SUBSTRING(A.NumeroD,V.LenENCF,13)
								ELSE ISNULL(A.NumeroD,'') END,
						NumeroNCFM=CASE V.PrefixMod
									WHEN 'B' THEN SUBSTRING(A.NumeroR,V.LenNCFM,11)
									WHEN 'E' THEN SUBSTRING(A.NumeroR,V.LenNCFM,13)
								ELSE ISNULL(A.NumeroR,'') END,
						TipoComp=CASE A.PrefixNCF
									WHEN 'B01' THEN 'FACTURA DE CREDITO FISCAL'
									WHEN 'B02' THEN 'FACTURA DE CONSUMO'
									WHEN 'B03' THEN 'NOTA DE DEBITO FISCAL'
									WHEN 'B04' THEN 'NOTA DE CREDITO FISCAL'
									WHEN 'B14' THEN 'FACTURA REGIMEN ESPECIAL'
									WHEN 'B15' THEN 'FACTURA GUBERNAMENTAL'
								ELSE 
									CASE A.PrefixNCF
										WHEN 'E31' THEN 'FACTURA DE CREDITO FISCAL ELECTRONICA'
										WHEN 'E32' THEN 'FACTURA DE CONSUMO ELECTRONICA'
										WHEN 'E33' THEN 'NOTA DE DEBITO ELECTRONICA'
										WHEN 'E34' THEN 'NOTA DE CREDITO ELECTRONICA'
										WHEN 'E44' THEN 'FACTURA REGIMEN ESPECIAL ELECTRONICA'
										WHEN 'E45' THEN 'FACTURA GUBERNAMENTAL ELECTRONICA'
										WHEN 'E46' THEN 'FACTURA EXPORTACION ELECTRONICA'
										ELSE 'RECIBO DE CAJA'
									END
								END) AS P"

        Dim crear As New SqlClient.SqlCommand(comando, cnn)
        Try

            crear.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al crear Vista VW_ADM_eNCF_SAFACT_RALVOTIA", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If

        End Try
    End Sub

    Public Function RecalcularFactura(ByRef NumeroD_F As String, ByVal TipoFac_F As String, ByVal PorcFlete As Decimal) As String
        Conexion()
        Dim Retorno As String
        ' SET DATEFORMAT YMD is in the same batch as the EXEC, so year-month-day parsing of date
        ' strings is in effect while the procedure runs.
        Dim comando As String = "SET DATEFORMAT YMD;
    EXEC SP_ADM_RECALCULA_FAC_BT @NumeroD,@TipoFac,@MtoFlet"
        Dim Recalcular As New SqlClient.SqlCommand(comando, cnn)
        Try
            If TipoFac_F = "H" Or TipoFac_F = "I" Then
                Throw New ArgumentException("Solo aplica a facturas de ventas . . .")
            End If

            Recalcular.Parameters.Clear()
            Recalcular.Parameters.AddWithValue("@NumeroD", NumeroD_F)
            Recalcular.Parameters.AddWithValue("@TipoFac", TipoFac_F)
            Recalcular.Parameters.AddWithValue("@MtoFlet", PorcFlete)
            Recalcular.ExecuteNonQuery()
            Retorno = ""
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al recalcular factura", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Retorno = "Error al recalcular factura" & vbCrLf &
                 ex.Message
        Finally

            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If

        End Try
        Return Retorno
    End Function

End Module
