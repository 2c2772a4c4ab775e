' Drops and recreates the view that lists each sale document's main lines (NroLineaC = 0) with
' amounts cast to two decimals, the document's freight, and an ITBIS rate classification taken
' from configuration row IdConf = 1. Both routines call Conexion(), run one command on cnn, show
' errors in a message box and close cnn in Finally. The drop must run first if the view exists.
Imports System.Data.SqlClient

Module SAITEMFAC
    Public Sub Borrar_Vista_eNCF_SAITEMFAC()
        Conexion()
        Dim comando As String = "IF EXISTS (SELECT * FROM sysobjects WHERE name='VW_ADM_eNCF_SAITEMFAC_RALVOTIA') 
    BEGIN
        DROP VIEW [dbo].[VW_ADM_eNCF_SAITEMFAC_RALVOTIA]
    END"
        Dim Borrar As New SqlClient.SqlCommand(comando, cnn)
        Try

            Borrar.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al borrar Vista VW_ADM_eNCF_SAITEMFAC_RALVOTIA", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If

        End Try
    End Sub

    Public Sub Crear_Vista_eNCF_SAITEMFAC()
        Conexion()

        ' The INNER JOIN to SAFACT drops lines that have no matching header. Prefixes take the
        ' first letter and the next two characters, e.g. 'B0100000001' gives 'B01', or '' when
        ' there is no letter. The line's SATAXITF rate is matched against ITBIS1–3: ITBIS_NCF
        ' names the match, and for non-exempt lines MTOIT_NCF gives the rate with '%' and
        ' INDIC_NCF gives 1–3. Exempt or unmatched lines get '0%' and 4. EsServ becomes 1 when it
        ' is 0 and 2 otherwise. The ISR and IVA columns are constants.
        Dim comando As String = "CREATE VIEW VW_ADM_eNCF_SAITEMFAC_RALVOTIA WITH ENCRYPTION AS
	SELECT 
		A.TipoFac TipoDoc,A.NumeroD,F.CodClie Codigo,
		A.NroLinea,A.CodItem,A.Descrip1,
		CAST(A.Cantidad AS DECIMAL(16,2)) Cantidad,
		CAST(A.Precio AS DECIMAL(16,2)) Precio,
		CAST(A.PriceO AS DECIMAL(16,2)) PriceO,
		CAST(A.MtoTax AS DECIMAL(16,2)) MtoTax,
		CAST(A.Descto AS DECIMAL(16,2)) Descto,
		CAST(A.TotalItem AS DECIMAL(16,2)) TotalItem,
        CAST(F.Fletes AS DECIMAL(16,2)) Fletes,
		A.EsExento,
		IIF(A.EsServ=0,1,2) EsServ,
		P.ITBIS_NCF,P.MTOIT_NCF,P.INDIC_NCF,P.PrefixNCF,P.PrefixNCFM,
		C.CodOtrI,
		'' CodTaxsISR,
		0 MtoTaxISR,
		0 MtoTaxIVA,
		0 RetenISR,
		0 RetenIVA
	FROM SAITEMFAC A WITH (NOLOCK) 
		LEFT JOIN SATAXITF B WITH (NOLOCK) ON B.CodItem=A.CodItem AND B.TipoFac=A.TipoFac AND A.NumeroD=B.NumeroD AND B.NroLinea=A.NroLinea AND B.NroLineaC=A.NroLineaC
		LEFT JOIN RalvotiaConfigMELNEREX C WITH (NOLOCK) ON C.IdConf=1
        INNER JOIN SAFACT  F WITH (NOLOCK) ON F.NumeroD=A.NumeroD AND F.TipoFac=A.TipoFac
		OUTER APPLY (SELECT
						PrefixNCF  = CASE WHEN PATINDEX('%[A-Za-z]%', A.NumeroD) > 0 THEN SUBSTRING(A.NumeroD, PATINDEX('%[A-Za-z]%', A.NumeroD), 3) ELSE '' END,
						PrefixNCFM = CASE WHEN PATINDEX('%[A-Za-z]%', F.NumeroR) > 0 THEN SUBSTRING(F.NumeroR, PATINDEX('%[A-Za-z]%', F.NumeroR), 3) ELSE '' END,
						ITBIS_NCF=ISNULL(
									CASE B.MtoTax
										WHEN C.ITBIS1 THEN 'ITBIS1'
										WHEN C.ITBIS2 THEN 'ITBIS2'
										WHEN C.ITBIS3 THEN 'ITBIS3'
									END,''),
						MTOIT_NCF=ISNULL(
									CASE IIF(A.EsExento=0,B.MtoTax,NULL)
										WHEN C.ITBIS1 THEN CONCAT(CONVERT(VARCHAR,C.ITBIS1),'%')
										WHEN C.ITBIS2 THEN CONCAT(CONVERT(VARCHAR,C.ITBIS2),'%')
										WHEN C.ITBIS3 THEN CONCAT(CONVERT(VARCHAR,C.ITBIS3),'%')
									END,'0%'),
						INDIC_NCF=ISNULL(
									CASE 
										WHEN B.MtoTax=C.ITBIS1 AND A.EsExento=0 THEN 1
										WHEN B.MtoTax=C.ITBIS2 AND A.EsExento=0 THEN 2
										WHEN B.MtoTax=C.ITBIS3 AND A.EsExento=0 THEN 3
									END, 4)
					) AS P
	WHERE A.NroLineaC=0"

        Dim crear As New SqlClient.SqlCommand(comando, cnn)
        Try

            crear.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al crear Vista VW_ADM_eNCF_SAITEMFAC_RALVOTIA", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If

        End Try
    End Sub
End Module
