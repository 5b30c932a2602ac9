' Downloads a file synchronously on the caller's thread and reports through events: the total size
' once, then the running byte count after each block. Each call ends with one of
' FileDownloadComplete, FileDownloadFailed or FileDownloadCanceled. An existing target is resumed,
' overwritten or refused, depending on the two flags. FormatFileSize turns byte counts into the
' text shown next to these events.
Imports System.IO
Imports System.Net

Namespace Global.ClassLibrary_WebFileDownloader

    ''' <summary>
    ''' Downloads one BLFile over HTTP at a time. A resumed download asks the server for the bytes
    ''' after those already on disk and appends them. Setting downloadCancelled stops a running
    ''' download after the current block; the part already written stays for a later resume.
    ''' </summary>
    Public Class BLWebFileDownloader

        ''' <summary>
        ''' Never cleared by this class, so once set, every later call on the same instance cancels
        ''' at its first block.
        ''' </summary>
        Public downloadCancelled As Boolean = False

        Public Event AmountDownloadedChanged(ByVal iNewProgress As Long)
        Public Event FileDownloadSizeObtained(ByVal iFileSize As Long)
        Public Event FileDownloadComplete(ByVal file As BLFile)
        Public Event FileDownloadFailed(ByVal ex As Exception)
        Public Event FileDownloadCanceled()

        Public Sub DownloadFile(ByVal file As BLFile, ByVal overwrite As Boolean, ByVal resumeDownload As Boolean)
            Dim startPoint As Long = 0

            Try
                If IO.File.Exists(file.Path) Then
                    If resumeDownload Then
                        ' With resume set, overwrite is ignored and the bytes already on disk
                        ' decide where the request starts.
                        startPoint = New FileInfo(file.Path).Length
                    ElseIf Not overwrite Then
                        Throw New IOException("The file " & file.Path & " already exists.")
                    End If
                End If

                Dim request As HttpWebRequest = CType(WebRequest.Create(file.URL), HttpWebRequest)
                ' Asks for bytes from startPoint to the end of the file.
                If startPoint > 0 Then request.AddRange(startPoint)

                Using response As HttpWebResponse = CType(request.GetResponse(), HttpWebResponse)
                    ' A server that ignores the range sends the whole file, which then replaces the part.
                    If response.StatusCode <> HttpStatusCode.PartialContent Then startPoint = 0
                    ' With 1000 bytes on disk and a 206 reply carrying 500, the total is 1500; a
                    ' reply without a length has ContentLength -1.
                    RaiseEvent FileDownloadSizeObtained(startPoint + response.ContentLength)

                    ' Create truncates a file already there; Append keeps the resumed part.
                    Using input As Stream = response.GetResponseStream(), output As New FileStream(file.Path, If(startPoint > 0, FileMode.Append, FileMode.Create), FileAccess.Write)
                        Dim buffer(8191) As Byte
                        Dim downloaded As Long = startPoint
                        Dim read As Integer = input.Read(buffer, 0, buffer.Length)

                        Do While read > 0
                            If downloadCancelled Then
                                RaiseEvent FileDownloadCanceled()
                                ' Leaving through the Using blocks closes the file, so the bytes
                                ' written so far stay on disk.
                                Return
                            End If
                            output.Write(buffer, 0, read)
                            downloaded += read
                            ' Reports the running total including the resumed part, not the size
                            ' of this block.
                            RaiseEvent AmountDownloadedChanged(downloaded)
                            read = input.Read(buffer, 0, buffer.Length)
                        Loop
                    End Using
                End Using

            Catch ex As Exception
                RaiseEvent FileDownloadFailed(ex)
                Return
            End Try

            RaiseEvent FileDownloadComplete(file)
        End Sub

        ''' <summary>
        ''' 1536 gives "1.5 KB", 1023 gives "1023 bytes"; the loop stops at TB. Rounding to 2 places
        ''' uses halves to even, and the decimal separator follows the current culture.
        ''' </summary>
        Public Function FormatFileSize(ByVal size As Long) As String
            Dim units() As String = {"bytes", "KB", "MB", "GB", "TB"}
            Dim value As Double = size
            Dim unit As Integer = 0

            Do While value >= 1024 AndAlso unit < units.Length - 1
                value /= 1024
                unit += 1
            Loop

            Return Math.Round(value, 2).ToString() & " " & units(unit)
        End Function

    End Class

End Namespace
