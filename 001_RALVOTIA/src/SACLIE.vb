' Reads active customers from SACLIE together with their open receivable totals from SAACXC,
' either by exact code or by a prefix search across several fields. The query is fixed text plus
' optional AND clauses, and each matching parameter is added only when its clause is present.
' Results are capped at 100 rows, and errors are shown in a message box with Nothing returned.
Imports System.Data.SqlClient
Module SACLIE
    Public Function MostrarClientes(ByRef CodClie_F As String, Filtro_Busq As String) As DataTable
        Dim Filtro As String = ""
        Dim WHERE_CodClie As String = ""
        If CodClie_F <> "" Then WHERE_CodClie = "AND A.CodClie=@CodClie "
        ' Each filter is used only when non-empty, and a Nothing argument counts as empty. The
        ' search is a prefix match on any of six fields, so "12" finds code 120 or phone 1234.
        ' With no ORDER BY, the server decides which 100 rows come back when more match.
        If Filtro_Busq <> "" Then Filtro = "AND (A.CodClie LIKE @Filtro + '%' OR A.ID3 LIKE @Filtro + '%' OR A.Descrip LIKE @Filtro + '%' OR A.Email LIKE @Filtro + '%' OR A.Telef LIKE @Filtro + '%' OR A.Movil LIKE @Filtro + '%') "
        ' Only documents of types 10, 20 and 50 with Saldo > 0 are summed: Saldo adds types 10 and
        ' 20, PagosA adds type 50, and the counts cover types 10 and 50 only. Example: open
        ' documents of type 10 for 100, type 20 for 30 and type 50 for 40 give Saldo 130, PagosA
        ' 40, CantDocSaldoP 1 and CantDocPagosA 1. Customers with none get zeros through ISNULL.
        Dim SQl As String = "SET DATEFORMAT YMD;
    SELECT TOP 100 
	    A.CodClie Codigo,A.CodClie,A.Descrip,A.Email,
	    ISNULL(A.LimiteCred,0) LimiteCred,
	    ISNULL(B.Saldo,0) Saldo,
	    ISNULL(B.CantDocSaldoP,0)CantDocSaldoP,
	    ISNULL(B.CantDocPagosA,0)CantDocPagosA,
	    ISNULL(B.PagosA,0) PagosA,
        ISNULL(A.DiasCred,0) DiasCred,
	    A.Telef,A.Movil,A.ID3,A.Direc1,A.Direc2,A.TipoPVP,A.TipoCli,
	    A.FechaUV,A.Observa,A.Activo,A.DiasTole,A.Descto,
	    A.CodZona,
	    A.CodVend,
	    A.CodConv,
	    A.EsCredito,A.EsToleran
    FROM SACLIE A WITH (NOLOCK)
	    LEFT JOIN(SELECT CodClie,
					    ISNULL(SUM(IIF(TipoCxc=10,Saldo,0)),0)+ISNULL(SUM(IIF(TipoCxc=20,Saldo,0)),0) Saldo,
					    ISNULL(SUM(IIF(TipoCxc=50,Saldo,0)),0) PagosA,
					    ISNULL(SUM(IIF(TipoCxc=10,1,0)),0) CantDocSaldoP,
					    ISNULL(SUM(IIF(TipoCxc=50,1,0)),0) CantDocPagosA
				    FROM SAACXC WITH (NOLOCK) WHERE TipoCxc IN(10,20,50) AND Saldo>0 GROUP BY CodClie) B ON B.CodClie=A.CodClie
    WHERE (A.Activo=1) " & WHERE_CodClie & Filtro
        Try
            Using Conx As New SqlConnection(ConxSQL)
                Using cmd As New SqlCommand(SQl, Conx)
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = 1800
                    If CodClie_F <> "" Then cmd.Parameters.AddWithValue("@CodClie", CodClie_F)
                    If Filtro_Busq <> "" Then cmd.Parameters.AddWithValue("@Filtro", Filtro_Busq)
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
            MessageBox.Show(ex.Message, "Error al cargar SACLIE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function
End Module
