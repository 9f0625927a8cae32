' Stands in for the control and panel bases of WPF's PresentationFramework (System.Windows.Controls.Control,
' ContentControl, Panel, Grid) where the runtime has no WPF (Mono), as shells, so that XAML classes (the blank icons of
' SolbeLia.Wpf.Icons, whose named Grid is a field) can load. There is no layout, template or rendering.
Namespace System.Windows.Controls

    Public Class Control
        Inherits FrameworkElement
    End Class

    Public Class ContentControl
        Inherits Control
    End Class

    Public MustInherit Class Panel
        Inherits FrameworkElement
    End Class

    Public Class Grid
        Inherits Panel
    End Class

End Namespace
