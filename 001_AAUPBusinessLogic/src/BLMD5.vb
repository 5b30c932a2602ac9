Imports System.IO
Imports System.Security.Cryptography

Namespace Global.ClassLibrary_MD5

    Public Class BLMD5

        ''' <summary>
        ''' The file's MD5 as lower-case hexadecimal, the form the game file list holds.
        ''' </summary>
        Public Function MD5CalcFile(ByVal path As String) As String
            Using md5 As MD5 = MD5.Create(), stream As New FileStream(path, FileMode.Open, FileAccess.Read)
                Return BitConverter.ToString(md5.ComputeHash(stream)).Replace("-", "").ToLower()
            End Using
        End Function

    End Class

End Namespace
