''' <summary>
''' Groups selections with their configurations and a configuration behavior setting.
''' </summary>
Public Interface ISelectedItemProxy

    ReadOnly Property Configurations As ConfigurationInfoCollection

    Property Selections As SelectionCollection

    Property Behavior As ConfigurationBehavior

End Interface
