' Provides a WCF client for the license service contract IService. Each constructor hands its
' endpoint configuration name, address or binding straight to ClientBase. Each method forwards its
' arguments to the channel that ClientBase opens and returns the service's reply unchanged.
' DebuggerStepThrough makes the debugger step over these members.
Namespace ServicioSaint
    <System.Diagnostics.DebuggerStepThrough(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")> _
    Public Class ServiceClient
        Inherits System.ServiceModel.ClientBase(Of RALVOTIA.ServicioSaint.IService)
        Implements RALVOTIA.ServicioSaint.IService

        Public Sub New()
            MyBase.New
        End Sub

        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub

        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub

        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub

        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub

        ''' <summary>
        ''' Blocks until the service replies; faults and communication failures surface as
        ''' exceptions from the channel.
        ''' </summary>
        Public Function GetLicenseBySerial(ByVal serial As String, ByVal apikey As String) As String Implements RALVOTIA.ServicioSaint.IService.GetLicenseBySerial
            Return MyBase.Channel.GetLicenseBySerial(serial, apikey)
        End Function

        ''' <summary>
        ''' Returns the channel's Task without awaiting it, so the caller observes completion and
        ''' any error.
        ''' </summary>
        Public Function GetLicenseBySerialAsync(ByVal serial As String, ByVal apikey As String) As System.Threading.Tasks.Task(Of String) Implements RALVOTIA.ServicioSaint.IService.GetLicenseBySerialAsync
            Return MyBase.Channel.GetLicenseBySerialAsync(serial, apikey)
        End Function
    End Class
End Namespace
