' Subclasses the WPF GroupBox; the empty shared constructor changes no style metadata.
Imports System.Windows


Public Class GroupBox
    Inherits System.Windows.Controls.GroupBox
    Shared Sub New()
    End Sub

End Class
