Imports System.ComponentModel
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.ObveVik

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Presenter of a document manager mode: the profile's user interface for the selected items,
    ''' the table view (shown in the panel, or detached in a window of its own) and the apply,
    ''' cancel and home commands.
    ''' </summary>
    Partial Public MustInherit Class DocumentManagerModePresenter

        Private _tableViewPresenter As TableViewPresenter
        Private _isTableViewCreated As Boolean
        Private _isTableViewVisible As Boolean
        Private _isTableViewDetached As Boolean
        Private ReadOnly _applyCommand As Library.SimpleCommand
        Private ReadOnly _cancelCommand As Library.SimpleCommand
        Private ReadOnly _showTableViewCommand As ShowTableViewCommand
        Private ReadOnly _hideTableViewCommand As HideTableViewCommand

        Protected Sub New(mode As DocumentManagerMode)
            MyBase.New(mode)
            _applyCommand = New Library.SimpleCommand(ServiceContainer, AddressOf Apply) With {.CanExecute = True}
            _cancelCommand = New Library.SimpleCommand(ServiceContainer, AddressOf Cancel) With {.CanExecute = True}
            _showTableViewCommand = New ShowTableViewCommand(Me) With {.CanExecute = True}
            _hideTableViewCommand = New HideTableViewCommand(Me) With {.CanExecute = True}
        End Sub

        Public Shadows ReadOnly Property Mode As DocumentManagerMode
            Get
                Return DirectCast(MyBase.Mode, DocumentManagerMode)
            End Get
        End Property

        ''' <summary>
        ''' The profile's user interface for the selected items; Nothing for modes without one.
        ''' </summary>
        Public Overridable ReadOnly Property ProfileUserInterface As UserInterfaceElementPresenter
            Get
                Return Nothing
            End Get
        End Property

        Protected Overridable Function CreateTableViewPresenter() As TableViewPresenter
            Return Nothing
        End Function

        ''' <summary>
        ''' The table view, made on first use; Nothing for modes without one.
        ''' </summary>
        Public ReadOnly Property TableViewPresenter As TableViewPresenter
            Get
                If Not _isTableViewCreated Then
                    _isTableViewCreated = True
                    _tableViewPresenter = CreateTableViewPresenter()
                End If
                Return _tableViewPresenter
            End Get
        End Property

        ''' <summary>
        ''' The variable of the selected item that the definition describes.
        ''' </summary>
        Public Function GetVariable(definition As VariableSection) As VariableProxy
            If definition Is Nothing Then Return Nothing
            Dim item = Mode.SelectedItem
            If item Is Nothing OrElse Not item.HasVariable(definition.Id) Then Return Nothing
            Return item.Variable(definition.Id)
        End Function

        Public ReadOnly Property ApplyCommand As Library.SimpleCommand
            Get
                Return _applyCommand
            End Get
        End Property

        Public ReadOnly Property CancelCommand As Library.SimpleCommand
            Get
                Return _cancelCommand
            End Get
        End Property

        Public ReadOnly Property ShowTableViewCommand As ShowTableViewCommand
            Get
                Return _showTableViewCommand
            End Get
        End Property

        Public ReadOnly Property HideTableViewCommand As HideTableViewCommand
            Get
                Return _hideTableViewCommand
            End Get
        End Property

        Public ReadOnly Property IsTableViewVisible As Boolean
            Get
                Return _isTableViewVisible
            End Get
        End Property

        Public ReadOnly Property IsTableViewDetached As Boolean
            Get
                Return _isTableViewDetached
            End Get
        End Property

        Protected Overridable Sub Apply()
            Mode.ApplyChanges()
            UpdateUserInterface()
        End Sub

        Protected Overridable Sub Cancel()
            Mode.CancelChanges()
            UpdateUserInterface()
        End Sub

        Public Sub ShowTableView()
            If TableViewPresenter Is Nothing Then Return
            _isTableViewVisible = True
            OnPropertyChanged(New PropertyChangedEventArgs("IsTableViewVisible"))
        End Sub

        Public Sub HideTableView()
            _isTableViewVisible = False
            OnPropertyChanged(New PropertyChangedEventArgs("IsTableViewVisible"))
        End Sub

        ''' <summary>
        ''' Shows the table view in a window of its own.
        ''' </summary>
        Public Sub DetachTableView()
            If TableViewPresenter Is Nothing Then Throw New InvalidOperationException("The mode has no table view.")
            _isTableViewDetached = True
            OnPropertyChanged(New PropertyChangedEventArgs("IsTableViewDetached"))
        End Sub

        Public Sub AttachTableView()
            If TableViewPresenter Is Nothing Then Throw New InvalidOperationException("The mode has no table view.")
            _isTableViewDetached = False
            OnPropertyChanged(New PropertyChangedEventArgs("IsTableViewDetached"))
        End Sub

        ''' <summary>
        ''' Refreshes the profile's user interface for the current selection.
        ''' </summary>
        Public Sub UpdateUserInterface(Optional selectedItem As Object = Nothing)
            Dim ui = ProfileUserInterface
            If ui Is Nothing Then Return
            ui.Update(Threading.CancellationToken.None)
            ui.RequestUpdateValue(Threading.CancellationToken.None)
        End Sub

        Private ReadOnly Property IDocumentManagerModePresenter_HomeCommand As ICommandPresenter Implements IDocumentManagerModePresenter.HomeCommand
            Get
                Return HomeCommand
            End Get
        End Property

        Private ReadOnly Property IDocumentManagerModePresenter_ApplyCommand As ICommandPresenter Implements IDocumentManagerModePresenter.ApplyCommand
            Get
                Return _applyCommand
            End Get
        End Property

        Private ReadOnly Property IDocumentManagerModePresenter_CancelCommand As ICommandPresenter Implements IDocumentManagerModePresenter.CancelCommand
            Get
                Return _cancelCommand
            End Get
        End Property

        Private ReadOnly Property IDocumentManagerModePresenter_ShowTableViewCommand As ICommandPresenter Implements IDocumentManagerModePresenter.ShowTableViewCommand
            Get
                Return _showTableViewCommand
            End Get
        End Property

        Private ReadOnly Property IDocumentManagerModePresenter_HideTableViewCommand As ICommandPresenter Implements IDocumentManagerModePresenter.HideTableViewCommand
            Get
                Return _hideTableViewCommand
            End Get
        End Property

        Private ReadOnly Property IDocumentManagerModePresenter_ProfileUserInterface As IProfileUserInterfacePresenter Implements IDocumentManagerModePresenter.ProfileUserInterface
            Get
                Return TryCast(ProfileUserInterface, IProfileUserInterfacePresenter)
            End Get
        End Property

        Private ReadOnly Property IDocumentManagerModePresenter_TableViewPresenter As ITableViewPresenter Implements IDocumentManagerModePresenter.TableViewPresenter
            Get
                Return TableViewPresenter
            End Get
        End Property

    End Class

End Namespace
