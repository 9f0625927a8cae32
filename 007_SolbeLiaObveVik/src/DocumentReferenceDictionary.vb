Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' The document references of one mode, one per path, configuration and feature, and the
    ''' documents they were read from (read once per path through the document context service).
    ''' </summary>
    Public Class DocumentReferenceDictionary

        Private ReadOnly _mode As DocumentManagerMode
        Private ReadOnly _references As New Dictionary(Of String, DocumentReference)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly _documents As New Dictionary(Of String, IDocument)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>
        ''' Raised when a value in the cache of an item or a reference of the mode changed.
        ''' </summary>
        Public Event CacheItemChanged As EventHandler(Of CacheItemChangedEventArgs)

        Public Sub New(mode As DocumentManagerMode)
            _mode = mode
        End Sub

        Public ReadOnly Property Mode As DocumentManagerMode
            Get
                Return _mode
            End Get
        End Property

        ''' <summary>
        ''' The cache items of all references whose values were changed and not yet applied.
        ''' </summary>
        Public ReadOnly Property UncommittedCacheItems As IEnumerable(Of CacheItem)
            Get
                Return _references.Values.
                    Where(Function(r) r.Cache IsNot Nothing).
                    SelectMany(Function(r) r.Cache.ItemsWithChanges).
                    ToList()
            End Get
        End Property

        Private Shared Function KeyOf(fullPath As String, configurationName As String, featureName As String) As String
            Return String.Join("|", If(fullPath, String.Empty), If(configurationName, String.Empty), If(featureName, String.Empty))
        End Function

        ''' <summary>
        ''' Gives the one reference for the path, configuration and feature, making it on first use.
        ''' With read set, the reference reads its document before it is returned.
        ''' </summary>
        Public Function GetReference(fullPath As String, Optional configurationName As String = Nothing, Optional featureName As String = Nothing, Optional read As Boolean = False) As DocumentReference
            Dim key = KeyOf(fullPath, configurationName, featureName)
            Dim reference As DocumentReference = Nothing
            If Not _references.TryGetValue(key, reference) Then
                reference = New DocumentReference(Me, fullPath, configurationName, featureName)
                _references.Add(key, reference)
            End If
            If read Then reference.Read()
            Return reference
        End Function

        ''' <summary>
        ''' The document at the path, read through the CAD session (the file system when there is
        ''' none); Nothing when it cannot be read.
        ''' </summary>
        Public Function GetDocument(fullPath As String, Optional configurationName As String = Nothing) As IDocument
            If String.IsNullOrEmpty(fullPath) Then Return Nothing
            Dim document As IDocument = Nothing
            If _documents.TryGetValue(fullPath, document) AndAlso Not document.IsDisposed Then Return document

            Dim service = _mode.Application.GetService(Of IDocumentContextService)()
            If service Is Nothing Then Return Nothing
            Dim context = If(service.GetContext(DocumentContextType.CadSession), service.GetContext(DocumentContextType.FileSystem))
            If context Is Nothing Then Return Nothing
            document = context.GetDocument(fullPath)?.Read(Threading.CancellationToken.None)
            If document Is Nothing Then
                Dim reader = context.CreateDocumentReader(fullPath)
                If reader IsNot Nothing Then document = reader.Read(Threading.CancellationToken.None)
            End If
            If document IsNot Nothing Then _documents(fullPath) = document
            Return document
        End Function

        Friend Sub NotifyCacheItemChanged(source As VariableSource, feed As CacheItemValueChangedFeed)
            RaiseEvent CacheItemChanged(source, New CacheItemChangedEventArgs(feed))
        End Sub

    End Class

    Public Class CacheItemChangedEventArgs
        Inherits EventArgs

        Public Sub New(feed As CacheItemValueChangedFeed)
            Me.Feed = feed
        End Sub

        Public ReadOnly Property Feed As CacheItemValueChangedFeed
    End Class

End Namespace
