''' <summary>
''' Plain property bag with no logic: text fields for status, message, identifiers and license
''' values, four Date fields and four Int32 fields. Nothing here validates or converts values, so
''' consumers must check them.
''' </summary>
Class DatosProducBT
    Public Property Estatus As String
    Public Property Mensaje As String
    Public Property ID_Client As String
    Public Property ID_Canal As String
    Public Property Producto As String
    Public Property SeriProd As String
    Public Property LicenSaint As String
    Public Property KeySaint As String
    Public Property BaseDatos As String
    Public Property MesCurso As String
    Public Property Estacion As String
    Public Property Consultor As String
    Public Property FechaInst As Date
    Public Property FechaIni As Date
    Public Property FechaFin As Date
    Public Property UltValidac As Date
    Public Property DiasLic As Int32
    Public Property TipoLic As Int32
    Public Property VersProd As Int32
    Public Property ValApiSaint As Int32
End Class
