Imports System.Windows

''' <summary>
''' The theme of a view ("Light" or "Dark"), set on the view and inherited by its elements.
''' </summary>
Public NotInheritable Class UserInterfaceTheme

    Private Sub New()
    End Sub

    Public Shared ReadOnly ThemeNameProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("ThemeName", GetType(String), GetType(UserInterfaceTheme),
                                            New FrameworkPropertyMetadata("Light", FrameworkPropertyMetadataOptions.Inherits))

    Public Shared Function GetThemeName(element As DependencyObject) As String
        Return CStr(element.GetValue(ThemeNameProperty))
    End Function

    Public Shared Sub SetThemeName(element As DependencyObject, value As String)
        element.SetValue(ThemeNameProperty, value)
    End Sub

End Class
