' Keeps one ContextPresenter per document context from the context service, and raises a Contexts
' change so bound views re-read the array. Each report that AvailableContexts changed rebuilds the
' whole map. The rebuild runs only on the dispatcher thread, and calls from other threads are
' posted back to it.
Imports System.ComponentModel
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik
    Public Class ConnectionStatusPresenter
        Inherits PresenterBase
        Private WithEvents _contextService As IDocumentContextService
        ''' <summary>
        ''' Keyed by the context itself; cleared and refilled on every update, so presenters are
        ''' recreated rather than reused.
        ''' </summary>
        Private _contexts As New Dictionary(Of IDocumentContext, ContextPresenter)

        Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer)
            MyBase.New(serviceContainer)
            Me._contextService = serviceContainer.GetService(Of IDocumentContextService)()

            Me.UpdateContexts()
        End Sub

        Private Sub UpdateContexts()
            ' Off the dispatcher thread, the method re-posts itself with BeginInvoke, so the
            ' rebuild happens later rather than on the caller's thread.
            If Me.CheckAccess() Then
                Me._contexts.Clear()
                ' With no service the map stays empty, but the change notification is still
                ' raised.
                If Me._contextService IsNot Nothing Then
                    For Each context In Me._contextService.AvailableContexts
                        ' Skips a context that appears twice in the enumeration; only the first
                        ' one gets a presenter.
                        If Not Me._contexts.ContainsKey(context) Then
                            Me._contexts.Add(context, New ContextPresenter(Me.ServiceContainer, context.ContextName, context.ContextType))
                        End If
                    Next
                End If

                Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Me.Contexts)))
            Else
                Me.Dispatcher.BeginInvoke(New Action(AddressOf Me.UpdateContexts))
            End If
        End Sub

        Public ReadOnly Property Contexts() As ContextPresenter()
            Get
                ' Returns a new array snapshot on each read, in the dictionary's value order.
                Return Me._contexts.Values.ToArray()
            End Get
        End Property

        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)
            Me._contexts.Clear()
            Me._contextService = Nothing
        End Sub

        Private Sub _contextService_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _contextService.PropertyChanged
            ' Other property changes on the service are ignored.
            If e.PropertyName = NameOf(IDocumentContextService.AvailableContexts) Then
                Me.UpdateContexts()
            End If
        End Sub
    End Class
End Namespace
