''' <summary>
''' Whether a setting is unspecified, per document, or per configuration.
''' </summary>
Public Enum ConfigurationSpecificity As Integer
    Unspecified = 0
    DocumentSpecific = 1
    ConfigurationSpecific = 2
End Enum
