' Code-behind of a dialog that edits a SettingResource. Clearing profiles changes only the
' in-memory setting. OK writes all settings to the registry and then closes. Cancel closes without
' writing, but any change made to the object in memory, such as a cleared profile list, stays in
' it.
#Region " Imports "

Imports System.Windows

Imports SolbeLia.Library.Settings

#End Region

Partial Public Class SettingsWindow

#Region " Public Properties "

    Public Shared ReadOnly SettingsProperty As DependencyProperty = _
                           DependencyProperty.Register("Settings", GetType(SettingResource), GetType(SettingsWindow), _
                                                       New FrameworkPropertyMetadata(Nothing))
    Public Property Settings() As SettingResource
        Get
            Return DirectCast(Me.GetValue(SettingsProperty), SettingResource)
        End Get
        Set(ByVal value As SettingResource)
            Me.SetValue(SettingsProperty, value)
        End Set
    End Property

#End Region

#Region " Methods "
    Private Sub ClearProfilesButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Settings is Nothing until a caller assigns it, and the click then does nothing.
        If Me.Settings IsNot Nothing Then
            Me.Settings.Sections("General").Settings("RecentlyActivatedProfiles").Value = String.Empty
        End If
    End Sub

    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.Settings.WriteToRegistry()
        Me.Close()
    End Sub

    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.Close()
    End Sub

#End Region

End Class
