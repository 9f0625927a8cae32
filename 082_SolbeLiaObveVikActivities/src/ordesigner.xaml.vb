''' <summary>
''' Declares this designer class with no members, so it adds no behavior.
''' </summary>
Public Class OrDesigner
End Class
