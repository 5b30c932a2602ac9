' Runs the data-access and business-logic classes against the service and file data kept under the
' stubs folder, checking the rows, columns and XML they hand back. The proxy test shares two
' pieces of process and user state with the code under test: the library's settings object,
' reached by reflection, and the current user's registry key. It rewrites both, then restores them
' in its Finally block. A loopback TCP listener plays the proxy and records each request's first
' line. The XML test feeds server lists through ReformatXmlDocument to show which servers survive
' and how rules are reshaped.
Imports System.Security.Cryptography
Imports Microsoft.Win32
Imports AAUP_DataAccess

Public Class DataAccessTests

    <Fact>
    Public Sub NetworkStatusReturnsTheServicesOfTheStandIn()
        ' Rows are reached by position and then by column name, so the third row is the one
        ' checked here.
        Dim status As DataView = New DAMain().NetworkStatus()
        Assert.Equal(3, status.Count)
        Assert.Equal("Stats", status(2)("name"))
        Assert.Equal("offline", status(2)("status"))
    End Sub

    <Fact>
    Public Sub ProxySavedByTheOptionsCarriesTheServiceCalls()
        ' Port 0 lets the system pick a free port, which is read back from LocalEndpoint when the
        ' proxy port is saved.
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        ' Accepts exactly two connections, one per service call, and keeps only each request's
        ' first line. The client is closed without a reply, so each call ends in an error.
        Dim requestLines = Threading.Tasks.Task.Run(Function()
                                                        Dim lines As New Collections.Generic.List(Of String)
                                                        For i As Integer = 1 To 2
                                                            Using client = listener.AcceptTcpClient()
                                                                lines.Add(New StreamReader(client.GetStream()).ReadLine())
                                                            End Using
                                                        Next
                                                        Return lines
                                                    End Function)
        ' Loopback is never proxied, so both services are named by a host only the proxy sees.
        Dim settings = CType(GetType(DAMain).Assembly.GetType("AAUP_DataAccess.My.MySettings").GetProperty("Default").GetValue(Nothing), Configuration.ApplicationSettingsBase)
        ' Settings keys holding the two service URLs.
        Dim names As String() = {"AAUP_DataAccess_eu_k2_solutions_beta_AAUP_WebService", "AAUP_DataAccess_PrivateService_AAUP_PrivateWebService"}
        ' Current values are kept so the Finally block can put them back.
        Dim urls As Object() = {settings(names(0)), settings(names(1))}
        ' The .test domain is reserved and never resolves, so these requests can only succeed in
        ' reaching the listener through the proxy.
        settings(names(0)) = "http://services.test/main"
        settings(names(1)) = "http://services.test/private"
        ' Saved as wOptions.btnSave_Click saves it.
        Const appKey As String = "SOFTWARE\CALRELIO-Solutions\America's Army Utility Package"
        Dim network As RegistryKey = Registry.CurrentUser.CreateSubKey(appKey & "\Network")
        Try
            ' The same bytes are stored as the app's entropy and used to protect the password, so
            ' unprotecting with the stored entropy must give back "proxypass".
            Dim entropy As Byte() = {1, 2, 3, 4}
            Registry.CurrentUser.CreateSubKey(appKey).SetValue("entropy", entropy)
            network.SetValue("useProxy", True)
            network.SetValue("proxyHost", "127.0.0.1")
            ' The port is stored as a string, not a DWORD.
            network.SetValue("proxyPort", CType(listener.LocalEndpoint, Net.IPEndPoint).Port.ToString())
            network.SetValue("proxyUsername", "proxyuser")
            ' DPAPI with CurrentUser scope, so only this user can unprotect the value.
            network.SetValue("proxyPassword", ProtectedData.Protect(Text.Encoding.ASCII.GetBytes("proxypass"), entropy, DataProtectionScope.CurrentUser))
            Dim main As New DAMain()
            ' No response comes back from the listener, so the call surfaces as a WebException
            ' rather than a result.
            Assert.Throws(Of Net.WebException)(Function() main.NetworkStatus())
            Assert.Throws(Of Net.WebException)(Function() main.GetDownloads())
            ' Result blocks until both connections were read. A proxied request names the absolute
            ' URL, and the order matches the order of the calls.
            Assert.Equal({"POST http://services.test/main HTTP/1.1", "POST http://services.test/private HTTP/1.1"}, requestLines.Result)
            ' Shows that the stored username and decrypted password reach the proxy's credentials
            ' for Basic authentication.
            Assert.Equal("proxypass", New DAProxy().Proxy().Credentials.GetCredential(New Uri("http://services.test/"), "Basic").Password)
        Finally
            settings(names(0)) = urls(0)
            settings(names(1)) = urls(1)
            ' Only the Network subtree is removed, so the entropy value stays under the app key.
            Registry.CurrentUser.DeleteSubKeyTree(appKey & "\Network")
            listener.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub ServerListRulesDropDownTimedOutAndIncompleteServersAndNameEachRule()
        ' Of the three servers, one is down and one has region "timeout", so only "b". Its rule
        ' elements are renamed after their name attribute, which is why no rule element remains.
        Dim servers As System.Xml.XmlDocument = New DAFormatData().ReformatXmlDocument(
            "<servers><server status=""DOWN""><name>a</name></server>" &
            "<server status=""up""><name>b</name><rules><rule name=""maxplayers"">24</rule></rules></server>" &
            "<server status=""up"" region=""timeout""><name>c</name></server></servers>")
        Assert.Equal("b", servers.SelectSingleNode("/servers/server/name").InnerText)
        Assert.Equal(1, servers.SelectNodes("/servers/server").Count)
        Assert.Equal("24", servers.SelectSingleNode("/servers/server/rules/maxplayers").InnerText)
        Assert.Null(servers.SelectSingleNode("//rule"))
        ' A name of only whitespace counts as incomplete, so the server is dropped.
        Dim blank As System.Xml.XmlDocument = New DAFormatData().ReformatXmlDocument("<servers><server status=""up""><name> </name></server></servers>")
        Assert.Null(blank.SelectSingleNode("//server"))
        ' The dropped servers come first here, which shows that filtering carries on past them to
        ' keep "e".
        Dim later As System.Xml.XmlDocument = New DAFormatData().ReformatXmlDocument(
            "<servers><server status=""up""><name/><host/></server><server status=""down"" region=""eu""><name>d</name></server>" &
            "<server status=""up""><name>e</name></server></servers>")
        Assert.Equal("e", later.SelectSingleNode("/servers/server/name").InnerText)
        Assert.Equal(1, later.SelectNodes("/servers/server").Count)
    End Sub

