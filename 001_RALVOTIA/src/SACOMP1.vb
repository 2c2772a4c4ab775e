''' <summary>
''' Maintains a SQL Server view that lists purchase documents from SACOMP together with provider
''' data, fiscal receipt numbers and preformatted dates. The two routines share the connection cnn:
''' each calls Conexion, runs one statement on cnn and closes it in Finally. Neither returns a
''' result or rethrows, so a caller can only learn of a failure through the message box.
''' </summary>
Module SACOMP1
    ''' <summary>
    ''' Drops the view when it exists so that Crear_Vista_eNCF_SACOMP can run, since CREATE VIEW
    ''' fails on an existing name. Errors go to a message box and are not rethrown, so the caller
    ''' carries on.
    ''' </summary>
    Public Sub Borrar_Vista_eNCF_SACOMP()
        Conexion()
        ' The check matches sysobjects by name alone, so the DROP runs only when some object with
        ' that name is present, and a second call does nothing.
        Dim SQL As String = "IF EXISTS (SELECT * FROM sysobjects WHERE name='VW_ADM_eNCF_SACOMP_RALVOTIA') 
    BEGIN
        DROP VIEW [dbo].[VW_ADM_eNCF_SACOMP_RALVOTIA]
    END"
        Dim cmd As New SqlClient.SqlCommand(SQL, cnn)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al borrar Vista VW_ADM_eNCF_SACOMP_RALVOTIA", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Closes the shared connection whether or not the statement succeeded.
            If cnn.State = ConnectionState.Open Then cnn.Close()
        End Try
    End Sub
    ''' <summary>
    ''' WITH ENCRYPTION keeps the view's text unreadable in the database, so this string is the only
    ''' place to change it: drop and recreate.
    ''' </summary>
    Public Sub Crear_Vista_eNCF_SACOMP()
        Conexion()
        Dim SQL As String = "CREATE VIEW VW_ADM_eNCF_SACOMP_RALVOTIA WITH ENCRYPTION AS
	SELECT
		A.FechaE,A.NumeroD,A.Descrip,A.TipoCom AS TipoDoc,A.CodProv AS Codigo,A.NroUnico,
		A.CodUsua,A.CodUsua CodVend,A.CodUbic,A.CodEsta,
		A.OTipo,A.ONumero,A.FechaV,A.ID3,ISNULL(F.TipoPrv,1) TipoPrv,A.OrdenC,
		''CodZona,F.Observa,0 TipoPVP,0 LimiteCred,F.PagosA,F.Saldo,F.Movil,
        F.ID3 PROV_RNC,
        F.Descrip PROV_RZO,
        F.Represent PROV_REP,
        F.Email PROV_EMA,
        F.Telef PROV_TLF,
        A.PrefixNCF PROV_TPROV,
        ISNULL(F.Direc1,'') +' '+ ISNULL(F.Direc2,'') PROV_DIR,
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
	FROM SACOMP A WITH (NOLOCK)
		OUTER APPLY (SELECT 
						PrefixIni=SUBSTRING(A.NumeroD,PATINDEX('%[A-Za-z]%', A.NumeroD),1),
						PrefixMod=SUBSTRING(A.NumeroR,PATINDEX('%[A-Za-z]%', A.NumeroR),1),
						LenENCF=PATINDEX('%[A-Za-z]%', A.NumeroD),
						LenNCFM=PATINDEX('%[A-Za-z]%', A.NumeroR)
		) AS V
		LEFT JOIN SAPROV F WITH (NOLOCK) ON F.CodProv=A.CodProv
        LEFT JOIN SACOMP J WITH (NOLOCK) ON J.NumeroD=A.NumeroR AND J.TipoCom='H' AND J.CodProv=A.CodProv
        LEFT JOIN RalvotiaConfigMELNEREX K WITH (NOLOCK) ON K.IdConf=1
		LEFT JOIN SACORRELSIS M WITH (NOLOCK) ON M.Prefijo<>'' AND M.Prefijo=A.PrefixNCF
		OUTER APPLY (SELECT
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
										WHEN 'E41' THEN 'FACTURA DE COMPRAS ELECTRONICA'
										WHEN 'E43' THEN 'FACTURA DE GASTOS MENORES ELECTRONICA'
										WHEN 'E44' THEN 'FACTURA REGIMEN ESPECIAL ELECTRONICA'
										WHEN 'E45' THEN 'FACTURA GUBERNAMENTAL ELECTRONICA'
										WHEN 'E46' THEN 'FACTURA EXPORTACION ELECTRONICA'
										ELSE 'RECIBO DE CAJA'
									END
								END) AS P
	WHERE A.TipoCom IN('H','I') AND A.PrefixNCF IN('E43','E41')"
        ' In the SQL text, '' before CodZona is an empty SQL string, so the view returns CodZona
        ' as a blank column. The J join finds the type H document of the same provider whose
        ' NumeroD equals this NumeroR. DiasNCFM counts the days from that document, and it is 0
        ' when none is found.
        Dim cmd As New SqlClient.SqlCommand(SQL, cnn)
        Try
            ' TipoEcf is characters 2 and 3 of PrefixNCF, so E41 gives '41'. FechaVNCF shows
            ' M.ValHasta as dd-mm-yyyy, or 31-12 of the issue year when no SACORRELSIS row
            ' matches. TipPagNCF is 1 when Contado is above zero and 2 otherwise.
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            ' The most likely failure is an existing view, which happens when
            ' Borrar_Vista_eNCF_SACOMP was not run first. The error is shown and the routine
            ' returns normally.
            MessageBox.Show(ex.Message, "Error al crear Vista VW_ADM_eNCF_SACOMP_RALVOTIA", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Same cleanup as in Borrar_Vista_eNCF_SACOMP: cnn is closed only when it is open,
            ' whether the create succeeded or not.
            If cnn.State = ConnectionState.Open Then cnn.Close()
        End Try
    End Sub

End Module
