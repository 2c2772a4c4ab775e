' Sends report print jobs to one of two external printing DLLs and looks up which report format is
' assigned to a document type. ImprimirReporte turns a document's number, type and optional
' supplier code into parallel lists of field names, quoted values and operators, then hands them
' to ImprimirRPT. ImprimirRPT rebuilds two connection strings from Conex.ConxSQL and picks the DLL
' by comparing My.Settings.VerSaint with a fixed threshold. Errors come back as message text, and
' an empty string means the call finished without an exception.
Imports System.Data.SqlClient
Module Reportes
    Public RutaPrimerDoc As String
    Public RepTipoDoc As String
    Public RepEtqTDoc As String
    Public RepNombre As String
    Public RepNumeroD As String
    Public RepCodigoCP As String 'CodCliente-CodProv
    Public CantCopia As Integer
    Public NombreImp As String
    Public RutReportEmail As String = "C:\SOLDANEX\ReportEmail\Report_RALVOTIA\"

#Region "Funciones para Impresión"
    ''' <summary>
    ''' Overwritten on every ImprimirRPT call, so after a print they hold the strings last given to
    ''' the DLL: an OLE DB style string with a provider prefix here, and a positional
    ''' server;database;user;password;flag string in CNX_Report2.
    ''' </summary>
    Public CNX_Report1 As String
    Public CNX_Report2 As String
    ' Las funciones para imprimir forma parte de la DLL "PrnReports.dll" las cuales se declaran aquí para poder ser accesisbles a todo el proyecto
    ' NOTA: mantener los tipos de datos certificados para usar memoria controlada
    Public Declare Ansi Function ImprimirRPT_V1 Lib "PrnReports_V1.dll" Alias "ImprimirRPT" (ByVal sConecction As String, ByVal sTypeRep As String, ByVal sFormatName As String, ByVal sPrinter As String, ByVal sCopy As String, ByVal sfldnames As String, ByVal sfldvalues As String, ByVal sOperadores As String, ByVal sDevice As String) As Integer
    Public Declare Ansi Function ImprimirRPT_V2 Lib "PrnReports_V2.dll" Alias "ImprimirRPT" (ByVal sConecction As String, ByVal sTypeRep As String, ByVal sFormatName As String, ByVal sPrinter As String, ByVal sCopy As String, ByVal sfldnames As String, ByVal sfldvalues As String, ByVal sOperadores As String, ByVal sDevice As String) As Integer
    Public Function ImprimirRPT(ByVal sTypeRep As String, ByVal sFormatName As String, ByVal sPrinter As String, ByVal sCopy As String, ByVal sfldnames As String, ByVal sfldvalues As String, ByVal sOperadores As String, ByVal sDevice As String) As String
        Try
            Dim VersAccess As Integer = 9000602
            Dim VersSaint As Integer = My.Settings.VerSaint
            ' Splits the app's SQL connection string into its parts so they can be reassembled in
            ' the two formats the DLLs expect.
            Dim cnnStr As New SqlConnectionStringBuilder(Conex.ConxSQL)
            Dim server As String = cnnStr.DataSource
            Dim db As String = cnnStr.InitialCatalog
            Dim usr As String = cnnStr.UserID
            Dim pwd As String = cnnStr.Password
            'presento una nueva cadena de conexión 
            Dim cadena As String = "Data Source=" & server & "; initial catalog = " & db & "; user id =" & usr & "; password =" & pwd
            CNX_Report1 = "Provider= Sqlncli11.1;" & cadena
            CNX_Report2 = server & ";" & db & ";" & usr & ";" & pwd & ";Yes" 'Si ocurre algún error al iniciar la sesión, cambia el Yes por No.

            ' A stored version below 9000602 goes to the first DLL with the provider-style string,
            ' for example 9000500; a value of 9000602 or higher goes to the second DLL with the
            ' positional string.
            If VersSaint < VersAccess Then
                ImprimirRPT_V1(CNX_Report1, sTypeRep, sFormatName, sPrinter, sCopy, sfldnames, sfldvalues, sOperadores, sDevice)
            Else
                ImprimirRPT_V2(CNX_Report2, sTypeRep, sFormatName, sPrinter, sCopy, sfldnames, sfldvalues, sOperadores, sDevice)
            End If

            ' The DLL's integer result is not read here, so a call that returns without throwing
            ' is reported as success.
            Return ""
        Catch ex As Exception
            Return "Error en DLL Report" & vbNewLine & ex.Message
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Reads the format name registered in SSFMTS for a report title, using the shared connection
    ''' that Conex.Conexion prepares. It returns "" when no row matches, and Nothing after showing
    ''' the error when the query fails. A Nothing title is sent as "".
    ''' </summary>
    Public Function VerNombRepAsig(ByRef TipoReport As String) As String
        Try
            Dim Query_Consulta As String
            Dim rsReport As SqlDataReader
            Dim RetVal As String = ""
            Conex.Conexion()
            Query_Consulta = "SELECT FmtNme ReportName FROM SSFMTS WHERE FmtTit=@FmtTit"
            Dim cmd_Consulta = New SqlCommand(Query_Consulta, cnn)
            cmd_Consulta.Parameters.AddWithValue("@FmtTit", If(TipoReport, ""))
            rsReport = cmd_Consulta.ExecuteReader()

            If rsReport.Read() Then
                RetVal = rsReport("ReportName").ToString()
            End If
            rsReport.Close()
            Return RetVal
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al ver configuracion reportes Saint", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    Function ImprimirReporte(ByRef Prefix_F As String, ByVal ReportName_F As String, ByVal PrinterName_F As String, ByVal Copias_F As Integer, ByVal NumeroD_F As String,
                             ByVal TipoDoc_F As String, ByVal CodigoCP_F As String) As String
        'CodigoCP= CodigoCliente o CodigoProveedor
        ErrorLog = ""
        ' Checked before the Try, so the ArgumentException reaches the caller instead of coming
        ' back as error text; a Nothing name also fails this test because VB compares Nothing as
        ' equal to "".
        If ReportName_F = "" OrElse PrinterName_F = "" Then
            Throw New ArgumentException("No existe información para impresión ! ! !")
        End If

        Try
            ' Documents with prefix E41 or E43 are filtered on three fields including the supplier
            ' code, and all others only on number and TipoFac. For example, NumeroD_F "00012" and
            ' TipoDoc_F "A" give the values "'00012','A'" with operators "=,=". The three lists
            ' must keep the same count and order.
            If Prefix_F = "E41" Or Prefix_F = "E43" Then
                'Se toma en cuenta la restriccion del CodProv 
                ErrorLog = ImprimirRPT("0", ReportName_F, PrinterName_F, Copias_F, "NumeroD,TipoCom,CodProv", "'" & NumeroD_F & "','" & TipoDoc_F & "','" & CodigoCP_F & "'", "=,=,=", "Printer")
            Else
                'Se toma en cuenta la restriccion del CodCliente
                ErrorLog = ImprimirRPT("0", ReportName_F, PrinterName_F, Copias_F, "NumeroD,TipoFac", "'" & NumeroD_F & "','" & TipoDoc_F & "'", "=,=", "Printer")
            End If
            Return ErrorLog
        Catch er As Exception
            ErrorLog = "Error al imprimir reporte..." & vbNewLine & er.Message
            Return ErrorLog
        End Try
    End Function

End Module
