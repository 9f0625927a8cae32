Imports System.ComponentModel
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library

Public Class DocumentContextService
    Inherits ObservableBase(Of IDocumentContextFeed)
    Implements IDocumentContextService

#Region " Fields "

    ''' <summary>
    ''' Maps each registered context to its own subscription, so that one subscription can be
    ''' disposed when that context is removed. Keys are unique, so a context is registered at most
    ''' once.
    ''' </summary>
    Private _availableContexts As New Dictionary(Of IDocumentContext, IDisposable)

#End Region 'Fields

#Region " Methods "

    ''' <summary>
    ''' Get a valid context which contains the specified document...
    ''' </summary>
    ''' <param name="documentFileName">Name of the document file.</param>
    ''' <returns></returns>
    ''' <remarks>In theory, multiple contexts could exist for a given document (ie.. you have open the Cad version of a drawing and you go to
    '''  look at it with SolidWorks). How we resolve this issue is that we return the last loaded viewer, in theory you should not have two 
    ''' contexts in the same viewer so it should not matter which context we retreive.</remarks>
    Private Function GetValidContextFor(documentFileName As String) As IDocumentContext
        ' The query runs again on each use. Count and Last each call DocumentExists on every
        ' context.
        Dim validContextQuery = From context In AvailableContexts Where context.DocumentExists(documentFileName) Select context

        If validContextQuery.Count > 0 Then
            ' When several contexts hold the file, the last match in AvailableContexts order wins.
            Return validContextQuery.Last
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Gets the open documents in all contexts.
    ''' </summary>
    ''' <returns>ReadOnlyDocumentCollection.</returns>
    Public Function GetOpenDocuments() As IDocument() Implements IDocumentContextService.GetOpenDocuments
        Dim cadContext = GetContext(DocumentContextType.CadSession) 'We only ever need to get the open documents from the cad context..
        ' Only the Cad context is asked for open documents. Documents open in other contexts are
        ' not listed.
        If cadContext Is Nothing Then Throw New InvalidOperationException("CadSession context was not found in this DocumentContextService.")
        Dim documents = cadContext.GetOpenDocuments

        'Have to convert the documents to DocumentProxy objects.....
        Dim convertedDocuments As New List(Of IDocument)
        For Each document In documents
            ' Each document is looked up again by FullPath, so callers get DocumentProxy wrappers
            ' rather than the objects from the Cad context.
            convertedDocuments.Add(Me.GetDocument(document.FullPath))
        Next

        Return convertedDocuments.ToArray()

    End Function

    ''' <summary>
    ''' Events from a context are raised again with this service as the sender, so consumers
    ''' subscribe once here instead of once per context.
    ''' </summary>
    Private Sub AddHandlers(context As IDocumentContext)
        AddHandler context.ActiveDocumentChanging, AddressOf ActiveDocumentChangingHandler
        AddHandler context.ActiveDocumentChanged, AddressOf ActiveDocumentChangedHandler
        AddHandler context.ContextIdle, AddressOf ContextIdleHandler
    End Sub

    Private Sub RemoveHandlers(context As IDocumentContext)
        RemoveHandler context.ActiveDocumentChanging, AddressOf ActiveDocumentChangingHandler
        RemoveHandler context.ActiveDocumentChanged, AddressOf ActiveDocumentChangedHandler
        RemoveHandler context.ContextIdle, AddressOf ContextIdleHandler
    End Sub

    Private Sub ActiveDocumentChangingHandler(sender As Object, e As EventArgs)
        Me.OnActiveDocumentChanging(e)
    End Sub

    Private Sub ActiveDocumentChangedHandler(sender As Object, e As ActiveDocChangedEventArgs)
        Me.OnActiveDocumentChanged(e)
    End Sub

    Private Sub ContextIdleHandler(sender As Object, e As ContextIdleEventArgs)
        Me.OnContextIdle(e)
    End Sub

    Public ReadOnly Property ActiveDocumentPath As String Implements IDocumentContextService.ActiveDocumentPath
        Get
            ' The first context with a non-empty path wins. The result is Nothing when no context
            ' has one.
            For Each context In _availableContexts.Keys  'Have to look at the possibility that there are more than one application contexts..
                If Not String.IsNullOrEmpty(context.ActiveDocumentPath) Then
                    Return context.ActiveDocumentPath
                End If
            Next
            Return Nothing
        End Get
    End Property 'ActiveDocument

    Public Event ActiveDocumentChanging As EventHandler(Of EventArgs) Implements IDocumentContextService.ActiveDocumentChanging

    Protected Overridable Sub OnActiveDocumentChanging(e As EventArgs)
        RaiseEvent ActiveDocumentChanging(Me, e)
    End Sub 'OnActiveDocumentChanging

    Public Event ActiveDocumentChanged As EventHandler(Of ActiveDocChangedEventArgs) Implements IDocumentContextService.ActiveDocumentChanged

    Protected Overridable Sub OnActiveDocumentChanged(e As ActiveDocChangedEventArgs)
        RaiseEvent ActiveDocumentChanged(Me, e)

        'When the active document changes, notify for the ActiveDocument property...
        OnPropertyChanged(New PropertyChangedEventArgs("ActiveDocument"))

    End Sub 'OnActiveDocumentChanged

    Public ReadOnly Property ContextName As String Implements IDocumentContextService.ContextName
        Get
            Return Me.GetType.Name
        End Get
    End Property 'ContextName

    Public ReadOnly Property ContextType As DocumentContextType Implements IDocumentContextService.ContextType
        Get
            ' Reports Document so that the service can be told apart from the contexts it
            ' aggregates.
            Return DocumentContextType.DocumentContextService
        End Get
    End Property 'ContextType

    Public Function DocumentExists(documentName As String) As Boolean Implements IDocumentContextService.DocumentExists
        Dim context = GetValidContextFor(documentName)
        Return context IsNot Nothing
    End Function

    Public Function GetDocument(documentName As String) As IDocument Implements IDocumentContextService.GetDocument
        Dim context = GetValidContextFor(documentName)

        If context IsNot Nothing Then
            'Each time we request the document from a context, we create a new proxy, 
            'the underlying object identity is still the same from context to context,
            'but the wrapper layers are created and destroyed uniquely for each context,
            'This serves two purposes: 
            '1. It means we can do something else to the document ie, read-only.. n/a yet.
            '2. It keeps the integrity of the internal document cache 
            'Needed to add this because we were getting internal objects leaving the context 
            ' objects leaving the context outside of the CaptiveDocument class, the problems were: 
            ' 1. inconsistent DocumentState beyond the control of the API..
            ' 2. In the iTemplateInstnaceManager.CreateInstance where we are using a viewer, it
            '    was actually causing the template proper being deleted and creating some issues
            Dim document = context.GetDocument(documentName)
            ' Each call builds a new proxy, so two calls for the same path never return the same
            ' reference.
            Dim documentProxy = New DocumentProxy(Me, document)
            Return documentProxy
        End If

        Return Nothing
    End Function

    Public Function ResolveMissingReference(parentDocument As IDocument, missingReferencePath As String) As IDocument Implements IDocumentContextService.ResolveMissingReference
        Dim doc As IDocument = Nothing
        For Each context In AvailableContexts
            Try
                ' The first non-Nothing result wins. A context that throws NotImplementedException
                ' is skipped, and any other exception propagates to the caller.
                doc = context.ResolveMissingReference(parentDocument, missingReferencePath)
                If doc IsNot Nothing Then Exit For
            Catch ex As NotImplementedException
            End Try
        Next
        Return doc
    End Function

    Public Function OpenDocument(documentPath As String) As IDocument Implements IDocumentContextService.OpenDocument
        Dim context = GetDocument(documentPath)
        ' Open is called on the proxy rather than on the context's own document. When no context
        ' holds the path, Nothing is returned and nothing is opened.
        If context IsNot Nothing Then context.Open()
        Return context
    End Function

    Public Sub AddContext(context As IDocumentContext) Implements IDocumentContextService.AddContext

        If Not _availableContexts.ContainsKey(context) Then

            'Implementing a form of push architecture... In the future this will
            'need to be more robust but for now when a new context is added notify
            'all consumers of the IDocumentService that a new context is in place..
            Dim lastActiveDocPath As String = String.Empty
            ' Nothing is turned into String.Empty, so the event args never carry Nothing for
            ' either path.
            If Not String.IsNullOrEmpty(Me.ActiveDocumentPath) Then
                lastActiveDocPath = Me.ActiveDocumentPath
            End If
      
            'Subscribe to notifications on the service contexts in this case it will be the BaseApplicationContext
            Dim applicationContextSub = context.Subscribe(AddressOf Me.NotifyOnNext,
                                                          AddressOf Me.NotifyOnError,
                                                          AddressOf Me.NotifyOnCompleted)

            ' Subscribe runs before the context is stored. If Subscribe throws, the context is
            ' never added and no handlers are attached.
            _availableContexts.Add(context, applicationContextSub)

            Dim newActiveDocPath As String = String.Empty
            If Not String.IsNullOrEmpty(Me.ActiveDocumentPath) Then
                newActiveDocPath = Me.ActiveDocumentPath
            End If

            'Event handler added and subscription created.. Now add handlers...
            Me.AddHandlers(context)

            'Notify any subscriber's for changes to AvailableContexts property
            OnPropertyChanged(New PropertyChangedEventArgs("AvailableContexts"))

            ' Adding a context can change which path ActiveDocumentPath reports, because the first
            ' context with a non-empty path wins. The event fires only when the path before and
            ' the path after differ.
            If lastActiveDocPath <> newActiveDocPath Then
                Dim args As New ActiveDocChangedEventArgs(lastActiveDocPath, newActiveDocPath)
                Me.OnActiveDocumentChanged(args)
            End If
        End If
    End Sub

    Public ReadOnly Property AvailableContexts As IDocumentContext() Implements IDocumentContextService.AvailableContexts
        Get
            Return _availableContexts.Keys.ToArray
        End Get
    End Property

    Public Sub RemoveContext(context As IDocumentContext) Implements IDocumentContextService.RemoveContext

        If _availableContexts.ContainsKey(context) Then

            ' The subscription is disposed before the context leaves the dictionary. No further
            ' NotifyOnNext calls come from it once it stops counting toward ActiveDocumentPath.
            Dim applicationContextSub As IDisposable = _availableContexts(context)
            applicationContextSub.Dispose()

            Dim lastActiveDocPath As String = String.Empty
            If Not String.IsNullOrEmpty(Me.ActiveDocumentPath) Then
                lastActiveDocPath = Me.ActiveDocumentPath
            End If

            _availableContexts.Remove(context)

            Dim newActiveDocPath As String = String.Empty
            If Not String.IsNullOrEmpty(Me.ActiveDocumentPath) Then
                newActiveDocPath = Me.ActiveDocumentPath
            End If

            'Subscription disposed.. Now remove handlers...
            Me.RemoveHandlers(context)

            'Notify any subscriber's for changes to AvailableContexts property
            OnPropertyChanged(New PropertyChangedEventArgs("AvailableContexts"))

            ' Removing the context that supplied the active path shifts it to the next context
            ' with a non-empty path, or to String.Empty. Either change raises
            ' ActiveDocumentChanged.
            If lastActiveDocPath <> newActiveDocPath Then
                Dim args As New ActiveDocChangedEventArgs(lastActiveDocPath, newActiveDocPath)
                Me.OnActiveDocumentChanged(args)
            End If
        End If
    End Sub

    Public ReadOnly Property ContextService As IDocumentContextService Implements IDocumentContextService.ContextService
        Get
            'This class is the service so we just want to return this entity the context.
            Return Me
        End Get
    End Property

    Public Function GetDocumentType(fileName As String) As DocumentType Implements IDocumentContextService.GetDocumentType
        Dim result As DocumentType = DocumentType.Unknown
        'Ideally, the best way to handle this is to create a class that handles this type of processing???
        For Each context In AvailableContexts
            Try
                result = context.GetDocumentType(fileName)
                ' DocumentType.Unknown means "not recognised", so the search moves on to the next
                ' context. The result is None when no context knows the file.
                If result <> DocumentType.Unknown Then Exit For
            Catch ex As NotImplementedException
            End Try
        Next
        Return result
    End Function

    Public Function GetFileExtension(documentType As DocumentType) As String Implements IDocumentContextService.GetFileExtension
        Dim result As String = String.Empty
        'Ideally, the best way to handle this is to create a class that handles this type of processing???
        For Each context In AvailableContexts
            Try
                result = context.GetFileExtension(documentType)
                ' With no contexts the result is String.Empty. Otherwise it is whatever the last
                ' context asked returned.
                If Not String.IsNullOrEmpty(result) Then Exit For
            Catch ex As NotImplementedException
            End Try
        Next
        Return result
    End Function

    Public Function GetContext(contextType As DocumentContextType) As IDocumentContext Implements IDocumentContextService.GetContext

        For Each context In _availableContexts.Keys  'Have to look at the possibility that there are more than one application contexts..
            ' The first registered context of the requested type is returned. This service is
            ' never a key, so asking for DocumentContextType.Document does not return Me.
            If context.ContextType = contextType Then
                Return context
            End If
        Next

        Return Nothing

    End Function

    Protected Overrides Sub Dispose(disposing As Boolean)
        ' The base class is disposed first, before the per-context subscriptions are released.
        MyBase.Dispose(disposing)

        If disposing Then
            ' A snapshot of the keys is iterated, and the dictionary is cleared only after the
            ' loop. Each subscription is disposed before its context.
            For Each context In _availableContexts.Keys.ToArray()
                'Dispose of the contents of the dictionary...
                Dim consumerSub As IDisposable = _availableContexts(context)
                consumerSub.Dispose()
                context.Dispose()
            Next
            _availableContexts.Clear()
        End If

    End Sub


#End Region 'Methods

#Region "INotifyPropertyChanged"

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged


    Protected Overridable Sub OnPropertyChanged(e As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, e)
    End Sub 'OnPropertyChanged

#End Region 'INotifyPropertyChanged

#Region "IDocumentContextService"

    Public Event ContextIdle As EventHandler(Of ContextIdleEventArgs) Implements IDocumentContextService.ContextIdle

    Protected Overridable Sub OnContextIdle(e As ContextIdleEventArgs)
        RaiseEvent ContextIdle(Me, e)
    End Sub 'OnContextIdle

    Public ReadOnly Property IsLoggedIn As Boolean Implements IDocumentContextService.IsLoggedIn
        Get
            Throw New NotImplementedException
        End Get
    End Property

    Public Sub LogIn(params() As Object) Implements IDocumentContextService.LogIn
        Throw New NotImplementedException
    End Sub

    Public Sub LogOut() Implements IDocumentContextService.LogOut
        Throw New NotImplementedException
    End Sub

#End Region

End Class
