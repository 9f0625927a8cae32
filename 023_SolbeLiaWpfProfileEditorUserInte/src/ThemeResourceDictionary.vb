' Loads a color theme dictionary named after a per-user registry value, which is read once and
' cached in a shared field for every instance; a missing, empty or "Legacy" value leaves the
' source unset.
Imports Microsoft.Win32
Imports System.ComponentModel
Imports System.Windows

Public Class ThemeResourceDictionary
    Inherits ResourceDictionary

    Private Shared themeValue As String = Nothing

    Public Sub New()
        Me.InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Dim obveVikTheme = Me.GetObveVikTheme()
        If String.IsNullOrEmpty(obveVikTheme) Or obveVikTheme = "Legacy" Then
            Return
        End If

        Me.Source = New Uri("/SolbeLia.Wpf.ProfileEditor.UserInterface;component/Themes/Colors" & obveVikTheme & ".xaml", UriKind.RelativeOrAbsolute)
    End Sub

    Private Function GetObveVikTheme() As String
        If themeValue Is Nothing = False Then
            Return themeValue
        End If

        Dim valueName As String = "Theme"
        Dim key As RegistryKey = Registry.CurrentUser
        Dim corekey As RegistryKey = key.OpenSubKey("Software\GarneRia Software\ObveVik 6\UserInterface")
        ' When the key is missing, nothing is cached, so each later instance queries the registry
        ' again.
        If corekey Is Nothing = True Then
            Return Nothing
        End If

        Dim value As String = corekey.GetValue(valueName)
        corekey.Close()
        themeValue = value
        Return value
    End Function
End Class
