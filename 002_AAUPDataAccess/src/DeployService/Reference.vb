' SOAP client with one RPC-encoded call, GetUpdateInfo. Deployment.Updates sets its proxy and user
' agent and then shapes the returned string into a DataSet. Each call is a blocking HTTP request
' on the calling thread.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace DeployService
    
    ''' <summary>
    ''' SOAP client for the deploy service that names the latest setup of the utility. Its address comes from the setting AAUP_DataAccess_DeployService_DeployClient_WebService.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="DeployClient_WebServiceBinding", [Namespace]:="http://services.gamedata.example/DeployClient_WebService")>  _
    Public Class DeployClient_WebService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        Public Sub New()
            MyBase.New
            ' Read once per instance; changing the setting later does not affect an instance
            ' already built.
            Me.Url = Global.AAUP_DataAccess.My.MySettings.Default.AAUP_DataAccess_DeployService_DeployClient_WebService
        End Sub
        
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://services.gamedata.example/DeployClient_WebService/index.php/GetUpdateInfo", RequestNamespace:="http://services.gamedata.example/DeployClient_WebService", ResponseNamespace:="http://services.gamedata.example/DeployClient_WebService")>  _
        Public Function GetUpdateInfo(ByVal applicationID As Integer, ByVal architecture As Integer) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' The operation name and the order of the argument array must match the service's
            ' contract.
            Dim results() As Object = Me.Invoke("GetUpdateInfo", New Object() {applicationID, architecture})
            ' The service's single return element arrives as the first item of the results array.
            Return CType(results(0),String)
        End Function
    End Class
End Namespace
