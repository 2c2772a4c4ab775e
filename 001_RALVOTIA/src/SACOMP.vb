''' <summary>
''' Holds one record's values as plain get/set properties, each backed by a private field with the
''' same name plus a leading underscore. No property validates, converts or cross-checks what it
''' receives, so any string, including Nothing or an empty one, is stored as given. Callers may set
''' and read the properties in any order.
''' </summary>
Class SACOMP

    Public Property NroUnico() As Integer
        Get
            Return _NroUnico
        End Get
        Set(ByVal value As Integer)
            _NroUnico = value
        End Set
    End Property
    ''' <summary>
    ''' Starts at 0 until assigned, so a new instance looks the same as one explicitly set to 0.
    ''' </summary>
    Private _NroUnico As Integer


    Public Property NumeroD() As String
        Get
            Return _NumeroD
        End Get
        Set(ByVal value As String)
            _NumeroD = value
        End Set
    End Property
    ''' <summary>
    ''' String backing fields start as Nothing rather than an empty string, so calling string
    ''' methods on an unset property throws a null reference exception.
    ''' </summary>
    Private _NumeroD As String

    Public Property Descrip() As String
        Get
            Return _Descrip
        End Get
        Set(ByVal value As String)
            _Descrip = value
        End Set
    End Property
    Private _Descrip As String

    Public Property CodEsta() As String
        Get
            Return _CodEsta
        End Get
        Set(ByVal value As String)
            _CodEsta = value
        End Set
    End Property
    Private _CodEsta As String

    Public Property CodSucu() As String
        Get
            Return _CodSucu
        End Get
        Set(ByVal value As String)
            _CodSucu = value
        End Set
    End Property
    Private _CodSucu As String


    Public Property StatusNCF() As String
        Get
            Return _StatusNCF
        End Get
        Set(ByVal value As String)
            _StatusNCF = value
        End Set
    End Property
    Private _StatusNCF As String

    Public Property CodSegNCF() As String
        Get
            Return _CodSegNCF
        End Get
        Set(ByVal value As String)
            _CodSegNCF = value
        End Set
    End Property
    Private _CodSegNCF As String

    Public Property CodigoNCF() As String
        Get
            Return _CodigoNCF
        End Get
        Set(ByVal value As String)
            _CodigoNCF = value
        End Set
    End Property
    Private _CodigoNCF As String

    Public Property TipoCom() As String
        Get
            Return _TipoCom
        End Get
        Set(ByVal value As String)
            _TipoCom = value
        End Set
    End Property
    Private _TipoCom As String

    Public Property CodProv() As String
        Get
            Return _CodProv
        End Get
        Set(ByVal value As String)
            _CodProv = value
        End Set
    End Property
    Private _CodProv As String

    Public Property FechaFNCF() As Date
        Get
            Return _FechaFNCF
        End Get
        Set(ByVal value As Date)
            _FechaFNCF = value
        End Set
    End Property
    ''' <summary>
    ''' Date is a value type, so when unset this field holds Date's default minimum value rather
    ''' than Nothing, and checks for an unassigned date must compare against that default.
    ''' </summary>
    Private _FechaFNCF As Date

    Public Property FechaE() As Date
        Get
            Return _FechaE
        End Get
        Set(ByVal value As Date)
            _FechaE = value
        End Set
    End Property
    ''' <summary>
    ''' This field defaults the same way as FechaFNCF, and nothing enforces any ordering between the
    ''' two dates.
    ''' </summary>
    Private _FechaE As Date


End Class
