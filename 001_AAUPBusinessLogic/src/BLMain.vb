Imports System.IO
Imports AAUP_DataAccess

''' <summary>
''' Version checks, network status and the game's programs. The installed version and location
''' come from the game's key under HKEY_LOCAL_MACHINE, the one wMain.ReWriteRegistryVersion writes.
''' </summary>
Public Class BLMain

    Friend Shared Function GameKey() As String
        If New BLSystemInformation().GetOperatingSystemArchitecture = 64 Then
            Return "HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\US Army\America's Army\Operations"
        End If
        Return "HKEY_LOCAL_MACHINE\SOFTWARE\US Army\America's Army\Operations"
    End Function

    ''' <summary>
    ''' The Version value of the game's key, or "" when the game is not installed.
    ''' </summary>
    Public Function GetInstalledGameVersion() As String
        Return Convert.ToString(My.Computer.Registry.GetValue(GameKey(), "Version", ""))
    End Function

    Public Function GetLatestVersion() As String
        Return Convert.ToString(New DAMain().GetLatestGameVersion()(0)("version"))
    End Function

    ''' <summary>
    ''' True when the installed version is the latest one.
    ''' </summary>
    Public Function gameVersionCheck() As Boolean
        Return GetInstalledGameVersion() = GetLatestVersion()
    End Function

    Public Function GetSupportedGameVersions() As DataView
        Return New DAMain().GetSupportedGameVersions()
    End Function

    Public Function NetworkStatus() As DataView
        Return New DAMain().NetworkStatus()
    End Function

    Public Sub StartProcess(ByVal file As String, ByVal arguments As String, ByVal waitForExit As Boolean)
        Dim started As Process = Process.Start(file, arguments)
        If waitForExit Then started.WaitForExit()
    End Sub

    ''' <summary>
    ''' Starts the game's executable, System\[game].exe in the install folder.
    ''' </summary>
    Public Sub LaunchGame(ByVal game As String)
        StartProcess(Path.Combine(New BLDetermineLocation(game).gameLocation, "System", game & ".exe"), "", False)
    End Sub

    ''' <summary>
    ''' Starts the anti-cheat updater of the install, pbsetup\pbsetup.exe, for the given game.
    ''' </summary>
    Public Sub UpdatePunkBuster(ByVal game As String)
        StartProcess(Path.Combine(New BLDetermineLocation(game).gameLocation, "pbsetup", "pbsetup.exe"), game, False)
    End Sub

End Class
