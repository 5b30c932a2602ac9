''' <summary>
''' Reads a text file into an ArrayList that holds one string per line. I/O failures are rethrown as
''' SystemException with the original exception kept as the inner exception.
''' </summary>
Public Class BLReadFile


    Public Function read(ByVal location As String, ByVal file As String) As ArrayList
        Dim input As IO.StreamReader
        Dim currentFile As String
        Dim output As New ArrayList

        ' No separator is added between the parts, so location must end with one: "C:\data\" plus
        ' "a.txt" gives C:\data\a.txt.
        currentFile = location + file
        Try
            input = New IO.StreamReader(currentFile)
            Do Until input.EndOfStream
                output.Add(input.ReadLine())
            Loop
            Return output

        Catch ex As IO.FileNotFoundException
            Throw New System.SystemException(ex.Message, ex)
        Catch ex As IO.DirectoryNotFoundException
            Throw New System.SystemException(ex.Message, ex)
        Catch ex As IO.IOException
            Throw New System.SystemException(ex.Message, ex)
        Finally
            If input IsNot Nothing Then
                input.Close()
                input.Dispose()
            End If
        End Try

    End Function
End Class
