''' <summary>
''' Base of the two item screens of the mode, each of which can switch to the other: create a new
''' item, or search an existing one.
''' </summary>
Public MustInherit Class CreateNewOrSearchPresenterBase
    Inherits ItemEditorPresenterBase

    Private ReadOnly _createNewItemCommand As Library.SimpleCommand
    Private ReadOnly _searchForExistingItemCommand As Library.SimpleCommand

    Protected Sub New(mode As SoveliaConnectorMode)
        MyBase.New(mode)
        _createNewItemCommand = New Library.SimpleCommand(ServiceContainer, Sub() mode.Execute(Sub() mode.Show(New CreateNewItemPresenter(mode)))) With {.CanExecute = Not TypeOf Me Is CreateNewItemPresenter}
        _searchForExistingItemCommand = New Library.SimpleCommand(ServiceContainer, Sub() mode.Execute(Sub() mode.Show(New SearchForExistingItemPresenter(mode)))) With {.CanExecute = Not TypeOf Me Is SearchForExistingItemPresenter}
    End Sub

    Public ReadOnly Property CreateNewItemCommand As Library.SimpleCommand
        Get
            Return _createNewItemCommand
        End Get
    End Property

    Public ReadOnly Property SearchForExistingItemCommand As Library.SimpleCommand
        Get
            Return _searchForExistingItemCommand
        End Get
    End Property

End Class
