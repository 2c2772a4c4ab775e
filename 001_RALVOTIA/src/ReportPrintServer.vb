' Creates and maintains the print-server configuration in SQL Server and reads the data it depends
' on. RalvotiaConfPrintServer keeps a single 'GENERAL' row holding the branch, an active flag and
' a last-station value. RalvotiaPrintServer keeps one printer, report and copy count per station
' and prefix. VW_ADM_RALVOTIA_PRINT_DOC joins both tables with SACONF, SFTITM and SSFMTS to
' resolve each row's report name and effective copies, and MostrarReportesAsignados reads it. So
' both tables must exist before the view is created, and the view must be dropped before it is
' recreated. Every method opens its own connection, and failures reach the caller through a
' message box, the ErrorLog value or a returned message, depending on the method.
Imports System.Data.SqlClient
Module ReportPrintServer
    Public PRINT As New ConfigPrint
    Public PS_Prefix, PS_Printer,PS_Reporte, PRINT_ACT As String
    Public PS_CantCop, PS_Version As Integer
    ''' <summary>
    ''' Can run on every start: the table is created only when OBJECT_ID finds none, and the
    ''' 'GENERAL' row is inserted only when missing, with CodSucu left NULL and Activo at its
    ''' default 0. Because CodEsta is the primary key, that row is unique. Errors are shown and then
    ''' swallowed, so the caller cannot tell whether the table exists.
    ''' </summary>
    Public Sub CrearTablaConfPrintServer()
        Dim Sql As String = "IF OBJECT_ID (N'dbo.RalvotiaConfPrintServer', N'U') IS NULL
    BEGIN
        CREATE TABLE RalvotiaConfPrintServer(
            CodEsta     VARCHAR(20) NOT NULL,
            CodSucu     VARCHAR(10) NULL,
			UltEsta     VARCHAR(20) NULL,
			EsGeneral   INT DEFAULT((0)) NOT NULL,
			Activo      INT DEFAULT((0)) NOT NULL,
            FechaT DATETIME DEFAULT((GETDATE())) NOT NULL,
			PRIMARY KEY (CodEsta));
    END;
	IF NOT EXISTS(SELECT 1 FROM RalvotiaConfPrintServer WHERE CodEsta='GENERAL')
		BEGIN
			INSERT INTO RalvotiaConfPrintServer(CodEsta,UltEsta) VALUES('GENERAL','')
		END;"
        Try
            Using Conx As New SqlConnection(ConxSQL)
                Using cmd As New SqlCommand(Sql, Conx)
                    cmd.CommandType = CommandType.Text
                    ' 1800 seconds, thirty minutes; every command in this module uses the same
                    ' timeout.
                    cmd.CommandTimeout = 1800
                    Conx.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al Crear Tabla RalvotiaConfPrintServer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Creates the per-station table only when it is absent. The key (CodEsta, Prefix) allows at
    ''' most one printer and report per station and prefix, and the NOT EXISTS check in
    ''' GuardarConfEstaciones relies on that. IdConf is numbered by the server but is not part of
    ''' the key. Copias defaults to 1 and the two send flags default to 0 when an insert omits them.
    ''' </summary>
    Public Sub CrearTablaPrintServer()
        Dim Sql As String = "IF OBJECT_ID (N'dbo.RalvotiaPrintServer', N'U') IS NULL
    BEGIN
        CREATE TABLE RalvotiaPrintServer(
            IdConf      INT IDENTITY(1,1) NOT NULL,
            CodEsta     VARCHAR(20) NOT NULL,
			Prefix      VARCHAR(5) not NULL,
            Printer     VARCHAR(40) NULL,
			Reporte     VARCHAR(60) NULL,
            Copias      INT DEFAULT((1)) NOT NULL,
			EnvEmail    INT DEFAULT((0)) NOT NULL,
			EnvWhatsApp INT DEFAULT((0)) NOT NULL,
            FechaT DATETIME DEFAULT((GETDATE())) NOT NULL,
			PRIMARY KEY (CodEsta,Prefix));
    END;"
        Try
            Using Conx As New SqlConnection(ConxSQL)
                Using cmd As New SqlCommand(Sql, Conx)
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = 1800
                    Conx.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al Crear Tabla RalvotiaPrintServer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Public Sub Borrar_Vista_VW_ADM_RALVOTIA_PRINT_DOC()
        ' CREATE VIEW fails if the view already exists, so call this before
        ' Crear_Vista_VW_ADM_RALVOTIA_PRINT_DOC.
        Dim Sql As String = "IF EXISTS (SELECT * FROM sysobjects WHERE name='VW_ADM_RALVOTIA_PRINT_DOC') 
	BEGIN
		DROP VIEW [dbo].[VW_ADM_RALVOTIA_PRINT_DOC]
	END"
        Try
            Using Conx As New SqlConnection(ConxSQL)
                Using cmd As New SqlCommand(Sql, Conx)
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = 1800
                    Conx.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al borrar Vista VW_ADM_RALVOTIA_PRINT_DOC", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Needs both tables to exist and the old view to be dropped first. Every RalvotiaPrintServer
    ''' row is paired with the single GENERAL row. The inner join to SACONF on that row's CodSucu
    ''' leaves the view empty while CodSucu is NULL, as it is right after seeding, until
    ''' ModificarConfPrintServer stores a branch that SACONF contains.
    ''' </summary>
    Public Sub Crear_Vista_VW_ADM_RALVOTIA_PRINT_DOC()
        ' Reporte resolves in two ways: a stored 0 takes FmtNme from the SSFMTS row whose title
        ' maps to the same prefix (E41 is fixed to 'Compra'), and any other value takes the SFTITM
        ' itemname whose itemid equals it; with no match it comes out NULL. Copias 0 is shown as
        ' 1, so stored 0, 1, 3 give 1, 1, 3. Titles missing from the CASE map to '' and so pair
        ' only with a prefix stored as ''.
        Dim Sql As String = "CREATE VIEW VW_ADM_RALVOTIA_PRINT_DOC AS
    SELECT 
	    B.Activo,S.IdVersion,S.CodSucu,A.CodEsta,A.Prefix,A.Printer,
	    P.Reporte,
	    P.Copias
    FROM RalvotiaPrintServer A
    INNER JOIN RalvotiaConfPrintServer B ON B.CodEsta='GENERAL'
	INNER JOIN SACONF S ON S.CodSucu=B.CodSucu
    LEFT  JOIN SFTITM R ON R.itemid=A.Reporte
    LEFT  JOIN (SELECT 'E41' Prefix,'Compra' AS FmtNme UNION ALL
			    SELECT 
			    CASE 
				    WHEN FmtTit='Factura' THEN 'E31'
				    WHEN FmtTit='Factura consumidores finales' THEN 'E32'
				    WHEN FmtTit='Nota de débito clientes' THEN 'E33'
				    WHEN FmtTit='Devolución de venta' THEN 'E34'
				    WHEN FmtTit='Compra' THEN 'E43'
				    WHEN FmtTit='Regímenes especiales' THEN 'E44'
				    WHEN FmtTit='Factura Gobierno' THEN 'E45'
			    ELSE '' END Prefix,
			    FmtNme
			    FROM SSFMTS WHERE FmtNro IN(101,110,111,112,554,151,351)
		    ) F ON F.Prefix=A.Prefix
    OUTER APPLY(SELECT
				    Reporte=CASE WHEN A.Reporte=0 THEN F.FmtNme ELSE  R.itemname END,
				    Copias=CASE WHEN A.Copias=0 THEN 1 ELSE A.Copias END

    ) AS P"
        Try
            Using Conx As New SqlConnection(ConxSQL)
                Using cmd As New SqlCommand(Sql, Conx)
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = 1800
                    Conx.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al crear Vista VW_ADM_RALVOTIA_PRINT_DOC", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the resolved view, always limited to Activo=1, so nothing comes back while the GENERAL
    ''' row is inactive. Each filter is used only when non-empty, and a Nothing argument compares
    ''' equal to "" in Visual Basic, so Nothing also means no filter. The clause text and its
    ''' parameter are added under the same test, keeping names and values in step. On failure it
    ''' writes ErrorLog and returns Nothing without a message box.
    ''' </summary>
    Public Function MostrarReportesAsignados(ByRef CodSucu_F As String, CodEsta_F As String) As DataTable
        Dim CodSucu As String = ""
        Dim CodEsta As String = ""
        If CodSucu_F <> "" Then CodSucu = "AND CodSucu=@CodSucu "
        If CodEsta_F <> "" Then CodEsta = "AND CodEsta=@CodEsta "

        ' Example: CodSucu_F = "01" and CodEsta_F = "" give "... WHERE Activo=1 AND
        ' CodSucu=@CodSucu ". Each fragment ends in a space so that two fragments stay separated.
        Dim Sql As String = "SELECT * FROM VW_ADM_RALVOTIA_PRINT_DOC WHERE Activo=1 " & CodSucu & CodEsta

        Try
            Using Conx As New SqlConnection(ConxSQL)
                Using cmd As New SqlCommand(Sql, Conx)
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = 1800
                    If CodSucu_F <> "" Then cmd.Parameters.AddWithValue("@CodSucu", CodSucu_F)
                    If CodEsta_F <> "" Then cmd.Parameters.AddWithValue("@CodEsta", CodEsta_F)
                    Conx.Open()
                    Using ad As New SqlDataAdapter(cmd)
                        Using DTB As New DataTable
                            ad.Fill(DTB)
                            Return DTB
                        End Using
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ErrorLog = "Error al consultar VW_ADM_RALVOTIA_PRINT_DOC ! ! !" & vbNewLine & ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads RalvotiaPrintServer directly rather than the view, so rows come back whatever the
    ''' Activo flag, with Reporte as the stored id and Copias as stored, including 0. "(1 = 1)" lets
    ''' the optional clause begin with AND, and an empty or Nothing station returns every row.
    ''' </summary>
    Public Function MostrarEstacionesPrintServer(ByRef CodEsta_F As String) As DataTable
        Dim CodEsta As String = ""
        If CodEsta_F <> "" Then CodEsta = "AND A.CodEsta=@CodEsta "

        Dim Sql As String = "SET DATEFORMAT YMD;
    SELECT * FROM RalvotiaPrintServer A WHERE (1 = 1) " & CodEsta
        Try
            Using Conx As New SqlConnection(ConxSQL)
                Using cmd As New SqlCommand(Sql, Conx)
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = 1800
                    If CodEsta_F <> "" Then cmd.Parameters.AddWithValue("@CodEsta", CodEsta_F)
                    Conx.Open()
                    Using ad As New SqlDataAdapter(cmd)
                        Using DTB As New DataTable
                            ad.Fill(DTB)
                            Return DTB
                        End Using
                    End Using
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error mostrando RalvotiaPrintServer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the GENERAL row; the primary key limits the result to at most one row, and it is
    ''' empty only if that row was never seeded or inserted by ModificarConfPrintServer.
    ''' </summary>
    Public Function MostrarConfPrintServer() As DataTable
        Try
            Dim Sql As String = "SELECT * FROM RalvotiaConfPrintServer WHERE CodEsta='GENERAL'"
            Using Conx As New SqlConnection(ConxSQL)
                Using cmd As New SqlCommand(Sql, Conx)
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = 1800
                    Conx.Open()
                    Using ad As New SqlDataAdapter(cmd)
                        Using DTB As New DataTable
                            ad.Fill(DTB)
                            Return DTB
                        End Using
                    End Using
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error mostrando RalvotiaConfPrintServer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Inserts each DataTable row as a station/prefix entry while showing progress on the given
    ''' controls, all inside one transaction committed after the last row. Pairs that already exist
    ''' are skipped, not updated, so changing a station's settings needs its rows removed first, as
    ''' BorrarPrintServer does. Rows must carry CodEsta, Prefix, Printer, Reporte, Copias, EnvEmail
    ''' and EnvWhatsApp, and the last three must parse as whole numbers or the conversion throws.
    ''' Returns "" on success or the exception message; an exception before the commit saves no
    ''' rows, since closing the connection rolls the open transaction back.
    ''' </summary>
    Public Function GuardarConfEstaciones(ByRef DTB As DataTable, Panel As Panel, Progres As ProgressBar, Label1 As Label, Label2 As Label, label3 As Label, Btn1 As Button) As String
        Try
            If DTB Is Nothing Then Throw New ArgumentException("Error con información sumistrada ! ! !")
            Dim CantFilas As Integer = DTB.Rows.Count
            Dim Perc As Integer = 0
            ' Maximum equals the row count, so Progres.Value = dd + 1 reaches it on the last row.
            ' With zero rows the loop body never runs, which also keeps the percentage from
            ' dividing by zero.
            Progres.Maximum = CantFilas
            Progres.Minimum = 0
            Dim Sql As String = "SET DATEFORMAT YMD 
IF NOT EXISTS(SELECT CodEsta FROM RalvotiaPrintServer WITH(NOLOCK) WHERE CodEsta=@CodEsta AND Prefix=@Prefix)
    BEGIN
        INSERT INTO dbo.RalvotiaPrintServer
                    (CodEsta, Prefix, Printer, Reporte, Copias, EnvEmail, EnvWhatsApp)
             VALUES
                   (@CodEsta,@Prefix,@Printer,@Reporte,@Copias,@EnvEmail,@EnvWhatsApp);
    END;"
            ' The panel is hidden again only on success; after an exception it stays visible with
            ' Btn1 shown.
            Panel.Visible = True
            Panel.Enabled = True
            Btn1.Visible = False
            Using Conx As New SqlConnection(ConxSQL)
                Using cmd As New SqlCommand(Sql, Conx)
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = 1800
                    Conx.Open()
                    ' The command must carry the connection's pending transaction, or SqlCommand
                    ' refuses to execute.
                    cmd.Transaction = Conx.BeginTransaction
                    For dd As Integer = 0 To DTB.Rows.Count - 1
                        Dim row As DataRow = DTB.Rows(dd)
                        Progres.Value = dd + 1
                        ' One command is reused for every row, so the previous row's parameters
                        ' are removed before the new ones are added.
                        cmd.Parameters.Clear()
                        cmd.Parameters.AddWithValue("@CodEsta", row("CodEsta").ToString)
                        cmd.Parameters.AddWithValue("@Prefix", row("Prefix").ToString)
                        cmd.Parameters.AddWithValue("@Printer", row("Printer").ToString)
                        cmd.Parameters.AddWithValue("@Reporte", row("Reporte").ToString)
                        cmd.Parameters.AddWithValue("@Copias", Convert.ToInt64(row("Copias").ToString))
                        cmd.Parameters.AddWithValue("@EnvEmail", Convert.ToInt64(row("EnvEmail").ToString))
                        cmd.Parameters.AddWithValue("@EnvWhatsApp", Convert.ToInt64(row("EnvWhatsApp").ToString))
                        label3.Text = "Ejecutando cambio espere por favor..."
                        label3.Refresh()
                        cmd.ExecuteNonQuery()

                        Label1.Refresh() : Label2.Refresh() : label3.Refresh()
                        ' Example: CantFilas=8, dd=1 gives 100/8*2 = 25%.
                        Perc = CInt((100 / CantFilas) * (dd + 1))
                        Label1.Text = row("Printer").ToString
                        ' CInt rounds, so with 3 rows the label reads 33%, 67% and then 100%.
                        Label2.Text = Perc & "%  Completado"
                        label3.Text = (dd + 1) & "Estaciones Insertadas . . ."
                        label3.Refresh()
                        If dd = CantFilas Then Exit For
                    Next
                    cmd.Transaction.Commit()
                    Btn1.Visible = True
                    Btn1.Focus()
                    label3.Text = CantFilas & " Prefijos en estaciones Insertadas . . ."
                End Using
            End Using
            Panel.Visible = False
            Return ""
        Catch ex As Exception
            Btn1.Visible = True
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Removes every prefix entry of one station in a single statement. A Nothing argument is sent
    ''' as "", so it deletes only rows whose CodEsta is ''. Returns "" on success or a message
    ''' carrying the error text.
    ''' </summary>
    Public Function BorrarPrintServer(ByRef CodEsta_F As String) As String
        Dim Sql As String = "DELETE FROM RalvotiaPrintServer WHERE CodEsta=@CodEsta;"

        Try
            Using Conx As New SqlConnection(ConxSQL)
                Using cmd As New SqlCommand(Sql, Conx)
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = 1800
                    cmd.Parameters.AddWithValue("@CodEsta", If(CodEsta_F, ""))
                    Conx.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using
            Return ""
        Catch ex As Exception
            Return "Error al borrar datos de RalvotiaPrintServer ! ! !" & vbNewLine & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Upserts the GENERAL row with MERGE, so it works whether or not CrearTablaConfPrintServer
    ''' seeded it. Activo_F is an Integer placed into the statement text, so 1 becomes "Activo = 1";
    ''' UltEsta and CodSucu go as parameters, with Nothing sent as "". Storing Activo 1 and a
    ''' CodSucu present in SACONF is what makes MostrarReportesAsignados return rows.
    ''' </summary>
    Public Function ModificarConfPrintServer(ByRef UltEsta_F As String, Activo_F As Integer, CodSucu_F As String) As String
        Dim Sql As String = "MERGE RalvotiaConfPrintServer A
    USING (SELECT 'GENERAL' AS CodEsta) AS B ON B.CodEsta = A.CodEsta
    WHEN MATCHED THEN
        UPDATE SET UltEsta = @UltEsta, Activo = " & Activo_F & ", CodSucu= @CodSucu
    WHEN NOT MATCHED THEN
        INSERT (CodEsta,UltEsta,Activo,CodSucu) VALUES ('GENERAL',@UltEsta," & Activo_F & ",@CodSucu);"

        Try
            Using Conx As New SqlConnection(ConxSQL)
                Using cmd As New SqlCommand(Sql, Conx)
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = 1800
                    cmd.Parameters.AddWithValue("@UltEsta", If(UltEsta_F, ""))
                    cmd.Parameters.AddWithValue("@CodSucu", If(CodSucu_F, ""))
                    Conx.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using
            Return ""
        Catch ex As Exception
            Return "Error al modificar RalvotiaConfPrintServer ! ! !" & vbNewLine & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' itemid is the value stored in RalvotiaPrintServer.Reporte, which the view joins on. Items
    ''' whose folder is missing from SFTFLD are not listed.
    ''' </summary>
    Public Function MostrarFormatosConfig() As DataTable
        ' Lists every report item with its folder, ordered by folder and then item name. Errors
        ' are shown in a message box and Nothing is returned.
        Try
            Dim Sql As String = "SET DATEFORMAT YMD;
    SELECT A.folderid,B.foldername,A.itemid,A.itemname 
    FROM SFTITM A
        INNER JOIN SFTFLD B ON B.folderid=A.folderid
    ORDER BY A.folderid,A.itemname"
            Using Conx As New SqlConnection(ConxSQL)
                Using cmd As New SqlCommand(Sql, Conx)
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = 1800
                    Conx.Open()
                    Using ad As New SqlDataAdapter(cmd)
                        Using DTB As New DataTable
                            ad.Fill(DTB)
                            Return DTB
                        End Using
                    End Using
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error mostrando formatos reportes SFTITM", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function
End Module

''' <summary>
''' Plain holder with no validation. Its properties share names with the view columns Prefix,
''' Printer, Reporte, Copias and IdVersion, and the two Integer properties start at 0.
''' </summary>
Public Class ConfigPrint
    Private _Prefix, _Printer, _Reporte As String
    Private _Copias, _IdVersion As Integer
    Public Property Prefix() As String
        Get
            Return _Prefix
        End Get
        Set(ByVal value As String)
            _Prefix = value
        End Set
    End Property

    Public Property Printer() As String
        Get
            Return _Printer
        End Get
        Set(ByVal value As String)
            _Printer = value
        End Set
    End Property

    Public Property Reporte() As String
        Get
            Return _Reporte
        End Get
        Set(ByVal value As String)
            _Reporte = value
        End Set
    End Property

    Public Property Copias() As Integer
        Get
            Return _Copias
        End Get
        Set(ByVal value As Integer)
            _Copias = value
        End Set
    End Property

    Public Property IdVersion() As Integer
        Get
            Return _IdVersion
        End Get
        Set(ByVal value As Integer)
            _IdVersion = value
        End Set
    End Property
End Class
