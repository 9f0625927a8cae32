' Stands in for WPF's WindowsFormsIntegration where the runtime has none (Mono), so that an assembly that names it
' loads: System.Windows.Forms.Integration.ElementHost as a type only, so a WPF control still can't be hosted.
Namespace System.Windows.Forms.Integration

    Public Class ElementHost
        Inherits Control
    End Class

End Namespace
