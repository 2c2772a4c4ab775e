Option Strict On
Option Explicit On

Namespace My

    <Global.System.Configuration.SettingsProviderAttribute(GetType(Global.System.Configuration.LocalFileSettingsProvider))> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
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
    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.Service_RALVOTIA.My.MySettings
            Get
                Return Global.Service_RALVOTIA.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
