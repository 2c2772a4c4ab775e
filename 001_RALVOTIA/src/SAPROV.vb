''' <summary>
''' Lists up to 100 active suppliers with their open payable balances, optionally narrowed to one
''' supplier code and to a search prefix.
''' </summary>
Module SAPROV
    Function MostrarProveedores(ByRef CodProv_F As String, Filtro_Busq As String) As DataTable
        Dim Str_Filtro As String = ""
        Dim Str_CodProv As String = ""
        If CodProv_F <> "" Then Str_CodProv = "AND A.CodProv=@CodProv "
        ' Each optional clause is appended only when its input is non-empty; in VB a Nothing
        ' string compares equal to "", so Nothing also leaves the clause out. The search matches
        ' the prefix against code, ID3, name, email and both phone columns.
        If Filtro_Busq <> "" Then Str_Filtro = "AND (A.CodProv LIKE @Filtro+'%' OR A.ID3 LIKE @Filtro+'%' OR A.Descrip LIKE @Filtro+'%' OR A.Email LIKE @Filtro+'%' OR A.Telef LIKE @Filtro+'%' OR A.Movil LIKE @Filtro+'%') "

        ' Only open documents (Saldo>0) of types 10, 20 and 50 are summed per supplier: types 10
        ' and 20 go into Saldo, type 50 into PagosA, and the counts cover types 10 and 50. For
        ' example, balances of 100 (type 10), 50 (type 20) and 30 (type 50) give Saldo 150, PagosA
        ' 30, CantDocSaldoP 1 and CantDocPagosA 1.
        Dim Consulta_sql As String = "SET DATEFORMAT YMD;
    SELECT TOP 100 
	    A.CodProv Codigo,A.CodProv,A.Descrip,A.Email,
	    ISNULL(B.Saldo,0) Saldo,
	    ISNULL(B.CantDocSaldoP,0)CantDocSaldoP,
	    ISNULL(B.CantDocPagosA,0)CantDocPagosA,
	    ISNULL(B.PagosA,0) PagosA,
        ISNULL(A.DiasCred,0) DiasCred,
	    A.Telef,A.Movil,A.ID3,A.Direc1,A.Direc2,
	    A.FechaUC,A.Observa,A.Activo
    FROM SAPROV A WITH (NOLOCK)
	    LEFT JOIN(SELECT CodProv,
					    ISNULL(SUM(IIF(TipoCxP=10,Saldo,0)),0)+ISNULL(SUM(IIF(TipoCxP=20,Saldo,0)),0) Saldo,
					    ISNULL(SUM(IIF(TipoCxP=50,Saldo,0)),0) PagosA,
					    ISNULL(SUM(IIF(TipoCxP=10,1,0)),0) CantDocSaldoP,
					    ISNULL(SUM(IIF(TipoCxP=50,1,0)),0) CantDocPagosA
				    FROM SAACXP WITH (NOLOCK) WHERE TipoCxP IN(10,20,50) AND Saldo>0 GROUP BY CodProv) B ON B.CodProv=A.CodProv
    WHERE (A.Activo=1) " & Str_CodProv & Str_Filtro
        Try
            Using connection As New SqlClient.SqlConnection(ConxSQL)
                Using command As New SqlClient.SqlCommand(Consulta_sql, connection)
                    command.CommandType = CommandType.Text
                    command.CommandTimeout = 1800
                    ' Both parameters are always added, even when their clause is absent, and
                    ' If(..., "") keeps a Nothing argument from leaving a parameter without a
                    ' value.
                    command.Parameters.AddWithValue("@CodProv", If(CodProv_F, ""))
                    command.Parameters.AddWithValue("@Filtro", If(Filtro_Busq, ""))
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
            MessageBox.Show(ex.Message, "Error al cargar SAPROV", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

End Module
