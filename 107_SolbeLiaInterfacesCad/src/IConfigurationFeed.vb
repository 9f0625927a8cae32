''' <summary>
''' Document update feed exposing the previous, parent and child configurations.
''' </summary>
Public Interface IConfigurationFeed
    Inherits IDocumentUpdateFeed

    ReadOnly Property PreviousConfiguration As IConfiguration
    ReadOnly Property ParentConfiguration As IConfiguration
    ReadOnly Property ChildConfiguration As IConfiguration

End Interface
