' Brings a SQL Server database's schema and seed rows up to what the rest of the program reads and
' writes, with each public sub sending one T-SQL batch over its own connection built from ConxSQL.
' CajaDeActualizaciones runs the subs in a fixed order: column additions to the document tables
' first, then the user, configuration and seed-row updates, then the Service Broker setting, and
' the indexes last. Most statements are guarded by an existence check against INFORMATION_SCHEMA,
' sys.indexes or the target rows, so running the whole sequence again changes nothing already in
' place. Each sub catches its own exception and shows it in a message box without rethrowing, so
' one failed step does not stop the ones after it.
Imports System.Data.SqlClient

Module Actualizaciones
    ''' <summary>
    ''' Order matters only at the end: CrearIndicesFiltrados indexes PrefixNCF and CodigoNCF on
    ''' SAFACT and SACOMP, and Prefijo on SACORRELSIS, which the earlier calls add. If one of those
    ''' additions failed, its message box appears first and the matching CREATE INDEX then fails
    ''' inside CrearIndicesFiltrados' own batch.
    ''' </summary>
    Public Sub CajaDeActualizaciones()
        ActualizarTablaSAFACT()
        ActualizarTablaSAACXC()
        ActualizarTablaSAACXP()
        ActualizarTablaSACOMP()
        ActualizarTablaSATAXES()
        ActualizarTablaSACORRELSIS()
        ActualizarTablaSSUSRS()
        ActualizarTablaSACONF()
        ActualizarTablaSAESTA()
        ActualizarBROKER()
        CrearIndicesFiltrados()
    End Sub
    ''' <summary>
    ''' Each ALTER runs only when INFORMATION_SCHEMA.COLUMNS has no column of that name on SAFACT,
    ''' so a second run is a no-op. The NOT NULL columns carry DEFAULT 0, so SQL Server fills
    ''' existing rows with 0 instead of rejecting the change. PrefixNCF takes up to three characters
    ''' of NumeroD, starting at its first letter: 'B0100000005' gives a first letter at position 1
    ''' and so 'B01', an all-digit '000123' gives '', and NULL gives ''. PrefixNCFM does the same
    ''' with NumeroR. Both are PERSISTED, so the values are stored and can be indexed.
    ''' </summary>
    Public Sub ActualizarTablaSAFACT()
        Dim query As String = "SET DATEFORMAT YMD;
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='PorctFlete' AND TABLE_NAME ='SAFACT')
    BEGIN
	    ALTER TABLE SAFACT ADD PorctFlete DECIMAL (28,4) DEFAULT ((0)) NOT NULL;
    END;
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='PorctDesc1' AND TABLE_NAME ='SAFACT')
    BEGIN
	    ALTER TABLE SAFACT ADD PorctDesc1 DECIMAL (28,4) DEFAULT ((0)) NOT NULL;
    END;
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='PorctDesc2' AND TABLE_NAME ='SAFACT')
    BEGIN
	    ALTER TABLE SAFACT ADD PorctDesc2 DECIMAL (28,4) DEFAULT ((0)) NOT NULL;
    END;
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='CodigoNCF' AND TABLE_NAME ='SAFACT')
    BEGIN
        ALTER TABLE SAFACT ADD CodigoNCF INT DEFAULT((0)) NOT NULL;
    END;
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='PrefixNCF' AND TABLE_NAME ='SAFACT')
    BEGIN
        ALTER TABLE dbo.SAFACT ADD PrefixNCF AS (
            CASE WHEN NumeroD IS NOT NULL 
                AND PATINDEX('%[A-Za-z]%', NumeroD) > 0 THEN SUBSTRING(NumeroD, PATINDEX('%[A-Za-z]%', NumeroD), 3)
            ELSE '' END
        ) PERSISTED;
    END;
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='PrefixNCFM' AND TABLE_NAME ='SAFACT')
    BEGIN
        ALTER TABLE dbo.SAFACT ADD PrefixNCFM AS (
            CASE WHEN NumeroR IS NOT NULL 
                AND PATINDEX('%[A-Za-z]%', NumeroR) > 0 THEN SUBSTRING(NumeroR, PATINDEX('%[A-Za-z]%', NumeroR), 3)
            ELSE '' END
        ) PERSISTED;
    END;
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='CodSegNCF' AND TABLE_NAME ='SAFACT')
    BEGIN
        ALTER TABLE SAFACT ADD CodSegNCF VARCHAR(20);
    END;
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='NumeroNCF' AND TABLE_NAME ='SAFACT')
    BEGIN
        ALTER TABLE SAFACT ADD NumeroNCF VARCHAR(20);
    END;
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='StatusNCF' AND TABLE_NAME ='SAFACT')
    BEGIN
        ALTER TABLE SAFACT ADD StatusNCF VARCHAR(100);
    END;
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='FechaFNCF' AND TABLE_NAME ='SAFACT')
    BEGIN
        ALTER TABLE SAFACT ADD FechaFNCF DATETIME NULL;
    END;
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='FechaENCF' AND TABLE_NAME ='SAFACT')
    BEGIN
        ALTER TABLE SAFACT ADD FechaENCF DATETIME NULL;
    END;
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='FechaANCF' AND TABLE_NAME ='SAFACT')
    BEGIN
        ALTER TABLE SAFACT ADD FechaANCF DATETIME NULL;
    END;"
        Try
            Using cnxLocal As New SqlConnection(ConxSQL)
                Using cmd As New SqlCommand(query, cnxLocal)
                    cmd.CommandType = CommandType.Text
                    ' 1800 seconds is 30 minutes. Adding a persisted computed column or a NOT NULL
                    ' default column writes to every existing row, which can far exceed the
                    ' default 30-second command timeout on a large table.
                    cmd.CommandTimeout = 1800
                    ' The connection is opened only after the command is built. The nested Using
                    ' blocks close and dispose both objects even when ExecuteNonQuery throws.
                    cnxLocal.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            ' The error is only shown and is not rethrown, so CajaDeActualizaciones continues with
            ' the next table. No transaction wraps the batch, so columns added before the failing
            ' statement stay in place.
            MessageBox.Show(ex.Message, "Error al Actualizar Tabla SAFACT", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' This is the same NCF column set as SAFACT, but without the percentage columns or PrefixNCFM.
    ''' Several END keywords here lack a semicolon, which T-SQL accepts between IF blocks. PrefixNCF
    ''' again derives from NumeroD: 'B0100000005' gives 'B01'.
    ''' </summary>
    Public Sub ActualizarTablaSAACXC()
        Dim query As String = "SET DATEFORMAT YMD;
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='PrefixNCF' AND TABLE_NAME ='SAACXC')
    BEGIN
        ALTER TABLE dbo.SAACXC ADD PrefixNCF AS (
            CASE WHEN NumeroD IS NOT NULL 
                AND PATINDEX('%[A-Za-z]%', NumeroD) > 0 THEN SUBSTRING(NumeroD, PATINDEX('%[A-Za-z]%', NumeroD), 3)
            ELSE '' END
        ) PERSISTED;
    END;
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='CodigoNCF' AND TABLE_NAME ='SAACXC')
    BEGIN
        ALTER TABLE SAACXC ADD CodigoNCF INT DEFAULT((0)) NOT NULL;
    END
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='CodSegNCF' AND TABLE_NAME ='SAACXC')
    BEGIN
        ALTER TABLE SAACXC ADD CodSegNCF VARCHAR(20);
    END
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='NumeroNCF' AND TABLE_NAME ='SAACXC')
    BEGIN
        ALTER TABLE SAACXC ADD NumeroNCF VARCHAR(20);
    END
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='StatusNCF' AND TABLE_NAME ='SAACXC')
    BEGIN
        ALTER TABLE SAACXC ADD StatusNCF VARCHAR(100);
    END
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='FechaFNCF' AND TABLE_NAME ='SAACXC')
    BEGIN
        ALTER TABLE SAACXC ADD FechaFNCF DATETIME NULL;
    END
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='FechaENCF' AND TABLE_NAME ='SAACXC')
    BEGIN
        ALTER TABLE SAACXC ADD FechaENCF DATETIME NULL;
    END
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='FechaANCF' AND TABLE_NAME ='SAACXC')
    BEGIN
        ALTER TABLE SAACXC ADD FechaANCF DATETIME NULL;
    END"
        Try
            Using cnxLocal As New SqlConnection(ConxSQL)
                Using cmd As New SqlCommand(query, cnxLocal)
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = 1800
                    cnxLocal.Open()
                    ' A single ExecuteNonQuery sends every IF/ALTER pair as one batch, so one
                    ' round trip covers all the column checks.
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al Actualizar Tabla SAACXC", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' This mirrors ActualizarTablaSAACXC column for column, against SAACXP. The existence checks
    ''' make it safe to run again on a table that already has some or all of these columns.
    ''' </summary>
    Public Sub ActualizarTablaSAACXP()
        Dim query As String = "SET DATEFORMAT YMD;
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='PrefixNCF' AND TABLE_NAME ='SAACXP')
    BEGIN
        ALTER TABLE dbo.SAACXP ADD PrefixNCF AS (
            CASE WHEN NumeroD IS NOT NULL 
                AND PATINDEX('%[A-Za-z]%', NumeroD) > 0 THEN SUBSTRING(NumeroD, PATINDEX('%[A-Za-z]%', NumeroD), 3)
            ELSE '' END
        ) PERSISTED;
    END;
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='CodigoNCF' AND TABLE_NAME ='SAACXP')
    BEGIN
        ALTER TABLE SAACXP ADD CodigoNCF INT DEFAULT((0)) NOT NULL;
    END;
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='CodSegNCF' AND TABLE_NAME ='SAACXP')
    BEGIN
        ALTER TABLE SAACXP ADD CodSegNCF VARCHAR(20);
    END;
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='NumeroNCF' AND TABLE_NAME ='SAACXP')
    BEGIN
        ALTER TABLE SAACXP ADD NumeroNCF VARCHAR(20);
    END;
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='StatusNCF' AND TABLE_NAME ='SAACXP')
    BEGIN
        ALTER TABLE SAACXP ADD StatusNCF VARCHAR(100);
    END;
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='FechaFNCF' AND TABLE_NAME ='SAACXP')
    BEGIN
        ALTER TABLE SAACXP ADD FechaFNCF DATETIME NULL;
    END;
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='FechaENCF' AND TABLE_NAME ='SAACXP')
    BEGIN
        ALTER TABLE SAACXP ADD FechaENCF DATETIME NULL;
    END;
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='FechaANCF' AND TABLE_NAME ='SAACXP')
    BEGIN
        ALTER TABLE SAACXP ADD FechaANCF DATETIME NULL;
    END;"
        Try
            Using cnxLocal As New SqlConnection(ConxSQL)
                Using cmd As New SqlCommand(query, cnxLocal)
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = 1800
                    cnxLocal.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al Actualizar Tabla SAACXP", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' SACOMP receives the full set used for SAFACT: the three DECIMAL(28,4) percentages defaulting
    ''' to 0, PrefixNCF from NumeroD and PrefixNCFM from NumeroR, the integer CodigoNCF, and the
    ''' text and date NCF columns. For example, a NumeroR of NULL or '4500' stores '' in PrefixNCFM.
    ''' </summary>
    Public Sub ActualizarTablaSACOMP()
        Dim query As String = "SET DATEFORMAT YMD;
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='PorctFlete' AND TABLE_NAME ='SACOMP')
    BEGIN
	    ALTER TABLE SACOMP ADD PorctFlete DECIMAL (28,4) DEFAULT ((0)) NOT NULL;
    END;
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='PorctDesc1' AND TABLE_NAME ='SACOMP')
    BEGIN
	    ALTER TABLE SACOMP ADD PorctDesc1 DECIMAL (28,4) DEFAULT ((0)) NOT NULL;
    END;
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='PorctDesc2' AND TABLE_NAME ='SACOMP')
    BEGIN
	    ALTER TABLE SACOMP ADD PorctDesc2 DECIMAL (28,4) DEFAULT ((0)) NOT NULL;
    END;
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='PrefixNCF' AND TABLE_NAME ='SACOMP')
    BEGIN
        ALTER TABLE dbo.SACOMP ADD PrefixNCF AS (
            CASE WHEN NumeroD IS NOT NULL 
                AND PATINDEX('%[A-Za-z]%', NumeroD) > 0 THEN SUBSTRING(NumeroD, PATINDEX('%[A-Za-z]%', NumeroD), 3)
            ELSE '' END
        ) PERSISTED;
    END;
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='PrefixNCFM' AND TABLE_NAME ='SACOMP')
    BEGIN
        ALTER TABLE dbo.SACOMP ADD PrefixNCFM AS (
            CASE WHEN NumeroR IS NOT NULL 
                AND PATINDEX('%[A-Za-z]%', NumeroR) > 0 THEN SUBSTRING(NumeroR, PATINDEX('%[A-Za-z]%', NumeroR), 3)
            ELSE '' END
        ) PERSISTED;
    END;
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='CodigoNCF' AND TABLE_NAME ='SACOMP')
    BEGIN
        ALTER TABLE SACOMP ADD CodigoNCF INT DEFAULT((0)) NOT NULL;
    END;
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='CodSegNCF' AND TABLE_NAME ='SACOMP')
    BEGIN
        ALTER TABLE SACOMP ADD CodSegNCF VARCHAR(20);
    END;
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='NumeroNCF' AND TABLE_NAME ='SACOMP')
    BEGIN
        ALTER TABLE SACOMP ADD NumeroNCF VARCHAR(20);
    END;
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='StatusNCF' AND TABLE_NAME ='SACOMP')
    BEGIN
        ALTER TABLE SACOMP ADD StatusNCF VARCHAR(100);
    END;
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='FechaFNCF' AND TABLE_NAME ='SACOMP')
    BEGIN
        ALTER TABLE SACOMP ADD FechaFNCF DATETIME NULL;
    END;
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='FechaENCF' AND TABLE_NAME ='SACOMP')
    BEGIN
        ALTER TABLE SACOMP ADD FechaENCF DATETIME NULL;
    END;
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='FechaANCF' AND TABLE_NAME ='SACOMP')
    BEGIN
        ALTER TABLE SACOMP ADD FechaANCF DATETIME NULL;
    END;"
        Try
            Using cnxLocal As New SqlConnection(ConxSQL)
                Using cmd As New SqlCommand(query, cnxLocal)
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = 1800
                    cnxLocal.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al Actualizar Tabla SACOMP", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' CodFacE is added only if it is missing. The CodTaxs ALTER COLUMN, by contrast, runs on every
    ''' call whenever the column exists, redefining it as VARCHAR(10) NOT NULL. Once it already has
    ''' that definition, repeating it changes nothing. If any row holds NULL or a value longer than
    ''' 10 characters, the statement raises an error that lands in the Catch, while CodFacE, added
    ''' earlier in the same batch, remains.
    ''' </summary>
    Public Sub ActualizarTablaSATAXES()
        Dim query As String = "SET DATEFORMAT YMD;
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='CodFacE' AND TABLE_NAME ='SATAXES')
    BEGIN
        ALTER TABLE SATAXES ADD CodFacE VARCHAR(10);
    END;
IF EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='CodTaxs' AND TABLE_NAME ='SATAXES')
    BEGIN
        ALTER TABLE SATAXES ALTER COLUMN CodTaxs VARCHAR(10) NOT NULL;
    END;"
        Try
            Using cnxLocal As New SqlConnection(ConxSQL)
                Using cmd As New SqlCommand(query, cnxLocal)
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = 1800
                    cnxLocal.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al Actualizar Tabla SATAXES", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Level is added as NOT NULL with default 0, so existing users get 0. Password is nullable, so
    ''' existing rows get NULL.
    ''' </summary>
    Public Sub ActualizarTablaSSUSRS()
        Dim query As String = "SET DATEFORMAT YMD;
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='Level' AND TABLE_NAME ='SSUSRS')
    BEGIN
        ALTER TABLE SSUSRS ADD Level INT DEFAULT((0)) NOT NULL;
    END
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='Password' AND TABLE_NAME ='SSUSRS')
    BEGIN
        ALTER TABLE SSUSRS ADD Password VARCHAR(100) NULL;
    END"
        Try
            Using cnxLocal As New SqlConnection(ConxSQL)
                Using cmd As New SqlCommand(query, cnxLocal)
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = 1800
                    cnxLocal.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al Actualizar Tabla SSUSRS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' PagWeb is nullable with no default, so existing configuration rows read NULL until something
    ''' writes it.
    ''' </summary>
    Public Sub ActualizarTablaSACONF()
        Dim query As String = "SET DATEFORMAT YMD;
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='PagWeb' AND TABLE_NAME ='SACONF')
    BEGIN
        ALTER TABLE SACONF ADD PagWeb VARCHAR(100) NULL;
    END"
        Try
            Using cnxLocal As New SqlConnection(ConxSQL)
                Using cmd As New SqlCommand(query, cnxLocal)
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = 1800
                    cnxLocal.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al Actualizar Tabla SACONF", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Unlike the other subs, this one seeds data rather than schema. It inserts the 'GENERAL' row
    ''' once, and checking CodEsta first keeps reruns from adding a duplicate or hitting a key
    ''' violation. CodUsua and CodSucu are written as fixed literals.
    ''' </summary>
    Public Sub ActualizarTablaSAESTA()
        Dim query As String = "SET DATEFORMAT YMD;
