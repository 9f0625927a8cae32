''' <summary>
''' Describes one selection by its kind, document, component, parent feature, referenced
''' configuration, name and native identifier, and can write itself as an XML element.
''' </summary>
Public Interface ISelectionInfo

    ReadOnly Property Type() As SelectionType

    ReadOnly Property DocumentFileName() As String

    ReadOnly Property ComponentFileName() As String

    ReadOnly Property ParentFeatureName() As String

    ReadOnly Property ReferencedConfiguration() As String

    ReadOnly Property Name() As String

    ReadOnly Property NativeIdentifier() As String


    Function ToXml() As System.Xml.Linq.XElement

End Interface