End Class

Public Class ServiceJobTests

    <Fact>
    Public Sub GameNewsPageHoldsTheFeedItems()
        Dim html As String = New AAUP_BusinessLogic.BLNews("#666666").GetAANews()
        Assert.Contains("Version 2.8.5 released", html)
        Assert.Contains("Server maintenance", html)
    End Sub

    <Fact>
    Public Sub DownloadListGivesSizeInBytesAndUrlInColumnFour()
        Dim downloads As DataView = New AAUP_BusinessLogic.BLDownloads().UpdateDownloads()
        Assert.Equal("Patch 2.8.4.0 to 2.8.5", downloads(0)("name"))
        ' The size column holds the file's length in bytes as a string.
        Assert.Equal(New FileInfo(StandIn.DataPath("files/downloads/patch_2.8.5.txt")).Length.ToString(), downloads(0)("size"))
        ' Column index four holds the download URL.
        Assert.EndsWith("/files/downloads/patch_2.8.5.txt", downloads(0).Row(4).ToString())
    End Sub

    <Fact>
    Public Sub ServerListDropsDownAndTimedOutServers()
        Dim servers As DataSet = New AAUP_DataAccess.DAMain().GetServers("2.8.5")
        ' Down and timed-out servers are absent from the table.
        Assert.Equal(1, servers.Tables("server").Rows.Count)
        Assert.Equal("Bridge 24/7", servers.Tables("server").Rows(0)("name"))
        Assert.Equal("Assault", servers.Tables("rules").Rows(0)("gametype"))
    End Sub

    <Fact>
    Public Sub ServerQueriesGivePlayersAndSettings()
        Dim main As New AAUP_DataAccess.DAMain()
        ' Index 1 is the second player row.
        Assert.Equal("Pvt.Jones", main.QueryGameServerPlayerData("127.0.0.1:1716")(1)("name"))
        Assert.Equal("Bridge", main.QueryGameServerServerData("127.0.0.1:1716")(0)("value"))
    End Sub

    <Fact>
    Public Sub AccountCallsLogInGiveEntropyAndRecordExceptions()
        Dim main As New AAUP_DataAccess.DAMain()
        ' A correct password gives 7 and a wrong one gives 0.
        Assert.Equal(7, main.Login("tester", "secret"))
        Assert.Equal(0, main.Login("tester", "wrong"))
        ' Only the Mono runtime defines this type.
        If Type.GetType("Mono.Runtime") Is Nothing Then
            Assert.Equal(16, main.GetEntropy("tester").Length)
        Else
            ' Mono has no ProtectedMemory; the service's reply has been read when it throws.
            Assert.Throws(Of PlatformNotSupportedException)(Function() main.GetEntropy("tester"))
        End If
        ' A fresh GUID makes the record unique to this run, so earlier log lines cannot satisfy
        ' the check.
        Dim subject As String = Guid.NewGuid().ToString()
        main.SubmitException(7, subject, "stack trace")
        ' Records are tab-separated, led by their kind.
        Assert.Contains("exception" & vbTab & "7" & vbTab & subject & vbTab & "stack trace", IO.File.ReadAllText(StandIn.StubsPath("records.log")))
    End Sub

    <Fact>
    Public Sub UtilityNewsPageHoldsTheServicesNews()
        Dim html As String = New AAUP_BusinessLogic.BLNews("#666666").GetAAUPNews()
        Assert.Contains("Utility update available", html)
        Assert.Contains("Exclude your settings files before you repair an install.", html)
    End Sub

    <Fact>
    Public Sub VersionChecksUseTheStandInVersions()
        Dim main As New AAUP_BusinessLogic.BLMain()
        Assert.Equal("2.8.5", main.GetLatestVersion())
        Assert.Equal(2, main.GetSupportedGameVersions().Count)
        Assert.Equal("2.8.4.0", main.GetSupportedGameVersions()(0)("gameVersions"))
    End Sub

    <Fact>
    Public Sub SelfUpdateNamesTheSetupOfTheArchitecture()
        ' A second argument of 64 puts the x64 folder into the link.
        Assert.EndsWith("/files/updates/1/x64/1.1.7z", New Deployment.Updates().GetUpdateInfo(1, 64)(0)("link").ToString())
    End Sub

End Class
