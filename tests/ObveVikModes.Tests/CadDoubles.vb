Imports System.Threading
Imports Microsoft.Practices.ServiceLocation
Imports SolbeLia.Cad
Imports SolbeLia.Interfaces.Cad

' Test doubles for the abstract CAD model the copy and export readers walk: a context holding
' documents by path, documents with one configuration whose components are listed in memory, and
' the service locator through which the readers find the document context service.

Friend Class ModelContext
    Inherits DocumentContext

    Private ReadOnly _documents As New Dictionary(Of String, IDocument)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly _moved As New Dictionary(Of String, ModelDocument)(StringComparer.OrdinalIgnoreCase)

    Public Sub New()
        MyBase.New(Nothing)
    End Sub

    ''' <summary>Puts a context service holding this context where the readers look for it.</summary>
    Public Sub Register()
        Dim service As New DocumentContextService()
        service.AddContext(Me)
        Dim locator As New Locator(service)
        ServiceLocator.SetLocatorProvider(Function() locator)
    End Sub

    Public Function Add(path As String) As ModelDocument
        Dim doc As New ModelDocument(Me, path)
        _documents(path) = doc
        Return doc
    End Function

    ''' <summary>Adds a document whose direct read gives nothing; only resolving its path against a parent finds it.</summary>
    Public Function AddMoved(path As String) As ModelDocument
        _documents(path) = Nothing
        _moved(path) = New ModelDocument(Me, path)
        Return _moved(path)
    End Function

    Public Overrides Function ResolveMissingReference(parentDocument As IDocument, missingReferencePath As String) As IDocument
        Return _moved(missingReferencePath)
    End Function

    Public Overrides Function GetFileExtension(documentType As DocumentType) As String
        Return If(documentType = DocumentType.Drawing, ".slddrw", String.Empty)
    End Function

    Public Overrides ReadOnly Property ContextName As String
        Get
            Return "Model"
        End Get
    End Property

    Public Overrides ReadOnly Property ContextType As DocumentContextType
        Get
            Return DocumentContextType.FileSystem
        End Get
    End Property

    Public Overrides ReadOnly Property ActiveDocumentPath As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides Function DocumentExists(documentName As String) As Boolean
        Return _documents.ContainsKey(documentName)
    End Function

    Public Overrides Function GetDocument(documentName As String) As IDocument
        Return _documents(documentName)
    End Function

    Public Overrides Function CreateDocumentReader(documentPath As String) As IDocumentReader
        Return New ModelReader(CType(_documents(documentPath), ModelDocument))
    End Function

    Private Class ModelReader
        Inherits DocumentReader

        Public Sub New(document As ModelDocument)
            MyBase.New(document)
        End Sub

        Public Overrides Function Read(cancellationToken As CancellationToken, featureCallback As Func(Of IFeature, Boolean), Optional doInvoke As Boolean = True) As IDocument
            Return Document
        End Function
    End Class

    Public Overrides Function GetDocumentType(fileName As String) As DocumentType
        Return If(fileName.EndsWith(".sldasm", StringComparison.OrdinalIgnoreCase), DocumentType.Assembly, DocumentType.Part)
    End Function

    Private Class Locator
        Inherits ServiceLocatorImplBase

        Private ReadOnly _service As IDocumentContextService

        Public Sub New(service As IDocumentContextService)
            _service = service
        End Sub

        Protected Overrides Function DoGetInstance(serviceType As Type, key As String) As Object
            Return If(serviceType.IsInstanceOfType(_service), _service, Nothing)
        End Function

        Protected Overrides Function DoGetAllInstances(serviceType As Type) As IEnumerable(Of Object)
            Return {DoGetInstance(serviceType, Nothing)}
        End Function
    End Class
End Class

Friend Class ModelDocument
    Inherits Document

    Private ReadOnly _configuration As ModelConfiguration

    Public Sub New(context As IDocumentContext, path As String)
        MyBase.New(context, path)
        _configuration = New ModelConfiguration(Me)
        Configurations.Add(_configuration.Name, _configuration)
    End Sub

    Public Sub AddComponent(child As ModelDocument, Optional suppressed As Boolean = False)
        _configuration.Components.Add(New ModelReference(child.FullPath, suppressed))
    End Sub

    ''' <summary>The paths of the documents this one references outside its components.</summary>
    Public ReadOnly References As New List(Of String)

    Public Overrides Function GetReferencedDocuments() As String()
        Return References.ToArray()
    End Function

    Public Overrides Function GetActiveConfiguration() As IConfiguration
        Return _configuration
    End Function

    Public Overrides ReadOnly Property IsSheetMetal As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property IsWeldment As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Function Read(cancellationToken As CancellationToken) As IDocument
        Return Me
    End Function
End Class

Friend Class ModelConfiguration
    Inherits Configuration

    Public ReadOnly Components As New List(Of IDocumentReference)

    Public Sub New(document As IDocument)
        MyBase.New(document, "Default")
    End Sub

    Public Overrides Function CreateReferenceReader() As IDocumentReferenceReader
        Return New Reader(Me)
    End Function

    Public Overrides Function CreateReferenceIterator() As IDocumentReferenceIterator
        Throw New NotSupportedException()
    End Function

    Public Overrides ReadOnly Property PartNumber As String
        Get
            Return Name
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentDisplayState As ComponentDisplayState
        Get
            Return Nothing
        End Get
    End Property

    Private Class Reader
        Inherits DocumentReferenceReader

        Private ReadOnly _owner As ModelConfiguration

        Public Sub New(owner As ModelConfiguration)
            MyBase.New(owner)
            _owner = owner
        End Sub

        Public Overrides Function Read(cancellationToken As CancellationToken) As IEnumerable(Of IDocumentReference)
            Return _owner.Components
        End Function
    End Class
End Class

Friend Class ModelReference
    Inherits DocumentReference

    Private ReadOnly _path As String
    Private ReadOnly _suppressed As Boolean

    Public Sub New(path As String, suppressed As Boolean)
        _path = path
        _suppressed = suppressed
    End Sub

    Public Overrides ReadOnly Property IsVirtual As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overrides ReadOnly Property IsSuppressed As Boolean
        Get
            Return _suppressed
        End Get
    End Property
    Public Overrides ReadOnly Property Name As String
        Get
            Return IO.Path.GetFileNameWithoutExtension(_path)
        End Get
    End Property
    Public Overrides ReadOnly Property ReferencedConfigurationName As String
        Get
            Return Nothing
        End Get
    End Property
    Public Overrides ReadOnly Property ReferencedDocumentPath As String
        Get
            Return _path
        End Get
    End Property
    Public Overrides ReadOnly Property ExcludeFromBom As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overrides ReadOnly Property IsEnvelope As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overrides ReadOnly Property BomQuantity As Double
        Get
            Return 1
        End Get
    End Property
    Public Overrides ReadOnly Property HasBomQuantity As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overrides ReadOnly Property BomQuantityPropertyName As String
        Get
            Return Nothing
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentReference As String
        Get
            Return Nothing
        End Get
    End Property
    Public Overrides ReadOnly Property Key As String
        Get
            Return _path
        End Get
    End Property
    Public Overrides ReadOnly Property PartNumber As String
        Get
            Return Name
        End Get
    End Property
    Public Overrides ReadOnly Property ClassificationBitmask As ClassificationBitmask
        Get
            Return Nothing
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentDisplayState As ComponentDisplayState?
        Get
            Return Nothing
        End Get
    End Property
    Public Overrides ReadOnly Property MassProperties As IMassProperties
        Get
            Return Nothing
        End Get
    End Property
End Class
