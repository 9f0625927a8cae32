Imports Microsoft.Practices.EnterpriseLibrary.Common.Configuration
Imports Microsoft.Practices.Unity
Imports SolbeLia.EnterpriseLibrary
Imports Xunit

Public Interface IGreeter
End Interface

Public Class Greeter
    Implements IGreeter
End Class

Public Class ConfigurationTests
    <Fact>
    Public Sub LoadRegistersTheUnitySectionOfTheAssemblysConfigFile()
        Configuration.Load(GetType(ConfigurationTests).Assembly)

        Dim greeter = Unity.CurrentContainer.Resolve(Of IGreeter)()
        Assert.IsType(Of Greeter)(greeter)
        ' The Enterprise Library container resolves from the same container.
        Assert.Same(greeter, EnterpriseLibraryContainer.Current.GetInstance(Of IGreeter)())
    End Sub
End Class
