''' <summary>
''' Since Windows Vista, writes by programs without elevation to protected folders are redirected
''' to the user's VirtualStore. Rewrite gives the redirected folder of a protected install path,
''' or the path itself where no redirection applies.
''' </summary>
Public Class BLVirtualization

    Public Function Rewrite(ByVal location As String) As String
        Dim protectedFolders() As Environment.SpecialFolder = {Environment.SpecialFolder.ProgramFiles, Environment.SpecialFolder.ProgramFilesX86, Environment.SpecialFolder.Windows}

        If Environment.OSVersion.Platform = PlatformID.Win32NT AndAlso Environment.OSVersion.Version.Major >= 6 Then
            For Each folder As Environment.SpecialFolder In protectedFolders
                Dim protectedPath As String = Environment.GetFolderPath(folder)

                If protectedPath <> "" AndAlso location.StartsWith(protectedPath, StringComparison.OrdinalIgnoreCase) Then
                    Return Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\VirtualStore" & location.Substring(IO.Path.GetPathRoot(location).Length - 1)
                End If
            Next
        End If

        Return location
    End Function

End Class
