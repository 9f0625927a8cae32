' An Expander that takes its default style from a theme style keyed to CustomGroup.
Imports System.Windows
Imports System.Windows.Controls

Public Class CustomGroup
    Inherits Expander

    Shared Sub New()
        DefaultStyleKeyProperty.OverrideMetadata(GetType(CustomGroup), New FrameworkPropertyMetadata(GetType(CustomGroup)))
    End Sub
End Class
