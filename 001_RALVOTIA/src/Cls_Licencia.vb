''' <summary>
''' Plain data holders for the same license record: DatosLicen uses English property names, and
''' ConsultaApiSaint uses Spanish ones that match it one to one in the same order, plus an extra
''' leading Datos string.
''' </summary>
Class DatosLicen
    Public Property Status As String
    Public Property Message As String
    Public Property LegalId As String
    Public Property LegalName As String
    Public Property LegalAddress As String
    Public Property LegalPhone As String
    Public Property LegalEmail As String
    Public Property LicenseCountry As String
    ''' <summary>
    ''' A Date rather than a string, so whatever fills it must supply a valid date.
    ''' </summary>
    Public Property LicenseExpire As Date
    'Esta propiedad dice si es Trial o Active
    Public Property LicenseStatus As String

End Class
Class ConsultaApiSaint
    Public Property Datos As String
    Public Property StatusConsulta As String
    Public Property Mensaje As String
    Public Property IdFiscal As String
    Public Property Descrip As String
    Public Property Direc As String
    Public Property Telef As String
    Public Property Email As String
    Public Property CodPais As String
    Public Property FechaExp As Date
    'Esta propiedad dice si es Trial o Active
    Public Property StatusLic As String

End Class
