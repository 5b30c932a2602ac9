''' <summary>
''' Where the stand-ins' data lies, and a stand-in game install laid out by Stubs.exe.
''' </summary>
Public Module StandIn

    Public Function StubsPath(ByVal relative As String) As String
        ' The search starts at the folder the tests run from.
        Dim folder As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        ' Climbs parent folders until one holds stubs/data. If none does, Parent becomes Nothing
        ' and the loop throws.
        Do Until Directory.Exists(Path.Combine(folder.FullName, "stubs", "data"))
            folder = folder.Parent
        Loop
        Return Path.Combine(folder.FullName, "stubs", relative)
    End Function

    Public Function DataPath(ByVal relative As String) As String
        ' Resolves paths below stubs/data.
        Return StubsPath(Path.Combine("data", relative))
    End Function

    Public Function LayOutGame(ByVal version As String) As String
        ' A GUID keeps each layout folder unique.
        Dim folder As String = Path.Combine(Path.GetTempPath(), "aaup-game-" & Guid.NewGuid().ToString("N"))
        ' Stubs.exe runs under mono with the layout command, the target folder and the version.
        Dim layout As Process = Process.Start("mono", """" & StubsPath("bin/Debug/net48/Stubs.exe") & """ layout """ & folder & """ " & version)
        layout.WaitForExit()
        ' The trailing separator lets callers append file names directly.
        Return folder & Path.DirectorySeparatorChar
    End Function

End Module
