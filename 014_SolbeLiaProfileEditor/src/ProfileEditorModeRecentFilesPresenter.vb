' Keeps the recent-documents list for the profile editor mode. Opening an entry records the usage
' and then hands the path to the mode. The list is read from and written back to the
' RecentlyOpenedDocuments setting in the General section of the application settings.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library
Imports SolbeLia.Library.Application
Imports SolbeLia.Library.Settings

Public Class ProfileEditorModeRecentFilesPresenter
    Inherits RecentFilesPresenter

    Private _mode As ProfileEditorMode
    Friend Sub New(mode As ProfileEditorMode)
        MyBase.New(mode.Application)
        _mode = mode
    End Sub

    Public ReadOnly Property Parent As ProfileEditorMode
        Get
            Return _mode
        End Get
    End Property

    ''' <summary>
    ''' Usage is recorded before the profile is opened, so it is logged even if OpenProfile then
    ''' throws.
    ''' </summary>
    Public Overrides Sub OpenDocument(path As String)
        UsageProxy.ProfileEditor.ApplicationMenu.OpenRecentProfile(path)
        Call _mode.OpenProfile(path)
    End Sub

    Public Overrides ReadOnly Property SerializedData As String
        Get
            ' The application's Settings must be a SettingResource, or DirectCast throws.
            Return DirectCast(_mode.Application.Settings, SettingResource).Sections("General").Settings("RecentlyOpenedDocuments").Value
        End Get
    End Property

    Public Overrides Sub SaveSettings()
        ' Nothing is written when no Serialize delegate is set, so the stored value is left as it
        ' was.
        If (Me.Serialize IsNot Nothing) Then
            Dim data As String = Me.Serialize.Invoke()
            DirectCast(_mode.Application.Settings, SettingResource).Sections("General").Settings("RecentlyOpenedDocuments").Value = data
        End If

    End Sub
End Class
