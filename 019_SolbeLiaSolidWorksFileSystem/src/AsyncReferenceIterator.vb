Imports System.IO
Imports System.Threading
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad

''' <summary>
''' Reads the reference tree of a configuration through the Document Manager: each component of
''' the configuration, and the components of the configurations they reference, unless only the
''' top level is asked for. A reference that fails to read is kept as it is, and its exception
''' is returned with the result.
''' </summary>
Friend Class AsyncReferenceIterator
    Implements IDocumentReferenceIterator

    Private ReadOnly _configuration As Configuration

    Public Property ReadMassProperties As Boolean Implements IDocumentReferenceIterator.ReadMassProperties
    Public Property ReadSheetMetalBodyCutListItems As Boolean Implements IDocumentReferenceIterator.ReadSheetMetalBodyCutListItems
    Public Property ResolveComponents As ResolveComponentType Implements IDocumentReferenceIterator.ResolveComponents

    Friend Sub New(configuration As Configuration)
        _configuration = configuration
    End Sub

    Public Function Read(cancellationToken As CancellationToken, logger As ILogger, featureNames As IEnumerable(Of String), variableMapper As IDocumentReferenceIterator.VariableMapper,
                         partConfigurationGrouping As PartConfigurationGrouping, ignoreComponentDisplayStateSettings As Boolean, topLevelOnly As Boolean) As ReferenceIteratorResult Implements IDocumentReferenceIterator.Read
        Dim document = _configuration.Document
        Dim massProperties As IMassProperties = Nothing
        If Me.ReadMassProperties Then massProperties = document.GetMassProperties(_configuration.Name)
        Dim root As New SolidWorksDocumentReference(document.FullPath, _configuration.Name, massProperties)
        Dim exceptions As New List(Of Exception)
        Dim count = ReadChildren(root, _configuration, cancellationToken, topLevelOnly, exceptions)
        Return New ReferenceIteratorResult(root, count, exceptions)
    End Function

    Private Function ReadChildren(parent As SolbeLia.Cad.DocumentReference, configuration As Configuration, cancellationToken As CancellationToken, topLevelOnly As Boolean, exceptions As List(Of Exception)) As Integer
        Dim count = 0
        For Each reference In configuration.CreateReferenceReader().Read(cancellationToken)
            If cancellationToken.IsCancellationRequested Then Exit For
            parent.AddChild(reference)
            count += 1
            If topLevelOnly OrElse reference.IsSuppressed OrElse Not File.Exists(reference.ReferencedDocumentPath) Then Continue For
            Try
                Dim child = CType(configuration.Document.Context.GetDocument(reference.ReferencedDocumentPath), Document)
                count += ReadChildren(CType(reference, SolbeLia.Cad.DocumentReference), New Configuration(child, reference.ReferencedConfigurationName), cancellationToken, topLevelOnly, exceptions)
            Catch ex As Exception
                exceptions.Add(ex)
            End Try
        Next
        Return count
    End Function

End Class
