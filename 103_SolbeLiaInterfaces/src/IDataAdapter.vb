' Supplies the collection type for document data adapters and a set of event argument classes for
' document notifications: destruction, renaming, invalidation and entity renaming. Each argument
' class keeps its values in private fields that are assigned only in its constructor. It exposes
' them through read-only properties, so every handler of one event sees the same values the raiser
' passed. Document name changes require a document, while the other argument classes check no
' argument.
Imports System.Collections.ObjectModel

''' <summary>
''' Observable so DocumentDataAdapter can attach to and detach from adapters as they are added or
''' removed.
''' </summary>
Public Class DocumentDataAdapterCollection
    Inherits ObservableCollection(Of IDocumentDataAdapter)

End Class

''' <summary>
''' Carries the document being destroyed. The constructor does not check its argument, so Document
''' can be Nothing and handlers should test it.
''' </summary>
Public Class DocumentDestroyedEventArgs
    Inherits EventArgs

    Private _document As IDocumentInfo

    Public Sub New(ByVal document As IDocumentInfo)
        _document = document
    End Sub

    Public ReadOnly Property Document() As IDocumentInfo
        Get
            Return _document
        End Get
    End Property

End Class

Public Class DocumentNameChangedEventArgs
    Inherits EventArgs

    Private _document As IDocumentInfo
    Private _oldName As String
    Private _newName As String

    ''' <summary>
    ''' Only document is required; oldName and newName may be Nothing.
    ''' </summary>
    Public Sub New(ByVal document As IDocumentInfo, ByVal oldName As String, ByVal newName As String)
        ' Rejecting a missing document here guarantees Document is never Nothing for handlers of
        ' this event, unlike the other argument classes here.
        If document Is Nothing Then
            Throw New ArgumentNullException("document")
        End If

        _document = document
        ' The names are stored without comparison, so oldName and newName may be equal or both
        ' Nothing.
        _oldName = oldName
        _newName = newName
    End Sub

    Public ReadOnly Property Document() As IDocumentInfo
        Get
            Return _document
        End Get
    End Property

    Public ReadOnly Property OldName() As String
        Get
            Return _oldName
        End Get
    End Property

    Public ReadOnly Property NewName() As String
        Get
            Return _newName
        End Get
    End Property

End Class

''' <summary>
''' Groups a document with a feature, a parameter and a configuration, each stored exactly as given
''' with no validation, so any combination of them may be set.
''' </summary>
Public Class InvalidateDocumentEventArgs
    Inherits EventArgs

    Private _document As IDocumentInfo
    Private _feature As IFeatureInfo
    Private _parameter As IParameterInfo
    Private _configuration As IConfigurationInfo

    ''' <summary>
    ''' Nothing is checked, so any of these may be Nothing. Handlers must test each one before use.
    ''' </summary>
    Public Sub New(ByVal document As IDocumentInfo, ByVal feature As IFeatureInfo, ByVal parameter As IParameterInfo, ByVal configuration As IConfigurationInfo)
        _document = document
        _feature = feature
        _parameter = parameter
        _configuration = configuration
    End Sub

    Public ReadOnly Property Document() As IDocumentInfo
        Get
            Return _document
        End Get
    End Property

    Public ReadOnly Property Feature() As IFeatureInfo
        Get
            Return _feature
        End Get
    End Property

    Public ReadOnly Property Parameter() As IParameterInfo
        Get
            Return _parameter
        End Get
    End Property

    Public ReadOnly Property Configuration() As IConfigurationInfo
        Get
            Return _configuration
        End Get
    End Property

End Class

''' <summary>
''' Reports a renamed entity inside a document. Every argument is stored as given, so OldName and
''' NewName may be equal or Nothing, and Document may be missing.
''' </summary>
Public Class EntityRenamedEventArgs
    Inherits EventArgs

    Private _document As IDocumentInfo
    Private _entityType As EntityType
    Private _entity As Object
    Private _oldName As String
    Private _newName As String

    ''' <summary>
    ''' Entity is untyped; entityType tells handlers what to cast it to. No argument is checked.
    ''' </summary>
    Public Sub New(ByVal document As IDocumentInfo, ByVal entityType As EntityType, ByVal entity As Object, ByVal oldName As String, ByVal newName As String)
        _document = document
        _entityType = entityType
        ' The untyped entity is passed through unchanged, and nothing checks that it matches
        ' entityType, so a mismatched cast in a handler fails only at run time.
        _entity = entity
        _oldName = oldName
        _newName = newName
    End Sub

    Public ReadOnly Property Document() As IDocumentInfo
        Get
            Return _document
        End Get
    End Property

    Public ReadOnly Property EntityType() As EntityType
        Get
            Return _entityType
        End Get
    End Property

    Public ReadOnly Property Entity() As Object
        Get
            Return _entity
        End Get
    End Property

    Public ReadOnly Property OldName() As String
        Get
            Return _oldName
        End Get
    End Property

    Public ReadOnly Property NewName() As String
        Get
            Return _newName
        End Get
    End Property

End Class
