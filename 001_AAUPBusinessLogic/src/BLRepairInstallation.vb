' Repairs or updates a game installation by comparing the files on disk with the expected files
' for a game version, each listed with its location, URL, name and MD5 hash, and queueing missing
' or mismatched files for download. A background worker loads the list and queues every entry
' whose file is absent. It then hashes each file under the install folder, and under the
' virtualization folder when that path differs, queueing hash mismatches and moving unlisted,
' non-excluded files into a backup folder under the user's documents. Meanwhile a one-shot timer
' re-arms itself every 250 ms and downloads queued files one at a time in queue order. Once
' checking has finished and every queued entry has completed or failed, the timer stops, the queue
' is cleared and GlobalComplete is raised.
Imports System.IO
Imports System.Threading
Imports System.Net
Imports System.Net.Sockets
Imports AAUP_DataAccess
Imports AAUP_BusinessLogic.BLVirtualization
Imports ClassLibrary_WebFileDownloader
Imports ClassLibrary_MD5
Imports System.Data.SqlClient

Public Class BLRepairInstallation

    ''' <summary>
    ''' Status message for the current entry in MissingFileCheck; it is reset to Nothing on each
    ''' iteration so that only entries with a message are reported.
    ''' </summary>
    Dim repair As String

    Dim gameVersion As String 'gameVersion to repair
    Dim gameLocation As String
    ''' <summary>
    ''' Counts queue entries already handled, whether downloaded or failed, and also serves as the
    ''' index of the next entry in _files to download.
    ''' </summary>
    Dim remainingDownloads As Integer

    Private _dvData As DataView

    ''' <summary>
    ''' Download queue of BLFile items, appended by the worker thread and read by index from the
    ''' timer handler.
    ''' </summary>
    Private _files As ArrayList = New ArrayList
    Private _aafile As BLFile = New BLFile
    Private WithEvents _WebFileDownloader As New BLWebFileDownloader
    Private WithEvents _downloadFile As New Timers.Timer

    Private _repairAborted As Boolean = False
    Private IsDownloading As Boolean = False
    ''' <summary>
    ''' Set when the worker finishes, even after an error; the timer only declares completion once
    ''' this is True.
    ''' </summary>
    Private _completedCheckingFiles As Boolean = False

    Private update As Boolean
    Private _firstCheckFilePass As Boolean = True
    Private fileExtensions As ArrayList
    Private folderNames As ArrayList

    Private _maxAttempts As Integer
    ''' <summary>
    ''' _allFiles is filled by CalculateFiles and used with _checkFilesCounter to compute the
    ''' percentage reported by CheckFiles.
    ''' </summary>
    Private _allFiles As Integer
    Private _checkFilesCounter As Integer = 0
    Private _ThreadReceive As Thread
    Private WithEvents bgwCalcMD5 As New ComponentModel.BackgroundWorker
    Private _objBLMD5 As New BLMD5
    Private _objBLVirtualization As New BLVirtualization
    Private _objDAMain As New DAMain

    Private _GLOIP As IPAddress
    Private _tcpListener As TcpListener

    Event RepairReportProgress(ByVal progress As Integer)
    Event RepairReportStatus(ByVal status As String)
    Event RepairError(ByVal ex As System.Exception)
    Event DownloadCompleted()
    Event DownloadStatus(ByVal fileName As String, ByVal progress As Integer, ByVal max As Integer)
    Event GlobalComplete()

    Sub New()
        _downloadFile.Interval = 250
        ' With AutoReset off, each Elapsed handler must call Start itself, so ticks never overlap
        ' while a download is being started.
        _downloadFile.AutoReset = False
    End Sub

    ''' <summary>
    ''' Resets per-run state, stores the parameters, then starts the checking worker and the
    ''' download timer, returning without waiting for either; results arrive only through events.
    ''' RunWorkerAsync throws while the worker is still busy, so a new run needs the previous check
    ''' to have completed.
    ''' </summary>
    Public Function RepairInstallation(ByVal gameLocation As String, ByVal gameVersion As String, ByVal fileExtensions As ArrayList, ByVal folderNames As ArrayList, ByVal update As Boolean) As Boolean

        _allFiles = 0
        _checkFilesCounter = 0
        remainingDownloads = 0
        _repairAborted = False
        _completedCheckingFiles = False
        _files.Clear()

        Me.gameVersion = gameVersion
        ' Later path arithmetic splits on "\" and assumes gameLocation ends with a separator, so
        ' separators are normalized here.
        Me.gameLocation = gameLocation.Replace(Path.DirectorySeparatorChar, "\"c)
        Me.fileExtensions = fileExtensions
        Me.folderNames = folderNames
        Me.update = update

        Me.bgwCalcMD5.WorkerReportsProgress = True
        Me.bgwCalcMD5.WorkerSupportsCancellation = True
        Me.bgwCalcMD5.RunWorkerAsync()
        Me._downloadFile.Start()

    End Function

    ''' <summary>
    ''' Order matters: the file list must be loaded before MissingFileCheck and CheckFiles use it,
    ''' and the counters are reset after the first pass so the second pass's progress starts again
    ''' at zero.
    ''' </summary>
    Private Sub RepairAA(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwCalcMD5.DoWork

        _dvData = _objDAMain.GetGameFiles(gameVersion)


        MissingFileCheck()

        bgwCalcMD5.ReportProgress(0)
        CalculateFiles(gameLocation)
        RaiseEvent RepairReportStatus("File check 1: started")
        CheckFiles(gameLocation)
        RaiseEvent RepairReportStatus("File check 1: ended")
        _allFiles = 0
        _checkFilesCounter = 0

        ' The second pass runs only when the virtualization rewrite maps the install folder to a
        ' different location.
        If gameLocation <> _objBLVirtualization.Rewrite(gameLocation) Then
            CalculateFiles(_objBLVirtualization.Rewrite(gameLocation))
            bgwCalcMD5.ReportProgress(0)

            RaiseEvent RepairReportStatus("File check 2: started")
            CheckFiles(_objBLVirtualization.Rewrite(gameLocation))
            RaiseEvent RepairReportStatus("File check 2: ended")
        End If

    End Sub

    ''' <summary>
    ''' Recursively adds the number of files in DirPath and all its subfolders to _allFiles.
    ''' </summary>
    Private Sub CalculateFiles(ByVal DirPath As String)

        Dim filesPath As String
        Dim subDirPath As String

        Dim filesTemp As String() = System.IO.Directory.GetFiles(DirPath)
        Dim dirTemp As String() = System.IO.Directory.GetDirectories(DirPath)

        For Each filesPath In filesTemp
            _allFiles += 1
        Next
        For Each subDirPath In dirTemp
            CalculateFiles(subDirPath)
        Next

    End Sub

    ''' <summary>
    ''' Queues every listed file that does not exist on disk, creating its parent folder so the
    ''' download has somewhere to write.
    ''' </summary>
    Private Sub MissingFileCheck()

        Dim i As Integer
        Dim fileURL As String
        Dim filePath As String
        Dim quote As String = ControlChars.Quote

        RaiseEvent RepairReportStatus("Missing file check: started")
        For i = 0 To _dvData.Count - 1

            repair = Nothing

            ' Drops the trailing separator and appends the listed location, e.g. "C:\Game\" plus
            ' "\data\a.pak" gives "C:\Game\data\a.pak".
            filePath = gameLocation.Remove(gameLocation.Length - 1, 1) & Convert.ToString(_dvData.Item(i).Item("location"))
            ' Quotes are turned into apostrophes, matching how CheckFiles cleans the location
            ' before comparing.
            filePath = filePath.Replace(quote, "'")

            fileURL = Convert.ToString(_dvData.Item(i).Item("url"))
            fileURL = fileURL.Replace(quote, "'")

            If File.Exists(filePath) = False Then

                _files.Add(New BLFile(_dvData.Item(i).Item("name").ToString.Replace(quote, "'"), filePath, fileURL, Convert.ToString(_dvData.Item(i).Item("md5"))))


                If Directory.Exists(filePath.Substring(0, filePath.LastIndexOf("\"))) = False Then
                    System.IO.Directory.CreateDirectory(filePath.Substring(0, filePath.LastIndexOf("\")))
                End If

                If update = False Then
                    repair = "File " & filePath & " is missing. Adding file to download queue."
                Else
                    repair = "Adding " & filePath & " to download queue."
                End If

            End If

            ' Percentage of list entries processed, e.g. i = 50 of 200 entries reports 25.
            bgwCalcMD5.ReportProgress(Convert.ToInt32((CDbl((100 * i)) / _dvData.Count)))

            If repair <> Nothing Then

                RaiseEvent RepairReportStatus(repair)
                ' Pauses after each reported entry, which slows the stream of status events.
                Thread.Sleep(100)

            End If

        Next i
        RaiseEvent RepairReportStatus("Missing file check: ended")

    End Sub

    ''' <summary>
    ''' Recursively hashes every file, queueing files whose MD5 differs from their listed entry and
    ''' backing up files that have no entry.
    ''' </summary>
    Private Sub CheckFiles(ByVal DirPath As String)

        Dim filesPath As String
        Dim subDirPath As String

        Dim counter2 As Integer
        Dim counter3 As Integer
        Dim backupPath As String

        Dim filesTemp As String() = System.IO.Directory.GetFiles(DirPath)
        Dim dirTemp As String() = System.IO.Directory.GetDirectories(DirPath)

        Dim fileMD5 As String
        Dim localPath As String
        Dim xmlPath As String
        Dim xmlMD5 As String
        Dim fileURL As String
        Dim boolXML As Boolean
        Dim xmlIndex As Integer
        Dim quote As String = ControlChars.Quote
        Dim ignoreExtension As Boolean = False

        For Each filesPath In filesTemp

            If Path.DirectorySeparatorChar <> "\"c Then filesPath = filesPath.Replace("\" & Path.DirectorySeparatorChar, "\").Replace(Path.DirectorySeparatorChar, "\"c)
            Dim fileManip As New FileInfo(filesPath)
            ' Clears the read-only attribute on every file visited, whether or not it is later
            ' queued or moved.
            fileManip.IsReadOnly = False

            Try

                fileMD5 = _objBLMD5.MD5CalcFile(filesPath)
                ' Builds the lowercase relative path by cutting the base folder minus its last
                ' character, e.g. base "C:\Game\" (length 8) turns "C:\Game\Data\A.pak" into
                ' "\data\a.pak". Files under VirtualStore use the rewritten base instead.
                localPath = filesPath.Remove(0, If(filesPath.Contains("VirtualStore"), _objBLVirtualization.Rewrite(gameLocation), gameLocation).Length - 1).ToLower

                ' Linear search; the first entry whose cleaned, lowercased location matches wins.
                For counter2 = 0 To _dvData.Count - 1

                    xmlPath = _dvData.Item(counter2).Item("location").ToString
                    xmlPath = xmlPath.Replace(quote, "'").ToLower

                    If xmlPath = localPath Then

                        boolXML = True
                        xmlIndex = counter2

                        Exit For

                    End If

                Next

                If boolXML = True Then

                    xmlMD5 = _dvData.Item(xmlIndex).Item("md5").ToString

                    If xmlMD5 <> fileMD5 Then

                        fileURL = Convert.ToString(_dvData.Item(xmlIndex).Item("url"))
                        fileURL = fileURL.Replace(quote, "'")

                        ' Queued with its existing path so the download targets the same file.
                        _files.Add(New BLFile(_dvData.Item(xmlIndex).Item("name").ToString.Replace(quote, "'"), filesPath, fileURL, Convert.ToString(_dvData.Item(xmlIndex).Item("md5"))))

                        If update = False Then
                            RaiseEvent RepairReportStatus(filesPath & " is corrupted. Added file to download queue")
                        Else
                            RaiseEvent RepairReportStatus(filesPath & " has to be updated. Added file to download queue")
                        End If

                    End If

                Else

                    ' For unlisted files, a case-sensitive suffix match on an extension or a
                    ' substring match on a folder name excludes the file from backup.
                    For counter2 = 0 To fileExtensions.Count - 1

                        If filesPath.EndsWith(Convert.ToString(fileExtensions(counter2))) Then

                            ignoreExtension = True
                            Exit For

                        End If

                    Next

                    For counter3 = 0 To folderNames.Count - 1

                        If filesPath.Contains(Convert.ToString(folderNames(counter3))) Then

                            ignoreExtension = True

                        End If

                    Next

                    Try
                        ' Versuche, Datei zu backupen

                        If ignoreExtension = False Then

                            If filesPath.Contains("VirtualStore") = False Then
                                ' Keeps the part of the path from the base folder's last "\", e.g.
                                ' "C:\Game\mods\x.dat" with base "C:\Game\" becomes
                                ' "...\aaup_backup\mods\x.dat".
                                backupPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\aaup_backup" & filesPath.Substring(gameLocation.LastIndexOf("\"))
                            Else
                                backupPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\aaup_backup" & filesPath.Substring(_objBLVirtualization.Rewrite(gameLocation).LastIndexOf("\"))
                            End If


                            'Backuppath darf kein / enthalten
                            If Path.DirectorySeparatorChar = "\"c Then backupPath = backupPath.Replace("/", "-")

                            If Directory.Exists(backupPath.Substring(0, backupPath.LastIndexOf("\"))) = False Then
                                System.IO.Directory.CreateDirectory(backupPath.Substring(0, backupPath.LastIndexOf("\")))
                            End If

                            ' File.Move throws if the destination already exists, so an older
                            ' backup is removed first.
                            If File.Exists(backupPath) Then
                                File.Delete(backupPath)
                            End If
                            File.Move(filesPath, backupPath)
                            RaiseEvent RepairReportStatus("Backing up file " & filesPath & " to " & backupPath)

                        End If

                    Catch ioex As IOException
                        ' Wenn Datei nicht gebackupt werden kann, ist das kein Problem

                        RaiseEvent RepairError(ioex)

                    End Try

                End If

                ' Per-file flags are cleared here so the next file starts unmatched and not
                ' excluded.
                xmlIndex = 0
                boolXML = False
                _checkFilesCounter += 1
                ignoreExtension = False

            Catch ioex As IOException
                RaiseEvent RepairError(ioex)
            End Try

            ' _checkFilesCounter only advances for files processed without an IOException, e.g. 3
            ' of 12 counted files reports 25.
            Me.bgwCalcMD5.ReportProgress(Convert.ToInt32((CDbl((100 * _checkFilesCounter)) / _allFiles)))

        Next filesPath

        For Each subDirPath In dirTemp
            CheckFiles(subDirPath)
        Next

    End Sub

    Private Sub bgwCalcMD5_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles bgwCalcMD5.ProgressChanged
        RaiseEvent RepairReportProgress(e.ProgressPercentage)
    End Sub

    ''' <summary>
    ''' The flag is set even when the worker failed, so the timer can still finish once the queue
    ''' has drained.
    ''' </summary>
    Private Sub bgwCalcMD5_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwCalcMD5.RunWorkerCompleted
        If e.Error IsNot Nothing Then RaiseEvent RepairError(e.Error)
        _completedCheckingFiles = True
    End Sub

    Public Property AbortRepair() As Boolean

        Get

            Return Me._repairAborted

        End Get

        Set(ByVal value As Boolean)

            Me._repairAborted = value

        End Set

    End Property

    ''' <summary>
    ''' Each tick either starts the next download or re-arms the timer; it stops only at completion.
    ''' </summary>
    Private Sub _downloadFile_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles _downloadFile.Elapsed

        If IsDownloading = False Then

            ' Comparing against the current queue length lets files added while checking is still
            ' running be picked up on later ticks.
            If _files.Count > 0 AndAlso remainingDownloads < _files.Count Then

                IsDownloading = True

                _aafile = CType(_files.Item(remainingDownloads), BLFile)

                _WebFileDownloader.DownloadFile(_aafile, True, False)

            End If

            ' Completion requires both that checking is finished and that every queued entry has
            ' been handled; otherwise the timer polls again.
            If _completedCheckingFiles = True And remainingDownloads >= _files.Count Then

                _downloadFile.Stop()

                _dvData.Dispose()

                _files.Clear()

                RaiseEvent GlobalComplete()

            Else

                _downloadFile.Start()

            End If

        Else
            _downloadFile.Start()
        End If

    End Sub

    Private Sub _WebFileDownloader_AmountDownloadedChanged(ByVal iNewProgress As Long) Handles _WebFileDownloader.AmountDownloadedChanged

        ' Both the progress here and the size set in FileDownloadSizeObtained are halved, so their
        ' ratio is unchanged.
        RaiseEvent DownloadStatus(_aafile.Name, CInt(iNewProgress / 2), Convert.ToInt32(_aafile.Size))

    End Sub

    Private Sub _WebFileDownloader_FileDownloadComplete(ByVal file As ClassLibrary_WebFileDownloader.BLFile) Handles _WebFileDownloader.FileDownloadComplete

        RaiseEvent DownloadCompleted()

        ' Records the finished download for this game version before moving on to the next queue
        ' entry.
        _objDAMain.SubmitDownload(file.MD5, file.Size, gameVersion)

        IsDownloading = False
        remainingDownloads += 1

    End Sub

    Private Sub _WebFileDownloader_FileDownloadFailed(ByVal ex As System.Exception) Handles _WebFileDownloader.FileDownloadFailed

        RaiseEvent RepairError(ex)

        IsDownloading = False
        ' A failed download also advances the index, so one failure does not stall the rest of the
        ' queue.
        remainingDownloads += 1

    End Sub

    Private Sub _WebFileDownloader_FileDownloadSizeObtained(ByVal iFileSize As Long) Handles _WebFileDownloader.FileDownloadSizeObtained
        _aafile.Size = Convert.ToInt32(iFileSize / 2)
    End Sub

End Class
