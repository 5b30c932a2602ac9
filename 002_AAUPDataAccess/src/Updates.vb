Imports System.Reflection

Namespace Global.Deployment

    ''' <summary>
    ''' Wraps the deploy service the way DAMain wraps the main and private services: the reply is
    ''' shaped into a DataSet and its first table is returned, one row per setup with its link.
    ''' </summary>
    Public Class Updates

        Dim _deployService As New AAUP_DataAccess.DeployService.DeployClient_WebService

        Sub New()
            Dim proxy As New AAUP_DataAccess.DAProxy
            _deployService.UserAgent = [Assembly].GetExecutingAssembly().GetType().GUID.ToString
            _deployService.Proxy = proxy.Proxy
        End Sub

        Public Function GetUpdateInfo(ByVal applicationID As Integer, ByVal architecture As Integer) As DataView
            Dim ds As New DataSet
            Dim daf As New AAUP_DataAccess.DAFormatData
            daf.FillDataSet(_deployService.GetUpdateInfo(applicationID, architecture), ds)
            Return New DataView(ds.Tables(0))
        End Function

    End Class

End Namespace
