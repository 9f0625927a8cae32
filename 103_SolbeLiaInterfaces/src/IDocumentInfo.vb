''' <summary>
''' Describes one document; ActiveConfiguration is a plain name, not an IConfigurationInfo, and only
''' meaningful where configurations are supported.
''' </summary>
Public Interface IDocumentInfo

    ''' <summary>
    ''' The document type
    ''' </summary>
    ReadOnly Property Type As DocumentType

    ''' <summary>
    ''' The file name of this document
    ''' </summary>
    ReadOnly Property FileName As String

    ''' <summary>
    ''' The full path of this document
    ''' </summary>
    ReadOnly Property FullPath As String

    ''' <summary>
    ''' The file extension of this document
    ''' </summary>
    ReadOnly Property FileExtension As String

    ''' <summary>
    ''' The active configuration of the document, if it is supported
    ''' </summary>
    ReadOnly Property ActiveConfiguration As String

End Interface
