' Drives the business logic against files and installs laid out through StandIn and against
' services reached over HTTP. The download tests check cancel, resume and failure events. The log
' test checks kick search and solution lookup. The system test checks the refresh worker's start
' and stop. The repair and update tests wait on events raised from other threads, and the launch
' test checks that the started programs left their marks in the install.
Imports System.Threading
Imports System.Collections
Imports AAUP_BusinessLogic
Imports ClassLibrary_WebFileDownloader

Public Class BusinessLogicTests

    <Fact>
    Public Sub DownloadIsCancelledAndResumesToTheSameBytes()
        Dim source As String = StandIn.DataPath("files/downloads/patch_2.8.5.txt")
        Dim target As String = Path.GetTempFileName()
        Dim file As New BLFile("patch_2.8.5.txt", target, "http://127.0.0.1:8950/files/downloads/patch_2.8.5.txt", "")
        Dim downloader As New BLWebFileDownloader()
        Dim cancelled, completed As Boolean
        ' Cancelling on the first progress event means only the first block is written, so the
        ' source must be longer than one read for the partial-length check to hold.
        AddHandler downloader.AmountDownloadedChanged, Sub(amount) downloader.downloadCancelled = True
        AddHandler downloader.FileDownloadCanceled, Sub() cancelled = True
        ' Overwrite is needed because GetTempFileName has already created the target.
        downloader.DownloadFile(file, True, False)
        Assert.True(cancelled)
        Assert.True(New FileInfo(target).Length < New FileInfo(source).Length)

        ' A new instance is used because downloadCancelled on the first one is never cleared.
        Dim downloaderResumed As New BLWebFileDownloader()
        AddHandler downloaderResumed.FileDownloadComplete, Sub(f) completed = True
        ' Resume starts at the partial length; equal bytes at the end show that the append, or a
        ' full replace by a server that ignores ranges, gives the whole file.
        downloaderResumed.DownloadFile(file, True, True)
        Assert.True(completed)
        Assert.Equal(IO.File.ReadAllBytes(source), IO.File.ReadAllBytes(target))
    End Sub

    <Fact>
    Public Sub MissingFileRaisesDownloadFailed()
        Dim failure As Exception = Nothing
        Dim downloader As New BLWebFileDownloader()
        AddHandler downloader.FileDownloadFailed, Sub(ex) failure = ex
        ' The missing URL makes GetResponse throw a WebException, which is raised as
        ' FileDownloadFailed and not thrown out of the call.
        downloader.DownloadFile(New BLFile("none", Path.GetTempFileName(), "http://127.0.0.1:8950/files/none.txt", ""), True, False)
        Assert.IsType(Of Net.WebException)(failure)
    End Sub

    <Fact>
    Public Sub KickSearchFindsOnlyThePlayersKicksWithTheirSolutions()
        Dim log As New BLArmyOpsLog()
        ' The separator is appended to match the form of BLDetermineLocation's gameLocation.
        Dim location As String = StandIn.DataPath("install") & Path.DirectorySeparatorChar
        ' The phrase is matched ignoring case, but the player's name must match exactly.
        Dim kicks As ArrayList = log.Search(location, "Sgt.Miller", "kick notification")
        Assert.Equal(2, kicks.Count)
        Assert.Empty(log.Search(location, "Nobody", "kick notification"))
        ' Solutions come back in the same order as the kick lines, one for each.
        Dim solutions As ArrayList = log.SearchKickSolution(kicks)
        Assert.StartsWith("A game file differs", solutions(0).ToString())
        Assert.StartsWith("Reinstall the anti-cheat", solutions(1).ToString())
    End Sub

    <Fact>
    Public Sub SystemInformationFillsValuesAndStopsWhenCancelled()
        Dim info As New BLSystemInformation()
        Dim exited As Boolean
        AddHandler info.bwExited, Sub(isExited) exited = isExited
        info.UpdateSystemInfo()
        ' Gives the worker time to finish at least one refresh, before which the getters hold
        ' Nothing.
        Thread.Sleep(1500)
        Assert.Equal(Environment.ProcessorCount.ToString(), info.GetCpuCores)
        Assert.NotEqual("", info.GetProcessCount)
        info.CancelSysInfoUpdates = True
        ' Polls for up to 50 × 100 ms, since the worker sees the flag only after its current
        ' one-second sleep.
        For i As Integer = 1 To 50
            If exited Then Exit For
            Thread.Sleep(100)
        Next
        Assert.True(exited)
    End Sub

    <Fact>
    Public Sub RepairDownloadsMissingAndChangedFilesAndBacksUpUnlisted()
        Dim location As String = StandIn.LayOutGame("2.8.4.0")
        Dim main As New BLMain()
        ' Sets up one missing file, one changed file, one file absent from the list and one file
        ' excluded by its extension.
        IO.File.Delete(location & "Maps/Bridge.aao")
        IO.File.WriteAllText(location & "System/Core.u", "changed")
        IO.File.WriteAllText(location & "System/custom.dat", "unlisted")
        IO.File.WriteAllText(location & "System/User.ini", "excluded")

        Dim repair As New BLRepairInstallation()
        Dim done As New ManualResetEvent(False)
        Dim statuses As New Concurrent.ConcurrentBag(Of String)
        Dim progress As New Concurrent.ConcurrentBag(Of Integer)
        AddHandler repair.RepairReportStatus, Sub(status) statuses.Add(status)
        AddHandler repair.RepairReportProgress, Sub(percent) progress.Add(percent)
        AddHandler repair.GlobalComplete, Sub() done.Set()
        ' ".ini" and ".log" are the excluded extensions, so User.ini must survive; the last
        ' argument False selects repair rather than update.
        repair.RepairInstallation(location, "2.8.4.0", New ArrayList From {".ini", ".log"}, New ArrayList From {"pbsetup"}, False)
        ' The repair runs off the test thread, so the test blocks here until GlobalComplete or 60
        ' seconds pass.
        Assert.True(done.WaitOne(60000))

        Assert.Equal(IO.File.ReadAllText(StandIn.DataPath("files/game/2.8.4.0/Maps/Bridge.aao")), IO.File.ReadAllText(location & "Maps/Bridge.aao"))
        Assert.Equal(IO.File.ReadAllText(StandIn.DataPath("files/game/2.8.4.0/System/Core.u")), IO.File.ReadAllText(location & "System/Core.u"))
        Assert.False(IO.File.Exists(location & "System/custom.dat"))
        Assert.True(IO.File.Exists(location & "System/User.ini"))
        Assert.True(IO.File.Exists(location & "System/armyops.exe"))
        Assert.Contains(statuses, Function(s) s.StartsWith("Backing up file") AndAlso s.Contains("custom.dat"))
        Assert.Contains(100, progress)
        Dim records As String = IO.File.ReadAllText(StandIn.StubsPath("records.log"))
        ' Expects a tab-separated record of the restored Core.u: its MD5, size 22 and the version.
        Assert.Contains("download" & vbTab & New ClassLibrary_MD5.BLMD5().MD5CalcFile(location & "System/Core.u") & vbTab & "22" & vbTab & "2.8.4.0", records)

        ' A version the service does not know fails the file check, and the failure is reported.
        Dim failed As New BLRepairInstallation()
        Dim failure As New ManualResetEvent(False)
        AddHandler failed.RepairError, Sub(ex) failure.Set()
        failed.RepairInstallation(location, "0.0", New ArrayList(), New ArrayList(), False)
        Assert.True(failure.WaitOne(30000))
    End Sub

    <Fact>
    Public Sub UpdateModeFetchesTheLatestVersionsFiles()
        Dim location As String = StandIn.LayOutGame("2.8.4.0")
        Dim repair As New BLRepairInstallation()
        Dim done As New ManualResetEvent(False)
        AddHandler repair.GlobalComplete, Sub() done.Set()
        ' Passing the service's latest version should bring every listed file up to the 2.8.5
        ' data.
        repair.RepairInstallation(location, New BLMain().GetLatestVersion(), New ArrayList(), New ArrayList(), True)
        Assert.True(done.WaitOne(60000))
        For Each name As String In {"Maps/Pipeline.aao", "Maps/Bridge.aao", "System/Core.u", "System/Engine.u"}
            Assert.Equal(IO.File.ReadAllText(StandIn.DataPath("files/game/2.8.5/" & name)), IO.File.ReadAllText(location & name))
        Next
    End Sub

    <Fact>
    Public Sub LaunchGameAndUpdaterStartTheInstallsExecutables()
        Dim location As String = StandIn.LayOutGame("2.8.5")
        Dim main As New BLMain()
        ' Both programs are found through the game key's Folder value, so this passes only when
        ' that value names the laid-out install.
        main.LaunchGame("armyops")
        main.UpdatePunkBuster("armyops")
        ' StartProcess is called without waiting for exit, so the test sleeps to let both programs
        ' write their logs.
        Thread.Sleep(3000)
        Assert.Contains("armyops", IO.File.ReadAllText(location & "System/started.log"))
        Assert.Contains("pbsetup armyops", IO.File.ReadAllText(location & "pbsetup/started.log"))
        ' Expects the game key's Version value to be the laid-out version.
        Assert.Equal("2.8.5", main.GetInstalledGameVersion())
        Assert.True(main.gameVersionCheck())
    End Sub

End Class
