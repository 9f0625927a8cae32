Imports System.ComponentModel

''' <summary>
''' Interface for a provider of data for a document in a CAD system
''' </summary>
Public Interface IDocumentDataAdapter

    Event DocumentNameChanged As EventHandler(Of DocumentNameChangedEventArgs)
    Event InvalidateDocument As EventHandler(Of InvalidateDocumentEventArgs)
    Event DocumentDestroyed As EventHandler(Of DocumentDestroyedEventArgs)
    Event EntityRenamed As EventHandler(Of EntityRenamedEventArgs)

    ''' <summary>
    ''' Provides a selection provider. Will be set internally in the system
    ''' </summary>
    Property SelectionProvider As ISelectionProvider

    ''' <summary>
    ''' A single context name for the adapter, while GetContextName gives one per document file
    ''' name.
    ''' </summary>
    ReadOnly Property ContextName As String

    ''' <summary>
    ''' The four overloads answer separately for a file name, document, feature or parameter; True
    ''' from one says nothing about the others.
    ''' </summary>
    Function CanProvideDataFor(ByVal documentFileName As String) As Boolean

    Function CanProvideDataFor(ByVal document As IDocumentInfo) As Boolean

    Function CanProvideDataFor(ByVal feature As IFeatureInfo) As Boolean

    Function CanProvideDataFor(ByVal parameter As IParameterInfo) As Boolean

    Function GetDocumentInfo(ByVal documentName As String) As IDocumentInfo

    Function GetDocument(ByVal documentName As String) As IDocument

    ''' <summary>
    ''' Determine a context name (such as application window) for a given document.
    ''' </summary>
    Function GetContextName(ByVal documentFileName As String) As String

    ''' <summary>
    ''' Provides the names of all documents referencing a given one
    ''' </summary>
    Function GetReferencingDocuments(ByVal document As IDocumentInfo) As IDocumentInfo()

    ''' <summary>
    ''' Provides the all the referenced documents names
    ''' </summary>
    Function GetReferencedDocuments(ByVal document As IDocumentInfo) As IDocumentInfo()

    ''' <summary>
    ''' Provides a list of configurations for the given document
    ''' </summary>
    ''' <param name="document">The document</param>
    Function GetConfigurations(ByVal document As IDocumentInfo) As ConfigurationInfoCollection

    Function GetFeatures(ByVal document As IDocumentInfo) As FeatureInfoCollection

    ''' <summary>
    ''' Lists features under a given feature, where the overload above lists them for a document.
    ''' </summary>
    Function GetFeatures(ByVal feature As IFeatureInfo) As FeatureInfoCollection

    ''' <summary>
    ''' Provides a list of parameters for the given feature
    ''' </summary>
    ''' <param name="feature">The feature</param>
    Function GetParameters(ByVal feature As IFeatureInfo) As ParameterInfoCollection

    ''' <summary>
    ''' Provides the value of a parameter
    ''' </summary>
    ''' <param name="parameter">The parameter</param>
    ''' <param name="configuration">The configuration of this parameter</param>
    Function GetParameterValue(ByVal parameter As IParameterInfo, ByVal configuration As IConfigurationInfo) As ParameterValue

    ''' <summary>
    ''' Takes the same parameter and configuration as GetParameterValue and reports success as
    ''' Boolean.
    ''' </summary>
    Function SetParameterValue(ByVal parameter As IParameterInfo, ByVal configuration As IConfigurationInfo, ByVal newValue As ParameterValue) As Boolean

    ''' <summary>
    ''' Connection members act on one document each and report success as Boolean.
    ''' </summary>
    Function OpenConnection(ByVal document As IDocumentInfo) As Boolean

    Function CommitChanges(ByVal document As IDocumentInfo) As Boolean

    Function CloseConnection(ByVal document As IDocumentInfo) As Boolean

End Interface
