Option Strict On
Option Explicit On


Namespace My

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "15.9.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)
        Private Shared addedHandler As Boolean

        Private Shared addedHandlerLockObject As New Object

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Private Shared Sub AutoSaveSettings(sender As Global.System.Object, e As Global.System.EventArgs)
            If My.Application.SaveMySettingsOnExit Then
                My.Settings.Save()
            End If
        End Sub

        Public Shared ReadOnly Property [Default]() As MySettings
            Get

                If Not addedHandler Then
                    SyncLock addedHandlerLockObject
                        If Not addedHandler Then
                            AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                            addedHandler = True
                        End If
                    End SyncLock
                End If
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property ConxSQL() As String
            Get
                Return CType(Me("ConxSQL"), String)
            End Get
            Set(value As String)
                Me("ConxSQL") = value
            End Set
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("XXXXX-XXXXX-XXXXX-XXXXX-XXXXX")> _
        Public ReadOnly Property Serial() As String
            Get
                Return CType(Me("Serial"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("2027-02-15")> _
        Public ReadOnly Property FechaVenc() As Date
            Get
                Return CType(Me("FechaVenc"), Date)
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property LicenSaintClient() As String
            Get
                Return CType(Me("LicenSaintClient"), String)
            End Get
            Set(value As String)
                Me("LicenSaintClient") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property EmpAct() As String
            Get
                Return CType(Me("EmpAct"), String)
            End Get
            Set(value As String)
                Me("EmpAct") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property PaisAct() As String
            Get
                Return CType(Me("PaisAct"), String)
            End Get
            Set(value As String)
                Me("PaisAct") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property VerSaint() As String
            Get
                Return CType(Me("VerSaint"), String)
            End Get
            Set(value As String)
                Me("VerSaint") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property CodSucu() As String
            Get
                Return CType(Me("CodSucu"), String)
            End Get
            Set(value As String)
                Me("CodSucu") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property CodUsua() As String
            Get
                Return CType(Me("CodUsua"), String)
            End Get
            Set(value As String)
                Me("CodUsua") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property TlfUsua() As String
            Get
                Return CType(Me("TlfUsua"), String)
            End Get
            Set(value As String)
                Me("TlfUsua") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property DesCargo() As String
            Get
                Return CType(Me("DesCargo"), String)
            End Get
            Set(value As String)
                Me("DesCargo") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property DesEmail() As String
            Get
                Return CType(Me("DesEmail"), String)
            End Get
            Set(value As String)
                Me("DesEmail") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property CodNivl() As String
            Get
                Return CType(Me("CodNivl"), String)
            End Get
            Set(value As String)
                Me("CodNivl") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property CodEsta() As String
            Get
                Return CType(Me("CodEsta"), String)
            End Get
            Set(value As String)
                Me("CodEsta") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property DesUsua() As String
            Get
                Return CType(Me("DesUsua"), String)
            End Get
            Set(value As String)
                Me("DesUsua") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property DesNivl() As String
            Get
                Return CType(Me("DesNivl"), String)
            End Get
            Set(value As String)
                Me("DesNivl") = value
            End Set
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl), Global.System.Configuration.DefaultSettingValueAttribute("https://emision.thefactoryhka.com.do/api/Autenticacion")> _
        Public ReadOnly Property ApiMELNEREX_Autenticacion() As String
            Get
                Return CType(Me("ApiMELNEREX_Autenticacion"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl), Global.System.Configuration.DefaultSettingValueAttribute("https://emision.thefactoryhka.com.do/api/Enviar")> _
        Public ReadOnly Property ApiMELNEREX_Enviar() As String
            Get
                Return CType(Me("ApiMELNEREX_Enviar"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl), Global.System.Configuration.DefaultSettingValueAttribute("https://emision.thefactoryhka.com.do/api/EstatusDocumento")> _
        Public ReadOnly Property ApiMELNEREX_Estatus() As String
            Get
                Return CType(Me("ApiMELNEREX_Estatus"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl), Global.System.Configuration.DefaultSettingValueAttribute("https://emision.thefactoryhka.com.do/api/ConsultaRNC")> _
        Public ReadOnly Property ApiMELNEREX_ConsultaRNC() As String
            Get
                Return CType(Me("ApiMELNEREX_ConsultaRNC"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl), Global.System.Configuration.DefaultSettingValueAttribute("https://emision.thefactoryhka.com.do/api/Anulacion")> _
        Public ReadOnly Property ApiMELNEREX_Anular() As String
            Get
                Return CType(Me("ApiMELNEREX_Anular"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl), Global.System.Configuration.DefaultSettingValueAttribute("https://factura.thefactoryhka.com.do")> _
        Public ReadOnly Property ApiMELNEREX_Web_TuFactura() As String
            Get
                Return CType(Me("ApiMELNEREX_Web_TuFactura"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl), Global.System.Configuration.DefaultSettingValueAttribute("https://demoemision.thefactoryhka.com.do/api/Autenticacion")> _
        Public ReadOnly Property ApiMELNEREX_Demo_Autenticacion() As String
            Get
                Return CType(Me("ApiMELNEREX_Demo_Autenticacion"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl), Global.System.Configuration.DefaultSettingValueAttribute("https://demoemision.thefactoryhka.com.do/api/Enviar")> _
        Public ReadOnly Property ApiMELNEREX_Demo_Enviar() As String
            Get
                Return CType(Me("ApiMELNEREX_Demo_Enviar"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl), Global.System.Configuration.DefaultSettingValueAttribute("https://demoemision.thefactoryhka.com.do/api/EstatusDocumento")> _
        Public ReadOnly Property ApiMELNEREX_Demo_Estatus() As String
            Get
                Return CType(Me("ApiMELNEREX_Demo_Estatus"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl), Global.System.Configuration.DefaultSettingValueAttribute("https://demoemision.thefactoryhka.com.do/api/ConsultaRNC")> _
        Public ReadOnly Property ApiMELNEREX_Demo_ConsultaRNC() As String
            Get
                Return CType(Me("ApiMELNEREX_Demo_ConsultaRNC"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl), Global.System.Configuration.DefaultSettingValueAttribute("https://demoemision.thefactoryhka.com.do/api/Anulacion")> _
        Public ReadOnly Property ApiMELNEREX_Demo_Anular() As String
            Get
                Return CType(Me("ApiMELNEREX_Demo_Anular"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl), Global.System.Configuration.DefaultSettingValueAttribute("https://demofactura.thefactoryhka.com.do")> _
        Public ReadOnly Property ApiMELNEREX_Demo_Web_TuFactura() As String
            Get
                Return CType(Me("ApiMELNEREX_Demo_Web_TuFactura"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl), Global.System.Configuration.DefaultSettingValueAttribute("https://dgii.gov.do/app/WebApps/Consultas/RNC/DGII_RNC.zip")> _
        Public ReadOnly Property ApiDGII_DescargaRNC() As String
            Get
                Return CType(Me("ApiDGII_DescargaRNC"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl), Global.System.Configuration.DefaultSettingValueAttribute("https://graph.facebook.com/v21.0/")> _
        Public ReadOnly Property ApiWhatsApp() As String
            Get
                Return CType(Me("ApiWhatsApp"), String)
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")> _
        Public Property EsCaja() As Integer
            Get
                Return CType(Me("EsCaja"), Integer)
            End Get
            Set(value As Integer)
                Me("EsCaja") = value
            End Set
        End Property
    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
        Friend ReadOnly Property Settings() As Global.RALVOTIA.My.MySettings
            Get
                Return Global.RALVOTIA.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
