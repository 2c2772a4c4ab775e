' Drops and recreates the view that lists, for each sale document and client, the amount paid
' under each payment-form code from 1 to 8. Both routines call Conexion(), run one command on cnn,
' report errors in a message box and close cnn in Finally when it is open. The drop must come
' first when the view already exists.
Imports System.Data.SqlClient

Module SAIPAVTA
    Public Sub Borrar_Vista_eNCF_SAIPAVTA()
        Conexion()
        Dim comando As String = "IF EXISTS (SELECT * FROM sysobjects WHERE name='VW_ADM_eNCF_SAIPAVTA_RALVOTIA') 
    BEGIN
        DROP VIEW [dbo].[VW_ADM_eNCF_SAIPAVTA_RALVOTIA]
    END"
        Dim Borrar As New SqlClient.SqlCommand(comando, cnn)
        Try

            Borrar.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al borrar Vista VW_ADM_eNCF_SAIPAVTA_RALVOTIA", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If

        End Try
    End Sub

    Public Sub Crear_Vista_eNCF_SAIPAVTA()
        Conexion()

        ' Amounts come from two sources. The first is SAFACT's Credito, CancelE, CancelC and
        ' CancelA columns, unpivoted into one row each with internal codes 94, 0, 92 and 97 and
        ' kept only when positive. The second is SAIPAVTA rows with Monto > 0 whose TipoPag is not
        ' 0 or 5. P maps each code to 1–8, with 97 and unlisted codes going to 8. Rows are then
        ' summed per mapped code, document and client. For example, a CancelC of 50 (code 92) and
        ' a type-3 SAIPAVTA row of 30 on one invoice both map to 2 and give one row of 80.00.
        Dim comando As String = "CREATE VIEW VW_ADM_eNCF_SAIPAVTA_RALVOTIA WITH ENCRYPTION AS
	SELECT 
		P.TipoPag,
		CAST(SUM(Monto) AS DECIMAL(16,2)) Monto,
		NumeroD,TipoFac TipoDoc,CodClie AS Codigo
	FROM(
			SELECT I.CodTarj,MontoPag Monto, NumeroD, TipoFac,I.TipoPag, CodClie FROM SAFACT A WITH (NOLOCK) 
				UNPIVOT (MontoPag FOR TipoPago IN (Credito, CancelE, CancelC, CancelA)) AS U
				CROSS APPLY (SELECT CambEFE=IIF(TipoPago='CancelE',Cambio,0),
								CASE TipoPago 
									WHEN 'Credito' THEN '-CRE-' 
									WHEN 'CancelE' THEN '-EFE-'
									WHEN 'CancelC' THEN '-CHE-'
									WHEN 'CancelA' THEN '-ADE-' 
								END AS CodTarj, 
								CASE TipoPago 
									WHEN 'CancelE' THEN 0
									WHEN 'CancelC' THEN 92
									WHEN 'Credito' THEN 94
									WHEN 'CancelA' THEN 97
								END AS TipoPag) AS I
			WHERE MontoPag>0
		UNION ALL
			SELECT A.CodTarj,A.Monto Monto,A.NumeroD,A.TipoFac,A.TipoPag,F.CodClie 
			FROM SAIPAVTA A WITH (NOLOCK)
				LEFT JOIN SAFACT F WITH (NOLOCK) ON F.NumeroD=A.NumeroD AND F.TipoFac=A.TipoFac
				LEFT JOIN SATARJ B WITH (NOLOCK) ON B.CodTarj=A.CodTarj
			WHERE A.Monto>0 AND A.TipoPag NOT IN(0,5)
	) AS FORMASPAGO
	OUTER APPLY (SELECT 
		TipoPag=CASE 
					WHEN TipoPag=0 THEN 1                            --Efectivo
					WHEN TipoPag=3 OR TipoPag=5 OR TipoPag=92 THEN 2 --Transferencia, Deposito, Cheque
					WHEN TipoPag=1 OR TipoPag=2  THEN 3              --Tarjeta de Débito/Crédito
					WHEN TipoPag=94 THEN 4                           --Venta a Crédito
					WHEN TipoPag=9  THEN 5                           --Bonos o Certificados de regalo
					WHEN TipoPag=10 THEN 6                           --Permuta
					WHEN TipoPag=6  THEN 7                           --Nota de crédito
				ELSE 8                                               --Otras Formas de pago
				END) AS P
	GROUP BY P.TipoPag,NumeroD,TipoFac,CodClie"

        Dim crear As New SqlClient.SqlCommand(comando, cnn)
        Try

            crear.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al crear Vista VW_ADM_eNCF_SAIPAVTA_RALVOTIA", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If

        End Try
    End Sub

End Module
