''' <summary>
''' Declares no members, properties or event handlers of its own.
''' </summary>
Public Class ControlSizeAndPosition
End Class
