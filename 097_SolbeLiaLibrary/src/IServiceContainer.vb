' Service provider with type-keyed registration, removal and a parent container.
Imports System

Public Interface IServiceContainer
    Inherits IServiceProvider
    Property Parent As IServiceContainer
    Sub AddService(type As Type, instance As Object)
    Sub RemoveService(type As Type)
End Interface
