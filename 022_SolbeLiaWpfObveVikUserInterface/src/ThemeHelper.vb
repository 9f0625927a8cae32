' Switches a view between a light and a dark color palette by swapping resource dictionaries
' loaded from this assembly. The two dictionaries are created once and shared, so later calls find
' and remove exactly the objects they added earlier. The theme name comes from the application
' settings reached through the view's presenter.
Imports SolbeLia.Interfaces.Application
Imports System.Collections.ObjectModel
Imports System.Windows

Public Class ThemeHelper
    Private Shared _lightTheme As ResourceDictionary
    Private Shared _darkTheme As ResourceDictionary

    Shared Sub New()
        Dim assemblyName As String = GetType(ThemeHelper).Assembly.GetName().Name
        ' The first placeholder takes the assembly name and the second takes the suffix, so the
        ' files are Themes/ColorsLight.xaml and Themes/ColorsDark.xaml inside this assembly.
        Const uriFormat As String = "pack://application:,,,/{0};component/Themes/Colors{1}.xaml"

        Dim lightUri = New Uri(String.Format(uriFormat, assemblyName, "Light"))
        Dim darkUri = New Uri(String.Format(uriFormat, assemblyName, "Dark"))

        _lightTheme = New ResourceDictionary() With {.[Source] = lightUri}
        _darkTheme = New ResourceDictionary() With {.[Source] = darkUri}
    End Sub

    Public Shared Sub ApplyThemeTo(view As IView)
        Dim element = TryCast(view, FrameworkElement)
        ' Views that are not framework elements have no resources to change, so they are skipped.
        If element Is Nothing Then
            Return
        End If
        Dim settings As IApplicationSettings = view.Presenter.ServiceContainer.GetService(Of IApplicationSettings)()
        Dim themeName As String = Nothing
        Dim mergedDictionaries As Collection(Of ResourceDictionary) = Nothing
        If settings IsNot Nothing Then
            themeName = settings.Theme
            ' Inside a running application the palette is applied to the whole application;
            ' without an Application object, it is applied only to this element's resources.
            If Application.Current IsNot Nothing Then
                'Application level
                mergedDictionaries = Application.Current.Resources.MergedDictionaries
            Else
                'Control
                mergedDictionaries = element.Resources.MergedDictionaries
            End If
            If mergedDictionaries Is Nothing Then
                Return
            End If
            Select Case themeName
                Case "Light"
                    ' Removing the other palette first keeps only one palette merged, so its keys
                    ' cannot be shadowed by the other palette's keys.
                    If mergedDictionaries.Contains(_darkTheme) Then
                        mergedDictionaries.Remove(_darkTheme)
                    End If
                    If Not mergedDictionaries.Contains(_lightTheme) Then
                        mergedDictionaries.Add(_lightTheme)
                    End If
                Case "Dark"
                    If mergedDictionaries.Contains(_lightTheme) Then
                        mergedDictionaries.Remove(_lightTheme)
                    End If
                    If Not mergedDictionaries.Contains(_darkTheme) Then
                        mergedDictionaries.Add(_darkTheme)
                    End If
            End Select
            ' The theme name is stored on the element even when it matches neither palette; in
            ' that case the dictionaries are left as they were.
            element.SetValue(UserInterfaceTheme.ThemeNameProperty, themeName)
        End If
    End Sub
End Class
