''' <summary>
''' Extends IServiceProvider with a parent container and with adding and removing services by type.
''' </summary>
Public Interface IServiceContainer
    Inherits IServiceProvider
    Property Parent As IServiceContainer
    Sub AddService(ByVal type As System.Type, ByVal instance As Object)
    Sub RemoveService(ByVal type As System.Type)
End Interface
