''' <summary>
''' Code-behind class for this view, adding no members beyond its markup.
''' </summary>
Public Class VariableCommandsView2

End Class
