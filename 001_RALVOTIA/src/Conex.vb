' Keeps a file of SQL Server connection profiles under C:\SOLDANEX and prepares the RALVOTIA
' database, its tables and parameter rows on the server those profiles point at. Profile methods
' read the whole file into a DataTable with MostrarConexiones, change rows in memory, and rewrite
' the whole file with GuardarTablaEnTxT, passing every header name and field through Encriptacion.
' The database methods other than CadConexDLL share the module's cnn: each calls Conexion, which
' opens a fresh connection from ConxSQL, runs its batch and closes cnn in Finally. CadConexDLL
' picks the profile whose Status is '1', checks its server for RALVOTIA, and stores the resulting
' string in ConxSQL and the settings, which later Conexion calls then use. Most errors are shown
' in message boxes and not rethrown.
Imports System.Data
Imports System.IO
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Environment

Module Conex
    ''' <summary>
    ''' Set by CadConexDLL from the Pais field of the active profile.
    ''' </summary>
    Public PaisAct As String
    Public conx As String
    ''' <summary>
    ''' Read as a dotted version string; the version methods drop the dots, so "2.0.1" becomes 201.
    ''' </summary>
    Public IdVersion As String
    Public Txt_Conex As String
    'Conexion a base SACONF
    Public ConxSQL As String = My.Settings.ConxSQL
    Public Directorio As String = "C:\SOLDANEX"
    ''' <summary>
    ''' Profile file read by MostrarConexiones and rewritten by GuardarTablaEnTxT; despite the
    ''' extension it holds delimited text lines.
    ''' </summary>
    Public Dir_ConexApp As String = Directorio & "\ConexApp.dll"
    Public Estacion As String = My.Settings.CodEsta
    ''' <summary>
    ''' Shared by the database methods; every Conexion call assigns a new connection to it,
    ''' replacing whatever the caller had open.
    ''' </summary>
    Public cnn As New SqlConnection
    ''' <summary>
    ''' Used by MostrarParamInstal and MostrarInstal; the other methods declare a local cmd that
    ''' hides this field.
    ''' </summary>
    Public cmd As New SqlCommand

    ''' <summary>
    ''' Assigns a new connection from ConxSQL to cnn on each call and leaves closing to the caller's
    ''' Finally. Callers in this module ignore the result, so after a failed open their next command
    ''' on cnn throws and their own catch reports it.
    ''' </summary>
    Function Conexion() As Boolean
        'Prueba de conexión local a SQL
        Try
            cnn = New SqlConnection(ConxSQL)
            cnn.Open()
            Return True
        Catch ex As Exception
            MsgBox("Sin conexión a base de datos", MsgBoxStyle.Information, "Alerta de conexión")
            Return False
        End Try
    End Function

    Sub CrearBaseDatos()
        Conexion()
        ' Runs in master, so it works whatever catalog ConxSQL names. It must run before
        ' CrearTablaInstalaciones, which switches to RALVOTIA.
        Dim Query As String = "USE [master]
    IF NOT EXISTS (SELECT * FROM sysdatabases WHERE (name = 'RALVOTIA')) 
        BEGIN
            CREATE DATABASE RALVOTIA
        END"

        ' The batch checks sysdatabases first, so running it on a server that already has RALVOTIA
        ' changes nothing.
        Dim cmd As New SqlCommand(Query, cnn)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al Crear Base de Datos RALVOTIA", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' After a failed Conexion, cnn is not open, hence the state check before Close.
            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Creates DMXPARAM in the catalog ConxSQL opens, then upserts the RALVOTIA row: an existing
    ''' row gets only the new IdVersion, a new row also gets Serial and the current date.
    ''' </summary>
    Sub CrearTablaParametros()
        Dim ver As Integer
        'Construccion de IdVersion  
        ver = Replace(IdVersion, ".", "", 1)

        Conexion()
        Dim Query As String = "IF OBJECT_ID (N'dbo.DMXPARAM', N'U') IS NULL
    BEGIN
        CREATE TABLE DMXPARAM(
            App VARCHAR(60) PRIMARY KEY NOT NULL,
            Serial VARCHAR(40),
            IdVersion INT,
            FechaI DATETIME);
    END;
MERGE DMXPARAM
    USING (SELECT 'RALVOTIA' AS App) AS SRC ON SRC.App = DMXPARAM.App
    WHEN MATCHED THEN
        UPDATE SET IdVersion = '" & ver & "'
    WHEN NOT MATCHED THEN
        INSERT (App,Serial,IdVersion,FechaI) VALUES ('RALVOTIA',@Serial,'" & ver & "',GETDATE());"

        Dim cmd As New SqlCommand(Query, cnn)
        ' A Nothing serial becomes an empty string, because an ADO.NET parameter whose value is
        ' Nothing is not sent and the batch would fail on @Serial.
        cmd.Parameters.AddWithValue("@Serial", If(My.Settings.Serial, ""))
        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al Crear Tabla de parametros", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes the header line only when the file does not exist, so an existing profile file is
    ''' never overwritten here.
    ''' </summary>
    Sub CrearDirectorioConexiones()
        Dim Delim As String = "|"
        Try
            ' CreateDirectory does nothing when the folder already exists, so it can run on every
            ' call.
            My.Computer.FileSystem.CreateDirectory(Directorio)
            ' These eleven names are the columns the readers and writers below expect; CadConexDLL
            ' adds Estacion and CodSucu to files whose header lacks them.
            Dim columns() As String = Split("Descrip|DesIstan|DesBD|Usuario|Pass|CadConex|Pais|App|Status|Estacion|CodSucu", "|")
            If Not File.Exists(Dir_ConexApp) Then
                Dim sw As New StreamWriter(Dir_ConexApp)
                For i As Integer = 0 To columns.Count - 1
                    ' The last name gets no delimiter, matching the header GuardarTablaEnTxT
                    ' writes for a table with no rows, so MostrarConexiones reads exactly eleven
                    ' columns.
                    If i = columns.Count - 1 Then
                        Delim = ""
                    End If
                    sw.Write(Encriptacion.Encriptar(columns(i)) & Delim)
                Next
                sw.Close()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al crear directorio de conexiones", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Clears Status on every RALVOTIA profile and saves. Rows of other apps in the same file are
    ''' left as they were.
    ''' </summary>
    Sub ModificarStatus()
        Try
            ' MostrarConexiones returns Nothing when the file is missing or unreadable; the next
            ' line then throws, the catch shows the message and the file stays as it was.
            Dim DataTable As DataTable = MostrarConexiones()
            Dim iStatus As Integer = 0
            ' If no column is named Status, the Select below fails on its filter and nothing is
            ' saved, so the default index 0 is never written.
            For Each column As DataColumn In DataTable.Columns 'Ubicar columna
                If column.ColumnName = "Status" Then
                    iStatus = DataTable.Columns.IndexOf(column)
                End If
            Next
            Dim nuevo_status As String = "0" 'Asignar nuevo valor 
            ' Select returns an array of the matching rows, so fields can be changed while
            ' looping.
            For Each row As DataRow In DataTable.Select("Status='1' AND App='RALVOTIA'")
                row.SetField(iStatus, nuevo_status)
            Next
            GuardarTablaEnTxT(DataTable)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al modificar Status de conexión", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Saves twice: all RALVOTIA profiles are cleared first, then the file is read again and every
    ''' profile whose CadConex equals Cadena is set to '1'. The reread must follow the first save.
    ''' </summary>
    Sub CambiarStatusConexActual(ByRef Cadena As String)
        ModificarStatus()
        Try
            Dim DataTable As DataTable = MostrarConexiones()
            Dim iStatus As Integer = 0
            For Each column As DataColumn In DataTable.Columns 'Ubicar columna
                If column.ColumnName = "Status" Then
                    iStatus = DataTable.Columns.IndexOf(column)
                End If
            Next
            Dim nuevo_status As String = "1" 'Asignar nuevo valor 
            ' Single quotes are doubled so the string stays one literal in the filter: a'b becomes
            ' 'a''b'. Several profiles with the same string all become active.
            For Each row As DataRow In DataTable.Select("CadConex='" & Replace(Cadena, "'", "''") & "' AND App='RALVOTIA'")
                row.SetField(iStatus, nuevo_status)
            Next
            GuardarTablaEnTxT(DataTable)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al cambiar status conexion", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Updates the RALVOTIA profile with exactly this connection string, or appends one, and marks
    ''' it active after the others are cleared.
    ''' </summary>
    Sub InsertarRegConex()
        ' Clears every RALVOTIA Status and saves before the file is read, so the row marked '1'
        ' below ends as the only active RALVOTIA profile.
        ModificarStatus()
        Try
            Dim DataTable As DataTable = MostrarConexiones()
            ' Built in the same format CadConexDLL builds from a profile, so an existing CadConex
            ' can match it character for character; any difference in spacing adds a new row
            ' instead of updating.
            Dim CadConex As String = "Data Source=" & Form2.TextBox1.Text & "; initial catalog = " & Form2.TextBox2.Text & "; user id =" & Form2.TextBox3.Text & "; password =" & Form2.TextBox4.Text
            ' flag and fila record the first match only; later rows with the same string are left
            ' as they are.
            Dim flag As Integer = 0
            Dim fila As Integer = 0
            For i As Integer = 0 To DataTable.Rows.Count - 1 Step 1
                Dim row As DataRow = DataTable.Rows(i)
                If CStr(row("CadConex")) = CadConex And CStr(row("App")) = "RALVOTIA" Then
                    flag = 1
                    fila = i
                    Exit For
                End If
            Next
            ' The matched row keeps its CadConex, which already equals the new string; every other
            ' field is taken from Form2 again.
            If flag > 0 Then
                Dim newrow As DataRow = DataTable.Rows(fila)
                newrow.Item("Descrip") = Form2.TextBox5.Text
                newrow.Item("DesIstan") = Form2.TextBox1.Text
                newrow.Item("DesBD") = Form2.TextBox2.Text
                newrow.Item("Usuario") = Form2.TextBox3.Text
                newrow.Item("Pass") = Form2.TextBox4.Text
                newrow.Item("Pais") = Form2.ComboBox1.selectedValue
                newrow.Item("App") = "RALVOTIA"
                newrow.Item("Status") = "1"
                newrow.Item("Estacion") = Form2.TextBox7.Text
                newrow.Item("CodSucu") = Form2.ComboBox2.SelectedValue
            Else
                Dim newrow As DataRow = DataTable.NewRow()
                newrow.Item("Descrip") = Form2.TextBox5.Text
                newrow.Item("DesIstan") = Form2.TextBox1.Text
                newrow.Item("DesBD") = Form2.TextBox2.Text
                newrow.Item("Usuario") = Form2.TextBox3.Text
                newrow.Item("Pass") = Form2.TextBox4.Text
                newrow.Item("CadConex") = CadConex
                newrow.Item("Pais") = Form2.ComboBox1.selectedValue
                newrow.Item("App") = "RALVOTIA"
                newrow.Item("Status") = "1"
                newrow.Item("Estacion") = Form2.TextBox7.Text
                newrow.Item("CodSucu") = Form2.ComboBox2.SelectedValue
                DataTable.Rows.Add(newrow)
            End If
            GuardarTablaEnTxT(DataTable)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al insertar registro de conexión", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites the whole file in column order: the encrypted header, then one line per row. A
    ''' table with no rows writes the header alone.
    ''' </summary>
    Sub GuardarTablaEnTxT(ByRef DataTable As DataTable)
        Try
            ' A table with no columns writes nothing and leaves the file as it was.
            If DataTable.Columns.Count > 0 Then
                ' A StreamWriter on a path overwrites the file, so the table passed in must hold
                ' every profile, not a filtered copy.
                Using sw As StreamWriter = New StreamWriter(Dir_ConexApp)
                    For i As Integer = 0 To DataTable.Columns.Count - 2
                        sw.Write(Encriptacion.Encriptar(DataTable.Columns(i).ColumnName) & "|")
                    Next

                    ' A line break follows the header only when rows follow.
                    sw.Write(Encriptacion.Encriptar(DataTable.Columns(DataTable.Columns.Count - 1).ColumnName) & If(DataTable.Rows.Count > 0, Environment.NewLine, ""))
                    ' Exit Sub inside Using still disposes the writer, so the header reaches the
                    ' file.
                    If DataTable.Rows.Count = 0 Then Exit Sub

                    ' Rows before the last end with a line break and the last row, written below,
                    ' does not, so the file never ends with a line break and MostrarConexiones
                    ' reads no empty extra row. Example: columns A,B with rows x,y and p,q give
                    ' the header line plus two lines, each field passed through Encriptar and
                    ' joined by |.
                    For i As Integer = 0 To DataTable.Rows.Count - 2
                        For j As Integer = 0 To DataTable.Columns.Count - 2
                            sw.Write(Encriptacion.Encriptar(DataTable.Rows(i)(j).ToString()) & "|")
                        Next

                        sw.Write(Encriptacion.Encriptar(DataTable.Rows(i)(DataTable.Columns.Count - 1).ToString()) & Environment.NewLine)
                    Next

                    For i As Integer = 0 To DataTable.Columns.Count - 2
                        sw.Write(Encriptacion.Encriptar(DataTable.Rows(DataTable.Rows.Count - 1)(i).ToString()) & "|")
                    Next

                    sw.Write(Encriptacion.Encriptar(DataTable.Rows(DataTable.Rows.Count - 1)(DataTable.Columns.Count - 1).ToString()))
                End Using
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al guardar Tabla en TxT_Conex", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Stores IdVersion without dots, as text, on the RALVOTIA row of DMXPARAM in the catalog
    ''' ConxSQL opens; with no such row nothing changes.
    ''' </summary>
    Sub CambiarVersion()
        Conexion()
        'Construccion de IdVersion  
        Dim ver As String = Replace(IdVersion, ".", "", 1)
        Dim query As String = "UPDATE DMXPARAM SET IdVersion='" & ver & "' WHERE App='RALVOTIA'"
        Dim cmd As New SqlCommand(query, cnn)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al guardar versión", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If
        End Try
    End Sub

    Sub ResetVersion()
        Conexion()
        'Construccion de IdVersion  
        Dim ver As Integer = Replace(IdVersion, ".", "", 1)
        ' IdVersion "2.0.1" gives 201 here, and 200 is stored.
        Dim query As String = "UPDATE DMXPARAM SET IdVersion='" & ver - 1 & "' WHERE App='RALVOTIA'"
        Dim cmd As New SqlCommand(query, cnn)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al hacer reset versión", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The first line of the file holds the column names and every later line is one row; fields
    ''' are split on | and each is passed through Desencriptar. A missing file returns Nothing
    ''' without a message.
    ''' </summary>
    Function MostrarConexiones() As DataTable
        Try
            Dim fileData As String = String.Empty
            Dim Data As New DataTable

            If File.Exists(Dir_ConexApp) Then
                fileData = File.ReadAllText(Dir_ConexApp)
            Else
                Return Nothing
            End If

            ' Splits on Environment.NewLine, the same separator GuardarTablaEnTxT writes between
            ' lines.
            Dim rows() As String = fileData.Split(New String() {Environment.NewLine}, StringSplitOptions.None)

            For i As Integer = 0 To rows(0).Split("|"c).Length - 1
                Dim ColName As String = Encriptacion.Desencriptar(rows(0).Split("|"c)(i))
                Data.Columns.Add(ColName)
            Next

            For i As Integer = 1 To rows.Length - 1
                Dim row As DataRow = Data.NewRow()

                ' A line with fewer fields than the header leaves the remaining columns as DBNull;
                ' one with more fields throws, so the catch shows the message and the whole read
                ' returns Nothing.
                For j As Integer = 0 To rows(i).Split("|"c).Length - 1
                    If j <= Data.Columns.Count - 1 Then
                        row(j) = Encriptacion.Desencriptar(rows(i).Split("|"c)(j))
                    Else
                        Throw New Exception("El número de columnas en fila " & i & "es mayor que la cantidad de columnas en el encabezado.")
                    End If
                Next

                Data.Rows.Add(row)
            Next
            Return Data
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al mostrar conexiones", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' ToTable copies the filtered rows into a new table, so edits to the result are not written to
    ''' the file.
    ''' </summary>
    Function MostrarConexionesAPP() As DataTable
        Try
            Dim Vista As New DataView(MostrarConexiones)
            Vista.RowFilter = "App='RALVOTIA'"
            Return Vista.ToTable
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al mostrar conexiones APP", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Matches the full connection string exactly, with quotes doubled as in
    ''' CambiarStatusConexActual.
    ''' </summary>
    Function MostrarConeXActiva(ByVal Cadena As String) As DataTable
        Try
            Dim Vista As New DataView(MostrarConexiones)
            Vista.RowFilter = "CadConex ='" & Replace(Cadena, "'", "''") & "' AND App='RALVOTIA'"
            Return Vista.ToTable
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al mostrar conexión activa", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Can return several rows; CadConexDLL reads only the first.
    ''' </summary>
    Function MostrarConexEstatus1() As DataTable
        Try
            Dim Vista As New DataView(MostrarConexiones)
            Vista.RowFilter = "Status ='1' AND App='RALVOTIA'"
            Return Vista.ToTable
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al mostrar conexión activa", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Renames every RALVOTIA profile on the instance and database typed in Form2, whatever its
    ''' user.
    ''' </summary>
    Sub ModificarEmpConex()
        Try
            Dim DataTable As DataTable = MostrarConexiones()
            Dim iDescrip As Integer = 0
            For Each column As DataColumn In DataTable.Columns 'Ubicar columna
                If column.ColumnName = "Descrip" Then
                    iDescrip = DataTable.Columns.IndexOf(column)
                End If
            Next
            ' Quotes in the Form2 text are doubled so the filter parses; only Descrip changes, and
            ' CadConex keeps its value.
            For Each row As DataRow In DataTable.Select("DesIstan='" & Replace(Form2.TextBox1.Text, "'", "''") & "' AND DesBD='" & Replace(Form2.TextBox2.Text, "'", "''") & "' AND App='RALVOTIA'")
                row.SetField(iDescrip, Form2.TextBox5.Text) 'Asignar nuevo valor 
            Next
            GuardarTablaEnTxT(DataTable)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al modificar Nombre de conexión", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Sub BorrarConexion(ByRef CadConex_F As String)
        Try
            Dim DataTable As DataTable = Conex.MostrarConexiones
            ' Rows are removed while looping over the array Select returned, not over Rows itself,
            ' so the removals do not disturb the loop.
            For Each row As DataRow In DataTable.Select("CadConex ='" & Replace(CadConex_F, "'", "''") & "' AND App='RALVOTIA'")
                DataTable.Rows.Remove(row)
            Next
            ' Deleting the last remaining profile leaves an empty table, which GuardarTablaEnTxT
            ' writes as the header alone.
            DataTable.AcceptChanges()
            Conex.GuardarTablaEnTxT(DataTable)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al eliminar registro de conexión", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The table is created only when OBJECT_ID finds none; an existing table keeps its rows and
    ''' columns.
    ''' </summary>
    Sub CrearTablaInstalaciones()
        Conexion()
        ' Needs the RALVOTIA database from CrearBaseDatos.
        Dim Query As String = "USE RALVOTIA 
    IF OBJECT_ID (N'dbo.RalvotiaInstal', N'U') IS NULL
        CREATE TABLE RalvotiaInstal(
            CodPC INT IDENTITY(1,1) PRIMARY KEY NOT NULL, 
            Estacion VARCHAR(60), 
            IP VARCHAR(40),
            EsServidor INT,
            Estatus INT)"

        Dim cmd As New SqlCommand(Query, cnn)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al Crear Tabla de instalación", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If
        End Try
    End Sub

    Sub InsertarRegInstal()
        ' Called before Conexion because NombreServSQL calls Conexion itself and closes cnn in its
        ' Finally; called after, it would leave the batch below on a closed connection.
        Dim nomSQL As String = NombreServSQL()
        Conexion()
        ' @ESSERVID is '1' when the station code equals the server's machine name, e.g. station
        ' CAJA01 on server CAJA01. A known station gets its IP refreshed, Estatus '1' and
        ' EsServidor recomputed; a new one is inserted with Estatus '0'.
        Dim Query As String = "USE RALVOTIA
    DECLARE @NOMSERV AS VARCHAR(40)
    DECLARE @NOMESTA AS VARCHAR(40)
    DECLARE @ESSERVID AS VARCHAR(1)
        SET @NOMESTA= @Estacion
        SET @NOMSERV= @Servidor
            IF @NOMSERV=@NOMESTA 
                SET @ESSERVID='1' 
            ELSE
                SET @ESSERVID='0';
MERGE RalvotiaInstal A
USING (SELECT @NOMESTA AS Estacion) AS SRC ON SRC.Estacion = A.Estacion
WHEN MATCHED THEN
    UPDATE SET IP = @IPMatch, Estatus = '1', EsServidor=@ESSERVID
WHEN NOT MATCHED THEN
    INSERT (Estacion,IP,EsServidor,Estatus) VALUES (@NOMESTA,@IPNuevo,@ESSERVID,'0');"

        Dim cmd As New SqlCommand(Query, cnn)
        cmd.Parameters.AddWithValue("@Estacion", If(Estacion, ""))
        ' NombreServSQL returns Nothing after an error, which becomes an empty server name here,
        ' so EsServidor is '0' unless the station code is empty too.
        cmd.Parameters.AddWithValue("@Servidor", If(nomSQL, ""))
        ' The call is made once for each parameter because the MERGE uses separate names in its
        ' update and insert branches.
        cmd.Parameters.AddWithValue("@IPMatch", If(Email_Installer.MiIp(), ""))
        cmd.Parameters.AddWithValue("@IPNuevo", If(Email_Installer.MiIp(), ""))
        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al Insertar Instalación", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' On a new connection setup (Form2 open), adds the user SOLDANEX with Level 1 to SSUSRS when it is
    ''' missing. Its password is the SQL password typed in Form2, stored as EncriptarSha256.
    ''' </summary>
    Sub InsertarRegUserSOLDANEX()
        If FormActivo(Form2) <> "Activo" Then Exit Sub
        Conexion()
        ' The NOT EXISTS check leaves an existing SOLDANEX user, and its password, unchanged.
        Dim Query As String = "IF NOT EXISTS (SELECT * FROM SSUSRS WHERE CodUsua = @CodUsua)
        INSERT INTO SSUSRS (CodUsua, Descrip, Level, Password) VALUES (@CodUsua, @Descrip, 1, @Password)"
        Dim cmd As New SqlCommand(Query, cnn)
        cmd.Parameters.AddWithValue("@CodUsua", "SOLDANEX")
        cmd.Parameters.AddWithValue("@Descrip", "SOLDANEX")
        cmd.Parameters.AddWithValue("@Password", Encriptacion.EncriptarSha256(Form2.TextBox4.Text))
        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al Insertar Usuario SOLDANEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns the server's machine name, "" when the query gives no row, or Nothing after an
    ''' error.
    ''' </summary>
    Function NombreServSQL() As String
        Try
            Conexion()
            Dim strServidor As String = ""
            Dim query As String = "SELECT SERVERPROPERTY('MachineName') AS Servidor"
            Dim cmd As SqlCommand = New SqlCommand(query, cnn)
            Dim dr As SqlDataReader = cmd.ExecuteReader()

            If dr.Read() Then
                strServidor = dr("Servidor").ToString()
            End If
            Return strServidor
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error comprobando nombre de servidor", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        Finally
            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If
        End Try
    End Function

    'Funciones de conexión de la app
    Function MostrarParamInstal() As DataTable
        ' Makes sure DMXPARAM and a RALVOTIA row exist, then returns that row. A new row gets one
        ' less than the current version: "2.0.1" stores 200.
        Try
            Dim ver As Integer
            'Construccion de IdVersion  
            ver = Replace(IdVersion, ".", "", 1)
            Conexion()
            cmd = New SqlCommand("IF OBJECT_ID (N'dbo.DMXPARAM', N'U') IS NULL
    BEGIN
        CREATE TABLE DMXPARAM(
            App VARCHAR(60) PRIMARY KEY NOT NULL,
            Serial VARCHAR(40),
            IdVersion INT,
            FechaI DATETIME);
    END;
IF NOT EXISTS(SELECT * FROM DMXPARAM WHERE App='RALVOTIA')
    INSERT INTO DMXPARAM (App,Serial,IdVersion,FechaI) VALUES ('RALVOTIA',@Serial,'" & ver - 1 & "',GETDATE());
SELECT * FROM DMXPARAM WHERE App='RALVOTIA';")
            cmd.Parameters.AddWithValue("@Serial", If(My.Settings.Serial, ""))
            cmd.Connection = cnn
            ' ExecuteNonQuery runs the whole batch and returns 1 when the row was inserted or -1
            ' when nothing was; both are non-zero and count as True, so the branch runs either
            ' way.
            If cmd.ExecuteNonQuery Then
                Using sqltable As DataTable = New DataTable
                    ' Fill runs the same batch again on the open connection; the NOT EXISTS guard
                    ' keeps it from inserting a second row.
                    Using sqlDataAdapter As SqlDataAdapter = New SqlDataAdapter(cmd)
                        sqlDataAdapter.Fill(sqltable)
                        Return sqltable ' Valor No nulo, hay registro 
                    End Using
                End Using
            End If
            Return Nothing  ' Valor nulo, NO hay registro 
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al ejecutar Query Mostrar DMXPARAM", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        Finally
            If cnn.State = ConnectionState.Open Then cnn.Close()
        End Try
    End Function

    ''' <summary>
    ''' An empty code returns every station; otherwise the code goes in as a parameter after WHERE
    ''' (1=1), which lets the optional AND clause be appended without changing the rest of the
    ''' query.
    ''' </summary>
    Function MostrarInstal(ByVal CodEsta_F As String) As DataTable
        Dim whr As String = ""
        If CodEsta_F <> "" Then
            whr = "AND Estacion=@Estacion "
        End If
        Try
            Conexion()
            cmd = New SqlCommand("USE RALVOTIA   
    SELECT * FROM RalvotiaInstal WHERE (1=1) " & whr)
            If CodEsta_F <> "" Then
                cmd.Parameters.AddWithValue("@Estacion", CodEsta_F)
            End If
            cmd.Connection = cnn
            ' A batch of USE and SELECT makes ExecuteNonQuery return -1, which counts as True, so
            ' Fill runs; an empty RalvotiaInstal gives an empty DataTable here, not Nothing.
            If cmd.ExecuteNonQuery Then
                Using sqltable As DataTable = New DataTable
                    Using sqlDataAdapter As SqlDataAdapter = New SqlDataAdapter(cmd)
                        sqlDataAdapter.Fill(sqltable)
                        Return sqltable ' Valor No nulo, hay registro de estaciones 
                    End Using
                End Using
            End If
            Return Nothing  ' Valor nulo, NO hay registro de estaciones
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al Mostrar estaciones", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        Finally
            If cnn.State = ConnectionState.Open Then cnn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Loads the first RALVOTIA profile with Status '1', copies its station, branch, company and
    ''' country into the settings, and returns its connection string. It returns Nothing or "" when
    ''' there is no file, no active profile, no RALVOTIA database on that server or no branch code.
    ''' It returns Nothing after any error.
    ''' </summary>
    Function CadConexDLL() As String
        ' This local hides the module field of the same name until it is copied into Conex.ConxSQL
        ' further down.
        Dim ConxSQL As String = ""
        ' Cleared first so a branch code from an earlier call cannot keep a connection string this
        ' call does not confirm.
        SACONF.CodSucu = ""
        Try
            If File.Exists(Dir_ConexApp) Then
                Dim DTCONEX As DataTable = MostrarConexEstatus1()
                ' When the active-profile view lacks Estacion or CodSucu, those columns are added
                ' to the full table, Estacion is filled for every row and CodSucu stays empty; the
                ' file is then saved and read again.
                If Not DTCONEX.Columns.Contains("Estacion") Or Not DTCONEX.Columns.Contains("CodSucu") Then
                    Dim DTCONEX2 As DataTable = MostrarConexiones()
                    If Not DTCONEX.Columns.Contains("Estacion") Then
                        DTCONEX2.Columns.Add("Estacion")
                        For Each row As DataRow In DTCONEX2.Rows
                            ' Keeps up to the first ten characters of the computer name:
                            ' OFICINA-CONTABLE gives OFICINA-CO.
                            row("Estacion") = Trim(Mid(My.Computer.Name, 1, 10))
                        Next
                    End If
                    If Not DTCONEX.Columns.Contains("CodSucu") Then
                        DTCONEX2.Columns.Add("CodSucu")
                    End If
                    Conex.GuardarTablaEnTxT(DTCONEX2)
                    DTCONEX = MostrarConexEstatus1()
                End If
                If DTCONEX.Rows.Count = 0 Then
                    ConxSQL = Nothing
                Else
                    Dim DesIstan As String = DTCONEX.Rows(0).Item("DesIstan").ToString
                    Dim DesBD As String = DTCONEX.Rows(0).Item("DesBD").ToString
                    Dim Usuario As String = DTCONEX.Rows(0).Item("Usuario").ToString
                    Dim Pass As String = DTCONEX.Rows(0).Item("Pass").ToString
                    Dim Descrip As String = DTCONEX.Rows(0).Item("Descrip").ToString
                    Dim Pais As String = DTCONEX.Rows(0).Item("Pais").ToString
                    Estacion = DTCONEX.Rows(0).Item("Estacion").ToString
                    SACONF.CodSucu = DTCONEX.Rows(0).Item("CodSucu").ToString
                    My.Settings.CodEsta = Estacion
                    My.Settings.CodSucu = SACONF.CodSucu
                    My.Settings.EmpAct = Descrip
                    My.Settings.PaisAct = Pais
                    PaisAct = Pais
                    My.Settings.Save()

                    ' Same format as the string InsertarRegConex stores as CadConex.
                    ConxSQL = "Data Source=" & DesIstan & "; initial catalog = " & DesBD & "; user id =" & Usuario & "; password =" & Pass
                    Dim puntero_conex As SqlConnection
                    puntero_conex = New SqlConnection
                    puntero_conex.ConnectionString = ConxSQL
                    ' A failed open throws to the catch, which returns Nothing.
                    puntero_conex.Open()

                    ' The report strings are set before the RALVOTIA check, so they hold this
                    ' profile even when the check below rejects it.
                    Reportes.CNX_Report1 = "Provider= Sqlncli11.1;" & ConxSQL
                    Reportes.CNX_Report2 = DesIstan & ";" & DesBD & ";" & Usuario & ";" & Pass & ";Yes"
                    ' The connection string is kept only if the RALVOTIA database exists on that
                    ' server.
                    Dim Query As String = "USE MASTER
                                     SELECT NAME FROM sysdatabases WHERE (name = 'RALVOTIA')"
                    Dim cmd As New SqlCommand(Query, puntero_conex)
                    Dim dr As SqlDataReader = cmd.ExecuteReader
                    If dr.Read() Then
                        ConxSQL = ConxSQL
                    Else
                        ConxSQL = Nothing
                    End If
                    puntero_conex.Close()
                End If
            Else
                ConxSQL = Nothing
            End If
            ' No file and no active profile both leave CodSucu empty, so those cases end as "";
            ' Nothing remains only when the profile has a branch code but its server lacks
            ' RALVOTIA.
            If SACONF.CodSucu = "" Then
                ConxSQL = ""
            End If
            Conex.ConxSQL = ConxSQL
            My.Settings.ConxSQL = ConxSQL
            My.Settings.Save()

            ' In Visual Basic, Nothing compares equal to "", so both rejected cases skip the
            ' SACONF lookup.
            If Not ConxSQL = "" Then
                Dim DTVerSAINT As DataTable = SACONF.MostrarSACONF(SACONF.CodSucu)
                ' Only row 0 of the SACONF result is read; its CodSucu replaces the setting saved
                ' earlier from the profile.
                My.Settings.VerSaint = DTVerSAINT.Rows(0).Item("IdVersion").ToString
                My.Settings.LicenSaintClient = DTVerSAINT.Rows(0).Item("NroSerial").ToString
                My.Settings.CodSucu = DTVerSAINT.Rows(0).Item("CodSucu").ToString
                My.Settings.Save()
            End If
            Return ConxSQL
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error Actualizando Cadena Conex.dll", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function
End Module
