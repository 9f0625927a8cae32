Imports System.ComponentModel
Imports System.Threading

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' An input that shows the variable's name as its header.
    ''' </summary>
    Public MustInherit Class HeaderInputPresenter(Of T As VariableTypeSection)
        Inherits InputPresenterBase(Of T)

        Protected Sub New(parent As UserInterfaceElementPresenter, section As VariableInputSection, keepUnchangedByUser As Boolean)
            MyBase.New(parent, section, keepUnchangedByUser)
        End Sub

        Protected Sub New(documentManagerModePresenter As DocumentManagerModePresenter, variable As VariableProxy, keepUnchangedByUser As Boolean)
            MyBase.New(documentManagerModePresenter, variable, keepUnchangedByUser)
        End Sub

    End Class

    ''' <summary>
    ''' Edits a variable as free text.
    ''' </summary>
    Public Class TextInputPresenter
        Inherits HeaderInputPresenter(Of TextVariableTypeSection)

        Private _value As String

        Public Sub New(parent As UserInterfaceElementPresenter, section As VariableInputSection, keepUnchangedByUser As Boolean)
            MyBase.New(parent, section, keepUnchangedByUser)
        End Sub

        Public Sub New(documentManagerModePresenter As DocumentManagerModePresenter, variable As VariableProxy, keepUnchangedByUser As Boolean)
            MyBase.New(documentManagerModePresenter, variable, keepUnchangedByUser)
        End Sub

        Public Property Value As String
            Get
                Return _value
            End Get
            Set(value As String)
                If _value <> value Then
                    _value = value
                    OnPropertyChanged(New PropertyChangedEventArgs("Value"))
                    RequestWriteValue()
                End If
            End Set
        End Property

        Public Overrides ReadOnly Property ReadonlyValue As String
            Get
                Return _value
            End Get
        End Property

        Protected Overrides Sub UpdateValue(token As CancellationToken)
            If IsDisposed OrElse token.IsCancellationRequested Then Return
            _value = VariableProxy.Value
            OnPropertyChanged(New PropertyChangedEventArgs("Value"))
            MyBase.UpdateValue(token)
        End Sub

        Protected Overrides Sub WriteValue(token As CancellationToken)
            Using PostprocessVariable()
                VariableProxy.Value = _value
            End Using
            MyBase.WriteValue(token)
        End Sub

    End Class

    ''' <summary>
    ''' Edits one part of a format expression. The selectors of one expression form a group in which
    ''' one selector at a time is active; the preview of each selector feeds the format preview.
    ''' </summary>
    Public Class SelectorPresenter
        Inherits HeaderInputPresenter(Of SelectorVariableTypeSection)

        Private _value As String
        Private _group As String = String.Empty
        Private _groupIndex As Integer
        Private _groupManager As ISelectorGroupManager
        Private _isActive As Boolean
        Private _previewListener As IPreviewListener

        Public Sub New(parent As UserInterfaceElementPresenter, section As VariableInputSection, keepUnchangedByUser As Boolean)
            MyBase.New(parent, section, keepUnchangedByUser)
        End Sub

        Public Sub New(documentManagerModePresenter As DocumentManagerModePresenter, variable As VariableProxy, keepUnchangedByUser As Boolean)
            MyBase.New(documentManagerModePresenter, variable, keepUnchangedByUser)
        End Sub

        Private ReadOnly Property SelectorProxy As VariableProxy.SelectorVariableTypeProxy
            Get
                Return TryCast(VariableProxy?.VariableType, VariableProxy.SelectorVariableTypeProxy)
            End Get
        End Property

        Public Property Group As String
            Get
                Return _group
            End Get
            Set(value As String)
                _group = value
            End Set
        End Property

        Public Property GroupIndex As Integer
            Get
                Return _groupIndex
            End Get
            Set(value As Integer)
                _groupIndex = value
            End Set
        End Property

        Public Property GroupManager As ISelectorGroupManager
            Get
                Return _groupManager
            End Get
            Set(value As ISelectorGroupManager)
                _groupManager = value
            End Set
        End Property

        Public Property PreviewListener As IPreviewListener
            Get
                Return _previewListener
            End Get
            Set(value As IPreviewListener)
                _previewListener = value
            End Set
        End Property

        ''' <summary>
        ''' Only the active selector of a group takes the user's selections; activating one tells the
        ''' group manager, which deactivates the others.
        ''' </summary>
        Public Property IsActive As Boolean
            Get
                Return _isActive
            End Get
            Set(value As Boolean)
                If _isActive = value Then Return
                _isActive = value
                OnPropertyChanged(New PropertyChangedEventArgs("IsActive"))
                If _groupManager IsNot Nothing Then
                    If value Then
                        _groupManager.OnActivated(Me)
                    Else
                        _groupManager.OnDeactivated(Me)
                    End If
                End If
            End Set
        End Property

        Public Property Value As String
            Get
                Return _value
            End Get
            Set(value As String)
                If _value <> value Then
                    _value = value
                    OnPropertyChanged(New PropertyChangedEventArgs("Value"))
                    RequestWriteValue()
                End If
            End Set
        End Property

        ''' <summary>
        ''' The text the selection gives in the format preview.
        ''' </summary>
        Public Property Preview As String
            Get
                Dim proxy = SelectorProxy
                If proxy Is Nothing Then Return _value
                Return proxy.GetPreviewValue()
            End Get
            Set(value As String)
                Dim proxy = SelectorProxy
                If proxy IsNot Nothing Then proxy.UpdatePreviewValue(value)
                OnPropertyChanged(New PropertyChangedEventArgs("Preview"))
                _previewListener?.OnPreviewChanged(Me)
            End Set
        End Property

        Public Overrides ReadOnly Property ReadonlyValue As String
            Get
                Return _value
            End Get
        End Property

        Public Overrides Sub UpdateVisibility(token As CancellationToken)
            Dim wasVisible = IsVisible
            MyBase.UpdateVisibility(token)
            If _groupManager Is Nothing OrElse wasVisible = IsVisible Then Return
            If IsVisible Then
                _groupManager.OnBecameVisible(Me)
            Else
                _groupManager.OnBecameInvisible(Me)
            End If
        End Sub

        Protected Overrides Sub UpdateValue(token As CancellationToken)
            If IsDisposed OrElse token.IsCancellationRequested Then Return
            _value = VariableProxy.Value
            OnPropertyChanged(New PropertyChangedEventArgs("Value"))
            OnPropertyChanged(New PropertyChangedEventArgs("Preview"))
            MyBase.UpdateValue(token)
        End Sub

        Protected Overrides Sub WriteValue(token As CancellationToken)
            Using PostprocessVariable()
                VariableProxy.Value = _value
            End Using
            _previewListener?.OnPreviewChanged(Me)
            MyBase.WriteValue(token)
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            _groupManager?.Unregister(Me)
            _previewListener = Nothing
            MyBase.Dispose(disposing)
        End Sub

    End Class

    ''' <summary>
    ''' Shows the value of a number sequence variable and a command that takes the next number.
    ''' </summary>
    Public Class NumberSequencePresenter
        Inherits HeaderInputPresenter(Of NumberSequenceVariableTypeSection)

        Private _value As String
        Private ReadOnly _getNextNumberCommand As Library.SimpleCommand

        Public Sub New(parent As UserInterfaceElementPresenter, section As VariableInputSection, keepUnchangedByUser As Boolean)
            MyBase.New(parent, section, keepUnchangedByUser)
            _getNextNumberCommand = New Library.SimpleCommand(ServiceContainer, AddressOf GetNextNumber) With {.CanExecute = True}
        End Sub

        Public Sub New(documentManagerModePresenter As DocumentManagerModePresenter, variable As VariableProxy, keepUnchangedByUser As Boolean)
            MyBase.New(documentManagerModePresenter, variable, keepUnchangedByUser)
            _getNextNumberCommand = New Library.SimpleCommand(ServiceContainer, AddressOf GetNextNumber) With {.CanExecute = True}
        End Sub

        Public ReadOnly Property GetNextNumberCommand As Library.SimpleCommand
            Get
                Return _getNextNumberCommand
            End Get
        End Property

        Public Property Value As String
            Get
                Return _value
            End Get
            Set(value As String)
                If _value <> value Then
                    _value = value
                    OnPropertyChanged(New PropertyChangedEventArgs("Value"))
                    RequestWriteValue()
                End If
            End Set
        End Property

        Public Overrides ReadOnly Property ReadonlyValue As String
            Get
                Return _value
            End Get
        End Property

        Private Sub GetNextNumber()
            Dim proxy = TryCast(VariableProxy?.VariableType, VariableProxy.NumberSequenceVariableTypeProxy)
            If proxy Is Nothing Then Return
            proxy.GetNextNumber()
            UpdateValue(CancellationToken.None)
        End Sub

        Protected Overrides Sub UpdateValue(token As CancellationToken)
            If IsDisposed OrElse token.IsCancellationRequested Then Return
            _value = VariableProxy.Value
            OnPropertyChanged(New PropertyChangedEventArgs("Value"))
            MyBase.UpdateValue(token)
        End Sub

        Protected Overrides Sub WriteValue(token As CancellationToken)
            Using PostprocessVariable()
                VariableProxy.Value = _value
            End Using
            MyBase.WriteValue(token)
        End Sub

    End Class

    ''' <summary>
    ''' Edits a date variable.
    ''' </summary>
    Public Class DatePresenter
        Inherits HeaderInputPresenter(Of DateVariableTypeSection)

        Private _value As Date?

        Public Sub New(parent As UserInterfaceElementPresenter, section As VariableInputSection, keepUnchangedByUser As Boolean)
            MyBase.New(parent, section, keepUnchangedByUser)
        End Sub

        Public Sub New(documentManagerModePresenter As DocumentManagerModePresenter, variable As VariableProxy, keepUnchangedByUser As Boolean)
            MyBase.New(documentManagerModePresenter, variable, keepUnchangedByUser)
        End Sub

        Private ReadOnly Property DateProxy As VariableProxy.DateVariableTypeProxy
            Get
                Return TryCast(VariableProxy?.VariableType, VariableProxy.DateVariableTypeProxy)
            End Get
        End Property

        Public Property Value As Date?
            Get
                Return _value
            End Get
            Set(value As Date?)
                If Not Nullable.Equals(_value, value) Then
                    _value = value
                    OnPropertyChanged(New PropertyChangedEventArgs("Value"))
                    RequestWriteValue()
                End If
            End Set
        End Property

        Public Overrides ReadOnly Property ReadonlyValue As String
            Get
                Return If(VariableProxy Is Nothing, String.Empty, VariableProxy.Value)
            End Get
        End Property

        Protected Overrides Sub UpdateValue(token As CancellationToken)
            If IsDisposed OrElse token.IsCancellationRequested Then Return
            Dim proxy = DateProxy
            If proxy IsNot Nothing Then _value = proxy.TypedValue
            OnPropertyChanged(New PropertyChangedEventArgs("Value"))
            MyBase.UpdateValue(token)
        End Sub

        Protected Overrides Sub WriteValue(token As CancellationToken)
            Dim proxy = DateProxy
            If proxy IsNot Nothing Then
                Using PostprocessVariable()
                    proxy.TypedValue = _value
                End Using
            End If
            MyBase.WriteValue(token)
        End Sub

    End Class

    ''' <summary>
    ''' A button that runs the activity of a command variable.
    ''' </summary>
    Public Class CommandVariableTypePresenter
        Inherits HeaderInputPresenter(Of CommandVariableTypeSection)

        Private ReadOnly _command As Library.SimpleCommand

        Public Sub New(parent As UserInterfaceElementPresenter, section As VariableInputSection, keepUnchangedByUser As Boolean)
            MyBase.New(parent, section, keepUnchangedByUser)
            _command = New Library.SimpleCommand(ServiceContainer, AddressOf Execute) With {.CanExecute = True}
        End Sub

        Public Sub New(documentManagerModePresenter As DocumentManagerModePresenter, variable As VariableProxy, keepUnchangedByUser As Boolean)
            MyBase.New(documentManagerModePresenter, variable, keepUnchangedByUser)
            _command = New Library.SimpleCommand(ServiceContainer, AddressOf Execute) With {.CanExecute = True}
        End Sub

        Public ReadOnly Property Command As Library.SimpleCommand
            Get
                Return _command
            End Get
        End Property

        Private Sub Execute()
            Dim proxy = TryCast(VariableProxy?.VariableType, VariableProxy.CommandVariableTypeProxy)
            If proxy Is Nothing OrElse proxy.Activity Is Nothing Then Return
            Dim mode = DocumentManagerModePresenter.Mode
            mode.Application.ExecuteWorkflowActivity(CancellationToken.None, proxy.Activity.Name, New Dictionary(Of String, Object))
        End Sub

    End Class

    ''' <summary>
    ''' Picks the value of a list variable from the rows of its list.
    ''' </summary>
    Partial Public Class ListPresenter2
        Inherits HeaderInputPresenter(Of ListVariableTypeSection)
        Implements IListProxyListener

        Private _value As String

        Public Sub New(parent As UserInterfaceElementPresenter, section As VariableInputSection, keepUnchangedByUser As Boolean)
            MyBase.New(parent, section, keepUnchangedByUser)
            ListProxy?.AddListener(Me)
        End Sub

        Public Sub New(documentManagerModePresenter As DocumentManagerModePresenter, variable As VariableProxy, keepUnchangedByUser As Boolean)
            MyBase.New(documentManagerModePresenter, variable, keepUnchangedByUser)
            ListProxy?.AddListener(Me)
        End Sub

        Public ReadOnly Property ListProxy As VariableProxy.ListVariableTypeProxy
            Get
                Return TryCast(VariableProxy?.VariableType, VariableProxy.ListVariableTypeProxy)
            End Get
        End Property

        Public Property Value As String
            Get
                Return _value
            End Get
            Set(value As String)
                If _value <> value Then
                    _value = value
                    OnPropertyChanged(New PropertyChangedEventArgs("Value"))
                    RequestWriteValue()
                End If
            End Set
        End Property

        Public Overrides ReadOnly Property ReadonlyValue As String
            Get
                Return _value
            End Get
        End Property

        Public Sub OnValueChanged(sender As VariableProxy.ListVariableTypeProxy) Implements IListProxyListener.OnValueChanged
            UpdateValue(CancellationToken.None)
        End Sub

        Protected Overrides Sub UpdateValue(token As CancellationToken)
            If IsDisposed OrElse token.IsCancellationRequested Then Return
            _value = VariableProxy.Value
            OnPropertyChanged(New PropertyChangedEventArgs("Value"))
            MyBase.UpdateValue(token)
        End Sub

        Protected Overrides Sub WriteValue(token As CancellationToken)
            Using PostprocessVariable()
                Dim proxy = ListProxy
                If proxy IsNot Nothing Then
                    proxy.SetValue(_value)
                Else
                    VariableProxy.Value = _value
                End If
            End Using
            MyBase.WriteValue(token)
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            ListProxy?.RemoveListener(Me)
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace
