' Installs and removes three SQL Server objects through the ConxSQL connection string: a trigger
' on SAFACT that turns discount and freight amounts into percentages, a procedure that recomputes
' one invoice's totals from its item lines, and a procedure that removes change-notification
' objects left for a table. Each public sub sends one fixed T-SQL batch over its own connection
' and shows any error in a message box instead of raising it. The create batches use plain CREATE,
' so the matching Borrar_ sub has to run first when the object may already exist. Otherwise the
' CREATE fails and only the message box reports it.
Imports System.Data.SqlClient
Module VIEW_TR_SP_FN
#Region "DELETE TR_FN_SP"
    ''' <summary>
    ''' Drops the trigger only when sysobjects has a row with that name, so calling it on a database
    ''' without the trigger does nothing. The check matches on the name alone, not on object type or
    ''' schema.
    ''' </summary>
    Public Sub Borrar_TR_ADM_SAFACT_PorctDescFlete_BT()
        Dim strSQL As String = "IF EXISTS (SELECT * FROM sysobjects WHERE name='TR_ADM_SAFACT_PorctDescFlete_BT') 
    BEGIN
        DROP TRIGGER [dbo].[TR_ADM_SAFACT_PorctDescFlete_BT]
    END"
        Try
            ' Each call opens a fresh connection. The nested Using blocks dispose the command and
            ' the connection even when ExecuteNonQuery throws.
            Using cn As New SqlConnection(ConxSQL)
                Using cmd As New SqlCommand(strSQL, cn)
                    cmd.CommandType = CommandType.Text
                    ' CommandTimeout is in seconds, so the batch may run for up to 30 minutes
                    ' before the client gives up.
                    cmd.CommandTimeout = 1800
                    cn.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using

        Catch ex As Exception
            ' The error is shown and swallowed. The caller carries on as if the drop had succeeded
            ' and cannot tell the two cases apart.
            MessageBox.Show(ex.Message, "Error al borrar TR_ADM_SAFACT_PorctDescFlete_BT", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Uses the same name check and conditional drop as the trigger sub. It must run before
    ''' Crear_SP_ADM_RECALCULA_FAC_BT whenever the procedure is already present.
    ''' </summary>
    Public Sub Borrar_SP_ADM_RECALCULA_FAC_BT()
        Dim strSQL As String = "IF EXISTS (SELECT * FROM sysobjects WHERE name='SP_ADM_RECALCULA_FAC_BT') 
	BEGIN
		DROP PROCEDURE [dbo].[SP_ADM_RECALCULA_FAC_BT]
	END;"
        Try
            Using cn As New SqlConnection(ConxSQL)
                Using cmd As New SqlCommand(strSQL, cn)
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = 1800
                    cn.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al borrar SP_ADM_RECALCULA_FAC_BT", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Drops SP_Limpiar_SqlTableDependency_PorTabla, the procedure built by
    ''' Crear_SP_ADM_SqlTableDependency_BT, guarded by the same existence check.
    ''' </summary>
    Public Sub Borrar_SP_ADM_SqlTableDependency_BT()
        Dim strSQL As String = "IF EXISTS (SELECT * FROM sysobjects WHERE name='SP_Limpiar_SqlTableDependency_PorTabla') 
	BEGIN
		DROP PROCEDURE [dbo].[SP_Limpiar_SqlTableDependency_PorTabla]
	END;"
        Try
            Using cn As New SqlConnection(ConxSQL)
                Using cmd As New SqlCommand(strSQL, cn)
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = 1800
                    cn.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al borrar SP_Limpiar_SqlTableDependency_PorTabla", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region
#Region "CREAR TR_FN_SP"
    ''' <summary>
    ''' Installs an AFTER INSERT, UPDATE trigger on SAFACT. For each affected invoice it stores each
    ''' discount amount as a percentage of Monto, computed as 100/Monto*amount. Example: Monto 200
    ''' and Descto1 10 give PorctDesc1 = 0.5*10 = 5.0000. A row whose Descto1 is 0 but whose stored
    ''' PorctDesc1 is non-zero also passes the IF, so its percentage is rewritten to 0.
    ''' </summary>
    Public Sub Crear_TR_ADM_SAFACT_PorctDescFlete_BT()
        ' Rows with Monto 0 or below are left out by the B.Monto>0 join condition, which keeps the
        ' division from running on a zero amount. The second block does the same for freight:
        ' Fletes 30 on Monto 600 gives PorctFlete 5.0000. The IF EXISTS tests only decide whether
        ' each UPDATE runs; the joins pick the rows.
        Dim strSql As String = "CREATE TRIGGER [dbo].[TR_ADM_SAFACT_PorctDescFlete_BT] ON [dbo].SAFACT 
AFTER INSERT,UPDATE AS
	IF EXISTS(SELECT * FROM SAFACT A WITH (NOLOCK)
			  JOIN INSERTED B ON B.NUMEROD=A.NumeroD AND B.TipoFac=A.TipoFac
			  WHERE (B.Descto1>0 OR B.Descto2>0 OR B.PorctDesc1<>0 OR B.PorctDesc2<>0))
		BEGIN
			UPDATE A WITH (ROWLOCK) SET
				A.PorctDesc1=CAST((100/(A.Monto))*(A.Descto1) AS DECIMAL(28,4)),
				A.PorctDesc2=CAST((100/(A.Monto))*(A.Descto2) AS DECIMAL(28,4))
			FROM SAFACT A
			INNER JOIN INSERTED B ON B.NumeroD=A.NumeroD AND B.TipoFac=A.TipoFac AND B.Monto>0
		END;
	IF EXISTS(SELECT A.Fletes FROM SAFACT A WITH (NOLOCK)
			  JOIN INSERTED B ON B.NUMEROD=A.NumeroD AND B.TipoFac=A.TipoFac
			  WHERE (B.Fletes>0 OR B.PorctFlete<>0))
		BEGIN
			UPDATE A WITH (ROWLOCK) SET
				A.PorctFlete=CAST((100/(A.Monto))*(A.Fletes) AS DECIMAL(28,4))
			FROM SAFACT A
			INNER JOIN INSERTED B ON B.NumeroD=A.NumeroD AND B.TipoFac=A.TipoFac AND B.Monto>0
		END;"
        Try
            Using cn As New SqlConnection(ConxSQL)
                Using cmd As New SqlCommand(strSql, cn)
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = 1800
                    cn.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al crear TR_ADM_SAFACT_PorctDesc_BT", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Public Sub Crear_SP_ADM_RECALCULA_FAC_BT()
        ' The header update takes gravable and tax totals from the SATAXVTA sums when they exist
        ' and falls back to the discounted item sums otherwise. Exempt is always the discounted
        ' item sum. A positive @MTOFLETE is a freight rate: gravado 950, exento 50 and rate 2 give
        ' Fletes 20. Otherwise freight is recalculated only if Fletes was already positive, using
        ' the IAENCF rate from SATAXES, or 0 without it. A cash invoice keeps its total in
        ' Contado, any other in Credito. Cambio is payments minus total, or 0 when there are no
        ' payments. A type-10 SAACXC entry then copies the totals from the TipoFac 'A' invoice,
        ' scaling foreign amounts by Factor/100.
        Dim strSql As String = "CREATE PROCEDURE [dbo].[SP_ADM_RECALCULA_FAC_BT]
@NUMEROD AS VARCHAR(20),@TIPOFAC AS VARCHAR(2),@MTOFLETE AS DECIMAL(28,4) AS
BEGIN
	SET NOCOUNT ON 
	DECLARE @GRAVADO AS DECIMAL(28,4)
	DECLARE @EXENTO  AS DECIMAL(28,4)
	DECLARE @MTOTAX  AS DECIMAL(28,4)
	DECLARE @FLETES  AS DECIMAL(28,4)
	DECLARE @MTOTOT  AS DECIMAL(28,4)
	------------------------------------------------------------------------------------------------------------------------------------------------
	UPDATE A WITH (ROWLOCK) SET 
		A.Monto=B.Monto
	FROM SAFACT A
	INNER JOIN (SELECT SUM(TotalItem)Monto,NumeroD,TipoFac FROM SAITEMFAC WITH(NOLOCK) WHERE NroLineaC=0 AND NumeroD=@NUMEROD AND TipoFac=@TIPOFAC GROUP BY NumeroD,TipoFac) B
	ON B.NumeroD=A.NumeroD AND B.TipoFac=A.TipoFac
	WHERE A.NumeroD=@NUMEROD AND A.TipoFac=@TIPOFAC
	------------------------------------------------------------------------------------------------------------------------------------------------
	IF EXISTS(SELECT TOP 1 NumeroD FROM SAFACT WITH(NOLOCK) WHERE NumeroD=@NUMEROD AND TipoFac=@TIPOFAC)
		BEGIN
			------------------------------------------------------------------------------------------------------------------------------------------------
			IF EXISTS(SELECT TOP 1 NumeroD FROM SATAXVTA WITH(NOLOCK) WHERE NumeroD=@NUMEROD AND TipoFac=@TIPOFAC)
				BEGIN
					UPDATE A WITH (ROWLOCK) SET
						A.TGravable=TAX.TGravable-((TAX.TGravable*(F.PorctDesc1/100))+(TAX.TGravable*(F.PorctDesc2/100))),
						A.Monto=TAX.Monto-((TAX.Monto*(F.PorctDesc1/100))+(TAX.Monto*(F.PorctDesc2/100)))
					FROM SATAXVTA A 
						INNER JOIN (SELECT TipoFac,NumeroD,CodTaxs,SUM(TGravable)TGravable,SUM(Monto) Monto
									FROM SATAXITF WITH(NOLOCK) GROUP BY TipoFac,NumeroD,CodTaxs
								   )TAX ON TAX.NumeroD=A.NumeroD AND TAX.TipoFac=A.TipoFac AND TAX.CodTaxs=A.CodTaxs
						INNER JOIN SAFACT F ON F.NumeroD=A.NumeroD AND F.TipoFac=A.TipoFac
					WHERE (A.CodSucu='00000') AND (A.TipoFac=@TIPOFAC) AND (A.NumeroD=@NUMEROD)
				END;
			------------------------------------------------------------------------------------------------------------------------------------------------
			UPDATE A WITH (ROWLOCK) SET
				A.Monto=     B.Monto,
				@GRAVADO=	 CAST(ISNULL(T.TGravable,B.TGravable-((B.TGravable*(A.PorctDesc1/100))+(B.TGravable*(A.PorctDesc2/100)))) AS DECIMAL(28,4)),
				@EXENTO=	 CAST(B.TExento-((B.TExento*(A.PorctDesc1/100))+(B.TExento*(A.PorctDesc2/100))) AS DECIMAL(28,4)),
				@MTOTAX=     CAST(ISNULL(T.MtoTax,B.MtoTax-((B.MtoTax*(A.PorctDesc1/100))+(B.MtoTax*(A.PorctDesc2/100)))) AS DECIMAL(28,4)),
				@FLETES=     CAST(IIF(@MTOFLETE>0,(@GRAVADO+@EXENTO)*(@MTOFLETE/100),IIF(A.Fletes>0,(@GRAVADO+@EXENTO)*ISNULL(S.MtoTax,0)/100,0)) AS DECIMAL(28,4)),
				@MTOTOT=	 @GRAVADO+@EXENTO+@MTOTAX+@FLETES,
				A.TGravable= @GRAVADO,
				A.TExento=   @EXENTO,
				A.MtoTax=    @MTOTAX,
				A.Fletes=    @FLETES,
				A.TGravable0=B.TGravable0,
				A.MtoTotal=  @MTOTOT,
				A.Contado=   IIF(A.Contado>0,@MTOTOT,0),
				A.Credito=   IIF(A.Contado>0,0,@MTOTOT),
				A.CancelT=   IIF(A.CancelT>0,@MTOTOT,0),
				A.CancelE=   IIF(A.CancelT>0,0,@MTOTOT),
				A.Cambio=    ISNULL((SELECT SUM(P.Monto) FROM SAIPAVTA P WHERE P.NumeroD=A.NumeroD AND P.TipoFac=A.TipoFac)-@MTOTOT,0),
				A.DesctoP=   B.DesctoP,
				A.TotalPrd=  B.TotalPrd,
				A.TotalSrv=  B.TotalSrv
			FROM SAFACT A
				INNER JOIN (SELECT I.TipoFac,I.NumeroD,I.CodSucu,
									SUM(I.TotalItem) Monto,
									SUM(I.MtoTax) MtoTax,
									SUM(I.Descto) DesctoP,
									SUM(IIF(EsExento=0,I.TotalItem,0)) TGravable,
									SUM(IIF(EsExento=0,I.TotalItem,0)) TGravable0,
									SUM(IIF(EsExento=1,I.TotalItem,0)) TExento,
									SUM(I.TotalItem + I.MtoTax) MtoTotal,
									SUM(I.TotalItem + I.MtoTax) Credito,
									SUM(IIF(I.EsServ=0,I.TotalItem,0)) TotalPrd,
									SUM(IIF(I.EsServ=1,I.TotalItem,0)) TotalSrv
							FROM SAITEMFAC I WITH(NOLOCK) WHERE I.NroLineaC=0
							GROUP BY I.TipoFac,I.NumeroD,I.CodSucu) B ON B.TipoFac=A.TipoFac AND B.NumeroD=A.NumeroD AND B.CodSucu=A.CodSucu
				LEFT JOIN (SELECT TipoFac,NumeroD,SUM(TGravable)TGravable,SUM(Monto) MtoTax
									FROM SATAXVTA  WITH(NOLOCK) GROUP BY TipoFac,NumeroD
							) T ON T.NumeroD=A.NumeroD AND T.TipoFac=A.TipoFac
				LEFT JOIN SATAXES S WITH(NOLOCK) ON S.CodTaxs='IAENCF' AND S.CodFacE<>'' AND S.MtoTax>0
			WHERE (A.CodSucu='00000') AND (A.TipoFac=@TIPOFAC) AND (A.NumeroD=@NUMEROD);
			------------------------------------------------------------------------------------------------------------------------------------------------
			IF EXISTS(SELECT TOP 1 NumeroD FROM SAACXC WITH(NOLOCK) WHERE NumeroD=@NUMEROD AND TipoCxc=10)
				BEGIN
					UPDATE A WITH (ROWLOCK) SET 
						  A.MontoMEx=  F.MtoTotal*(F.Factor/100),
						  A.SaldoMEx=  F.Credito*(F.Factor/100),
						  A.MontoNeto= F.MtoTotal,
						  A.MtoTax=    F.MtoTax,
						  A.OrgTax=    F.MtoTax,
						  A.Monto=     F.MtoTotal,
						  A.Saldo=     F.Credito,
						  A.SaldoOrg=  F.Credito,
						  A.BaseImpo=  F.TGravable
					FROM SAACXC A
						INNER JOIN SAFACT F ON F.NumeroD=A.NumeroD AND F.CodClie=A.CodClie AND F.TipoFac='A' AND A.CodSucu=F.CodSucu
					WHERE A.TipoCxC='10' AND A.NumeroD=@NUMEROD
				END;
			------------------------------------------------------------------------------------------------------------------------------------------------
		END;
END;"
        Try
            Using cn As New SqlConnection(ConxSQL)
                Using cmd As New SqlCommand(strSql, cn)
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = 1800
                    cn.Open()
                    ' CREATE PROCEDURE has to be the first statement of its batch, and this string
                    ' holds nothing else, so it can be sent as one command.
                    cmd.ExecuteNonQuery()
                End Using
            End Using

        Catch ex As Exception
            ' A failure here, for example because the procedure already exists, is only reported.
            ' The old definition stays in place.
            MessageBox.Show(ex.Message, "Error al crear SP_ADM_RECALCULA_FAC_BT", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' After conversations and triggers, the dynamic drops are batched one kind of object at a
    ''' time, and each kind runs only when its string is non-empty. END CONVERSATION WITH CLEANUP
    ''' removes the endpoint without sending messages to the far side. The message type filter
    ''' leaves the underscore after 'dbo' unescaped, so it matches any single character there.
    ''' Activation procedures are matched only when their name contains QueueActivation.
    ''' </summary>
    Public Sub Crear_SP_ADM_SqlTableDependency_BT()
        ' Creates the cleanup procedure for the change-notification objects of one table. For
        ' @TableName 'SAFACT', the name pattern is 'dbo\_SAFACT\_%', where the backslash makes the
        ' underscores literal, and the trigger prefix is 'tr\_dbo\_SAFACT\_', escaped the same way. Conversations are ended
        ' first, then triggers, services, queues, contracts, message types and activation
        ' procedures are dropped. Services go before the queues and contracts they use, and
        ' contracts go before their message types. Each drop sits in its own TRY/CATCH, so a
        ' failure is silent and the remaining drops still run.
        Dim strSql As String = "CREATE PROC dbo.SP_Limpiar_SqlTableDependency_PorTabla
    @TableName SYSNAME   
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @SchemaName SYSNAME = N'dbo';
    DECLARE @LikeBase   NVARCHAR(200);  
    DECLARE @TriggerBase NVARCHAR(200); 
    SET @LikeBase    = N'dbo\_' + @TableName + N'\_%'; 
    SET @TriggerBase = N'tr\_dbo\_' + @TableName + N'\_';
    DECLARE @handle UNIQUEIDENTIFIER;
  
    DECLARE CurConv CURSOR FAST_FORWARD FOR
        SELECT ce.conversation_handle
        FROM sys.conversation_endpoints AS ce
        WHERE ce.far_service LIKE @LikeBase ESCAPE '\'
           OR ce.service_id IN (
                SELECT s.service_id
                FROM sys.services AS s
                WHERE s.name LIKE @LikeBase ESCAPE '\'
             );
    OPEN CurConv;
    FETCH NEXT FROM CurConv INTO @handle;
    WHILE @@FETCH_STATUS = 0
    BEGIN
        BEGIN TRY
            END CONVERSATION @handle WITH CLEANUP;
        END TRY
        BEGIN CATCH
        END CATCH;
        FETCH NEXT FROM CurConv INTO @handle;
    END
    CLOSE CurConv;
    DEALLOCATE CurConv;

    DECLARE @sql NVARCHAR(MAX) = N'';
    SELECT @sql = @sql + '
    BEGIN TRY
        DROP TRIGGER ' + QUOTENAME(OBJECT_SCHEMA_NAME(t.parent_id)) + '.' + QUOTENAME(t.name) + ';
    END TRY
    BEGIN CATCH
    END CATCH;'
    FROM sys.triggers AS t
    WHERE t.is_ms_shipped = 0 AND t.name LIKE @TriggerBase + N'%' ESCAPE '\';

    IF (@sql <> N'')
        EXEC sp_executesql @sql;
    SET @sql = N'';
    SELECT @sql = @sql + '
    BEGIN TRY
        DROP SERVICE ' + QUOTENAME(s.name) + ';
    END TRY
    BEGIN CATCH
    END CATCH;'
    FROM sys.services AS s
    WHERE s.name LIKE @LikeBase ESCAPE '\';

    IF (@sql <> N'')
        EXEC sp_executesql @sql;
    SET @sql = N'';

    SELECT @sql = @sql + '
    BEGIN TRY
        DROP QUEUE ' + QUOTENAME(@SchemaName) + '.' + QUOTENAME(q.name) + ';
    END TRY
    BEGIN CATCH
    END CATCH;'
    FROM sys.service_queues AS q
    WHERE q.name LIKE @LikeBase ESCAPE '\'
      AND SCHEMA_NAME(q.schema_id) = @SchemaName;

    IF (@sql <> N'')
        EXEC sp_executesql @sql;
    SET @sql = N'';

    SELECT @sql = @sql + '
    BEGIN TRY
        DROP CONTRACT ' + QUOTENAME(sc.name) + ';
    END TRY
    BEGIN CATCH
    END CATCH;'
    FROM sys.service_contracts AS sc
    WHERE sc.name LIKE @LikeBase ESCAPE '\';

    IF (@sql <> N'')
        EXEC sp_executesql @sql;
    SET @sql = N'';

    SELECT @sql = @sql + '
    BEGIN TRY
        DROP MESSAGE TYPE ' + QUOTENAME(mt.name) + ';
    END TRY
    BEGIN CATCH
    END CATCH;'
    FROM sys.service_message_types AS mt
    WHERE mt.name LIKE N'dbo_' + @TableName + N'\_%' + N'%' ESCAPE '\';

    IF (@sql <> N'')
        EXEC sp_executesql @sql;
    SET @sql = N'';

    SELECT @sql = @sql + '
    BEGIN TRY
        DROP PROCEDURE ' + QUOTENAME(@SchemaName) + '.' + QUOTENAME(o.name) + ';
    END TRY
    BEGIN CATCH
    END CATCH;'
    FROM sys.objects AS o
    WHERE o.type = 'P'
      AND SCHEMA_NAME(o.schema_id) = @SchemaName
      AND o.name LIKE N'dbo_' + @TableName + N'\_%QueueActivation%' ESCAPE '\';
    IF (@sql <> N'')
        EXEC sp_executesql @sql;
    PRINT 'Limpieza de recursos SqlTableDependency completada para tabla: ' + @TableName;
END"
        Try
            Using cn As New SqlConnection(ConxSQL)
                Using cmd As New SqlCommand(strSql, cn)
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = 1800
                    cn.Open()
                    ' Running this batch only defines the procedure; the cleanup itself runs when
                    ' the procedure is executed with a table name.
                    cmd.ExecuteNonQuery()
                End Using
            End Using

        Catch ex As Exception
            ' An existing procedure of the same name makes this CREATE fail.
            ' Borrar_SP_ADM_SqlTableDependency_BT removes it beforehand.
            MessageBox.Show(ex.Message, "Error al crear SP_Limpiar_SqlTableDependency_PorTabla", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region
End Module
