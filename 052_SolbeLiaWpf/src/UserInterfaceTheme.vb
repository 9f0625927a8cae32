Imports System
Imports System.Windows

''' <summary>
''' Class to set the controls theme
''' </summary>
''' <remarks>Attach this property to your UI-framework and addapt the resources</remarks>
Public Class UserInterfaceTheme
    Inherits FrameworkElement

    ''' <summary>
    ''' Property to add the theme to your loaded controls
    ''' </summary>
    Public Shared ThemeNameProperty As DependencyProperty _
        = DependencyProperty.RegisterAttached("ThemeName",
        GetType(String),
        GetType(UserInterfaceTheme),
        New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.AffectsMeasure Or FrameworkPropertyMetadataOptions.AffectsRender Or FrameworkPropertyMetadataOptions.Inherits))

    ''' <summary>
    ''' Getter for theme
    ''' </summary>
    ''' <param name="obj">The dependeny object to set a theme</param>
    ''' <returns>The current theme name</returns>
    Public Shared Function GetThemeName(ByVal obj As DependencyObject) As String
        ' The property inherits, so a value set on an ancestor is returned for every
        ' descendant that does not set its own. The result is Nothing when no element on the
        ' path sets it.
        Return CStr(obj.GetValue(ThemeNameProperty))
    End Function

    ''' <summary>
    ''' Setter for theme
    ''' </summary>
    ''' <param name="obj">The dependeny object to set a theme</param>
    ''' <param name="value">The current theme name</param>
    Public Shared Sub SetThemeName(ByVal obj As DependencyObject, ByVal value As String)
        ' A change remeasures and rerenders the affected elements because of the
        ' AffectsMeasure and AffectsRender options.
        obj.SetValue(ThemeNameProperty, value)
    End Sub
End Class
