Imports AAUP_DataAccess

Public Class DataAccessTests

    <Fact>
    Public Sub NetworkStatusReturnsTheServicesOfTheStandIn()
        Dim status As DataView = New DAMain().NetworkStatus()
        Assert.Equal(3, status.Count)
        Assert.Equal("Stats", status(2)("name"))
        Assert.Equal("offline", status(2)("status"))
    End Sub

End Class
