' Stand-in for the SqlTableDependency library (not served): the type that SAINT_CONSOLIDADO's
' Dep1/Dep2 declare, in the namespaces the project imports.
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
    Public Class SqlTableDependency(Of T As {Class, New})
    End Class
End Namespace
