' Holds the shared state and events of a document context and publishes document lifecycle feeds
' to observers through the inherited NotifyOnNext. Derived classes call AddHandlers on each
' document they manage, so that its Disposed event reaches DocumentDisposedHandler, which
' unsubscribes and publishes a disposed feed. NotifyDocumentCreated publishes the matching created
' feed. The base versions of the document, file-type and login operations throw
' NotImplementedException, so a derived context must override the ones it supports.
Imports System.ComponentModel
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library
Imports Library = SolbeLia.Library

Public MustInherit Class DocumentContext
    Inherits SolbeLia.Library.ObservableBase(Of IDocumentContextFeed)

    Implements SolbeLia.Interfaces.Cad.IDocumentContext


    ''' <summary>
    ''' The service is only stored here, and ContextService returns it unchanged.
    ''' </summary>
    Sub New(contextService As SolbeLia.Interfaces.Cad.IDocumentContextService)
        _contextService = contextService

    End Sub

    Private _contextService As IDocumentContextService
    Public MustOverride ReadOnly Property ContextName As String Implements IDocumentContext.ContextName
    Public MustOverride ReadOnly Property ContextType As DocumentContextType Implements IDocumentContext.ContextType

    ''' <summary>
    ''' Returns Nothing unless overridden, so callers must allow for a context that reports no
    ''' active document path.
    ''' </summary>
    Public Overridable ReadOnly Property ActiveDocumentPath As String Implements IDocumentContext.ActiveDocumentPath
        Get
            Return Nothing
        End Get
    End Property

    Public Event ActiveDocumentChanging(sender As Object, e As EventArgs) Implements IDocumentContext.ActiveDocumentChanging
    ''' <summary>
    ''' Derived classes fire these events through the protected raisers because Visual Basic allows
    ''' RaiseEvent only inside the declaring class.
    ''' </summary>
    Protected Sub OnActiveDocumentChanging(e As EventArgs)
        RaiseEvent ActiveDocumentChanging(Me, e)
    End Sub

    Public Event ActiveDocumentChanged(sender As Object, e As ActiveDocChangedEventArgs) Implements IDocumentContext.ActiveDocumentChanged
    ''' <summary>
    ''' The typed event is raised first and a PropertyChanged for the name ActiveDocument follows,
    ''' so plain event handlers run before property-change listeners hear of the switch.
    ''' </summary>
    Protected Sub OnActiveDocumentChanged(e As ActiveDocChangedEventArgs)
        RaiseEvent ActiveDocumentChanged(Me, e)
        OnPropertyChanged(New PropertyChangedEventArgs("ActiveDocument"))
    End Sub

    Public Overridable Function DocumentExists(documentName As String) As Boolean Implements IDocumentContext.DocumentExists
        Throw New NotImplementedException
    End Function

    Public Overridable Function GetDocument(documentName As String) As IDocument Implements IDocumentContext.GetDocument
        Throw New NotImplementedException()
    End Function


    Public Overridable Function OpenDocument(documentPath As String) As IDocument Implements IDocumentContext.OpenDocument
        Throw New NotImplementedException
    End Function

    ''' <summary>
    ''' A null document raises ArgumentNullException before anything is subscribed.
    ''' DocumentDisposedHandler calls RemoveHandlers itself on disposal, so an override of either
    ''' method should call the base version to keep disposal feeds flowing.
    ''' </summary>
    Protected Overridable Sub AddHandlers(document As IDocument)
        If document Is Nothing Then
            Throw New ArgumentNullException("document")
        End If
        AddHandler document.Disposed, AddressOf DocumentDisposedHandler
    End Sub

    Protected Overridable Sub RemoveHandlers(document As IDocument)
        RemoveHandler document.Disposed, AddressOf DocumentDisposedHandler
    End Sub

    Protected Overridable Sub DocumentContextChangedHandler(sender As Object, e As EventArgs)

    End Sub

    Public ReadOnly Property ContextService As IDocumentContextService Implements IDocumentContext.ContextService
        Get
            Return _contextService
        End Get

    End Property

    Public Overridable Function GetDocumentType(fileName As String) As DocumentType Implements IDocumentContext.GetDocumentType
        Throw New NotImplementedException

    End Function

    Public Overridable Function GetFileExtension(documentType As DocumentType) As String Implements IDocumentContext.GetFileExtension
        Throw New NotImplementedException

    End Function

    Public Overridable Function GetOpenDocuments() As IDocument() Implements IDocumentContext.GetOpenDocuments
        Throw New NotImplementedException

    End Function

    Public Event PropertyChanged As PropertyChangedEventHandler Implements IDocumentContext.PropertyChanged
    Protected Overridable Sub OnPropertyChanged(e As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, e)
    End Sub

    Protected Overridable Sub OnContextIdle(e As ContextIdleEventArgs)
        RaiseEvent ContextIdle(Me, e)
    End Sub

    Public Event ContextIdle(sender As Object, e As ContextIdleEventArgs) Implements IDocumentContext.ContextIdle

    Public Overridable ReadOnly Property IsLoggedIn As Boolean Implements IDocumentContext.IsLoggedIn
        Get
            Throw New NotImplementedException
        End Get

    End Property

    Public Overridable Sub LogIn(params() As Object) Implements IDocumentContext.LogIn
        Throw New NotImplementedException

    End Sub

    Public Overridable Sub LogOut() Implements IDocumentContext.LogOut
        Throw New NotImplementedException

    End Sub

    ''' <summary>
    ''' The message combines the document's context type and FullPath. The source is the runtime
    ''' type name of the derived context, so a subclass named LocalContext gives the source
    ''' LocalContext.
    ''' </summary>
    Protected Sub NotifyDocumentCreated(document As IDocument)
        Me.NotifyOnNext(New DocumentCreatedFeed(
            $"{document.Context.ContextType} document {document.FullPath} was created", Me.GetType.Name,
            document.Context.ContextType, document.FullPath))
    End Sub

    ''' <summary>
    ''' The sender is cast to IDocument, so a sender of any other type raises InvalidCastException.
    ''' Handlers are removed before the feed is published, so this context stops listening even if
    ''' an observer throws. The feed stores OriginalFullPath, while the message text uses FullPath.
    ''' </summary>
    Private Sub DocumentDisposedHandler(sender As Object, e As EventArgs)
        Dim document As IDocument = CType(sender, IDocument)
        RemoveHandlers(document)
        Me.NotifyOnNext(New DocumentDisposedFeed(
            $"{document.Context.ContextType} document {document.FullPath} was disposed", Me.GetType.Name,
            document.Context.ContextType, document.OriginalFullPath))
    End Sub


    Public Overridable Function ResolveMissingReference(parentDocument As IDocument, missingReferencePath As String) As IDocument Implements IDocumentContext.ResolveMissingReference
        Throw New NotImplementedException
    End Function
End Class
