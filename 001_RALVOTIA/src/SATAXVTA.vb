''' <summary>
''' Rebuilds a SQL Server view that turns invoice headers, item lines and tax records into one row
''' per tax code, exempt amount or freight charge for each invoice. Borrar_Vista_eNCF_SATAXVTA
''' removes the view and Crear_Vista_eNCF_SATAXVTA creates it again, so a rebuild calls them in that
''' order. Both work on the connection cnn: each calls Conexion before executing on it and closes it
''' in Finally. Each reports failures only through a message box.
''' </summary>
Module SATAXVTA
    ''' <summary>
    ''' Drops the view only when it exists, so this can run before every rebuild without failing.
    ''' Errors are shown in a message box and not rethrown, so callers cannot tell whether the drop
    ''' worked.
    ''' </summary>
    Public Sub Borrar_Vista_eNCF_SATAXVTA()
        ' ExecuteNonQuery needs cnn to be open when it runs, and this call sits outside the Try,
        ' so an exception from Conexion is not handled by the message box below.
        Conexion()
        Dim ssql As String, cmd As SqlClient.SqlCommand
        ' sysobjects is matched by name only, without checking schema or object type.
        ssql = "IF EXISTS (SELECT * FROM sysobjects WHERE name='VW_ADM_eNCF_SATAXVTA_RALVOTIA') 
    BEGIN
        DROP VIEW [dbo].[VW_ADM_eNCF_SATAXVTA_RALVOTIA]
    END"
        cmd = New SqlClient.SqlCommand(ssql, cnn)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al borrar Vista VW_ADM_eNCF_SATAXVTA_RALVOTIA", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Finally runs on success and after the message box alike, so cnn is left closed for
            ' the next caller. The State check skips Close when the connection is not open.
            If cnn.State = ConnectionState.Open Then cnn.Close()
        End Try
    End Sub
    ''' <summary>
    ''' CREATE VIEW fails if the view already exists, so Borrar_Vista_eNCF_SATAXVTA must run first
    ''' for a rebuild to succeed.
    ''' </summary>
    Public Sub Crear_Vista_eNCF_SATAXVTA()
        ' WITH ENCRYPTION stops SQL Server from returning the view text, for example through
        ' sp_helptext, so this string is where the definition has to be read and changed.
        Conexion()
        ' PrefixNCF is the first letter in NumeroD plus the two characters after it, so
        ' 'X0100000007' gives 'X01'. A NumeroD with no letter gives '' and its rows are dropped.
        ' PrefixNCFM is derived the same way from F.NumeroR.
        Dim ssql As String, cmd As SqlClient.SqlCommand
        ' The view unions three row kinds per invoice. Taxed rows come from SATAXVTA, one per tax
        ' code. One EXENTO row (INDIC_NCF 4) carries the exempt amount. One OTROIM row (INDIC_NCF
        ' 99) carries Fletes and appears only when Fletes > 0.
        ssql = "CREATE VIEW VW_ADM_eNCF_SATAXVTA_RALVOTIA WITH ENCRYPTION AS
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
		A.NumeroD,A.TipoFac TipoDoc,F.CodClie Codigo
    FROM SATAXVTA A WITH (NOLOCK)
	LEFT JOIN SAFACT F WITH (NOLOCK) ON F.NumeroD=A.NumeroD AND F.TipoFac=A.TipoFac
	LEFT JOIN RalvotiaConfigMELNEREX B WITH (NOLOCK) ON B.IdConf=1
	LEFT JOIN (SELECT TipoFac,NumeroD,CodTaxs,SUM(TGravable)TGravable FROM SATAXITF WITH (NOLOCK) WHERE NroLineaC=0 GROUP BY TipoFac,NumeroD,CodTaxs) T ON T.TipoFac=A.TipoFac AND T.NumeroD=A.NumeroD AND T.CodTaxs=A.CodTaxs
	OUTER APPLY (SELECT
				    Itbis=A.CodTaxs +' '+ CONVERT(VARCHAR,FORMAT(A.MtoTax,'0.##'))+'%',
				    PrefixNCF= CASE WHEN PATINDEX('%[A-Za-z]%', A.NumeroD)>0 THEN SUBSTRING(A.NumeroD,PATINDEX('%[A-Za-z]%', A.NumeroD),3) ELSE '' END,
				    PrefixNCFM=CASE WHEN PATINDEX('%[A-Za-z]%', F.NumeroR)>0 THEN SUBSTRING(F.NumeroR,PATINDEX('%[A-Za-z]%', F.NumeroR),3) ELSE '' END,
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
	WHERE P.PrefixNCF<>''
----------------------------------------------------------------------------------------------------------------------------
UNION ALL
	SELECT 
		P.PrefixNCF,P.PrefixNCFM,
		'EXENTO'Itbis,0 Aplica,0 TGravable,0 TGravable2,
		CAST(F.TExento AS DECIMAL(16,2)) TExento,
		CAST(I.TExento2 AS DECIMAL(16,2))TExento2,I.TotalItem,F.MtoTotal TotFact,
		CAST(I.TExento2-F.TExento AS DECIMAL(16,2)) Descto,
		CAST(F.TExento AS DECIMAL(16,2)) Monto,
        0 MtoTax,'' CodTaxs,'EXENTO' ITBIS_NCF,0 MTOIT_NCF,4 INDIC_NCF,F.NumeroD,F.TipoFac TipoDoc,F.CodClie Codigo
	FROM SAFACT F WITH (NOLOCK) 
	INNER JOIN(SELECT I.TipoFac,I.NumeroD,SUM(IIF(I.MtoTax=0,I.TotalItem,0))TExento2,SUM(I.TotalItem) TotalItem FROM SAITEMFAC I WITH (NOLOCK) WHERE I.NroLineaC=0 GROUP BY I.TipoFac,I.NumeroD) I ON I.TipoFac=F.TipoFac AND I.NumeroD=F.NumeroD 
	OUTER APPLY (SELECT
					PrefixNCF= CASE WHEN PATINDEX('%[A-Za-z]%', F.NumeroD)>0 THEN SUBSTRING(F.NumeroD,PATINDEX('%[A-Za-z]%', F.NumeroD),3) ELSE '' END,
					PrefixNCFM=CASE WHEN PATINDEX('%[A-Za-z]%', F.NumeroR)>0 THEN SUBSTRING(F.NumeroR,PATINDEX('%[A-Za-z]%', F.NumeroR),3) ELSE '' END
				) AS P
	WHERE P.PrefixNCF<>''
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
        0 MtoTax,Q.CodTaxs,'OTROIM' ITBIS_NCF,K.OTROIM,99 INDIC_NCF,F.NumeroD,F.TipoFac TipoDoc,F.CodClie Codigo
	FROM SAFACT F WITH (NOLOCK)
	LEFT JOIN RalvotiaConfigMELNEREX K WITH (NOLOCK) ON K.IdConf=1 AND K.CodOtrI<>'' AND K.OTROIM>0
	LEFT JOIN RalvotiaOtrosImp  Q WITH (NOLOCK) ON Q.CodTaxs=K.CodOtrI
	INNER JOIN(SELECT I.TipoFac,I.NumeroD,SUM(IIF(I.MtoTax=0,I.TotalItem,0))TExento2,SUM(IIF(I.MtoTax>0,I.TotalItem,0))TGravable2,SUM(I.TotalItem) TotalItem FROM SAITEMFAC I WITH (NOLOCK)	WHERE I.NroLineaC=0 GROUP BY I.TipoFac,I.NumeroD) I ON I.TipoFac=F.TipoFac AND I.NumeroD=F.NumeroD 
	OUTER APPLY (SELECT
					Itbis=CONCAT(Q.Descrip +' ',K.OTROIM)+'%',
					PrefixNCF= CASE WHEN PATINDEX('%[A-Za-z]%', F.NumeroD)>0 THEN SUBSTRING(F.NumeroD,PATINDEX('%[A-Za-z]%', F.NumeroD),3) ELSE '' END,
					PrefixNCFM=CASE WHEN PATINDEX('%[A-Za-z]%', F.NumeroR)>0 THEN SUBSTRING(F.NumeroR,PATINDEX('%[A-Za-z]%', F.NumeroR),3) ELSE '' END
				) AS P
	WHERE P.PrefixNCF<>'' AND F.Fletes>0
----------------------------------------------------------------------------------------------------------------------------
	)
	SELECT 
		PrefixNCF,PrefixNCFM,Itbis,Aplica,TGravable,
		ISNULL(TGravable2,0) TGravable2,
		ISNULL(P.TExento,0) TExento,
		ISNULL(P.TExento2,0) TExento2,
		CAST(ISNULL(TotalItem,0) AS DECIMAL(16,2))TotalItem,
		CAST(TotFact AS DECIMAL(16,2))TotFact,
		ISNULL(P.Descto,0) Descto,
		ISNULL(P.Monto,0) Monto,
		ISNULL(MtoTax,0) MtoTax,
		CodTaxs,ITBIS_NCF,MTOIT_NCF,INDIC_NCF,NumeroD,TipoDoc,Codigo
	FROM TAXES T WITH (NOLOCK) 
	OUTER APPLY (SELECT
					TExento= CAST(IIF(PrefixNCF='E44' OR PrefixNCFM='E44',TotFact,TExento) AS DECIMAL(16,2)),
					TExento2=CAST(IIF(PrefixNCF='E44' OR PrefixNCFM='E44',TotalItem,TExento2) AS DECIMAL(16,2)),
					Descto=  CAST(IIF(PrefixNCF='E44' OR PrefixNCFM='E44',TotalItem-TotFact,Descto) AS DECIMAL(16,2)),
					Monto=   CAST(IIF(PrefixNCF='E44' OR PrefixNCFM='E44',TotalItem,Monto) AS DECIMAL(16,2))
				) AS P
	WHERE IIF(PrefixNCF='E44' OR PrefixNCFM='E44',TotalItem,T.Monto)>0"
        ' In taxed rows, Itbis is CodTaxs plus the rate formatted as '0.##', so 'T1' at 16.50
        ' gives 'T1 16.5%'. ITBIS_NCF and INDIC_NCF come from matching MtoTax against ITBIS1 to
        ' ITBIS3 in config row IdConf=1, and they are NULL when no rate matches. Descto is the
        ' item-level taxable sum minus the tax base, so 100 and 90 give 10.
        cmd = New SqlClient.SqlCommand(ssql, cnn)
        ' For E44 invoices, including those whose reference NumeroR has that prefix, the outer
        ' query swaps Monto for TotalItem and the exempt columns for the totals. Taxed rows carry
        ' TotalItem 0, so the final filter drops them. Other rows are kept only when their own
        ' Monto is above zero, which removes a zero exempt row.
        Try
            ' CREATE VIEW has to be the only statement in its batch, and ssql contains nothing
            ' else.
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            ' The caption names the create step, so it is not confused with a failed drop that
            ' runs just before it.
            MessageBox.Show(ex.Message, "Error al crear Vista VW_ADM_eNCF_SATAXVTA_RALVOTIA", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The connection is closed here even when CREATE VIEW fails. If the view was dropped
            ' and then fails to be created, it stays missing until a later run succeeds.
            If cnn.State = ConnectionState.Open Then cnn.Close()
        End Try
    End Sub
End Module
