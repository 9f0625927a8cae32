Imports Microsoft.Practices.ServiceLocation
Imports Microsoft.Practices.Unity

''' <summary>
''' Holds the one Unity container of the program. Views, translators and services are resolved
''' from it (<c>Unity.CurrentContainer.Resolve(Of T)()</c>), and the common service locator, which
''' <c>EnterpriseLibraryContainer.Current</c> hands on to, resolves from the same container.
''' </summary>
Public NotInheritable Class Unity

    Private Shared ReadOnly _currentContainer As IUnityContainer = New UnityContainer()

    Shared Sub New()
        Dim locator As New UnityServiceLocator(_currentContainer)
        ServiceLocator.SetLocatorProvider(Function() locator)
    End Sub

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Gets the container that <see cref="Configuration.Load"/> fills.
    ''' </summary>
    Public Shared ReadOnly Property CurrentContainer As IUnityContainer
        Get
            Return _currentContainer
        End Get
    End Property

End Class
