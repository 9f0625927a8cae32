' A plain Control whose look comes entirely from a theme style keyed to DemoGroup.
Imports System.Windows
Imports System.Windows.Controls

Public Class DemoGroup
    Inherits Control

    Shared Sub New()
        DefaultStyleKeyProperty.OverrideMetadata(GetType(DemoGroup), New FrameworkPropertyMetadata(GetType(DemoGroup)))
    End Sub
End Class
