Namespace Global.ClassLibrary_WebFileDownloader

    ''' <summary>
    ''' One file to download: its name, where it goes on disk, where it comes from and the MD5 the
    ''' file list gives for it. Size is set by whoever follows the download's size events.
    ''' </summary>
    Public Class BLFile

        Public Property Name As String
        Public Property Path As String
        Public Property URL As String
        Public Property MD5 As String
        Public Property Size As Long

        Sub New()
        End Sub

        Sub New(ByVal name As String, ByVal path As String, ByVal url As String, ByVal md5 As String)
            Me.Name = name
            Me.Path = path
            Me.URL = url
            Me.MD5 = md5
        End Sub

    End Class

End Namespace
