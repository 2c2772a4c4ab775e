''' <summary>
''' Maintains the SQL Server view VW_ADM_eNCF_SATAXCOM_RALVOTIA, which flattens purchase tax data
''' into rows for each tax rate, exempt portion or additional tax of a document.
''' Borrar_Vista_eNCF_SATAXCOM drops the view if it exists, and Crear_Vista_eNCF_SATAXCOM creates
''' it. The drop must run first, or CREATE VIEW fails because the name is taken. Both routines run
''' on the shared cnn connection and close it in Finally, whether or not the statement succeeded.
''' </summary>
Module SATAXCOM
    Public Sub Borrar_Vista_eNCF_SATAXCOM()
        Call Conexion() 'ABRIR CONEXIÓN
        Dim Consulta As String = "IF EXISTS (SELECT * FROM sysobjects WHERE name='VW_ADM_eNCF_SATAXCOM_RALVOTIA') 
    BEGIN
        DROP VIEW [dbo].[VW_ADM_eNCF_SATAXCOM_RALVOTIA]
    END"
        Dim cmd As New SqlClient.SqlCommand(Consulta, cnn)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al borrar Vista VW_ADM_eNCF_SATAXCOM_RALVOTIA", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If cnn.State = ConnectionState.Open Then cnn.Close() 'CERRAR CONEXIÓN
        End Try
    End Sub
    Public Sub Crear_Vista_eNCF_SATAXCOM()
        Call Conexion() 'ABRIR CONEXIÓN
        ' The TAXES CTE stacks three row sources with UNION ALL. The first gives one row per
        ' SATAXCOM tax line. Its Descto is the summed SATAXITC taxable amount minus the line's
        ' taxable base: 1000 against 900 gives 100. The rate is compared with ITBIS1, ITBIS2 and
        ' ITBIS3 of the IdConf=1 row, in that order, to yield indicator 1, 2 or 3; a rate matching
        ' none leaves ITBIS_NCF, MTOIT_NCF and INDIC_NCF NULL. Itbis joins code and rate through
        ' FORMAT '0.##', so 18.50 prints as 18.5.
        Dim Consulta As String = "CREATE VIEW VW_ADM_eNCF_SATAXCOM_RALVOTIA WITH ENCRYPTION AS
WITH TAXES AS (
	SELECT 
		P.PrefixNCF,P.PrefixNCFM,P.Itbis,
		CAST(A.TGravable AS DECIMAL(16,2)) Aplica,
        CAST(A.TGravable AS DECIMAL(16,2)) TGravable,
		CAST(T.TGravable AS DECIMAL(16,2)) TGravable2,
		0 TExento,0 TExento2,0 TotalItem,0 TotFact,
		CAST(T.TGravable-A.TGravable AS DECIMAL(16,2)) Descto,
		CAST(A.Monto AS DECIMAL(16,2)) Monto,
		CAST(A.MtoTax AS DECIMAL(16,2)) MtoTax,
		A.CodTaxs,
		P.ITBIS_NCF,P.MTOIT_NCF,P.INDIC_NCF,
		A.NumeroD,A.TipoCom TipoDoc,F.CodProv Codigo
    FROM SATAXCOM A WITH (NOLOCK)
	LEFT JOIN SACOMP F WITH (NOLOCK) ON F.NumeroD=A.NumeroD AND F.TipoCom=A.TipoCom AND F.CodProv=A.CodProv
	LEFT JOIN RalvotiaConfigMELNEREX B WITH (NOLOCK) ON B.IdConf=1
	LEFT JOIN (SELECT TipoCom,NumeroD,CodTaxs,CodProv,SUM(TGravable)TGravable FROM SATAXITC WITH (NOLOCK) WHERE NroLineaC=0 GROUP BY TipoCom,NumeroD,CodTaxs,CodProv) T ON T.TipoCom=A.TipoCom AND T.NumeroD=A.NumeroD AND T.CodTaxs=A.CodTaxs AND T.CodProv=A.CodProv
	OUTER APPLY (SELECT
					Itbis=A.CodTaxs +' '+ CONVERT(VARCHAR,FORMAT(A.MtoTax,'0.##'))+'%',
					PrefixNCF  = CASE WHEN PATINDEX('%[A-Za-z]%', A.NumeroD) > 0 THEN SUBSTRING(A.NumeroD, PATINDEX('%[A-Za-z]%', A.NumeroD), 3) ELSE '' END,
					PrefixNCFM = CASE WHEN PATINDEX('%[A-Za-z]%', F.NumeroR) > 0 THEN SUBSTRING(F.NumeroR, PATINDEX('%[A-Za-z]%', F.NumeroR), 3) ELSE '' END,
					ITBIS_NCF=CASE 
								WHEN A.MtoTax=B.ITBIS1 THEN 'ITBIS1'
								WHEN A.MtoTax=B.ITBIS2 THEN 'ITBIS2'
								WHEN A.MtoTax=B.ITBIS3 THEN 'ITBIS3' END,
					MTOIT_NCF=CASE 
								WHEN A.MtoTax=B.ITBIS1 THEN CONCAT(CONVERT(VARCHAR,B.ITBIS1),'')
								WHEN A.MtoTax=B.ITBIS2 THEN CONCAT(CONVERT(VARCHAR,B.ITBIS2),'')
								WHEN A.MtoTax=B.ITBIS3 THEN CONCAT(CONVERT(VARCHAR,B.ITBIS3),'') END,
					INDIC_NCF=CASE 
								WHEN A.MtoTax=B.ITBIS1 THEN 1
								WHEN A.MtoTax=B.ITBIS2 THEN 2
								WHEN A.MtoTax=B.ITBIS3 THEN 3 END
				) AS P
----------------------------------------------------------------------------------------------------------------------------
UNION ALL
	SELECT 
		P.PrefixNCF,P.PrefixNCFM,
		'EXENTO'Itbis,0 Aplica,0 TGravable,0 TGravable2,
		CAST(F.TExento AS DECIMAL(16,2)) TExento,
		CAST(I.TExento2 AS DECIMAL(16,2))TExento2,I.TotalItem,F.MtoTotal TotFact,
		CAST(I.TExento2-F.TExento AS DECIMAL(16,2)) Descto,
		CAST(F.TExento AS DECIMAL(16,2)) Monto,
        0 MtoTax,'' CodTaxs,'EXENTO' ITBIS_NCF,0 MTOIT_NCF,4 INDIC_NCF,F.NumeroD,F.TipoCom TipoDoc,F.CodProv Codigo
	FROM SACOMP F WITH (NOLOCK) 
	INNER JOIN(SELECT I.TipoCom,I.NumeroD,I.CodProv,SUM(IIF(I.MtoTax=0,I.TotalItem,0))TExento2,SUM(I.TotalItem) TotalItem FROM SAITEMCOM I WITH (NOLOCK) WHERE I.NroLineaC=0 GROUP BY I.TipoCom,I.NumeroD,I.CodProv) I ON I.TipoCom=F.TipoCom AND I.NumeroD=F.NumeroD AND I.CodProv=F.CodProv
	OUTER APPLY (SELECT
					PrefixNCF  = CASE WHEN PATINDEX('%[A-Za-z]%', F.NumeroD) > 0 THEN SUBSTRING(F.NumeroD, PATINDEX('%[A-Za-z]%', F.NumeroD), 3) ELSE '' END,
					PrefixNCFM = CASE WHEN PATINDEX('%[A-Za-z]%', F.NumeroR) > 0 THEN SUBSTRING(F.NumeroR, PATINDEX('%[A-Za-z]%', F.NumeroR), 3) ELSE '' END
				) AS P
----------------------------------------------------------------------------------------------------------------------------
UNION ALL
	SELECT 
		P.PrefixNCF,P.PrefixNCFM,P.Itbis,
		CAST(F.TGravable+F.TExento AS DECIMAL(16,2)) Aplica,
		CAST(F.TGravable AS DECIMAL(16,2)) TGravable,
		CAST(I.TGravable2 AS DECIMAL(16,2)) TGravable2,
		CAST(F.TExento AS DECIMAL(16,2)) TExento,
		CAST(I.TExento2 AS DECIMAL(16,2))TExento2,I.TotalItem,F.MtoTotal TotFact,
		CAST(I.TotalItem-(F.TGravable+F.TExento) AS DECIMAL(16,2)) Descto,
		CAST(F.Fletes AS DECIMAL(16,2)) Monto,
        0 MtoTax,Q.CodTaxs,'OTROIM' ITBIS_NCF,K.OTROIM,99 INDIC_NCF,F.NumeroD,F.TipoCom TipoDoc,F.CodProv Codigo
	FROM SACOMP F WITH (NOLOCK)
	LEFT JOIN RalvotiaConfigMELNEREX K WITH (NOLOCK) ON K.IdConf=1 AND K.CodOtrI<>'' AND K.OTROIM>0
	LEFT JOIN RalvotiaOtrosImp  Q WITH (NOLOCK) ON Q.CodTaxs=K.CodOtrI
	INNER JOIN(SELECT I.TipoCom,I.NumeroD,I.CodProv,SUM(IIF(I.MtoTax=0,I.TotalItem,0))TExento2,SUM(IIF(I.MtoTax>0,I.TotalItem,0))TGravable2,SUM(I.TotalItem) TotalItem FROM SAITEMCOM I WITH (NOLOCK)	WHERE I.NroLineaC=0 GROUP BY I.TipoCom,I.NumeroD,I.CodProv) I ON I.TipoCom=F.TipoCom AND I.NumeroD=F.NumeroD AND I.CodProv=F.CodProv
	OUTER APPLY (SELECT
					Itbis=CONCAT(Q.Descrip +' ',K.OTROIM)+'%',
					PrefixNCF  = CASE WHEN PATINDEX('%[A-Za-z]%', F.NumeroD) > 0 THEN SUBSTRING(F.NumeroD, PATINDEX('%[A-Za-z]%', F.NumeroD), 3) ELSE '' END,
					PrefixNCFM = CASE WHEN PATINDEX('%[A-Za-z]%', F.NumeroR) > 0 THEN SUBSTRING(F.NumeroR, PATINDEX('%[A-Za-z]%', F.NumeroR), 3) ELSE '' END
				) AS P
	WHERE F.Fletes>0
----------------------------------------------------------------------------------------------------------------------------
	)
	SELECT 
		PrefixNCF,PrefixNCFM,Itbis,Aplica,TGravable,TGravable2,
		P.TExento,P.TExento2,
		CAST(TotalItem AS DECIMAL(16,2))TotalItem,
		CAST(TotFact AS DECIMAL(16,2))TotFact,
		P.Descto,P.Monto,
		MtoTax,CodTaxs,ITBIS_NCF,MTOIT_NCF,INDIC_NCF,NumeroD,TipoDoc,Codigo
	FROM TAXES T WITH (NOLOCK) 
	OUTER APPLY (SELECT
					TExento= CAST(IIF(PrefixNCF='E44' OR PrefixNCFM='E44',TotFact,TExento) AS DECIMAL(16,2)),
					TExento2=CAST(IIF(PrefixNCF='E44' OR PrefixNCFM='E44',TotalItem,TExento2) AS DECIMAL(16,2)),
					Descto=  CAST(IIF(PrefixNCF='E44' OR PrefixNCFM='E44',TotalItem-TotFact,Descto) AS DECIMAL(16,2)),
					Monto=   CAST(IIF(PrefixNCF='E44' OR PrefixNCFM='E44',TotalItem,Monto) AS DECIMAL(16,2))
				) AS P
	WHERE IIF(PrefixNCF='E44' OR PrefixNCFM='E44',TotalItem,T.Monto)>0 AND TipoDoc IN('H','I') AND PrefixNCF IN('E43','E41')"
        Dim cmd As New SqlClient.SqlCommand(Consulta, cnn)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al crear Vista VW_ADM_eNCF_SATAXCOM_RALVOTIA", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If cnn.State = ConnectionState.Open Then cnn.Close() 'CERRAR CONEXIÓN
        End Try
    End Sub

End Module