IF NOT EXISTS(SELECT CodEsta FROM SAESTA WHERE CodEsta='GENERAL')
	BEGIN
		INSERT INTO SAESTA(CodEsta,Descrip,CodUsua,CodSucu) VALUES('GENERAL','GENERAL','ONEC','00000')
	END;"
        Try
            Using cnxLocal As New SqlConnection(ConxSQL)
                Using cmd As New SqlCommand(query, cnxLocal)
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = 1800
                    cnxLocal.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al Actualizar Tabla SAESTA", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Public Sub ActualizarTablaSACORRELSIS()
        Dim query As String = "SET DATEFORMAT YMD;
DECLARE @CODSUCU AS VARCHAR(5)
SET @CODSUCU=(SELECT TOP 1 CodSucu FROM SACONF WITH(NOLOCK))
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='Desde' AND TABLE_NAME ='SACORRELSIS')
	BEGIN
		ALTER TABLE SACORRELSIS ADD Desde INT DEFAULT((0)) NOT NULL;
	END;
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='Hasta' AND TABLE_NAME ='SACORRELSIS')
	BEGIN
		ALTER TABLE SACORRELSIS ADD Hasta INT DEFAULT((0)) NOT NULL;
	END;
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='Prefijo' AND TABLE_NAME ='SACORRELSIS')
	BEGIN
		ALTER TABLE SACORRELSIS ADD Prefijo VARCHAR(15) NULL;
	END;
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='ValHasta' AND TABLE_NAME ='SACORRELSIS')
	BEGIN
		ALTER TABLE SACORRELSIS ADD ValHasta DATETIME DEFAULT((FORMAT(GETDATE(),'yyyy1231'))) NOT NULL;
	END;
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='LenCorrel' AND TABLE_NAME ='SACORRELSIS')
	BEGIN
		ALTER TABLE SACORRELSIS ADD LenCorrel INT DEFAULT((10)) NOT NULL;
	END;
