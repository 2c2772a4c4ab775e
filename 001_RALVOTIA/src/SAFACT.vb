''' <summary>
''' Plain row type with one settable property per column and no behavior; the consolidated module's
''' Dep1 watcher uses it as its row type.
''' </summary>
Class SAFACT
    Public Property NroUnico As Int32
    Public Property NumeroD As String
    Public Property Descrip As String
    Public Property CodEsta As String
    Public Property CodSucu As String
    Public Property StatusNCF As String
    Public Property CodSegNCF As String
    Public Property CodigoNCF As String
    Public Property TipoFac As String
    Public Property CodClie As String
    Public Property FechaFNCF As DateTime
    Public Property FechaE As DateTime
End Class
