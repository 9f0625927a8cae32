''' <summary>
''' Maps service types to instances, with lookup, registration, a membership test, and key and value
''' lists.
''' </summary>
Public Interface IServiceContainer

    Function GetService(ByVal serviceType As Type) As Object

    Sub AddService(ByVal serviceType As Type, ByVal instance As Object)

    Function Contains(ByVal serviceType As Type) As Boolean

    ReadOnly Property Keys As IList(Of Type)

    ReadOnly Property Values As IList(Of Object)

End Interface