IF NOT EXISTS (SELECT TOP 1 FieldName FROM SACORRELSIS WHERE FieldName='LenCorrel')
	BEGIN
		INSERT INTO SACORRELSIS(CodSucu,FieldName,ValueInt) VALUES(@CODSUCU,'LenCorrel',10) 
	END;"
        Try
            Using cnxLocal As New SqlConnection(ConxSQL)
                Using cmd As New SqlCommand(query, cnxLocal)
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = 1800
                    cnxLocal.Open()
                    ' The DECLARE and the later ALTERs share one batch. The INSERT names only
                    ' CodSucu, FieldName and ValueInt, so it does not depend on the columns added
                    ' above it.
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al Actualizar Tabla SACORRELSIS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' The batch reads is_broker_enabled for the current database, found through DB_NAME(), and
    ''' does nothing when it is already 1. Otherwise it builds dynamic SQL, because ALTER DATABASE
    ''' cannot take the name from a variable. QUOTENAME brackets the name, so names with spaces or
    ''' brackets still parse. SINGLE_USER WITH ROLLBACK IMMEDIATE drops other sessions and rolls
    ''' back their open transactions, giving the exclusive access that the broker options require.
    ''' NEW_BROKER assigns a fresh broker identifier, ENABLE_BROKER turns Service Broker on, and
    ''' MULTI_USER reopens the database. Ownership is then set to sa. ISNULL and the initial 0 mean
    ''' a NULL flag counts as disabled.
    ''' </summary>
    Public Sub ActualizarBROKER()
        Dim query As String = "SET DATEFORMAT YMD;
