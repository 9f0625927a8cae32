''' <summary>
''' Exception type that adds no members of its own to Exception.
''' </summary>
Public Class ServiceAlreadyPresentException
    Inherits Exception
End Class
