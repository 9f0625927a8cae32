''' <summary>
''' The diagnostics service an add-in hands out through its GetService by type.
''' </summary>
Public Class DiagnosticsService
End Class