DECLARE @DBNAME AS SYSNAME
DECLARE @ACTIVO AS INT
DECLARE @QUERY AS VARCHAR(MAX)
SET @DBNAME=(SELECT DB_NAME())
SET @ACTIVO=0
SELECT @ACTIVO=ISNULL(is_broker_enabled,0) FROM sys.databases WHERE name=@DBNAME
IF @ACTIVO<>1 
	BEGIN
		SET @QUERY='
		ALTER DATABASE '+ QUOTENAME(@DBNAME) +' SET SINGLE_USER WITH ROLLBACK IMMEDIATE;
		ALTER DATABASE '+ QUOTENAME(@DBNAME) +' SET NEW_BROKER;
		ALTER DATABASE '+ QUOTENAME(@DBNAME) +' SET ENABLE_BROKER;
		ALTER DATABASE '+ QUOTENAME(@DBNAME) +' SET MULTI_USER;
		ALTER AUTHORIZATION ON DATABASE::'+ QUOTENAME(@DBNAME) +' TO sa;'
		EXEC(@QUERY)
	END;"
        Try
            Using cnxLocal As New SqlConnection(ConxSQL)
                Using cmd As New SqlCommand(query, cnxLocal)
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = 1800
                    cnxLocal.Open()
                    ' This call can wait on other sessions being rolled back. The same 1800-second
                    ' timeout as the schema updates bounds that wait.
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al Actualizar BROKER", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Each of the four indexes is dropped if present and then created, so every call rebuilds them
    ''' from their current definitions rather than keeping an older shape. Within the batch, each
    ''' NOT EXISTS check is true right after the drop. It only matters if a DROP was skipped because
    ''' that index never existed. The SAFACT and SACOMP indexes key on PrefixNCF, then CodigoNCF,
    ''' then FechaE descending, so a lookup by prefix and code reads the newest documents first.
    ''' PrefixNCF can be a key column only because it is PERSISTED and deterministic.
    ''' </summary>
    Public Sub CrearIndicesFiltrados()
        Dim query As String = "SET DATEFORMAT YMD;
