' Declares what an open CAD document offers: read-only identity properties, events for renaming,
' invalidation and destruction, per-configuration parameter access, and lookup of configurations,
' features and document references.
Namespace Cad
Public Interface IDocument

    ReadOnly Property Type() As DocumentType

    ReadOnly Property FileName() As String

    ReadOnly Property FullPath() As String

    ReadOnly Property FileExtension() As String

    ReadOnly Property ActiveConfiguration() As String

    ReadOnly Property ContextName() As String

    Event NameChanged As EventHandler(Of EventArgs)

    Event Invalidated As EventHandler(Of EventArgs)

    Event Destroyed As EventHandler(Of EventArgs)

    Event EntityRenamed As EventHandler(Of EntityRenamedEventArgs)

    ''' <summary>
    ''' A parameter value is addressed by both the parameter and the configuration.
    ''' </summary>
    Function GetParameterValue(ByVal parameter As IParameterInfo, ByVal configuration As IConfigurationInfo) As ParameterValue

    Function SetParameterValue(ByVal parameter As IParameterInfo, ByVal configuration As IConfigurationInfo, ByVal newValue As ParameterValue) As Boolean


    Function GetConfigurations(ByVal document As IDocumentInfo) As ConfigurationInfoCollection

    Function GetFeatures() As FeatureInfoCollection

    ''' <summary>
    ''' Referencing documents come back as full IDocument instances, but GetReferencedDocuments
    ''' returns only IDocumentInfo descriptors.
    ''' </summary>
    Function GetReferencingDocuments(ByVal document As IDocumentInfo) As IDocument()

    Function GetReferencedDocuments(ByVal document As IDocumentInfo) As IDocumentInfo()

End Interface
End Namespace
