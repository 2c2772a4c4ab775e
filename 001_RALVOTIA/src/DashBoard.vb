Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Data.SqlClient
Imports System.Windows.Forms.VisualStyles.VisualStyleElement

Module DASHBOARD

    ''' <summary>
    ''' Returns one row for each of the ten Estados entries, with zero where no documents match,
    ''' because of the LEFT JOIN and ISNULL. TipoDoc sorts as text, so S108 comes between S1 and S2.
    ''' The FAC row counts every document in the window. Documents whose code falls to OTRO,
    ''' including a NULL CodigoNCF, have no Estados row and show up only in FAC. Code 0 is split by
    ''' CodSegNCF: a non-empty value gives PROCESADO, while NULL or empty gives NO SINCRONIZADA.
    ''' </summary>
    Public Function MostrarCantFact(ByRef Fecha_F As String) As DataTable
        Dim sqlCmd As String = ""
        ' Window is seven calendar days ending on Fecha_F: from six days before at 00:00 up to,
        ' but not including, the next midnight. For a day D that means D-6 00:00 through the end
        ' of D.
        sqlCmd = "SET DATEFORMAT YMD;
DECLARE @FECHAINI DATETIME = DATEADD(DAY, -6, @FECHA_F + ' 00:00:00');
DECLARE @FECHAFIN DATETIME = DATEADD(DAY, 1, CONVERT(DATE, @FECHA_F)); 
;WITH 
	Docs AS (
			    SELECT
				    Numerod,CodigoNCF,CodSegNCF
			    FROM SAFACT WITH (READUNCOMMITTED)
			    WHERE  TipoFac IN ('A','B')
			       AND FechaE >= @FECHAINI
			       AND FechaE <  @FECHAFIN
			       AND (SUBSTRING(NumeroD,1,2)='E3' OR SUBSTRING(NumeroD,1,2)='E4')
		    UNION ALL
			    SELECT
				    Numerod,CodigoNCF,CodSegNCF
			    FROM SACOMP WITH (READUNCOMMITTED)
			    WHERE  TipoCom IN ('H','I')
			       AND FechaE >= @FECHAINI
			       AND FechaE <  @FECHAFIN
                   AND (SUBSTRING(NumeroD,1,3)='E41' OR SUBSTRING(NumeroD,1,3)='E43')
		    ),
	DocsBucket AS (
		        SELECT
			        CASE 
				        WHEN CodigoNCF = 0  AND ISNULL(CodSegNCF,'') <> '' THEN 'PROCESADO'
				        WHEN CodigoNCF = 1   THEN 'ACEPTADO'
				        WHEN CodigoNCF = 2   THEN 'RECHAZADO'
				        WHEN CodigoNCF = 3   THEN 'PENDIENTE'
				        WHEN CodigoNCF = 4   THEN 'CONDICIONAL'
				        WHEN CodigoNCF = 80  THEN 'ANULADA'
				        WHEN CodigoNCF = 99  THEN 'SIN RESPUESTA'
                        WHEN CodigoNCF = 108 THEN 'EN ESPERA'
				        WHEN CodigoNCF = 0  AND ISNULL(CodSegNCF,'')  = '' THEN 'NO SINCRONIZADA'
				        ELSE 'OTRO'
			        END AS StatusNCF
		        FROM Docs
		    ),
	Conteos AS (
		        SELECT StatusNCF, COUNT(*) AS CantFact FROM DocsBucket GROUP BY StatusNCF
		    ),
	Estados AS (
		        SELECT * FROM (VALUES
			        ('FAC',  'FACTURADO'),
			        ('S0',   'PROCESADO'),
			        ('S1',   'ACEPTADO'),
			        ('S2',   'RECHAZADO'),
			        ('S3',   'PENDIENTE'),
			        ('S4',   'CONDICIONAL'),
			        ('S80',  'ANULADA'),
			        ('S98',  'NO SINCRONIZADA'),
			        ('S99',  'SIN RESPUESTA'),
                    ('S108', 'EN ESPERA')
			        ) AS E(TipoDoc, StatusNCF)
		    )
	SELECT 
		E.TipoDoc,
		ISNULL(CASE WHEN E.TipoDoc = 'FAC' THEN (
			(SELECT COUNT(*) FROM Docs)
		) ELSE C.CantFact END, 0) AS CantFact,
		E.StatusNCF
	FROM Estados E
		LEFT JOIN Conteos C ON C.StatusNCF = E.StatusNCF
	ORDER BY E.TipoDoc;"

        Try

            Using CN As New SqlConnection(ConxSQL)
                Using CMD As New SqlCommand(sqlCmd, CN)
                    CMD.CommandType = CommandType.Text
                    ' 1800 seconds is a thirty-minute limit.
                    CMD.CommandTimeout = 1800
                    ' Nothing is sent as an empty string, never as DBNull.
                    CMD.Parameters.AddWithValue("@FECHA_F", If(Fecha_F, ""))
                    CN.Open()

                    Using DA As New SqlDataAdapter(CMD)
                        Using DT As New DataTable

                            ' The SET and DECLARE statements return no result sets, so the final
                            ' SELECT is the table that gets filled.
                            DA.Fill(DT)
                            Return DT
                        End Using
                    End Using

                End Using
            End Using

        Catch ex As Exception
            ' Errors are only shown to the user, and Nothing is returned, so callers must test for
            ' Nothing before binding.
            MessageBox.Show(ex.Message, "Error al Mostrar Ventas en dashboard", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns two rows per day, Facturado and Procesadas, for all seven days. Rows come out
    ''' ordered by date and then by series name, which puts Facturado first each day. The recursive
    ''' Dates CTE starts at D-6 and adds a day while the next one is before D+1, so it yields
    ''' exactly seven dates and days without documents still appear with zeros. Procesadas counts
    ''' and sums only CodigoNCF 1 or 4. PosDia runs from 1 for Monday to 7 for Sunday. MAXRECURSION
    ''' only lifts the default recursion cap; six steps are used here.
    ''' </summary>
    Public Function MostrarDocDash(ByRef Fecha_F As String) As DataTable
        Dim sqlCmd As String = ""
        ' DATEFIRST 1 makes Monday PosDia 1. LANGUAGE Spanish makes DATENAME return Spanish day
        ' names in Dia; it also resets DATEFORMAT, so YMD is set after it.
        sqlCmd = "SET DATEFIRST 1;             
SET LANGUAGE Spanish;   
SET DATEFORMAT YMD;
DECLARE @FECHAINI DATETIME = DATEADD(DAY,-6, @FECHA_F + ' 00:00:00');
DECLARE @FECHAFIN DATETIME = DATEADD(DAY, 1, CONVERT(DATE,@FECHA_F));
	;WITH
		Dates AS (
				SELECT CAST(@FECHAINI AS DATE) AS FechaF
			UNION ALL
				SELECT DATEADD(DAY, 1, FechaF) FROM Dates
				WHERE  DATEADD(DAY, 1, FechaF) < CAST(@FECHAFIN AS DATE)
			),
		Docs AS (
				SELECT
					CAST(E.FechaE AS DATE) AS FechaF,
					E.Numerod,
					E.MtoTotal,
					E.CodigoNCF
				FROM SAFACT E WITH (READUNCOMMITTED)
				WHERE E.TipoFac IN ('A','B')
				  AND E.FechaE >= @FECHAINI
				  AND E.FechaE <  @FECHAFIN
                  AND (SUBSTRING(E.NumeroD,1,2)='E3' OR SUBSTRING(E.NumeroD,1,2)='E4')
			UNION ALL
				SELECT
					CAST(E.FechaE AS DATE) AS FechaF,
					E.Numerod,
					E.MtoTotal,
					E.CodigoNCF
				FROM SACOMP E WITH (READUNCOMMITTED)
				WHERE E.TipoCom IN ('H','I')
				  AND E.FechaE >= @FECHAINI
				  AND E.FechaE <  @FECHAFIN
                  AND (SUBSTRING(E.NumeroD,1,3)='E41' OR SUBSTRING(E.NumeroD,1,3)='E43')
			),
		Agg AS (
				SELECT
					D.FechaF,
					COUNT(*) AS Cant_Facturado,
					SUM(D.MtoTotal) AS Mto_Facturado,
					SUM(CASE WHEN D.CodigoNCF IN (1,4) THEN 1 ELSE 0 END) AS Cant_Procesadas,
					SUM(CASE WHEN D.CodigoNCF IN (1,4) THEN D.MtoTotal ELSE 0 END) AS Mto_Procesadas
				FROM Docs D
				GROUP BY D.FechaF
			)
		SELECT 
			DATEPART(WEEKDAY, X.FechaF) AS PosDia,X.Serie,X.CantFact,
			DATENAME(WEEKDAY, X.FechaF) AS Dia,X.FechaF,X.MtoTotal
		FROM (
				SELECT 
					'Facturado'  AS Serie,ISNULL(A.Cant_Facturado, 0)  AS CantFact,Dt.FechaF,ISNULL(A.Mto_Facturado, 0)  AS MtoTotal
				FROM Dates Dt
					LEFT JOIN Agg A ON A.FechaF = Dt.FechaF
			UNION ALL
				SELECT 
					'Procesadas' AS Serie,ISNULL(A.Cant_Procesadas, 0) AS CantFact,Dt.FechaF,ISNULL(A.Mto_Procesadas, 0) AS MtoTotal
				FROM Dates Dt
					LEFT JOIN Agg A ON A.FechaF = Dt.FechaF
			) X
		ORDER BY X.FechaF ASC, X.Serie ASC
		OPTION (MAXRECURSION 32767);"

        Try

            ' Uses the same connection, thirty-minute timeout and empty-string parameter handling
            ' as MostrarCantFact.
            Using CN As New SqlConnection(ConxSQL)
                Using CMD As New SqlCommand(sqlCmd, CN)
                    CMD.CommandType = CommandType.Text
                    CMD.CommandTimeout = 1800
                    CMD.Parameters.AddWithValue("@FECHA_F", If(Fecha_F, ""))
                    CN.Open()

                    Using DA As New SqlDataAdapter(CMD)
                        Using DT As New DataTable

                            DA.Fill(DT)
                            Return DT
                        End Using
                    End Using

                End Using
            End Using

        Catch ex As Exception
            ' As in MostrarCantFact, callers receive Nothing after the message box and must check
            ' for it before binding.
            MessageBox.Show(ex.Message, "Error al Mostrar pedidos en dashboard", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try

    End Function

End Module
