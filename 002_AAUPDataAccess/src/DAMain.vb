' Wraps a main and a private web service client and turns their XML string replies into DataViews
' or DataSets. The constructor must run first: it sets the process-wide certificate policy, gives
' both clients one user agent and a proxy, and gives only the private client credentials. Most
' methods fetch a string, load it into a new DataSet through DAFormatData.FillDataSet and wrap one
' inferred table, chosen by index, in a DataView.
Imports System.Net
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Text

Public Class DAMain

    Dim web As New AAUP_DataAccess.MainWebService.AAUP_MainWebService
    Dim _privateWebService As New AAUP_DataAccess.PrivateService.AAUP_PrivateWebService
    Dim credentials As Net.NetworkCredential

    ''' <summary>
    ''' Setting ServicePointManager.CertificatePolicy affects every HTTPS request in the process,
    ''' not only these two clients.
    ''' </summary>
    Sub New()

        Dim proxy As New DAProxy

        ' Enable SSL certificate validation for webservices
        ServicePointManager.CertificatePolicy = New MyICertificatePolicy

        ' The string is the GUID of the runtime type of the executing Assembly object, so all
        ' three clients send the same value.
        web.UserAgent = [Assembly].GetExecutingAssembly().GetType().GUID.ToString
        _privateWebService.UserAgent = [Assembly].GetExecutingAssembly().GetType().GUID.ToString

        Dim webServiceAccess As New WebAccess.WebServiceAccess
        webServiceAccess.UserAgent = [Assembly].GetExecutingAssembly().GetType().GUID.ToString
        credentials = New Net.NetworkCredential(webServiceAccess.GetU, webServiceAccess.GetP)
        webServiceAccess = Nothing

        _privateWebService.Credentials = credentials
        ' Proxy() is called once per client, so each client gets its own WebProxy read afresh from
        ' the registry.
        web.Proxy = proxy.Proxy
        web.PreAuthenticate = True

        _privateWebService.Proxy = proxy.Proxy
        _privateWebService.PreAuthenticate = True

    End Sub


    Function Login(ByVal username As String, ByVal password As String) As Integer
        Return _privateWebService.Login(username, password)
    End Function

    ''' <summary>
    ''' ProtectedMemory.Protect encrypts the array in place and throws unless its length is a
    ''' multiple of 16 bytes; callers must use ProtectedMemory.Unprotect in this same process before
    ''' reading the bytes.
    ''' </summary>
    Function GetEntropy(ByVal username As String) As Byte()
        Dim entropy = System.Text.Encoding.UTF8.GetBytes(_privateWebService.RetrieveEntropy(username))
        ProtectedMemory.Protect(entropy, MemoryProtectionScope.SameProcess)
        Return entropy
    End Function

    Sub SubmitException(ByVal userID As Integer, ByVal subject As String, ByVal exception As String)
        _privateWebService.SubmitException(userID, subject, exception)
    End Sub

    ''' <summary>
    ''' Tables(0) is the first table ReadXml infers from the reply; if none is inferred the index
    ''' throws.
    ''' </summary>
    Public Function NetworkStatus() As DataView
        Dim data As String
        Dim ds As New DataSet
        Dim daf As New DAFormatData
        data = web.GetNetworkStatus
        daf.FillDataSet(data, ds)
        Dim dv As New DataView(ds.Tables(0))
        Return dv


    End Function

    Public Function GetLatestGameVersion() As DataView
        Dim data As String
        Dim ds As New DataSet
        Dim daf As New DAFormatData
        data = web.GetLatestGameVersion
        daf.FillDataSet(data, ds)
        Dim dv As New DataView(ds.Tables(0))
        Return dv
    End Function

    Public Function GetAAUPNews() As DataView
        Dim data As String
        Dim ds As New DataSet
        Dim daf As New DAFormatData
        data = _privateWebService.GetNews
        daf.FillDataSet(data, ds)
        Dim dv As New DataView(ds.Tables(0))
        Return dv
    End Function

    ''' <summary>
    ''' This view wraps Tables(3), so ReadXml must infer at least four tables from the reply.
    ''' </summary>
    Public Function GetAANews() As DataView
        Dim data As String
        Dim ds As New DataSet
        Dim daf As New DAFormatData
        data = web.GetAmericasArmyNews
        web.GetAmericasArmyNewsAsync()
        daf.FillDataSet(data, ds)
        Dim dv As New DataView(ds.Tables(3))
        Return dv
    End Function

    Public Function GetPunkBusterKicks() As DataView
        Dim data As String
        Dim ds As New DataSet
        Dim daf As New DAFormatData
        data = web.GetPunkBusterKicks
        daf.FillDataSet(data, ds)
        Dim dv As New DataView(ds.Tables(0))
        Return dv
    End Function

    Public Function GetDownloads() As DataView
        Dim data As String
        Dim ds As New DataSet
        Dim daf As New DAFormatData
        data = _privateWebService.GetDownloads
        daf.FillDataSet(data, ds)
        Dim dv As New DataView(ds.Tables(0))
        Return dv
    End Function

    Public Function GetGameFiles(ByVal version As String) As DataView
        Dim data As String
        Dim ds As New DataSet
        Dim daf As New DAFormatData
        data = _privateWebService.GetGameFiles(version)
        daf.FillDataSet(data, ds)
        Dim dv As New DataView(ds.Tables(0))
        Return dv
    End Function

    Sub SubmitDownload(ByVal hash As String, ByVal size As Long, ByVal version As String)
        _privateWebService.SubmitDownload(hash, size, version)
    End Sub

#Region "Data Methods"
    Public Function GetSupportedGameVersions() As DataView
        Dim data As String
        Dim ds As New DataSet
        Dim daf As New DAFormatData
        data = web.GetSupportedGameVersions
        daf.FillDataSet(data, ds)
        Dim dv As New DataView(ds.Tables(0))
        Return dv
    End Function
    ''' <summary>
    ''' ReformatXmlDocument first drops servers marked 'down' or 'timeout' or having an empty child
    ''' element and renames rules, and the whole DataSet is returned because the list spans several
    ''' tables.
    ''' </summary>
    Public Function GetServers(ByVal version As String) As DataSet
        Dim data As String
        Dim ds As New DataSet
        Dim daf As New DAFormatData
        data = web.GetBasicServerList(version)
        daf.FillDataSet(daf.ReformatXmlDocument(data), ds)
        Return ds
    End Function

#End Region

#Region "Query Methods"

    ''' <summary>
    ''' Both query methods read Tables(2), the third inferred table.
    ''' </summary>
    Function QueryGameServerPlayerData(ByVal hostname As String) As DataView
        Dim data As String
        Dim ds As New DataSet
        Dim daf As New DAFormatData
        data = web.QueryServerPlayerData(hostname)
        daf.FillDataSet(data, ds)
        Dim dv As New DataView(ds.Tables(2))
        Return dv
    End Function

    Function QueryGameServerServerData(ByVal hostname As String) As DataView
        Dim data As String
        Dim ds As New DataSet
        Dim daf As New DAFormatData
        data = web.QueryServerServerData(hostname)
        daf.FillDataSet(data, ds)
        Dim dv As New DataView(ds.Tables(2))
        Return dv
    End Function

#End Region

End Class
