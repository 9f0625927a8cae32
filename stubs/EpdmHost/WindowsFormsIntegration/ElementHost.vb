' Stands in for WPF's WindowsFormsIntegration where the runtime has none (Mono), so that an assembly that names it
' loads: System.Windows.Forms.Integration.ElementHost as a control that keeps its WPF Child, which it can't draw.
Namespace System.Windows.Forms.Integration

    Public Class ElementHost
        Inherits Control

        Public Property Child As Global.System.Windows.UIElement
    End Class

End Namespace
