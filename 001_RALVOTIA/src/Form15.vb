''' <summary>
''' The monitor of a cash station (EsCaja other than 0): Form10 listing only the documents of this
''' station (Conex.Estacion).
''' </summary>
Public Class Form15

    Protected Overrides ReadOnly Property EstacionLista As String
        Get
            Return Estacion
        End Get
    End Property
End Class
