Imports Xunit

Public Class ExceptionsTests
    <Fact>
    Public Sub KeepsMessage()
        Assert.Equal("x", New SolbeLia.Exceptions.OfflineDocumentNotFoundException("x").Message)
    End Sub
End Class
