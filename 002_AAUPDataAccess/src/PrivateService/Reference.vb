' SOAP client for the private service; each method sends an RPC-encoded request under the
' operation's own name and blocks until the reply arrives. A SOAP fault from the service surfaces
' as a SoapException thrown from Invoke. Functions hand back the first element of the reply as a
' String or Integer, which callers such as DAMain turn into data. Subs wait for the reply but
' return nothing.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace PrivateService
    
    ''' <summary>
    ''' SOAP client for the private web service (accounts, news, downloads and game files). Its address comes from the setting AAUP_DataAccess_PrivateService_AAUP_PrivateWebService.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="AAUP_PrivateWebServiceBinding", [Namespace]:="http://services.gamedata.example/AAUP_PrivateWebService")>  _
    Public Class AAUP_PrivateWebService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        Public Sub New()
            MyBase.New
            ' Taken from the settings at construction; the Url property can still be changed on
            ' the instance before a call.
            Me.Url = Global.AAUP_DataAccess.My.MySettings.Default.AAUP_DataAccess_PrivateService_AAUP_PrivateWebService
        End Sub
        
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://services.gamedata.example/AAUP_PrivateWebService/index.php/Login", RequestNamespace:="http://services.gamedata.example/AAUP_PrivateWebService", ResponseNamespace:="http://services.gamedata.example/AAUP_PrivateWebService")>  _
        Public Function Login(ByVal username As String, ByVal password As String) As <System.Xml.Serialization.SoapElementAttribute("return")> Integer
            ' Sends both strings as given and returns the reply converted to Integer.
            Dim results() As Object = Me.Invoke("Login", New Object() {username, password})
            Return CType(results(0),Integer)
        End Function
        
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://services.gamedata.example/AAUP_PrivateWebService/index.php/RetrieveEntropy", RequestNamespace:="http://services.gamedata.example/AAUP_PrivateWebService", ResponseNamespace:="http://services.gamedata.example/AAUP_PrivateWebService")>  _
        Public Function RetrieveEntropy(ByVal username As String) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' Only the username is sent; the reply comes back as a string.
            Dim results() As Object = Me.Invoke("RetrieveEntropy", New Object() {username})
            Return CType(results(0),String)
        End Function
        
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://services.gamedata.example/AAUP_PrivateWebService/index.php/SubmitException", RequestNamespace:="http://services.gamedata.example/AAUP_PrivateWebService", ResponseNamespace:="http://services.gamedata.example/AAUP_PrivateWebService")>  _
        Public Sub SubmitException(ByVal userID As Integer, ByVal subject As String, ByVal exception As String)
            ' Waits for the service to answer even though nothing is returned.
            Me.Invoke("SubmitException", New Object() {userID, subject, exception})
        End Sub
        
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://services.gamedata.example/AAUP_PrivateWebService/index.php/GetNews", RequestNamespace:="http://services.gamedata.example/AAUP_PrivateWebService", ResponseNamespace:="http://services.gamedata.example/AAUP_PrivateWebService")>  _
        Public Function GetNews() As <System.Xml.Serialization.SoapElementAttribute("return")> String
            Dim results() As Object = Me.Invoke("GetNews", New Object() {})
            ' Takes no arguments; the returned string is left to the caller to parse.
            Return CType(results(0),String)
        End Function
        
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://services.gamedata.example/AAUP_PrivateWebService/index.php/GetDownloads", RequestNamespace:="http://services.gamedata.example/AAUP_PrivateWebService", ResponseNamespace:="http://services.gamedata.example/AAUP_PrivateWebService")>  _
        Public Function GetDownloads() As <System.Xml.Serialization.SoapElementAttribute("return")> String
            Dim results() As Object = Me.Invoke("GetDownloads", New Object() {})
            ' Takes no arguments; the returned string is what BLDownloads' list is built from.
            Return CType(results(0),String)
        End Function
        
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://services.gamedata.example/AAUP_PrivateWebService/index.php/GetGameFiles", RequestNamespace:="http://services.gamedata.example/AAUP_PrivateWebService", ResponseNamespace:="http://services.gamedata.example/AAUP_PrivateWebService")>  _
        Public Function GetGameFiles(ByVal version As String) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' The version string selects the file list; the repair test expects a version the
            ' service does not know to end in RepairError.
            Dim results() As Object = Me.Invoke("GetGameFiles", New Object() {version})
            Return CType(results(0),String)
        End Function
        
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://services.gamedata.example/AAUP_PrivateWebService/index.php/SubmitDownload", RequestNamespace:="http://services.gamedata.example/AAUP_PrivateWebService", ResponseNamespace:="http://services.gamedata.example/AAUP_PrivateWebService")>  _
        Public Sub SubmitDownload(ByVal hash As String, ByVal size As Long, ByVal version As String)
            ' The repair test expects the service to record the file's MD5, its byte size and the
            ' version for each downloaded file.
            Me.Invoke("SubmitDownload", New Object() {hash, size, version})
        End Sub
    End Class
End Namespace
