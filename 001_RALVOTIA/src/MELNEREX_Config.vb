''' <summary>
''' Keeps one configuration row of e-invoicing settings in SQL Server. CrearTablaConfigMELNEREX
''' creates the RalvotiaConfigMELNEREX table, and it must run before the other routines.
''' GuardarConfigMELNEREX writes rows from a DataTable into that table, while MostrarConfigMELNEREX
''' and VerCampoRalvotiaConfigMELNEREX read it back. Each routine opens its own SqlConnection from
''' the shared ConxSQL string, so calls share no connection state. Saving and loading address the
''' row by IdConf=1, while the single-field reader takes whatever row comes first; failures go to a
''' message box and return Nothing, except the save, which returns its error text.
''' </summary>
Module MELNEREX_Config
    ''' <summary>
    ''' With a single As clause in a VB declaration list, all six variables are typed String.
    ''' </summary>
    Public Conf_RNCE, Conf_USER, Conf_PASS, Conf_DLOG, Conf_DEMO, Conf_SRVA As String
    ''' <summary>
    ''' Can be run repeatedly: the OBJECT_ID guard creates the table only when it is absent. The
    ''' second block adds ServAct to an existing table that lacks it, with default 0 so existing
    ''' rows satisfy NOT NULL. Other routines find the row by IdConf, but TokenRNC is the primary
    ''' key, so two rows can never share an RNC.
    ''' </summary>
    Public Sub CrearTablaConfigMELNEREX()
        'CREAR TABLA RalvotiaConfigMELNEREX
        Dim Consulta_sql As String = "IF OBJECT_ID (N'dbo.RalvotiaConfigMELNEREX', N'U') IS NULL
    BEGIN
        CREATE TABLE RalvotiaConfigMELNEREX(
            IdConf    INT IDENTITY(1,1) NOT NULL,
            TokenRNC  VARCHAR(20) PRIMARY KEY NOT NULL,
            TokenUser VARCHAR(40),
            TokenPass VARCHAR(40),
            RazonSocial VARCHAR(60),
            NombreComer VARCHAR(60),
            CodSucu VARCHAR(20),
            Direcion VARCHAR(100),
            CodProv VARCHAR(10),
            CodMuni VARCHAR(10),
            Email VARCHAR(80),
            PagWeb VARCHAR(50),
            ActEconom VARCHAR(100),
            Estatus VARCHAR(40),
            DiasLog INT DEFAULT((0)) NOT NULL,
            ITBIS1  INT DEFAULT((0)) NOT NULL,
            ITBIS2  INT DEFAULT((0)) NOT NULL,   
            ITBIS3  INT DEFAULT((0)) NOT NULL,
            OTROIM  INT DEFAULT((0)) NOT NULL,
            CodOtrI VARCHAR(10),
            EnvEmail INT DEFAULT((0)) NOT NULL,
            EsDemo  INT DEFAULT((0)) NOT NULL,
            ServAct INT DEFAULT((0)) NOT NULL,
            FechaI DATETIME,
            FechaE DATETIME);
    END;
IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMN_NAME='ServAct' AND TABLE_NAME ='RalvotiaConfigMELNEREX')
    BEGIN
	    ALTER TABLE RalvotiaConfigMELNEREX ADD ServAct INT DEFAULT((0)) NOT NULL;
    END;"
        Try
            Using connection As New SqlClient.SqlConnection(ConxSQL)
                Using sqlcmd As New SqlClient.SqlCommand(Consulta_sql, connection)
                    sqlcmd.CommandType = CommandType.Text
                    sqlcmd.CommandTimeout = 1800
                    connection.Open()
                    sqlcmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            ' The error is shown but not rethrown, so the caller carries on even when the table
            ' could not be created.
            MessageBox.Show(ex.Message, "Error al Crear Tabla RalvotiaConfigMELNEREX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Runs the same upsert batch once for each row of DT_F and returns an empty string on success.
    ''' Both branches target IdConf=1, so extra rows add no records: on a fresh table the first row
    ''' inserts (the identity gives IdConf 1) and each later row overwrites it, so the last row
    ''' wins. ServAct is not written here, so it keeps its stored value or default. DT_F must carry
    ''' every column read below, including DesOtroI, or R.Item throws and the error text is
    ''' returned.
    ''' </summary>
    Public Function GuardarConfigMELNEREX(ByRef DT_F As DataTable) As String
        'PARA INSERTAR O ACTUALIZAR RalvotiaConfigMELNEREX
        Dim Consulta_sql As String = "SET DATEFORMAT YMD;
    IF NOT EXISTS(SELECT TOP 1 * FROM RalvotiaConfigMELNEREX WITH (NOLOCK) WHERE (IdConf=1))
        BEGIN
            INSERT INTO RalvotiaConfigMELNEREX(TokenRNC, TokenUser, TokenPass, RazonSocial, NombreComer, CodSucu, Direcion, CodProv, CodMuni, Email, PagWeb, ActEconom, Estatus, FechaI, FechaE, ITBIS1, ITBIS2, ITBIS3, OTROIM, CodOtrI, EnvEmail, DiasLog, EsDemo)
                                 VALUES(@TokenRNC,@TokenUser,@TokenPass,@RazonSocial,@NombreComer,@CodSucu,@Direcion,@CodProv,@CodMuni,@Email,@PagWeb,@ActEconom,@Estatus,@FechaI,@FechaE,@ITBIS1,@ITBIS2,@ITBIS3,@OTROIM,@CodOtrI,@EnvEmail,@DiasLog,@EsDemo);
        END           
    ELSE
        BEGIN
            UPDATE RalvotiaConfigMELNEREX SET
                TokenRNC=@TokenRNC,
                TokenUser=@TokenUser,
                TokenPass=@TokenPass,
                RazonSocial=@RazonSocial,
                NombreComer=@NombreComer,
                CodSucu=@CodSucu,
                Direcion=@Direcion,
                CodProv=@CodProv,
                CodMuni=@CodMuni,
                Email=@Email,
                PagWeb=@PagWeb,
                ActEconom=@ActEconom,
                Estatus=@Estatus,
                ITBIS1=@ITBIS1,
                ITBIS2=@ITBIS2,
                ITBIS3=@ITBIS3,
                OTROIM=@OTROIM,
                CodOtrI=@CodOtrI,
                EnvEmail=@EnvEmail,
                FechaI=@FechaI,
                FechaE=@FechaE,
                DiasLog=@DiasLog,
                EsDemo=@EsDemo
            WHERE (IdConf=1);
        END;
    MERGE SATAXES A
        USING (SELECT 'IAENCF' AS CodTaxs) AS B ON B.CodTaxs = A.CodTaxs
        WHEN MATCHED THEN
            UPDATE SET 
                    Descrip = @DesOtroI,
                    MtoTax= @OTROIM,
                    CodFacE=@CodOtrI,
                    EsPorct=1
        WHEN NOT MATCHED THEN
            INSERT (CodTaxs,Descrip,MtoTax,Activo,EsFijo,EsPorct,CodFacE) 
            VALUES ('IAENCF',@DesOtroI,@OTROIM,1,1,1,@CodOtrI);"
        ' Each execution also upserts tax code 'IAENCF' into SATAXES from the configured other
        ' tax's description, rate and code, and forces EsPorct to 1, so the tax table follows
        ' every save.
        Try
            Using connection As New SqlClient.SqlConnection(ConxSQL)
                Using command As New SqlClient.SqlCommand(Consulta_sql, connection)
                    command.CommandType = CommandType.Text
                    command.CommandTimeout = 1800
                    connection.Open()
                    ' All rows share one transaction and Commit runs only after the loop. A
                    ' failure on any row therefore commits none of them, and disposing the
                    ' connection discards the open transaction.
                    command.Transaction = connection.BeginTransaction
                    For x = 0 To DT_F.Rows.Count - 1
                        Dim R = DT_F.Rows(x)
                        ' The same command object is reused for every row, so its parameters are
                        ' cleared and each execution sees only the current row's values.
                        command.Parameters.Clear()
                        ' Every value is sent as text through ToString, so a DBNull cell becomes
                        ' an empty string and SQL Server converts the text to each column's type;
                        ' an empty string stored into an INT column becomes 0.
                        command.Parameters.AddWithValue("@TokenRNC", R.Item("TokenRNC").ToString)
                        command.Parameters.AddWithValue("@TokenUser", R.Item("TokenUser").ToString)
                        command.Parameters.AddWithValue("@TokenPass", R.Item("TokenPass").ToString)
                        command.Parameters.AddWithValue("@RazonSocial", R.Item("RazonSocial").ToString)
                        command.Parameters.AddWithValue("@NombreComer", R.Item("NombreComer").ToString)
                        command.Parameters.AddWithValue("@CodSucu", R.Item("CodSucu").ToString)
                        command.Parameters.AddWithValue("@Direcion", R.Item("Direcion").ToString)
                        command.Parameters.AddWithValue("@CodProv", R.Item("CodProv").ToString)
                        command.Parameters.AddWithValue("@CodMuni", R.Item("CodMuni").ToString)
                        command.Parameters.AddWithValue("@Email", R.Item("Email").ToString)
                        command.Parameters.AddWithValue("@PagWeb", R.Item("PagWeb").ToString)
                        command.Parameters.AddWithValue("@ActEconom", R.Item("ActEconom").ToString)
                        command.Parameters.AddWithValue("@Estatus", R.Item("Estatus").ToString)
                        ' Dates are also sent as strings; SET DATEFORMAT YMD at the top of the
                        ' batch tells SQL Server how to read ambiguous date text.
                        command.Parameters.AddWithValue("@FechaI", R.Item("FechaI").ToString)
                        command.Parameters.AddWithValue("@FechaE", R.Item("FechaE").ToString)
                        command.Parameters.AddWithValue("@ITBIS1", R.Item("ITBIS1").ToString)
                        command.Parameters.AddWithValue("@ITBIS2", R.Item("ITBIS2").ToString)
                        command.Parameters.AddWithValue("@ITBIS3", R.Item("ITBIS3").ToString)
                        command.Parameters.AddWithValue("@OTROIM", R.Item("OTROIM").ToString)
                        command.Parameters.AddWithValue("@CodOtrI", R.Item("CodOtrI").ToString)
                        ' DesOtroI feeds only the MERGE into SATAXES and is not stored in the
                        ' configuration table.
                        command.Parameters.AddWithValue("@DesOtroI", R.Item("DesOtroI").ToString)
                        command.Parameters.AddWithValue("@EnvEmail", R.Item("EnvEmail").ToString)
                        command.Parameters.AddWithValue("@DiasLog", R.Item("DiasLog").ToString)
                        command.Parameters.AddWithValue("@EsDemo", R.Item("EsDemo").ToString)
                        command.ExecuteNonQuery()
                    Next
                    command.Transaction.Commit()
                End Using
            End Using
            Return ""
        Catch ex As Exception
            Return "Error al insertar RalvotiaConfigMELNEREX" & vbNewLine & ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Returns the IdConf=1 row plus DesOtrImp, the description of the configured other tax taken
    ''' from RalvotiaOtrosImp. The LEFT JOIN keeps the row, with a NULL description, when CodOtrI
    ''' has no match. An empty table gives an empty DataTable, and an error shows a message and
    ''' returns Nothing.
    ''' </summary>
    Function MostrarConfigMELNEREX() As DataTable
        Dim Consulta_sql As String = "SET DATEFORMAT YMD;
    SELECT TOP 1 
        A.*,B.Descrip DesOtrImp 
    FROM RalvotiaConfigMELNEREX A WITH (NOLOCK) 
        LEFT JOIN RalvotiaOtrosImp B WITH (NOLOCK) ON B.CodTaxs=A.CodOtrI
    WHERE A.IdConf=1"
        Try
            Using connection As New SqlClient.SqlConnection(ConxSQL)
                Using command As New SqlClient.SqlCommand(Consulta_sql, connection)
                    command.CommandType = CommandType.Text
                    command.CommandTimeout = 1800
                    connection.Open()
                    Using adapter As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter(command)
                        Using show As DataTable = New DataTable()
                            adapter.Fill(show)
                            Return show
                        End Using
                    End Using
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error mostrando RalvotiaConfigMELNEREX", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reads one column, chosen by name at run time, from the first row the server returns; the
    ''' query has no IdConf filter and no ORDER BY. Returns an empty string when the table has no
    ''' rows.
    ''' </summary>
    Function VerCampoRalvotiaConfigMELNEREX(ByRef Nombre_Campo As String) As String
        Call Conexion() 'ABRIR CONEXIÓN
        Dim Resultado As String = ""
        Dim Consulta As String = "SELECT TOP 1 * FROM RalvotiaConfigMELNEREX"
        Try
            Using connection As New SqlClient.SqlConnection(ConxSQL)
                Using cmd As New SqlClient.SqlCommand(Consulta, connection)
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = 1800
                    connection.Open()
                    Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader(CommandBehavior.SingleRow)
                        If dr.Read Then
                            ' CStr throws on DBNull, and dr(Nombre_Campo) throws on an unknown
                            ' column name. Either case ends in the message box with a Nothing
                            ' result, not an empty string.
                            Resultado = CStr(dr(Nombre_Campo))
                        End If
                    End Using
                End Using
            End Using
            Return Resultado
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al consultar campo RalvotiaConfigMELNEREX", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function
End Module