IF EXISTS(SELECT 1 FROM sys.indexes WHERE name = 'IX_SAFACT_eCF_RALVOTIA' AND object_id = OBJECT_ID('dbo.SAFACT'))
    DROP INDEX IX_SAFACT_eCF_RALVOTIA ON dbo.SAFACT;
IF EXISTS(SELECT 1 FROM sys.indexes WHERE name = 'IX_SACOMP_eCF_RALVOTIA' AND object_id = OBJECT_ID('dbo.SACOMP'))
    DROP INDEX IX_SACOMP_eCF_RALVOTIA ON dbo.SACOMP;
IF EXISTS(SELECT 1 FROM sys.indexes WHERE name = 'IX_SACORRELSIS_Prefix' AND object_id = OBJECT_ID('dbo.SACORRELSIS'))
    DROP INDEX IX_SACORRELSIS_Prefix ON dbo.SACORRELSIS;
IF EXISTS (SELECT 1 FROM sys.indexes WHERE name = 'IX_SACLIE_CodClie' AND object_id = OBJECT_ID('dbo.SACLIE'))
    DROP INDEX IX_SACLIE_CodClie ON dbo.SACLIE;

IF NOT EXISTS(SELECT 1 FROM sys.indexes WHERE name = 'IX_SAFACT_eCF_RALVOTIA' AND object_id = OBJECT_ID('dbo.SAFACT'))
	CREATE NONCLUSTERED INDEX IX_SAFACT_eCF_RALVOTIA	ON dbo.SAFACT (PrefixNCF, CodigoNCF, FechaE DESC);
