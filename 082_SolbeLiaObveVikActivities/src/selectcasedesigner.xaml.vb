''' <summary>
''' Declares this designer class with no members, adding no behavior here.
''' </summary>
Public Class SelectCaseDesigner

End Class
