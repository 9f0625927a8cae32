''' <summary>
''' Thrown by ServiceContainer.AddService when the type is already registered.
''' </summary>
Public Class ServiceAlreadyPresentException
    Inherits Exception
End Class
