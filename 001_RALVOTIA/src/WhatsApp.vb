' Keeps WhatsApp sending settings and a log of messages in two SQL Server tables. The CrearTabla
' routines create each table only when it is absent, so they must run before the other routines
' touch that table. Modificar_Conf_WhatsApp writes the single settings row with ApiID 1 and
' Mostrar_Conf_WhatsApp reads it, while Insertar_Msg_WhatsApp appends one log row per call. Every
' database routine first calls Conexion() to prepare the shared cnn from RALVOTIA.Conex, and
' closes cnn in Finally when it is open. The two remaining helpers need no database: one lists the
' parameter choices and the other strips punctuation from a phone number.
Imports RALVOTIA.Conex


Module WhatsApp

    Public Param_C_P_Nom,
           Param_C_P_Rif,
           Param_C_P_Dir,
           Param_C_P_Tlf,
           Param_C_P_Ema,
           Param_C_P_Sal,
           Param_C_P_Ant As String

    Public Datos_Wha_PH,
           Datos_Wha_TK,
           Datos_Wha_PL,
           Datos_Wha_P1,
           Datos_Wha_P2,
           Datos_Wha_P3,
           Datos_Wha_P4,
           Datos_Wha_P5,
           Datos_Wha_AC As String

    Public Env_ApiID,
           Env_Modul,
           Env_NroD,
           Env_TipD,
           Env_FilN,
           Env_Telf,
           Env_ID3,
           Env_Desc,
           Env_Tabl As String

    Public Repor_Wha_Nom As String

    ''' <summary>
    ''' Creates RalvotiaConfWhatsApp only if OBJECT_ID finds no user table by that name, so repeated
    ''' calls do nothing. On creation it seeds one row with empty ApiPhone, ApiToken and ApiPlant,
    ''' which takes ApiID 1 from the fresh identity and is the row the other routines target.
    ''' </summary>
    Sub CrearTabla_Conf_WhatsApp()
        Conexion()
        Dim Tabla As String
        Tabla = "SET DATEFORMAT YMD;
    IF OBJECT_ID (N'dbo.RalvotiaConfWhatsApp', N'U') IS NULL
        BEGIN
            CREATE TABLE RalvotiaConfWhatsApp(
				ApiID     INT IDENTITY (1, 1) PRIMARY KEY NOT NULL,
                ApiPhone  VARCHAR(20),
                ApiToken  VARCHAR(400),
				ApiPlant  VARCHAR(40),
                ApiParam1 INT DEFAULT((0)) NOT NULL,
				ApiParam2 INT DEFAULT((0)) NOT NULL,
				ApiParam3 INT DEFAULT((0)) NOT NULL,
				ApiParam4 INT DEFAULT((0)) NOT NULL,
				ApiParam5 INT DEFAULT((0)) NOT NULL,
                Activo    INT DEFAULT((0)) NOT NULL);
            INSERT INTO RalvotiaConfWhatsApp(ApiPhone,ApiToken,ApiPlant)VALUES('','','');
        END;"
        Dim comando As SqlClient.SqlCommand
        comando = New SqlClient.SqlCommand(Tabla, cnn)
        ' Errors are shown in a message box rather than thrown, so callers carry on even when the
        ' table could not be created.
        Try
            comando.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al Crear Tabla RalvotiaConfWhatsApp", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Creates the log table only when it is absent and adds no seed row; FechaE defaults to
    ''' GETDATE(), so inserts never supply a timestamp.
    ''' </summary>
    Sub CrearTabla_Envi_WhatsApp()
        Conexion()
        Dim Tabla As String
        Tabla = "SET DATEFORMAT YMD;
    IF OBJECT_ID (N'dbo.RalvotiaEnviWhatsApp', N'U') IS NULL
        BEGIN
            CREATE TABLE RalvotiaEnviWhatsApp(
				EnvID  INT IDENTITY (1, 1) PRIMARY KEY NOT NULL,
				ApiID  INT DEFAULT((0)) NOT NULL,
				CodEsta  VARCHAR(10),
                CodUsua  VARCHAR(20),
                Modulo   VARCHAR(60),
				NumeroD  VARCHAR(20),
				TipoDoc  VARCHAR(10),
				NombArch VARCHAR(60),
				EnvPhone VARCHAR(20),
				EnvCodig VARCHAR(20),
				EnvNombr VARCHAR(60),
				EnvTabla VARCHAR(20),
				FechaE   DATETIME DEFAULT((GETDATE())) NOT NULL);
        END;"
        Dim comando As SqlClient.SqlCommand
        comando = New SqlClient.SqlCommand(Tabla, cnn)
        Try
            comando.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al Crear Tabla RalvotiaEnviWhatsApp", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Saves the settings into row 1. It returns an empty string on success, or an error text with
    ''' a fixed prefix, so callers test the result instead of catching.
    ''' </summary>
    Function Modificar_Conf_WhatsApp(ByRef Phone_F As String, Token_F As String, Plant_F As String, P1 As String, P2 As String, P3 As String, P4 As String, P5 As String, Act As Integer) As String
        Conexion()
        Dim Mensaje As String
        ' When row 1 exists the UPDATE runs with no WHERE and so writes every row in the table.
        ' Otherwise IDENTITY_INSERT is switched on just long enough to insert the row with ApiID
        ' fixed at 1, then switched back off.
        Dim Modificar As String = "SET DATEFORMAT YMD
    IF EXISTS(SELECT * FROM RalvotiaConfWhatsApp WITH(NOLOCK) WHERE ApiID=1)
        BEGIN
            UPDATE RalvotiaConfWhatsApp WITH(ROWLOCK) SET
                ApiPhone=  @ApiPhone,
                ApiToken=  @ApiToken,
				ApiPlant=  @ApiPlant,
                ApiParam1= @ApiParam1,
				ApiParam2= @ApiParam2,
				ApiParam3= @ApiParam3,
				ApiParam4= @ApiParam4,
				ApiParam5= @ApiParam5,
                Activo=    @Activo
        END
    ELSE
        BEGIN
            SET IDENTITY_INSERT RalvotiaConfWhatsApp ON    
                INSERT INTO RalvotiaConfWhatsApp (ApiID,ApiPhone, ApiToken, ApiPlant, ApiParam1, ApiParam2, ApiParam3, ApiParam4, ApiParam5, Activo)
                                      VALUES (1,@ApiPhone,@ApiToken,@ApiPlant,@ApiParam1,@ApiParam2,@ApiParam3,@ApiParam4,@ApiParam5,@Activo)
            SET IDENTITY_INSERT RalvotiaConfWhatsApp OFF
        END;"
        Dim comando As New SqlClient.SqlCommand(Modificar, cnn)
        Try
            comando.Parameters.Clear()
            comando.Parameters.AddWithValue("@ApiPhone", Phone_F)
            comando.Parameters.AddWithValue("@ApiToken", Token_F)
            comando.Parameters.AddWithValue("@ApiPlant", Plant_F)
            ' P1 to P5 and Activo are bound as strings into INT columns, so SQL Server converts
            ' them: text such as "1" works, while a non-numeric value fails the statement and
            ' comes back as the returned message.
            comando.Parameters.AddWithValue("@ApiParam1", P1)
            comando.Parameters.AddWithValue("@ApiParam2", P2)
            comando.Parameters.AddWithValue("@ApiParam3", P3)
            comando.Parameters.AddWithValue("@ApiParam4", P4)
            comando.Parameters.AddWithValue("@ApiParam5", P5)
            comando.Parameters.AddWithValue("@Activo", Convert.ToString(Act))
            comando.ExecuteNonQuery()
            Mensaje = ""
        Catch ex As Exception
            Mensaje = "Error al guardar en RalvotiaConfWhatsApp ! ! !" & vbCrLf & ex.Message
        Finally
            If cnn.State = ConnectionState.Open Then cnn.Close()
        End Try
        Return Mensaje
    End Function

    ''' <summary>
    ''' Appends one log row per call and, like the settings writer, returns an empty string or an
    ''' error message; the table fills EnvID and FechaE.
    ''' </summary>
    Function Insertar_Msg_WhatsApp(ByRef ApiID_F As String, Modl_F As String, NroD_F As String, TDoc_F As String, FNam_F As String, Tlf_F As String, Rif_F As String, Nomb_F As String, Tabla_F As String) As String
        Conexion()
        Dim Mensaje As String
        Dim Insertar As String = "SET DATEFORMAT YMD
    INSERT INTO RalvotiaEnviWhatsApp (ApiID, CodEsta, CodUsua, Modulo, NumeroD, TipoDoc, NombArch, EnvPhone, EnvCodig, EnvNombr, EnvTabla)
                          VALUES (@ApiID,@CodEsta,@CodUsua,@Modulo,@NumeroD,@TipoDoc,@NombArch,@EnvPhone,@EnvCodig,@EnvNombr,@EnvTabla)"
        Dim comando As New SqlClient.SqlCommand(Insertar, cnn)
        Try
            comando.Parameters.Clear()
            comando.Parameters.AddWithValue("@ApiID", ApiID_F)
            ' Station and user codes come from Estacion and My.Settings rather than from the
            ' arguments, so the row records whoever runs this instance.
            comando.Parameters.AddWithValue("@CodEsta", Estacion)
            comando.Parameters.AddWithValue("@CodUsua", My.Settings.CodUsua)
            comando.Parameters.AddWithValue("@Modulo", Modl_F)
            comando.Parameters.AddWithValue("@NumeroD", NroD_F)
            comando.Parameters.AddWithValue("@TipoDoc", TDoc_F)
            comando.Parameters.AddWithValue("@NombArch", FNam_F)
            comando.Parameters.AddWithValue("@EnvPhone", Tlf_F)
            comando.Parameters.AddWithValue("@EnvCodig", Rif_F)
            comando.Parameters.AddWithValue("@EnvNombr", Nomb_F)
            comando.Parameters.AddWithValue("@EnvTabla", Tabla_F)
            comando.ExecuteNonQuery()
            Mensaje = ""
        Catch ex As Exception
            Mensaje = "Error al guardar auditoria WhatsApp ! ! !" & vbCrLf & ex.Message
        Finally
            If cnn.State = ConnectionState.Open Then cnn.Close()
        End Try
        Return Mensaje
    End Function

    ''' <summary>
    ''' Returns settings row 1 as a DataTable, or Nothing after showing a message box on error. The
    ''' query runs once through ExecuteNonQuery and again through the adapter's Fill.
    ''' </summary>
    Function Mostrar_Conf_WhatsApp() As DataTable
        Try
            Conexion()
            cmd = New SqlClient.SqlCommand("SELECT * FROM RalvotiaConfWhatsApp WITH(NOLOCK) WHERE ApiID=1")
            cmd.Connection = cnn
            ' ExecuteNonQuery returns -1 for a SELECT, and any nonzero Integer converts to True,
            ' so this test takes the Fill path.
            If cmd.ExecuteNonQuery Then
                Using dt As New DataTable()
                    Using adapter As New SqlClient.SqlDataAdapter(cmd)
                        adapter.Fill(dt)
                        Return dt
                    End Using
                End Using
            Else
                Return Nothing
            End If
        Catch Ex As Exception
            MessageBox.Show(Ex.Message, "Error al Mostrar RalvotiaConfWhatsApp", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        Finally
            If cnn.State = ConnectionState.Open Then cnn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Builds in memory the list of values a parameter slot can take, with IDs 0 to 19, a
    ''' description and a Valor column; ID 0 marks a slot that uses no parameter. The columns are
    ''' added without a type, so they hold strings.
    ''' </summary>
    Function Mostrar_Parametros_WhatsApp() As DataTable
        Try
            Dim Tabla As New DataTable
            Tabla.Columns.Add("ID")
            Tabla.Columns.Add("Descrip")
            Tabla.Columns.Add("Valor")
            Tabla.Rows.Add("0", "NO APLICA PARAMETRO", "")
            Tabla.Rows.Add("1", "Empresa Nombre", "")
            Tabla.Rows.Add("2", "Empresa ID Fiscal", "")
            Tabla.Rows.Add("3", "Empresa Dirección", "")
            Tabla.Rows.Add("4", "Empresa Telefono", "")
            Tabla.Rows.Add("5", "Empresa Email", "")
            Tabla.Rows.Add("6", "Cliente o Proveedor Nombre", "")
            Tabla.Rows.Add("7", "Cliente o Proveedor ID Fiscal", "")
            Tabla.Rows.Add("8", "Cliente o Proveedor Dirección", "")
            Tabla.Rows.Add("9", "Cliente o Proveedor Telefono", "")
            Tabla.Rows.Add("10", "Cliente o Proveedor Email")
            Tabla.Rows.Add("11", "Cliente o Proveedor Saldo Pendiente", "")
            Tabla.Rows.Add("12", "Cliente o Proveedor Saldo Anticipos", "")
            Tabla.Rows.Add("13", "Usuario Nombre", "")
            Tabla.Rows.Add("14", "Usuario Telefono", "")
            Tabla.Rows.Add("15", "Usuario Email", "")
            Tabla.Rows.Add("16", "Usuario Cargo", "")
            Tabla.Rows.Add("17", "Usuario Nivel", "")
            Tabla.Rows.Add("18", "Aplicación Nombre", "")
            Tabla.Rows.Add("19", "Aplicación Modulo", "")
            Return Tabla
        Catch Ex As Exception
            MessageBox.Show(Ex.Message, "Error al Mostrar RalvotiaConfWhatsApp", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Removes parentheses, hyphens and spaces, so "(0414) 555-1234" becomes "04145551234", while
    ''' other characters such as a leading + stay. An empty input is returned as is, and Nothing
    ''' also skips the replacements because VB treats Nothing as equal to an empty string.
    ''' </summary>
    Public Function Limpiar_Telf_WhatsApp(ByVal Telefono_F As String) As String
        Dim Nuevo_Telefono As String = Telefono_F
        If Telefono_F <> "" Then
            Nuevo_Telefono = Replace(Nuevo_Telefono, "(", "")
            Nuevo_Telefono = Replace(Nuevo_Telefono, ")", "")
            Nuevo_Telefono = Replace(Nuevo_Telefono, "-", "")
            Nuevo_Telefono = Replace(Nuevo_Telefono, " ", "")
        End If
        Return Nuevo_Telefono
    End Function

End Module
