''' <summary>
''' Document update feed that also exposes the active configuration.
''' </summary>
Public Interface IActiveConfigurationFeed
    Inherits IDocumentUpdateFeed

    ReadOnly Property ActiveConfiguration As IConfiguration

End Interface
