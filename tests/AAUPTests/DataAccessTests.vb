Imports AAUP_DataAccess

Public Class DataAccessTests

    <Fact>
    Public Sub NetworkStatusReturnsTheServicesOfTheStandIn()
        Dim status As DataView = New DAMain().NetworkStatus()
        Assert.Equal(3, status.Count)
        Assert.Equal("Stats", status(2)("name"))
        Assert.Equal("offline", status(2)("status"))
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
        Assert.Equal(New FileInfo(StandIn.DataPath("files/downloads/patch_2.8.5.txt")).Length.ToString(), downloads(0)("size"))
        Assert.EndsWith("/files/downloads/patch_2.8.5.txt", downloads(0).Row(4).ToString())
    End Sub

    <Fact>
    Public Sub ServerListDropsDownAndTimedOutServers()
        Dim servers As DataSet = New AAUP_DataAccess.DAMain().GetServers("2.8.5")
        Assert.Equal(1, servers.Tables("server").Rows.Count)
        Assert.Equal("Bridge 24/7", servers.Tables("server").Rows(0)("name"))
    End Sub

    <Fact>
    Public Sub ServerQueriesGivePlayersAndSettings()
        Dim main As New AAUP_DataAccess.DAMain()
        Assert.Equal("Pvt.Jones", main.QueryGameServerPlayerData("127.0.0.1:1716")(1)("name"))
        Assert.Equal("Bridge", main.QueryGameServerServerData("127.0.0.1:1716")(0)("value"))
    End Sub

    <Fact>
    Public Sub LoginChecksThePassword()
        Dim main As New AAUP_DataAccess.DAMain()
        Assert.Equal(7, main.Login("tester", "secret"))
        Assert.Equal(0, main.Login("tester", "wrong"))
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
        Assert.EndsWith("/files/updates/1/x64/1.1.7z", New Deployment.Updates().GetUpdateInfo(1, 64)(0)("link").ToString())
    End Sub

End Class
