Imports AAUP_DataAccess

Public Class BLDownloads

    ''' <summary>
    ''' The private service's download list: name, size in bytes, and the URL in column 4.
    ''' </summary>
    Public Function UpdateDownloads() As DataView
        Return New DAMain().GetDownloads()
    End Function

End Class
