' Keeps a newest-first list of reported messages that a view can bind to, plus a command that
' empties the list. MessageService wraps each report in a MessagePresenter and inserts it at the
' front of an observable collection, which is also handed to the MessagePresenterCollection
' exposed as Messages. After every insert or clear it raises PropertyChanged for HasMessages.
' ClearCommand listens for that notification to switch CanExecute, and on execution calls back
' into Clear. Option Compare Text makes string comparisons in this file case-insensitive,
' including the property-name check in ClearCommand.
Option Compare Text

Imports SolbeLia.Interfaces.AutomateWorks
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library
Imports System.Collections.ObjectModel
Imports System.ComponentModel

Public Class MessageService : Inherits PresenterBase : Implements IMessageService


    Private _isExpanded As Boolean
    ''' <summary>
    ''' VB runs field initializers after MyBase.New, so Me already has its ServiceContainer when
    ''' ClearCommand's constructor reads it.
    ''' </summary>
    Private _clearCommand As New ClearCommand(Me)
    Private _actualItems As New ObservableCollection(Of IMessagePresenter)
    ''' <summary>
    ''' Every insert and clear below goes to _actualItems, the collection passed here, never to
    ''' _items directly.
    ''' </summary>
    Private _items As New MessagePresenterCollection(_actualItems)
    Private _selectedMessage As IMessagePresenter


    Public Sub New(serviceContainer As Interfaces.Application.IServiceContainer)
        MyBase.New(serviceContainer)
    End Sub




    Public Property IsExpanded As Boolean Implements IMessageService.IsExpanded
        Get
            Return _isExpanded
        End Get
        Set(ByVal value As Boolean)
            _isExpanded = value
            ' Raised on every set, even when the value does not change.
            OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(NameOf(IsExpanded)))
        End Set

    End Property

    Public ReadOnly Property ClearCommand As ICommandPresenter Implements IMessageService.ClearCommand
        Get
            Return _clearCommand
        End Get
    End Property


    Public ReadOnly Property HasMessages As Boolean Implements IMessageService.HasMessages
        Get
            ' Derived from the live count, so it has no setter that could notify; each method that
            ' changes _actualItems must raise HasMessages itself, or ClearCommand will not update.
            Return _actualItems.Count > 0
        End Get
    End Property

    Public ReadOnly Property Messages As MessagePresenterCollection Implements IMessageService.Messages
        Get
            Return _items
        End Get
    End Property

    Public Property SelectedMessage As IMessagePresenter Implements IMessageService.SelectedMessage
        Get
            Return _selectedMessage
        End Get
        Set(value As IMessagePresenter)
            ' Takes focus off the previous selection before switching, so focus set through this
            ' property follows the current selection. Assigning Nothing only removes focus from
            ' the old one.
            If Not _selectedMessage Is Nothing Then
                _selectedMessage.HasFocus = False
            End If
            _selectedMessage = value
            If Not _selectedMessage Is Nothing Then
                _selectedMessage.HasFocus = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' SelectedMessage is not reset here, so it can still refer to a presenter that is no longer in
    ''' the list.
    ''' </summary>
    Public Sub Clear() Implements IMessageService.Clear
        _actualItems.Clear()
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(HasMessages)))
    End Sub

    Public Sub ReportMessage(severity As Severity, message As String, source As String, focusable As IFocusable) Implements IMessageService.ReportMessage
        ' Inserting at index 0 keeps the newest message first. Reporting "A" and then "B" leaves
        ' the list as B, A.
        _actualItems.Insert(0, New MessagePresenter(ServiceContainer, severity, message, source, Nothing, focusable))
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(HasMessages)))
    End Sub

    Public Sub ReportMessage(message As String) Implements IMessageService.ReportMessage
        _actualItems.Insert(0, New MessagePresenter(ServiceContainer, Severity.Information, message, String.Empty, Nothing, Nothing))
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(HasMessages)))
    End Sub

    Public Sub ReportMessage(message As String, source As String) Implements IMessageService.ReportMessage
        _actualItems.Insert(0, New MessagePresenter(ServiceContainer, Severity.Information, message, source, Nothing, Nothing))
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(HasMessages)))
    End Sub

    Public Sub ReportMessage(message As String, source As String, exception As Exception) Implements IMessageService.ReportMessage
        _actualItems.Insert(0, New MessagePresenter(ServiceContainer, Severity.Exception, message, source, exception, Nothing))
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(HasMessages)))
    End Sub

    Public Sub ReportMessage(exception As Exception) Implements IMessageService.ReportMessage
        ' Message text and source are read from the exception itself, and severity is fixed to
        ' Exception. A Nothing argument fails at exception.Message, before anything is inserted.
        _actualItems.Insert(0, New MessagePresenter(ServiceContainer, Severity.Exception, exception.Message, exception.Source, exception, Nothing))
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(HasMessages)))
    End Sub

