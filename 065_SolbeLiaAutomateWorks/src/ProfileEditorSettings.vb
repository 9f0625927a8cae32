''' <summary>
''' Adds no members, so its settings behaviour is entirely that of SettingResource.
''' </summary>
Public Class ProfileEditorSettings
    Inherits SolbeLia.Library.Settings.SettingResource
End Class
