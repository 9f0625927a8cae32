Imports System.Collections.Specialized
Imports System.IO
Imports System.Xml
Imports System.Xml.Schema

''' <summary>
''' An XML document of a family with several versions. Loading finds the version whose schema the
''' document validates against, newest first, and converts it step by step to the current version
''' with the style sheets of the style sheet source.
''' </summary>
Public MustInherit Class VersionedXmlDocument

    Private _schemaSource As ISchemaSource
    Private _styleSheetSource As IStyleSheetSource
    Private _definition As DocumentVersionDefinition
    Private _document As XDocument
    Private _fileName As String
    Private _directoryName As String
    Private _hasChanges As Boolean
    Private _documentIsNew As Boolean = True

    Public Event FileNameChanged As EventHandler
    Public Event DirectoryNameChanged As EventHandler
    Public Event HasChangesChanged As EventHandler
    Public Event Loaded As EventHandler
    Public Event Saved As EventHandler

#Region "ctor"
    ''' <summary>
    ''' Schemas from the Schemas folder of the application, style sheets from the resources of the
    ''' assembly that declares the document type.
    ''' </summary>
    Protected Sub New()
        _schemaSource = New SchemaSource()
        _styleSheetSource = New ResourceStyleSheetSource(Me)
    End Sub

    Protected Sub New(schemaSource As ISchemaSource, styleSheetSource As IStyleSheetSource)
        _schemaSource = schemaSource
        _styleSheetSource = styleSheetSource
    End Sub
#End Region

#Region "Overridables"
    ''' <summary>
    ''' The current version of the family, wrapping the versions before it.
    ''' </summary>
    Protected MustOverride Function CreateDefinition() As DocumentVersionDefinition

    ''' <summary>
    ''' Runs after a load has converted the document, before Loaded is raised.
    ''' </summary>
    Protected Overridable Sub LoadPostNotify(conversionResult As ConversionResult)
    End Sub
#End Region

#Region "Properties"
    Protected ReadOnly Property Definition As DocumentVersionDefinition
        Get
            If _definition Is Nothing Then
                _definition = CreateDefinition()
            End If
            Return _definition
        End Get
    End Property

    Public Property Document As XDocument
        Get
            Return _document
        End Get
        Protected Set(value As XDocument)
            If _document IsNot Nothing Then
                RemoveHandler _document.Changed, AddressOf Document_Changed
            End If
            _document = value
            If _document IsNot Nothing Then
                AddHandler _document.Changed, AddressOf Document_Changed
            End If
        End Set
    End Property

    Public ReadOnly Property DocumentElement As XElement
        Get
            Return _document.Root
        End Get
    End Property

    ''' <summary>
    ''' The file name without its folder. Setting a name with a folder also sets DirectoryName.
    ''' </summary>
    Public Property FileName As String
        Get
            Return _fileName
        End Get
        Set(value As String)
            If Not String.IsNullOrEmpty(Path.GetDirectoryName(If(value, String.Empty))) Then
                DirectoryName = Path.GetDirectoryName(value)
                value = Path.GetFileName(value)
            End If
            If value <> _fileName Then
                _fileName = value
                RaiseEvent FileNameChanged(Me, EventArgs.Empty)
            End If
        End Set
    End Property

    Public Property DirectoryName As String
        Get
            Return _directoryName
        End Get
        Set(value As String)
            If value <> _directoryName Then
                _directoryName = value
                RaiseEvent DirectoryNameChanged(Me, EventArgs.Empty)
            End If
        End Set
    End Property

    Public ReadOnly Property FullPath As String
        Get
            Return Path.Combine(If(_directoryName, String.Empty), If(_fileName, String.Empty))
        End Get
    End Property

    ''' <summary>
    ''' True until the document has been loaded from or saved to a file.
    ''' </summary>
    Public ReadOnly Property DocumentIsNewAndHasNotYetBeenSaved As Boolean
        Get
            Return _documentIsNew
        End Get
    End Property

    Public ReadOnly Property IsReadOnly As Boolean
        Get
            Return File.Exists(FullPath) AndAlso New FileInfo(FullPath).IsReadOnly
        End Get
    End Property

    Public ReadOnly Property HasChanges As Boolean
        Get
            Return _hasChanges
        End Get
    End Property
#End Region

#Region "Methods"
    Public Sub MarkAsDirty()
        SetHasChanges(True)
    End Sub

    ''' <summary>
    ''' Loads the file and takes its folder and name.
    ''' </summary>
    Public Function Load(fileName As String) As ConversionResult
        Using reader As XmlReader = XmlReader.Create(fileName)
            Return Load(reader, Path.GetFullPath(fileName))
        End Using
    End Function

    Public Function Load(reader As XmlReader) As ConversionResult
        Return Load(reader, Nothing)
    End Function

    Private Function Load(reader As XmlReader, fullPath As String) As ConversionResult
        Dim loadedDocument As XDocument = XDocument.Load(reader)

        '
        ' Find the version, newest first.
        '
        Dim errors As New Dictionary(Of DocumentVersion, StringCollection)
        Dim documentDefinition As DocumentVersionDefinition = Definition
        Do While documentDefinition IsNot Nothing
            Dim versionErrors As StringCollection = Validate(loadedDocument, documentDefinition)
            If versionErrors.Count = 0 Then
                Exit Do
            End If
            errors.Add(documentDefinition.Version, versionErrors)
            documentDefinition = documentDefinition.PreviousDefinition
        Loop
        If documentDefinition Is Nothing Then
            Throw New UnknownDocumentException(String.Format("The document is no known version of {0}.", Definition.Name), errors)
        End If

        '
        ' Convert one version at a time up to the current one.
        '
        Dim versions As New List(Of DocumentVersionDefinition)
        Dim newer As DocumentVersionDefinition = Definition
        Do While newer IsNot documentDefinition
            versions.Insert(0, newer)
            newer = newer.PreviousDefinition
        Loop
        Dim source As DocumentVersionDefinition = documentDefinition
        For Each target As DocumentVersionDefinition In versions
            Dim styleSheet = _styleSheetSource.GetStyleSheet(source, target)
            Dim converted = XmlProcessor.TransformXml(loadedDocument.Root.ToXPathNavigable(), styleSheet)
            loadedDocument = XDocument.Parse(converted.CreateNavigator().OuterXml)
            source = target
        Next

        Dim result As New ConversionResult(If(versions.Count = 0, ConversionLevel.None, ConversionLevel.Converted), Definition.Version)

        Document = loadedDocument
        If fullPath IsNot Nothing Then
            Me.FileName = fullPath
            _documentIsNew = False
        End If
        LoadPostNotify(result)
        ' A converted document differs from its file until it is saved.
        SetHasChanges(result.ConversionLevel <> ConversionLevel.None)
        RaiseEvent Loaded(Me, EventArgs.Empty)
        Return result
    End Function

    Public Sub Save()
        _document.Save(FullPath)
        _documentIsNew = False
        SetHasChanges(False)
        RaiseEvent Saved(Me, EventArgs.Empty)
    End Sub

    Public Sub SaveAs(fileName As String)
        Me.FileName = fileName
        Save()
    End Sub

    Private Function Validate(document As XDocument, definition As DocumentVersionDefinition) As StringCollection
        Dim schemas As XmlSchemaSet = Nothing
        If _schemaSource IsNot Nothing Then
            schemas = _schemaSource.GetSchemas(definition)
        End If
        If schemas Is Nothing Then
            Dim errors As New StringCollection
            errors.Add(String.Format("There is no schema for {0} {1}.", definition.Name, definition.Version))
            Return errors
        End If
        ' Validation passes an element the schemas do not declare, so the root is checked first.
        Dim rootName As New XmlQualifiedName(document.Root.Name.LocalName, document.Root.Name.NamespaceName)
        If Not schemas.GlobalElements.Contains(rootName) Then
            Dim errors As New StringCollection
            errors.Add(String.Format("The element {0} is not the root of {1} {2}.", document.Root.Name, definition.Name, definition.Version))
            Return errors
        End If
        Return XmlProcessor.ValidateXml(document.Root.ToXPathNavigable(), schemas).Errors
    End Function

    Private Sub SetHasChanges(value As Boolean)
        If value <> _hasChanges Then
            _hasChanges = value
            RaiseEvent HasChangesChanged(Me, EventArgs.Empty)
        End If
    End Sub

    Private Sub Document_Changed(sender As Object, e As XObjectChangeEventArgs)
        SetHasChanges(True)
    End Sub
#End Region

End Class
