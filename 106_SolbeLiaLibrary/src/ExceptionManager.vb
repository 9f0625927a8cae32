''' <summary>
''' Empty class; it declares no members beyond those inherited from Object.
''' </summary>
Public Class ExceptionManager
End Class
