''' <summary>
''' Dictionary of settings keyed by string; it adds no members of its own.
''' </summary>
Public Class SettingsDictionary
    Inherits Dictionary(Of String, SettingBase)

End Class
