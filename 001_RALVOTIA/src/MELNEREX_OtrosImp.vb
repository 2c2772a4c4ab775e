''' <summary>
''' Maintains a SQL Server table of extra tax codes, each with a description and an integer rate,
''' for a Windows Forms front end. The creation routine builds the table and seeds default codes.
''' The query routine returns rows as a DataTable, filtered by exact code or by prefix, and the save
''' and delete routines each write one code per call. Creation, save and delete run on the shared
''' cnn connection and close it in Finally, while the query opens its own connection. Save and
''' delete report failure through a returned message, with an empty string meaning success; creation
''' and query show a message box instead.
''' </summary>
Module MELNEREX_OtrosImp
    Public Sub CrearTablaOtrosImpuestos()
        Conexion()
        Dim ssql As String, cmd As SqlClient.SqlCommand
        ' The script can run on every start: the table is created only when OBJECT_ID finds none,
        ' and each seed row is inserted only when its code is absent, so existing rows and edited
        ' rates are kept.
        ssql = "IF OBJECT_ID (N'dbo.RalvotiaOtrosImp', N'U') IS NULL
    BEGIN
        CREATE TABLE RalvotiaOtrosImp(
            CodTaxs  VARCHAR(10) PRIMARY KEY NOT NULL,
            Descrip  VARCHAR(40),
			MtoTax   INT DEFAULT((0)) NOT NULL)
    END;
IF NOT EXISTS(SELECT CodTaxs FROM RalvotiaOtrosImp WITH(NOLOCK) WHERE CodTaxs='001')
	INSERT INTO RalvotiaOtrosImp(CodTaxs,Descrip,MtoTax) VALUES('001','PROPINA LEGAL',10)
IF NOT EXISTS(SELECT CodTaxs FROM RalvotiaOtrosImp WITH(NOLOCK) WHERE CodTaxs='002')
	INSERT INTO RalvotiaOtrosImp(CodTaxs,Descrip,MtoTax) VALUES('002','CDT',2)
IF NOT EXISTS(SELECT CodTaxs FROM RalvotiaOtrosImp WITH(NOLOCK) WHERE CodTaxs='003')
	INSERT INTO RalvotiaOtrosImp(CodTaxs,Descrip,MtoTax) VALUES('003','ISC',10)
IF NOT EXISTS(SELECT CodTaxs FROM RalvotiaOtrosImp WITH(NOLOCK) WHERE CodTaxs='005')
	INSERT INTO RalvotiaOtrosImp(CodTaxs,Descrip,MtoTax) VALUES('005','PRIMERA PLACA',17)"
        cmd = New SqlClient.SqlCommand(ssql, cnn)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al Crear Tabla RalvotiaProvincias", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The shared connection is closed whether the script succeeded or failed.
            If cnn.State = ConnectionState.Open Then cnn.Close()
        End Try
    End Sub
    Public Function MostrarOtrosImp(ByRef CodTaxs_F As String, Filtro_F As String) As DataTable
        MostrarOtrosImp = Nothing
        Dim WHE_CodTaxs As String = "", WHE_Filtro As String = ""
        ' Each filter adds an AND clause only when its argument is non-empty. For code "001" and
        ' no filter, the text becomes WHERE (1=1)AND CodTaxs=@CodTaxs ORDER BY CodTaxs, and with
        ' both arguments empty every row is returned.
        If CodTaxs_F <> "" Then WHE_CodTaxs = "AND CodTaxs=@CodTaxs "
        ' Filter is a prefix match on either column, so "PRO" matches the seeded description
        ' PROPINA LEGAL; the value is passed as a parameter, not spliced into the SQL text.
        If Filtro_F <> "" Then WHE_Filtro = "AND (Descrip LIKE @Filtro + '%' OR CodTaxs LIKE @Filtro + '%') "
        Try
            Using con As New SqlClient.SqlConnection(ConxSQL)
                con.Open()
                cmd = New SqlClient.SqlCommand("SET DATEFORMAT YMD;
	SELECT * FROM RalvotiaOtrosImp WITH (NOLOCK) WHERE (1=1)" & WHE_CodTaxs & WHE_Filtro & "
    ORDER BY CodTaxs")
                cmd.Connection = con
                If CodTaxs_F <> "" Then cmd.Parameters.AddWithValue("@CodTaxs", CodTaxs_F)
                If Filtro_F <> "" Then cmd.Parameters.AddWithValue("@Filtro", Filtro_F)
                With cmd
                    .CommandType = CommandType.Text
                    .CommandTimeout = 1800
                End With
                ' For a SELECT, ExecuteNonQuery returns -1, which VB converts to True, so the
                ' adapter branch is taken and the adapter runs the command again to fill the
                ' table.
                If cmd.ExecuteNonQuery() Then
                    Using Dt As New DataTable
                        Using da As New SqlClient.SqlDataAdapter(cmd)
                            da.Fill(Dt)
                            MostrarOtrosImp = Dt
                        End Using
                    End Using
                Else
                    MostrarOtrosImp = Nothing
                End If
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al Mostrar RalvotiaOtrosImp", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Any failure in opening, querying or filling ends with Nothing returned after the
            ' message box.
            MostrarOtrosImp = Nothing
        Finally
            If cnn.State = ConnectionState.Open Then cnn.Close()
        End Try
    End Function
    Public Function GuardarOtrosImpuestos(ByRef CodTax_F As String, Descrip_F As String, MtoTax_F As String) As String
        Conexion() : GuardarOtrosImpuestos = "" : Dim cmd As SqlClient.SqlCommand
        ' MERGE keyed on CodTaxs updates the description and rate when the code exists and inserts
        ' a new row otherwise, so one call serves both adding and editing.
        Dim ssql As String = "SET DATEFORMAT YMD;
    MERGE RalvotiaOtrosImp A
        USING (SELECT @CodTaxs AS CodTaxs) AS B ON B.CodTaxs = A.CodTaxs
        WHEN MATCHED THEN
            UPDATE SET 
                    Descrip = @Descrip,
                    MtoTax  = @MtoTax
        WHEN NOT MATCHED THEN
            INSERT (CodTaxs, Descrip, MtoTax) 
            VALUES (@CodTaxs,@Descrip,@MtoTax);"
        cmd = New SqlClient.SqlCommand(ssql, cnn)
        Try
            With cmd
                .Parameters.Clear()
                .Parameters.AddWithValue("@CodTaxs", CodTax_F)
                .Parameters.AddWithValue("@Descrip", Descrip_F)
                ' The rate arrives as text and SQL Server converts it to the INT column; text that
                ' does not convert makes the command fail, and that error is returned.
                .Parameters.AddWithValue("@MtoTax", MtoTax_F)
                .ExecuteNonQuery()
                GuardarOtrosImpuestos = ""
            End With
        Catch ex As Exception
            ' Callers tell success from failure by the returned string: empty on success,
            ' otherwise this prefix followed by the exception text.
            GuardarOtrosImpuestos = "Error al insertar RalvotiaOtrosImp ! ! !" & vbNewLine & ex.Message
        Finally
            If cnn.State = ConnectionState.Open Then cnn.Close()
        End Try
    End Function
    Public Function BorrarOtrosImpuestos(ByRef CodTax_F As String) As String
        Conexion() : BorrarOtrosImpuestos = "" : Dim cmd As SqlClient.SqlCommand
        Dim ssql As String = "SET DATEFORMAT YMD;
    DELETE FROM RalvotiaOtrosImp WHERE CodTaxs=@CodTaxs;"
        cmd = New SqlClient.SqlCommand(ssql, cnn)
        Try
            With cmd
                .Parameters.Clear()
                .Parameters.AddWithValue("@CodTaxs", CodTax_F)
                ' A code that does not exist deletes zero rows and still counts as success,
                ' returning an empty string.
                .ExecuteNonQuery()
                BorrarOtrosImpuestos = ""
            End With
        Catch ex As Exception
            BorrarOtrosImpuestos = "Error al eliminar en RalvotiaOtrosImp ! ! !" & vbNewLine & ex.Message
        Finally
            If cnn.State = ConnectionState.Open Then cnn.Close()
        End Try
    End Function
End Module
