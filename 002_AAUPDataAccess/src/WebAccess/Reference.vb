' SOAP client with two operations that take no arguments and each return a string. The constructor
' takes the address from the settings, and every call blocks on an HTTP request.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace WebAccess
    
    ''' <summary>
    ''' SOAP client for the access service that hands out the private service credentials. Its address comes from the setting AAUP_DataAccess_WebAccess_Encryption_WebService.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="WebServiceAccessBinding", [Namespace]:="http://services.gamedata.example/WebServiceAccess")>  _
    Public Class WebServiceAccess
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        Public Sub New()
            MyBase.New
            ' Read once at construction; assigning Url afterwards redirects only this instance.
            Me.Url = Global.AAUP_DataAccess.My.MySettings.Default.AAUP_DataAccess_WebAccess_Encryption_WebService
        End Sub
        
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://services.gamedata.example/WebServiceAccess/index.php/GetU", RequestNamespace:="http://services.gamedata.example/WebServiceAccess", ResponseNamespace:="http://services.gamedata.example/WebServiceAccess")>  _
        Public Function GetU() As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' Sends GetU with an empty argument array and returns the first reply element as
            ' String.
            Dim results() As Object = Me.Invoke("GetU", New Object() {})
            Return CType(results(0),String)
        End Function
        
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://services.gamedata.example/WebServiceAccess/index.php/GetP", RequestNamespace:="http://services.gamedata.example/WebServiceAccess", ResponseNamespace:="http://services.gamedata.example/WebServiceAccess")>  _
        Public Function GetP() As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' Sends GetP with an empty argument array and returns the first reply element as
            ' String.
            Dim results() As Object = Me.Invoke("GetP", New Object() {})
            Return CType(results(0),String)
        End Function
    End Class
End Namespace
