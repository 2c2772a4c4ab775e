' Keeps one encrypted license record per license key in the RalvotiaCNX table of the RALVOTIA
' database. InsertarRegCNX gets dates and license type from the product API, packs six
' space-separated fields into a string, encrypts it and upserts it. ConsultarCNX reads that row
' back, decrypts and splits it, and fills the shared CNX object with dates, day counts and a
' readable summary. Each routine opens the shared cnn through Conexion and closes it in its
' Finally block.
Imports System.Data.SqlClient
Module CNX_TABLE
    ''' <summary>
    ''' Shared result holder. ConsultarCNX writes into it, and callers read its properties
    ''' afterwards.
    ''' </summary>
    Public CNX As New Consulta_CNX_APP

    Public Sub CrearTablaRegCNX()
        Conexion()
        ' The OBJECT_ID check makes this safe to call repeatedly, because once the table exists
        ' the batch does nothing.
        Dim sCreate As String = "USE RALVOTIA
    IF OBJECT_ID (N'dbo.RalvotiaCNX', N'U') IS NULL
        CREATE TABLE RalvotiaCNX( 
            CNX VARCHAR(80) PRIMARY KEY NOT NULL,
            L1 VARCHAR(150));"
        Dim INSERTcmd As New SqlCommand(sCreate, cnn)
        Try
            INSERTcmd.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al Crear Tabla de CNX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If cnn.State = ConnectionState.Open Then cnn.Close()
        End Try
    End Sub
    Public Function ConsultarCNX(ByRef LicenciaSaint_F As String) As String

        ' Cleared first so that when no row matches, callers see an empty DatosLicencia instead of
        ' the previous lookup's text.
        CNX.DatosLicencia = ""
        Conexion()
        Dim sConsultar As String = "USE RALVOTIA
    SELECT * FROM RalvotiaCNX WHERE CNX=@CNX"
        Dim INSERTcmd As New SqlCommand(sConsultar, cnn)
        INSERTcmd.Parameters.AddWithValue("@CNX", If(LicenciaSaint_F, ""))


        Try
            Dim RecordReader As SqlDataReader = INSERTcmd.ExecuteReader()
            If RecordReader.Read() Then
                Dim hoyy As DateTime = VerFechaSaint()
                ' Field positions follow the concatenation order in InsertarRegCNX: 0 license, 1
                ' start, 2 app expiry, 3 type, 4 last validation, 5 Saint expiry. The dates are
                ' stored as yyyy-MM-dd, so they contain no spaces that would shift the indices.
                Dim Lic As String() = Split(Encriptacion.Desencriptar(RecordReader("L1").ToString), " ")
                CNX.LicenciaGuardada = Lic(0)
                CNX.TipoLic = Lic(3)
                CNX.FechaInicLicen = Convert.ToDateTime(Lic(1))
                CNX.FechaExpOneFac = Convert.ToDateTime(Lic(2))
                CNX.FechaUltValida = Convert.ToDateTime(Lic(4))
                CNX.FechaExpiSaint = Convert.ToDateTime(Lic(5))
                ' Whole-day differences from the VerFechaSaint date. For example, an expiry ten
                ' days ahead gives DiasLicApp = 10, and a last validation three days ago gives
                ' DiasSinVal = 3.
                CNX.DiasLicApp = DateDiff(DateInterval.Day, hoyy, CNX.FechaExpOneFac)
                CNX.DiasSinVal = DateDiff(DateInterval.Day, CNX.FechaUltValida, hoyy)
                CNX.DiasLSaint = DateDiff(DateInterval.Day, hoyy, CNX.FechaExpiSaint)
                Dim EstadoLic As String
                EstadoLic = CNX.TipoLic
                ' Type "0" is shown as a demo and "1" as a full license, and zero remaining days
                ' counts as expired. Any other type code is shown as its raw value.
                If EstadoLic = "0" And CNX.DiasLicApp <= 0 Then EstadoLic = "Demo Vencido"
                If EstadoLic = "0" And CNX.DiasLicApp > 0 Then EstadoLic = "Demo Activo"
                If EstadoLic = "1" And CNX.DiasLicApp <= 0 Then EstadoLic = "Vencida"
                If EstadoLic = "1" And CNX.DiasLicApp > 0 Then EstadoLic = "Activa"
                CNX.DatosLicencia = "Datos de registro local CNX de APP" & vbNewLine &
                        "Licencia actual: " & LicenciaSaint_F & vbNewLine &
                        "Licencia Registrada con APP: " & CNX.LicenciaGuardada & vbNewLine &
                        "Fecha de inicio: " & CNX.FechaInicLicen & vbNewLine &
                        "Fecha de expiración: " & CNX.FechaExpOneFac & vbNewLine &
                        "Dias de Licencia: " & CNX.DiasLicApp & vbNewLine &
                        "Tipo de licencia: " & EstadoLic & vbNewLine &
                        "Fecha ultima validación: " & CNX.FechaUltValida & vbNewLine &
                        "Fecha expiración licencia Saint: " & CNX.FechaExpiSaint & vbNewLine &
                        "Serial APP: " & My.Settings.Serial
            End If

            ' The return is empty both when a row was found and when none was. Callers tell these
            ' apart by whether DatosLicencia is empty. Only an exception returns text.
            Return ""
        Catch ex As Exception
            Dim error_msg = "Error al mostrar CNX ! ! !" & vbNewLine & ex.Message
            MessageBox.Show(ex.Message, "Error al mostrar CNX", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return error_msg
        Finally
            If cnn.State = ConnectionState.Open Then cnn.Close()
        End Try

    End Function
    Public Sub InsertarRegCNX()
        Dim error_msg As String = ""
        Try
            Conexion()
            Dim LicenciaSaint_F As String = My.Settings.LicenSaintClient
            ' An empty result means success, and the values are then read from API_PROD_BT. Error
            ' text is thrown so the Catch shows it and nothing is written.
            error_msg = API_BT_Ver_Producto(LicenciaSaint_F, My.Settings.Serial)
            If error_msg <> "" Then Throw New ArgumentException(error_msg)
            Dim FechaInic As DateTime = API_PROD_BT.FechaIni
            Dim FechaExp As DateTime = API_PROD_BT.FechaFin
            Dim TipoLic As String = API_PROD_BT.TipoLic
            Dim FechaIniLic = Format(FechaInic, "yyyy-MM-dd")
            Dim FechaExpLic = Format(FechaExp, "yyyy-MM-dd")
            ' The Saint expiry defaults to the app end date. It is replaced by Api_ExpLIc only
            ' when ValApiSaint is "1".
            Dim FechaExpSaint = Format(FechaExp, "yyyy-MM-dd")
            Dim UltFechValidac = Format(API_PROD_BT.UltValidac, "yyyy-MM-dd")

            If API_PROD_BT.ValApiSaint = "1" Then
                error_msg = ConsultarApiSaint(LicenciaSaint_F)
                If error_msg <> "" Then Throw New ArgumentException(error_msg)
                FechaExpSaint = Format(Api_ExpLIc, "yyyy-MM-dd")
            End If
            ' This order must match the split indices in ConsultarCNX, where the type sits at
            ' position 3, after both license dates.
            Dim L1 As String = LicenciaSaint_F & " " & FechaIniLic & " " & FechaExpLic & " " & TipoLic & " " & UltFechValidac & " " & FechaExpSaint
            L1 = Encriptacion.Encriptar(L1)
            ' MERGE keeps a single row per license key. Running it again overwrites L1 instead of
            ' failing on the primary key.
            Dim VALUES As String = "USE RALVOTIA
    MERGE RalvotiaCNX A
        USING (SELECT @CNX AS CNX) AS B ON B.CNX = A.CNX
    WHEN MATCHED THEN
        UPDATE SET L1 = @L1
    WHEN NOT MATCHED THEN
        INSERT (CNX,L1) VALUES (@CNX,@L1);"
            Dim cmd As New SqlCommand(VALUES, cnn)
            cmd.Parameters.AddWithValue("@CNX", If(LicenciaSaint_F, ""))
            cmd.Parameters.AddWithValue("@L1", If(L1, ""))
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al Insertar Registro CNX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If cnn.State = ConnectionState.Open Then cnn.Close()
        End Try

    End Sub

End Module
''' <summary>
''' Holds the most recently decoded record. The Dias values are signed integers, and they become
''' zero or negative once a date has been reached.
''' </summary>
Class Consulta_CNX_APP
    Public Property LicenciaGuardada As String
    Public Property DatosLicencia As String
    Public Property TipoLic As String
    Public Property FechaInicLicen As DateTime
    Public Property FechaExpOneFac As DateTime
    Public Property FechaExpiSaint As DateTime
    Public Property FechaUltValida As DateTime
    Public Property DiasLicApp As Integer
    Public Property DiasLSaint As Integer
    Public Property DiasSinVal As Integer
End Class
