' Keeps an application mode informed of the active CAD document through an IDocumentContextService
' that CreateResources resolves from the Enterprise Library container. AddHandlers and
' RemoveHandlers read that field, so CreateResources must run before them and DisposeResources
' after them. The service's changing notice is re-raised as the mode's own ActiveDocumentChanging
' event. ActiveDocumentChanged is raised from the ActiveDocument setter. Both raisers move to the
' dispatcher when VerifyAccess fails.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library.Application
Imports System.ComponentModel

''' <summary>
''' Pairs an exception with a message already localized for display; both values are fixed by the
''' constructor and exposed read-only.
''' </summary>
Public Class RequestUserInterfaceEventArgs
    Inherits EventArgs

    Private _ex As Exception
    Private _localizedMessage As String
    Public Sub New(ex As Exception, localizedMessage As String)
        _ex = ex
        _localizedMessage = localizedMessage
    End Sub
    Public ReadOnly Property Exception As Exception
        Get
            Return _ex
        End Get
    End Property
    Public ReadOnly Property LocalizedMessage As String
        Get
            Return _localizedMessage
        End Get
    End Property
End Class

Partial Public Class Mode
    Inherits SolbeLia.Library.Application.Mode

    Private WithEvents _documentContextService As IDocumentContextService
    Private WithEvents _activeDocument As IDocument

    Public Sub New(application As IApplication)
        MyBase.New(application)
    End Sub

    Protected Overrides Sub CreateResources()
        MyBase.CreateResources()
        ' Any AddHandler call before this line would throw on a Nothing reference.
        _documentContextService = Microsoft.Practices.EnterpriseLibrary.Common.Configuration.EnterpriseLibraryContainer.Current.GetInstance(Of IDocumentContextService)()
    End Sub

    Protected Overrides Sub DisposeResources()
        ' Only the reference is dropped; RemoveHandlers dereferences this field, so it has to run
        ' before this clears it.
        _documentContextService = Nothing
    End Sub

    Protected Sub CreateScriptHost()

    End Sub

    Public Overrides Sub Activate()
        MyBase.Activate()
    End Sub

    Public Overrides Sub Terminate()
        MyBase.Terminate()
    End Sub

    Protected Overrides Sub AddHandlers()
        AddHandler _documentContextService.ActiveDocumentChanged, AddressOf ActiveDocumentChangedHandler
        AddHandler _documentContextService.ActiveDocumentChanging, AddressOf ActiveDocumentChangingHandler
    End Sub

    Protected Overrides Sub RemoveHandlers()
        RemoveHandler _documentContextService.ActiveDocumentChanged, AddressOf ActiveDocumentChangedHandler
        RemoveHandler _documentContextService.ActiveDocumentChanging, AddressOf ActiveDocumentChangingHandler
    End Sub

    Protected Sub ActiveDocumentChangingHandler(sender As Object, e As EventArgs)
        ' The service's sender and args are discarded: listeners always see this mode as sender
        ' and EventArgs.Empty.
        OnActiveDocumentChanging(EventArgs.Empty)
    End Sub

    Protected Sub ActiveDocumentChangedHandler(sender As Object, e As EventArgs)

    End Sub

    Public Event ActiveDocumentChanging As EventHandler(Of EventArgs)
    Protected Overridable Overloads Sub OnActiveDocumentChanging(e As EventArgs)
        If Me.VerifyAccess Then
            RaiseEvent ActiveDocumentChanging(Me, e)
        Else
            ' When VerifyAccess returns False, the same method is re-invoked through Dispatcher
            ' with the same args, so the event is raised from the dispatcher's side.
            Me.Dispatcher.Invoke(New Action(Of EventArgs)(AddressOf OnActiveDocumentChanging), e)
        End If
    End Sub

    Public Event ActiveDocumentChanged As EventHandler(Of EventArgs)
    Protected Overridable Overloads Sub OnActiveDocumentChanged(e As EventArgs)
        If Me.VerifyAccess Then
            RaiseEvent ActiveDocumentChanged(Me, e)
        Else
            Me.Dispatcher.Invoke(New Action(Of EventArgs)(AddressOf OnActiveDocumentChanged), e)
        End If
    End Sub

    Public ReadOnly Property DocumentContextService As IDocumentContextService
        Get
            Return _documentContextService
        End Get
    End Property

    Public Property ActiveDocument As IDocument
        Get
            Return _activeDocument
        End Get
        Private Set(value As IDocument)
            ' Reference comparison, so assigning the document that is already active raises
            ' neither event.
            If _activeDocument IsNot value Then
                _activeDocument = value
                OnActiveDocumentChanged(EventArgs.Empty)
                OnPropertyChanged(New PropertyChangedEventArgs("ActiveDocument"))
            End If
        End Set
    End Property
End Class
