' Stand-in for the SqlTableDependency library (not served; SQL Server's change notifications can't
' be had through the SQL Server replacement). SqlTableDependency(Of T) watches a table by polling
' it over the connection and comparing snapshots, and raises OnChanged for each inserted, updated
' or deleted row (Entity filled by column name) and OnError when the watch fails. Rows are keyed
' by T's first property (NroUnico for the project's SAFACT and SACOMP).
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Linq
Imports System.Reflection
Imports System.Threading

Namespace TableDependency.Enums
    Public Enum ChangeType
        None
        Delete
        Insert
        Update
    End Enum
End Namespace

Namespace TableDependency.SqlClient.Base.Enums
    Public Enum DmlTriggerType
        Delete
        Insert
        Update
        All
    End Enum
End Namespace

Namespace TableDependency.SqlClient

    Public Class RecordChangedEventArgs(Of T)
        Inherits EventArgs
        Public Property ChangeType As TableDependency.Enums.ChangeType
        Public Property Entity As T
    End Class

    Public Class ErrorEventArgs
        Inherits EventArgs
        Public Property [Error] As Exception
        Public ReadOnly Property Message As String
            Get
                Return [Error].Message
            End Get
        End Property
    End Class

    Public Class SqlTableDependency(Of T As {Class, New})
        Implements IDisposable

        Public Event OnChanged(sender As Object, e As RecordChangedEventArgs(Of T))
        Public Event OnError(sender As Object, e As ErrorEventArgs)

        Private ReadOnly Cadena As String
        Private ReadOnly Tabla As String
        Private ReadOnly Propiedades As PropertyInfo()
        Private Reloj As Timer
        Private Anterior As Dictionary(Of String, String())
        Private Ocupado As Integer
        Public Property IntervaloMs As Integer = 1000

        Public Sub New(connectionString As String, tableName As String)
            Cadena = connectionString
            Tabla = tableName
            Propiedades = GetType(T).GetProperties(BindingFlags.Public Or BindingFlags.Instance).Where(Function(p) p.CanWrite).ToArray()
        End Sub

        Public Sub Start()
            Anterior = Leer()
            Reloj = New Timer(AddressOf Revisar, Nothing, IntervaloMs, IntervaloMs)
        End Sub

        ''' <summary>Ends the watch; returns once a check in progress is over, so no event follows.</summary>
        Public Sub [Stop]()
            If Reloj Is Nothing Then Exit Sub
            Using Fin As New ManualResetEvent(False)
                If Reloj.Dispose(Fin) Then Fin.WaitOne()
            End Using
            Reloj = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            [Stop]()
        End Sub

        Private Function Leer() As Dictionary(Of String, String())
            Dim Filas As New Dictionary(Of String, String())
            Dim Columnas = String.Join(",", Propiedades.Select(Function(p) "[" & p.Name & "]"))
            Using cn As New SqlConnection(Cadena)
                Using cm As New SqlCommand("SELECT " & Columnas & " FROM [" & Tabla & "]", cn)
                    cn.Open()
                    Using dr = cm.ExecuteReader()
                        While dr.Read()
                            Dim Valores(dr.FieldCount - 1) As String
                            For i = 0 To dr.FieldCount - 1
                                Valores(i) = If(dr.IsDBNull(i), Nothing, Convert.ToString(dr.GetValue(i), Globalization.CultureInfo.InvariantCulture))
                            Next
                            Filas(Valores(0)) = Valores
                        End While
                    End Using
                End Using
            End Using
            Return Filas
        End Function

        Private Sub Revisar(estado As Object)
            If Interlocked.Exchange(Ocupado, 1) = 1 Then Exit Sub
            Try
                Dim Actual = Leer()
                For Each k In Actual.Keys
                    If Not Anterior.ContainsKey(k) Then
                        Avisar(TableDependency.Enums.ChangeType.Insert, Actual(k))
                    ElseIf Not Actual(k).SequenceEqual(Anterior(k)) Then
                        Avisar(TableDependency.Enums.ChangeType.Update, Actual(k))
                    End If
                Next
                For Each k In Anterior.Keys.Where(Function(x) Not Actual.ContainsKey(x)).ToList()
                    Avisar(TableDependency.Enums.ChangeType.Delete, Anterior(k))
                Next
                Anterior = Actual
            Catch ex As Exception
                ' As the library does, the watch ends with its first error.
                Reloj?.Change(Timeout.Infinite, Timeout.Infinite)
                RaiseEvent OnError(Me, New ErrorEventArgs With {.Error = ex})
            Finally
                Ocupado = 0
            End Try
        End Sub

        Private Sub Avisar(Tipo As TableDependency.Enums.ChangeType, Valores As String())
            Dim Entidad As New T
            For i = 0 To Propiedades.Length - 1
                If Valores(i) Is Nothing Then Continue For
                Dim Destino = If(Nullable.GetUnderlyingType(Propiedades(i).PropertyType), Propiedades(i).PropertyType)
                Propiedades(i).SetValue(Entidad, Convert.ChangeType(Valores(i), Destino, Globalization.CultureInfo.InvariantCulture))
            Next
            RaiseEvent OnChanged(Me, New RecordChangedEventArgs(Of T) With {.ChangeType = Tipo, .Entity = Entidad})
        End Sub
    End Class
End Namespace
