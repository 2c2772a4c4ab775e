' Reads company and branch settings from the SACONF table, either as whole tables, one image,
' region names or a single column value. Every method except MostrarSACONF_Conex uses
' Conex.ConxSQL; that one takes its connection string as an argument. Each call opens and closes
' its own connection. An empty branch code leaves out the branch filter, and failures come back as
' Nothing, mostly after a message box.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Data
Module SACONF
    ''' <summary>
    ''' Shared module-wide values for the exchange factor, branch, serial and company details; none
    ''' of the methods below assign them.
    ''' </summary>
    Public FactorM As Decimal
    Public SimbFac As String
    Public UsaFactorM As Integer
    Public CodSucu As String 'GLOBAL
    Public NroSerial As String 'GLOBAL
    Public RNC_EMP As String
    Public DES_EMP, DIR_EMP, TLF_EMP, COR_EMP As String

    ''' <summary>
    ''' Runs against whatever database the given connection string points to. DescripSuc joins code
    ''' and branch name, for example "00000 - Principal"; CONCAT_WS skips NULLs, so a branch with no
    ''' SASUCURSAL match gives just the code.
    ''' </summary>
    Public Function MostrarSACONF_Conex(ByRef CadConex_F As String) As DataTable
        Try
            Dim QueryCampos As String =
"SET DATEFORMAT YMD;
    SELECT 
        A.CodSucu,B.Descrip DesSucu,
        CONCAT_WS(' - ',A.CodSucu,B.Descrip) DescripSuc,
        A.NroSerial,A.KeySerial,A.Descrip
    FROM SACONF A
    LEFT JOIN SASUCURSAL B ON B.CodSucu=A.CodSucu"
            Using cn As New SqlConnection(CadConex_F)
                Using cm As New SqlCommand(QueryCampos, cn)
                    cm.CommandType = CommandType.Text
                    cm.CommandTimeout = 1800
                    ' Opened before Fill, so the adapter leaves the connection open and the
                    ' enclosing Using closes it.
                    cn.Open()

                    Using da As New SqlDataAdapter(cm)
                        Using dt As New DataTable()
                            da.Fill(dt)
                            Return dt
                        End Using
                    End Using
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error mostrando SACONF en Conex", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    Public Function MostrarSACONF(ByRef CodSucu_F As String) As DataTable
        Dim WHERE_CodSucu As String = ""
        ' WHERE (1=1) lets the optional AND clause be appended as is. The @CodSucu parameter is
        ' added only when that clause exists, so an empty code returns every SACONF row.
        If CodSucu_F <> "" Then
            WHERE_CodSucu = "AND A.CodSucu=@CodSucu "
        End If
        Dim QueryCampos As String = "SET DATEFORMAT YMD;
    SELECT A.*,B.MtoTax MtoTaxs FROM SACONF A
        LEFT JOIN SATAXES B ON B.CodTaxs=A.CodTaxs 
    WHERE (1=1) " & WHERE_CodSucu
        Try
            Using cn As New SqlConnection(Conex.ConxSQL)
                Using cm As New SqlCommand(QueryCampos, cn)
                    cm.CommandType = CommandType.Text
                    cm.CommandTimeout = 1800
                    If CodSucu_F <> "" Then
                        cm.Parameters.AddWithValue("@CodSucu", CodSucu_F)
                    End If
                    cn.Open()

                    Using da As New SqlDataAdapter(cm)
                        Using dt As New DataTable()
                            da.Fill(dt)
                            Return dt
                        End Using
                    End Using
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error mostrando SACONF", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored company image of the first matching row. It returns Nothing when there is
    ''' no row, and also when any exception occurs, including a NULL Imagen that cannot be cast to a
    ''' byte array; no message is shown in that case.
    ''' </summary>
    Public Function MostrarImagenEmpresa(ByRef CodSucu_F As String) As Image
        Dim Result As Image = Nothing
        Dim WHERE_CodSucu As String = ""
        If CodSucu_F <> "" Then
            WHERE_CodSucu = "AND CodSucu=@CodSucu "
        End If
        Dim QueryCampos As String = "SELECT TOP 1 Imagen FROM SACONF WHERE (1=1) " & WHERE_CodSucu
        Try
            Using cn As New SqlConnection(Conex.ConxSQL)
                Using cm As New SqlCommand(QueryCampos, cn)
                    cm.CommandType = CommandType.Text
                    cm.CommandTimeout = 1800
                    If CodSucu_F <> "" Then
                        cm.Parameters.AddWithValue("@CodSucu", CodSucu_F)
                    End If
                    cn.Open()

                    Using reader As SqlDataReader = cm.ExecuteReader(CommandBehavior.SingleRow)
                        If (reader.Read()) Then
                            Dim byte_data As Byte() = reader("Imagen")
                            ' The image reads from this stream for its whole life, so it stays open.
                            Dim ms As New MemoryStream(byte_data)
                            Result = Image.FromStream(ms)

                        End If
                    End Using
                End Using
            End Using
            Return Result
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function MostrarRegionesSACONF(ByRef CodSucu_F As String) As DataTable
        Dim WHERE_CodSucu As String = ""
        If CodSucu_F <> "" Then
            WHERE_CodSucu = "AND A.CodSucu=@CodSucu "
        End If
        ' ISNULL turns missing country, state, city or municipality lookups into empty strings, so
        ' callers get text and not DBNull in each of the four columns.
        Dim QueryCampos As String = "SET DATEFORMAT YMD;
    SELECT TOP 1
	    ISNULL(B.Descrip,'') Pais,
	    ISNULL(C.Descrip,'') Estado,
	    ISNULL(D.Descrip,'') Ciudad,
	    ISNULL(E.Descrip,'') Municipio 
    FROM SACONF A 
	    LEFT JOIN SAPAIS B On A.Pais = B.Pais 
	    LEFT JOIN SAESTADO C On A.Estado = C.Estado 
	    LEFT JOIN SACIUDAD D On A.Ciudad = D.Ciudad 
	    LEFT JOIN SAMUNICIPIO E On A.Municipio = E.Municipio
    WHERE (1=1) " & WHERE_CodSucu
        Try
            Using cn As New SqlConnection(Conex.ConxSQL)
                Using cm As New SqlCommand(QueryCampos, cn)
                    cm.CommandType = CommandType.Text
                    cm.CommandTimeout = 1800
                    If CodSucu_F <> "" Then
                        cm.Parameters.AddWithValue("@CodSucu", CodSucu_F)
                    End If
                    cn.Open()

                    Using da As New SqlDataAdapter(cm)
                        Using dt As New DataTable()
                            da.Fill(dt)
                            Return dt
                        End Using
                    End Using
                End Using
            End Using
        Catch ex As Exception
            MsgBox("Error al mostrar regiones de SACONF", vbInformation, "Alerta de comando")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Nombre_Campo picks a column of the first matching SACONF row. A name that is not a column
    ''' raises an error that is shown and turned into Nothing. With no matching row the result stays
    ''' "".
    ''' </summary>
    Public Function VerCampoSACONF(ByRef Nombre_Campo As String, ByVal CodSucu_F As String) As String
        Dim WHERE_CodSucu As String = ""
        If CodSucu_F <> "" Then
            WHERE_CodSucu = "AND CodSucu=@CodSucu "
        End If
        Dim Retorno As String = ""
        Dim QueryCampos As String = "SELECT TOP 1 * FROM SACONF WHERE (1=1) " & WHERE_CodSucu
        Try
            Using cn As New SqlConnection(Conex.ConxSQL)
                Using cm As New SqlCommand(QueryCampos, cn)
                    cm.CommandType = CommandType.Text
                    cm.CommandTimeout = 1800
                    If CodSucu_F <> "" Then
                        cm.Parameters.AddWithValue("@CodSucu", CodSucu_F)
                    End If
                    cn.Open()

                    Using reader As SqlDataReader = cm.ExecuteReader(CommandBehavior.SingleRow)
                        If (reader.Read()) Then
                            Retorno = reader(Nombre_Campo)
                        End If
                    End Using
                End Using
            End Using
            Return Retorno
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al consultar campo SACONF", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function
End Module
