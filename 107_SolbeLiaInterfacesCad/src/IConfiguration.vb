''' <summary>
''' This is disposable. IsDisposed is exposed so callers can test a configuration before they use
''' it.
''' </summary>
Public Interface IConfiguration
    Inherits IDisposable

    ReadOnly Property IsDisposed As Boolean
    ReadOnly Property Document As IDocument
    ReadOnly Property Name As String

    Function Activate() As Boolean
    Function CreateReferenceIterator() As IDocumentReferenceIterator
    Function CreateReferenceReader() As IDocumentReferenceReader
    ReadOnly Property ReferencedDocuments As IEnumerable(Of IDocumentReference)

    ''' <summary>
    ''' These members describe the tree of derived configurations. Configurations is keyed by
    ''' configuration name.
    ''' </summary>
    ReadOnly Property ParentConfiguration As IConfiguration
    ReadOnly Property Configurations As IDictionary(Of String, IConfiguration)
    ReadOnly Property AllDerivedConfigurations As IEnumerable(Of IConfiguration)
    ReadOnly Property DerivedConfigurationNames As IEnumerable(Of String)

    ''' <summary>
    ''' Gets the display state of the configuration component in its host assembly.
    ''' If the configuration is configuration specific, the value will be ComponentDisplayState.Promote.
    ''' </summary>
    ReadOnly Property ComponentDisplayState As ComponentDisplayState

    ReadOnly Property PartNumber As String

End Interface
