''' <summary>
''' Builds a SQL Server view with one row per SAITEMCOM purchase line (NroLineaC=0), giving amounts,
''' the tax classification and the ISR and IVA retentions for that line. As with the payments view,
''' Borrar_Vista_eNCF_SAITEMCOM must run before Crear_Vista_eNCF_SAITEMCOM, both on the shared cnn
''' from Conexion(). Each line is joined to its non-retention tax rows (EsReten=0) and the line's
''' retention rows. The retention rate S.Monto comes from the SARGORET bracket holding TGravable, so
''' MontoISR = TGravable*Monto/100; for example, 1000 in a 10 bracket gives 100.0000.
''' </summary>
Module SAITEMCOM
    Public Sub Borrar_Vista_eNCF_SAITEMCOM()
        Conexion()
        Dim SQL As String = "IF EXISTS (SELECT * FROM sysobjects WHERE name='VW_ADM_eNCF_SAITEMCOM_RALVOTIA') 
    BEGIN
        DROP VIEW [dbo].[VW_ADM_eNCF_SAITEMCOM_RALVOTIA]
    END"
        Dim cmd As New SqlClient.SqlCommand(SQL, cnn)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al borrar Vista VW_ADM_eNCF_SAITEMCOM_RALVOTIA", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If cnn.State = ConnectionState.Open Then cnn.Close()
        End Try
    End Sub
    ''' <summary>
    ''' IVA retention is spread from the SACOMP header by its rate. MtoTaxIVA = RetenIVA*100/MtoTax,
    ''' so 54 on 180 gives 30, and a line with MtoTax 90 then gets RetenIVA 27. PrefixNCF and
    ''' PrefixNCFM take three characters starting at the first letter of NumeroD or NumeroR, so
    ''' "B0100000001" gives "B01", and '' when there is no letter.
    ''' </summary>
    Public Sub Crear_Vista_eNCF_SAITEMCOM()
        Conexion()
        ' A tax row whose rate equals ITBIS1, ITBIS2 or ITBIS3 of config row IdConf=1 gets the
        ' label 'ITBIS1' to 'ITBIS3', the rate with '%', and index 1-3. Exempt lines and unmatched
        ' rates get '0%' and 4, and an unmatched label falls back to the tax code. EsServ 0
        ' becomes 1 and anything else becomes 2.
        Dim SQL As String = "CREATE VIEW VW_ADM_eNCF_SAITEMCOM_RALVOTIA WITH ENCRYPTION AS
	SELECT 
		A.TipoCom TipoDoc,A.NumeroD,A.CodProv Codigo,
		A.NroLinea,A.CodItem,A.Descrip1,
		CAST(A.Cantidad AS DECIMAL(16,2)) Cantidad,
		CAST(A.Costo AS DECIMAL(16,2)) Precio,
		0 PriceO,
		CAST(A.MtoTax AS DECIMAL(16,2)) MtoTax,
		CAST(A.Descto AS DECIMAL(16,2)) Descto,
		CAST(A.TotalItem AS DECIMAL(16,2)) TotalItem,
        CAST(F.Fletes AS DECIMAL(16,2)) Fletes,
		A.EsExento,
		IIF(A.EsServ=0,1,2) EsServ,
		P.ITBIS_NCF,P.MTOIT_NCF,P.INDIC_NCF,P.PrefixNCF,P.PrefixNCFM,
		C.CodOtrI,
		ISNULL(B.CodTaxsISR,'') CodTaxsISR,
		CAST(ISNULL(B.MtoTaxISR,0)AS DECIMAL(16,2)) MtoTaxISR,
		CAST(ISNULL(P.MtoTaxIVA,0)AS DECIMAL(16,2)) MtoTaxIVA,
		CAST(ISNULL(B.MontoISR,0) AS DECIMAL(16,2)) RetenISR,
		CAST(ISNULL(P.RetenIVA,0) AS DECIMAL(16,2)) RetenIVA
	FROM SAITEMCOM A 
		LEFT JOIN (SELECT X.*,ISNULL(ISR.MtoTaxISR, 0) AS MtoTaxISR,ISNULL(ISR.MontoISR, 0) AS MontoISR,ISNULL(ISR.CodTaxsISR, '') AS CodTaxsISR FROM SATAXITC X
					LEFT JOIN SATAXES T ON T.CodTaxs = X.CodTaxs
					LEFT JOIN (SELECT ITC.CodSucu, ITC.NumeroD, ITC.TipoCom, ITC.CodProv, ITC.NroLinea, ITC.NroLineaC,ISNULL(S.Monto, 0) AS MtoTaxISR,P.MontoISR,ITC.CodTaxs AS CodTaxsISR FROM SATAXITC ITC
									LEFT JOIN SARGORET S ON S.CodTaxs = ITC.CodTaxs AND ITC.TGravable BETWEEN S.Desde AND S.Hasta
									LEFT JOIN SATAXES T  ON T.CodTaxs = ITC.CodTaxs
									OUTER APPLY (SELECT	MontoISR=CAST(CASE WHEN ISNULL(T.EsReten, 0) = 1 AND S.Monto > 0 THEN ISNULL(ITC.TGravable, 0) * (S.Monto / 100) ELSE 0 END AS DECIMAL(28,4))) AS P
								WHERE T.EsReten = 1) ISR ON ISR.CodSucu = X.CodSucu AND ISR.NumeroD = X.NumeroD AND ISR.TipoCom = X.TipoCom AND ISR.CodProv = X.CodProv AND ISR.NroLinea = X.NroLinea AND ISR.NroLineaC = X.NroLineaC
					WHERE T.EsReten = 0) B ON B.CodItem=A.CodItem AND B.TipoCom=A.TipoCom AND A.NumeroD=B.NumeroD AND B.CodProv=A.CodProv AND B.NroLinea=A.NroLinea AND B.NroLineaC=A.NroLineaC
		LEFT JOIN RalvotiaConfigMELNEREX C ON C.IdConf=1
        INNER JOIN SACOMP F ON F.NumeroD=A.NumeroD AND F.TipoCom=A.TipoCom AND F.CodProv=A.CodProv
		OUTER APPLY (SELECT
				        MtoTaxIVA=IIF(F.RetenIVA>0 AND F.MtoTax>0,(F.RetenIVA*100)/F.MtoTax,0),
				        RetenIVA=IIF(F.RetenIVA>0 AND A.MtoTax>0,A.MtoTax*(((F.RetenIVA*100)/F.MtoTax)/100), 0),
						PrefixNCF  = CASE WHEN PATINDEX('%[A-Za-z]%', A.NumeroD) > 0 THEN SUBSTRING(A.NumeroD, PATINDEX('%[A-Za-z]%', A.NumeroD), 3) ELSE '' END,
						PrefixNCFM = CASE WHEN PATINDEX('%[A-Za-z]%', F.NumeroR) > 0 THEN SUBSTRING(F.NumeroR, PATINDEX('%[A-Za-z]%', F.NumeroR), 3) ELSE '' END,
				        ITBIS_NCF=ISNULL(CASE B.MtoTax 
									        WHEN C.ITBIS1 THEN 'ITBIS1'
									        WHEN C.ITBIS2 THEN 'ITBIS2'
									        WHEN C.ITBIS3 THEN 'ITBIS3'
									        ELSE B.CodTaxs
								        END,''),
				        MTOIT_NCF=ISNULL(CASE IIF(A.EsExento=0,B.MtoTax,NULL)
									        WHEN C.ITBIS1 THEN CONCAT(CONVERT(VARCHAR,C.ITBIS1),'%')
									        WHEN C.ITBIS2 THEN CONCAT(CONVERT(VARCHAR,C.ITBIS2),'%')
									        WHEN C.ITBIS3 THEN CONCAT(CONVERT(VARCHAR,C.ITBIS3),'%')
								        END,'0%'),
				        INDIC_NCF=ISNULL(CASE 
									        WHEN B.MtoTax=C.ITBIS1 AND A.EsExento=0 THEN 1
									        WHEN B.MtoTax=C.ITBIS2 AND A.EsExento=0 THEN 2
									        WHEN B.MtoTax=C.ITBIS3 AND A.EsExento=0 THEN 3
								        END, 4)
                    ) AS P
	WHERE A.NroLineaC=0"
        Dim cmd As New SqlClient.SqlCommand(SQL, cnn)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            ' A failed create leaves no view when the drop has already run.
            MessageBox.Show(ex.Message, "Error al crear Vista VW_ADM_eNCF_SAITEMCOM_RALVOTIA", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If cnn.State = ConnectionState.Open Then cnn.Close()
        End Try
    End Sub

End Module
