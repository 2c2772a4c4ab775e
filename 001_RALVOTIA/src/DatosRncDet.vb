''' <summary>
''' Carries one RNC lookup result as string properties; ApiDGII shares a single instance,
''' API_RNC_DET, that each lookup refills. Several, such as Business_name and State, are never set
''' by the local file lookup.
''' </summary>
Class DatosRncDet
    Public Property RNC As String
    Public Property NOMBRE_SOCIAL As String
    Public Property NOMBRE_COMERCIAL As String
    Public Property ACT_ECONOMICA As String
    Public Property FECHA_REG As String
    Public Property ESTADO As String
    Public Property TIPO_PAGO As String
    Public Property CANT_DISP As String
    Public Property CANT_ASIG As String
    Public Property RESP_ASIG As String
    Public Property TIPO_CONS As String
    Public Property STATUS As String
    Public Property Business_name As String
    Public Property State As String
End Class
