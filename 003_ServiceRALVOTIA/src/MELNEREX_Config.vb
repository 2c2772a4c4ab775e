''' <summary>
''' Holds the general configuration that MostrarConfigMELNEREX loads.
''' </summary>
Module MELNEREX_Config
    ' Variables de Configuracion Generales
    Public Conf_RNCE As String
    ''' <summary>
    ''' The Conf_ fields are filled only by MostrarConfigMELNEREX, from the first matching config
    ''' row. They keep their earlier values when the load fails before they are assigned.
    ''' </summary>
    Public Conf_USER As String
    Public Conf_PASS As String
    Public Conf_DEMO As String
    Public Conf_FINI As String
    Public Conf_SUCU As String
    Public Conf_DLOG As Integer


    ' MOSTRAR datos de la configuracion general
    Function MostrarConfigMELNEREX() As DataTable
        Dim ResulSql As String = "", sSQL As String = ""

        ' Reads the single config row with IdConf=1. The LEFT JOIN adds the other-tax description
        ' as DesOtrImp and still keeps the row, with DesOtrImp null, when CodOtrI has no match.
        sSQL = "SET DATEFORMAT YMD;
    SELECT TOP 1 
        A.*,B.Descrip DesOtrImp 
    FROM RalvotiaConfigMELNEREX A WITH (NOLOCK) 
        LEFT JOIN RalvotiaOtrosImp B WITH (NOLOCK) ON B.CodTaxs=A.CodOtrI
    WHERE A.IdConf=1"

        Try
            ResulSql = ValidarConex()
            ' A failed ValidarConex stops the load before any query runs, and the message carries
            ' the connection string.
            If ResulSql <> "" Then Throw New ArgumentException(ResulSql & vbNewLine & ConxSQL)

            Using cn As New SqlClient.SqlConnection(ConxSQL)
                Using cmd As New SqlClient.SqlCommand(sSQL, cn)
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = 1800

                    cn.Open()

                    Using da As New SqlClient.SqlDataAdapter(cmd)
                        Using dt As New DataTable
                            da.Fill(dt)

                            ' An empty result is treated as an error, so callers get Nothing and
                            ' the Conf_ fields stay unchanged.
                            If dt.Rows.Count = 0 Then
                                Throw New ArgumentException("Error mostrando RalvotiaConfigMELNEREX" & vbNewLine & "No existe una configuración valida ! ! !")
                            End If

                            ' The fields are assigned in order. If a later conversion throws, for
                            ' example CInt on an empty or non-numeric DiasLog, the earlier fields
                            ' are already overwritten while the function still returns Nothing.
                            Conf_RNCE = dt(0)("TokenRNC").ToString
                            Conf_USER = dt(0)("TokenUser").ToString
                            Conf_PASS = dt(0)("TokenPass").ToString
                            Conf_DLOG = CInt(dt(0)("DiasLog").ToString) 'RALVOTIA

                            Conf_DEMO = dt(0)("EsDemo").ToString 'C6
                            Conf_SUCU = dt(0)("CodSucu").ToString 'SACONF
                            ' FechaE is parsed as a date and turned back into text with an empty
                            ' format pattern.
                            Conf_FINI = Format(Convert.ToDateTime(dt(0)("FechaE").ToString), "") 'C6

                            Return dt
                        End Using
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ErrorLog = "Error mostrando RalvotiaConfigMELNEREX ! ! !" & vbNewLine & ex.Message & vbNewLine & " * * *" & vbNewLine & sSQL & vbNewLine & " * * *" & vbNewLine
            Return Nothing
        End Try
    End Function


    ' MOSTRAR datos de la configuracion general
    Function MostrarConfigMELNEREX2() As DataTable
        Dim command As SqlClient.SqlCommand

        Try
            command = New SqlClient.SqlCommand("SET DATEFORMAT YMD;
    SELECT TOP 1 
        A.*,B.Descrip DesOtrImp 
    FROM RalvotiaConfigMELNEREX A WITH (NOLOCK) 
        LEFT JOIN RalvotiaOtrosImp B WITH (NOLOCK) ON B.CodTaxs=A.CodOtrI
    WHERE A.IdConf=1")

            command.Connection = cnn
            ' This needs cnn already open, as ValidarConex leaves it. ExecuteNonQuery returns -1
            ' for a SELECT, which converts to True, so the same statement then runs again through
            ' the adapter to fill the table.
            If command.ExecuteNonQuery Then
                Using dt As New DataTable
                    Using da As New SqlClient.SqlDataAdapter(command)
                        da.Fill(dt)
                        Return dt
                    End Using
                End Using
            End If
            Return Nothing
        Catch ex As Exception
            ErrorLog = "Error mostrando RalvotiaConfigMELNEREX" & vbNewLine & ex.Message
            Return Nothing
        Finally
            ' Closes the shared connection whatever the outcome, so a later caller must reopen it
            ' through ValidarConex.
            If cnn.State = ConnectionState.Open Then cnn.Close()
        End Try
    End Function

End Module
