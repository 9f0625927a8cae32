''' <summary>
''' Declares this designer class with no members, so it adds no behavior.
''' </summary>
Public Class IfDesigner
End Class
