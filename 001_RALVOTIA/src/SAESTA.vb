' Reads the stations in SAESTA for the branch set in My.Settings.CodSucu, and registers the
' current machine's station there when it is missing. Both methods open their own connection and
' show errors in a message box; after an error MostrarSAESTA returns Nothing.
Imports System.Data.SqlClient
Module SAESTA
    Public CodEsta As String
    ''' <summary>
    ''' A blank branch setting, after Trim, drops the branch filter and lists stations of every
    ''' branch. An empty or Nothing station argument lists all stations. Descrip1 joins code and
    ''' description, so "CAJA1" with "Front" gives "CAJA1 : Front", while identical values give just
    ''' "CAJA1".
    ''' </summary>
    Public Function MostrarSAESTA(ByRef CodEsta_F As String) As DataTable
        Dim CodSucu_S As String = Trim(My.Settings.CodSucu)
        Dim WHERE_CodSucu As String = ""
        Dim WHERE_CodEsta As String = ""
        If CodEsta_F <> "" Then WHERE_CodEsta = "AND A.CodEsta=@CodEsta "
        WHERE_CodSucu = If(CodSucu_S = "", "", "AND CodSucu=@CodSucu ")
        Dim Sql As String = "SET DATEFORMAT YMD;
    SELECT 
        CodEsta,Descrip,CodSucu, 
        CASE WHEN CodEsta=Descrip THEN CodEsta ELSE CodEsta +' : '+ Descrip END Descrip1
    FROM SAESTA A WHERE (1=1) " & WHERE_CodSucu & WHERE_CodEsta
        Try
            Using Conx As New SqlConnection(ConxSQL)
                Using cmd As New SqlCommand(Sql, Conx)
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = 1800
                    If CodSucu_S <> "" Then cmd.Parameters.AddWithValue("@CodSucu", CodSucu_S)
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
            MessageBox.Show(ex.Message, "Error mostrando SAESTA", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Inserts the station named by Estacion only if no row has that code, so an existing station
    ''' keeps its description, branch and user. Descrip is the computer name cut to its first 50
    ''' characters and trimmed, and Nothing values are sent as "". The branch setting is sent
    ''' untrimmed here, unlike the filter in MostrarSAESTA.
    ''' </summary>
    Public Sub Crear_Estacion_SAESTA()
        Dim Sql As String = "IF NOT EXISTS (SELECT * FROM SAESTA WHERE CodEsta=@Estacion) 
    BEGIN
        INSERT INTO SAESTA(CodEsta,Descrip,CodSucu,CodUsua) 
        VALUES(@Estacion,@Descrip,@CodSucu,@CodUsua)
    END;"
        Try
            Using Conx As New SqlConnection(ConxSQL)
                Using cmd As New SqlCommand(Sql, Conx)
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = 1800
                    cmd.Parameters.AddWithValue("@Estacion", If(Estacion, ""))
                    cmd.Parameters.AddWithValue("@Descrip", Trim(Mid(My.Computer.Name, 1, 50)))
                    cmd.Parameters.AddWithValue("@CodSucu", If(My.Settings.CodSucu, ""))
                    cmd.Parameters.AddWithValue("@CodUsua", If(My.Settings.CodUsua, ""))
                    Conx.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al crear estación en SAESTA", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


End Module
