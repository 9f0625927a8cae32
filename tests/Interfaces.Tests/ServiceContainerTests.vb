Imports SolbeLia.Interfaces
Imports Xunit

Public Class ServiceContainerTests

    <Fact>
    Public Sub AddServiceChecksTheInstanceAndRefusesASecondOfOneType()
        Dim container As New ServiceContainer

        Assert.Throws(Of InvalidOperationException)(Sub() container.AddService(GetType(IServiceContainer), New Object))

        container.AddService(GetType(IServiceContainer), container)
        Assert.Same(container, container.GetService(GetType(IServiceContainer)))
        Assert.Null(container.GetService(GetType(ServiceContainer)))
        Assert.Throws(Of ArgumentException)(Sub() container.AddService(GetType(IServiceContainer), New ServiceContainer))
    End Sub

End Class
