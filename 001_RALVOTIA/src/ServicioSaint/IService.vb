' WCF service contract for a generated client proxy: one operation sends a serial and an API key
' and gets a string back.
Option Strict On
Option Explicit On


Namespace ServicioSaint
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="ServicioSaint.IService")>  _
    Public Interface IService
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService/GetLicenseBySerial", ReplyAction:="http://tempuri.org/IService/GetLicenseBySerialResponse")>  _
        Function GetLicenseBySerial(ByVal serial As String, ByVal apikey As String) As String
        
        ''' <summary>
        ''' Same Action and ReplyAction as above, so WCF maps both to one operation; the Task
        ''' completes with that reply string.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService/GetLicenseBySerial", ReplyAction:="http://tempuri.org/IService/GetLicenseBySerialResponse")>  _
        Function GetLicenseBySerialAsync(ByVal serial As String, ByVal apikey As String) As System.Threading.Tasks.Task(Of String)
    End Interface
    
End Namespace
