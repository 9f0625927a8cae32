' Stands in for System.Windows.UIElement of WPF's PresentationCore where the runtime has no WPF (Mono), as a shell
' over WindowsBase's DependencyObject, so that classes whose fields, signatures or bases name it can load. There is no
' layout, input or rendering.
Namespace System.Windows

    Public Class UIElement
        Inherits DependencyObject
    End Class

End Namespace
