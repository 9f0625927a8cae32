''' <summary>
''' Empty class that declares no members, attributes or interfaces here.
''' </summary>
Public Class EditorView2

End Class