IF NOT EXISTS(SELECT 1 FROM sys.indexes WHERE name = 'IX_SACOMP_eCF_RALVOTIA' AND object_id = OBJECT_ID('dbo.SACOMP'))
	CREATE NONCLUSTERED INDEX IX_SACOMP_eCF_RALVOTIA ON dbo.SACOMP (PrefixNCF, CodigoNCF, FechaE DESC);
IF NOT EXISTS(SELECT 1 FROM sys.indexes WHERE name = 'IX_SACORRELSIS_Prefix' AND object_id = OBJECT_ID('dbo.SACORRELSIS'))
	CREATE NONCLUSTERED INDEX IX_SACORRELSIS_Prefix ON dbo.SACORRELSIS (Prefijo);
IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = 'IX_SACLIE_CodClie' AND object_id = OBJECT_ID('dbo.SACLIE'))
	CREATE NONCLUSTERED INDEX IX_SACLIE_CodClie ON dbo.SACLIE (CodClie);"
        Try
            Using cnxLocal As New SqlConnection(ConxSQL)
                Using cmd As New SqlCommand(query, cnxLocal)
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = 1800
                    cnxLocal.Open()
                    ' Rebuilding the indexes on SAFACT and SACOMP reads every row of those tables.
                    ' On each run this is the longest step in the sequence, which is why the
                    ' 1800-second timeout applies here too.
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            ' As in the other subs, the error is only reported. Any indexes dropped earlier in the
            ' batch stay dropped until a later run recreates them.
            MessageBox.Show(ex.Message, "Error al crear indices", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Module