End Class

Public Class MessagePresenter : Inherits PresenterBase : Implements IMessagePresenter

    Private _exception As Exception
    Private _message As String
    Private _severity As Severity
    Private _source As String
    Private _focusable As IFocusable
    Private _hasFocus As Boolean


    ''' <summary>
    ''' Friend limits construction to this assembly, so presenters come from MessageService's report
    ''' methods in this file.
    ''' </summary>
    Friend Sub New(serviceContainer As Interfaces.Application.IServiceContainer, severity As Severity, message As String, source As String, ex As Exception, focusable As IFocusable)
        MyBase.New(serviceContainer)
        _severity = severity
        _message = message
        _source = source
        _exception = ex
        _focusable = focusable
    End Sub


    Public ReadOnly Property Exception As Exception Implements IMessagePresenter.Exception
        Get
            Return _exception
        End Get
    End Property

    Public ReadOnly Property Message As String Implements IMessagePresenter.Message
        Get
            Return _message
        End Get
    End Property

    Public ReadOnly Property Severity As Severity Implements IMessagePresenter.Severity
        Get
            Return _severity
        End Get
    End Property

    Public ReadOnly Property Source As String Implements IMessagePresenter.Source
        Get
            Return _source
        End Get
    End Property

    ''' <summary>
    ''' When a focusable target was supplied, focus is read from and written to that target rather
    ''' than the local flag. Selecting such a message therefore sets HasFocus on the target.
    ''' </summary>
    Public Property HasFocus As Boolean Implements IFocusable.HasFocus
        Get
            If _focusable Is Nothing Then
                Return _hasFocus
            Else
                Return _focusable.HasFocus
            End If
        End Get
        Set(value As Boolean)
            If _focusable Is Nothing Then
                _hasFocus = value
            Else
                _focusable.HasFocus = value
            End If
        End Set
    End Property

End Class


Public Class ClearCommand : Inherits CommandPresenterBase

    ''' <summary>
    ''' WithEvents is required for the Handles clause on _parent_PropertyChanged.
    ''' </summary>
    Private WithEvents _messageService As MessageService

    Friend Sub New(parent As MessageService)
        ' The second argument joins the two type names. A plain MessageService parent gives
        ' "MessageService_ClearCommand", while a derived service type would give its own name
        ' first.
        MyBase.New(parent.ServiceContainer, "Modes.AutomateMode.MessageService.ClearCommand", $"{parent.GetType().Name}_{GetType(ClearCommand).Name}")
        _messageService = parent
    End Sub

    Public ReadOnly Property MessageService As MessageService
        Get
            Return _messageService
        End Get
    End Property

    Private Sub _parent_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _messageService.PropertyChanged
        ' Only HasMessages notifications change CanExecute. Until the first report or clear,
        ' CanExecute keeps whatever value the base class gives it.
        If e.PropertyName = NameOf(_messageService.HasMessages) Then
            If _messageService.HasMessages Then
                CanExecute = True
            Else
                CanExecute = False
            End If
        End If
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        ' Clear raises HasMessages with an empty list, so this command disables itself through the
        ' handler above.
        MyBase.DoExecute(parameter)
        _messageService.Clear()
    End Sub

End Class
