' Presenters for the elements of a file name definition, and the commands that delete or reorder
' them. Each element presenter is tied to a FileNameDefinitionEditorPresenterBase and creates its
' own delete, move-left and move-right commands. Every command watches the editor's shared
' Elements collection and recomputes CanExecute whenever that collection changes, so moving or
' removing one element refreshes the commands of all elements. An executed command edits that
' collection directly and then reports the change through the editor's UserMadeChanges.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class CreateNewDefinitionElementPresenter
    Inherits Library.PresenterBase

    Private _contextMenu As FileNameDefinitionContextmenuItem
    Friend Sub New(editor As FileNameDefinitionEditorPresenterBase)
        MyBase.New(editor.ServiceContainer)

        _contextMenu = editor.CreateNewDefinitionElementContextMenu()
    End Sub

    Public ReadOnly Property ContextMenu As Interfaces.Application.IMenuItemPresenter
        Get
            Return _contextMenu
        End Get
    End Property
End Class

Public Class DefinitionElementPresenter
    Inherits Library.PresenterBase

    Private _filenameEditor As FileNameDefinitionEditorPresenterBase
    Private _isEditable As Boolean = False
    Private _element As FilenameDefinitionElementSection

    Friend Sub New(filenameEditor As FileNameDefinitionEditorPresenterBase, element As FilenameDefinitionElementSection)
        MyBase.New(filenameEditor.ServiceContainer)
        _filenameEditor = filenameEditor
        _element = element
    End Sub

    Public ReadOnly Property FilenameEditor As FileNameDefinitionEditorPresenterBase
        Get
            Return _filenameEditor
        End Get
    End Property

    Public Property IsEditable As Boolean
        Get
            Return _isEditable
        End Get
        Set
            ' Notification is raised only on an actual change, so assigning the same value again
            ' is silent.
            If _isEditable <> Value Then
                _isEditable = Value
                OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs(NameOf(IsEditable)))
            End If
        End Set
    End Property

    Public ReadOnly Property Element As FilenameDefinitionElementSection
        Get
            Return _element
        End Get
    End Property
End Class

Public MustInherit Class DefinitionElementPresenter(Of T As FilenameDefinitionElementSection)
    Inherits DefinitionElementPresenter

    Private _displayName As String

    ''' <summary>
    ''' Taking a T here is what lets the DirectCast in the shadowed Element property succeed.
    ''' </summary>
    Friend Sub New(editor As FileNameDefinitionEditorPresenterBase, element As T)
        MyBase.New(editor, element)
        ' Each command receives this presenter as the element it acts on, and finds it by identity
        ' in the editor's Elements collection.
        _deleteCommand = New DeleteValueElementCommand(editor, Me)
        _moveLeftCommand = New MoveValueElementLeftCommand(editor, Me)
        _moveRightCommand = New MoveValueElementRightCommand(editor, Me)
    End Sub

    ''' <summary>
    ''' This is Shadows, not Overrides, so code holding a plain DefinitionElementPresenter reference
    ''' still gets the untyped base Element.
    ''' </summary>
    Protected Shadows ReadOnly Property Element As T
        Get
            Return DirectCast(MyBase.Element, T)
        End Get
    End Property

    Public Property DisplayName As String
        Get
            Return _displayName
        End Get
        Protected Set
            ' Only derived classes set the name, and as with IsEditable, notification fires only
            ' when the text differs.
            If _displayName <> Value Then
                _displayName = Value
                OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs(NameOf(DisplayName)))
            End If
        End Set
    End Property

    Private _deleteCommand As ICommandPresenter
    Public ReadOnly Property DeleteCommand As ICommandPresenter
        Get
            Return _deleteCommand
        End Get
    End Property

    Private _moveLeftCommand As ICommandPresenter
    Public ReadOnly Property MoveLeftCommand As ICommandPresenter
        Get
            Return _moveLeftCommand
        End Get
    End Property

    Private _moveRightCommand As ICommandPresenter
    Public ReadOnly Property MoveRightCommand As ICommandPresenter
        Get
            Return _moveRightCommand
        End Get
    End Property

    Protected Sub UserMadeChanges()
        FilenameEditor.UserMadeChanges()
    End Sub

    ''' <summary>
    ''' Empty by default; derived presenters can override it to set DisplayName.
    ''' </summary>
    Protected Overridable Sub UpdateDisplayName()
    End Sub

End Class

Public Class DefinitionElementValueCommand
    Inherits Library.CommandPresenterBase

    Private _editor As FileNameDefinitionEditorPresenterBase
    Private _element As DefinitionElementPresenter

    Friend Sub New(editor As FileNameDefinitionEditorPresenterBase, element As DefinitionElementPresenter)
        MyBase.New(editor.ServiceContainer)
        _editor = editor
        _element = element

        ' _elements must be assigned before UpdateState runs, because the derived overrides read
        ' Elements; assigning the WithEvents field also hooks its CollectionChanged handler.
        _elements = editor.Elements
        UpdateState()
    End Sub

    Public ReadOnly Property Editor As FileNameDefinitionEditorPresenterBase
        Get
            Return _editor
        End Get
    End Property

    Public ReadOnly Property Element As DefinitionElementPresenter
        Get
            Return _element
        End Get
    End Property

    Private WithEvents _elements As Collections.ObjectModel.ObservableCollection(Of DefinitionElementPresenter)
    Public ReadOnly Property Elements As Collections.ObjectModel.ObservableCollection(Of DefinitionElementPresenter)
        Get
            Return _elements
        End Get
    End Property

    ''' <summary>
    ''' Clearing the WithEvents field unhooks the CollectionChanged handler, so a disposed command
    ''' stops reacting to the editor's list.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
        _elements = Nothing
        _element = Nothing
    End Sub

    Private Sub _elements_CollectionChanged(sender As Object, e As Collections.Specialized.NotifyCollectionChangedEventArgs) Handles _elements.CollectionChanged
        UpdateState()
    End Sub

    Protected Overridable Sub UpdateState()
    End Sub

End Class

Public Class DeleteValueElementCommand
    Inherits DefinitionElementValueCommand

    Friend Sub New(editor As FileNameDefinitionEditorPresenterBase, element As DefinitionElementPresenter)
        MyBase.New(editor, element)
    End Sub

    Protected Overrides Sub UpdateState()
        ' An element can be deleted wherever it sits, so this command is always enabled.
        MyBase.CanExecute = True
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        ' The selection is cleared before removal so the editor is not left selecting an element
        ' that is gone from its list.
        Editor.SelectedElement = Nothing
        Elements.Remove(Element)

        Editor.UserMadeChanges()
    End Sub
End Class

Public Class MoveValueElementLeftCommand
    Inherits DefinitionElementValueCommand

    Friend Sub New(editor As FileNameDefinitionEditorPresenterBase, element As DefinitionElementPresenter)
        MyBase.New(editor, element)
    End Sub

    Protected Overrides Sub UpdateState()
        MyBase.UpdateState()

        ' The first element cannot move left: for [A, B, C], A at index 0 is disabled while B and
        ' C are enabled.
        If Elements.IndexOf(Element) = 0 Then
            CanExecute = False
        Else
            CanExecute = True
        End If
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        Dim pos As Integer = Elements.IndexOf(Element)
        ' For B at index 1 this moves it to index 0; the resulting CollectionChanged event makes
        ' every command re-evaluate its state.
        Elements.Move(pos, pos - 1)

        Editor.UserMadeChanges()
    End Sub
End Class

Public Class MoveValueElementRightCommand
    Inherits DefinitionElementValueCommand

    Friend Sub New(editor As FileNameDefinitionEditorPresenterBase, element As DefinitionElementPresenter)
        MyBase.New(editor, element)
    End Sub

    Protected Overrides Sub UpdateState()
        MyBase.UpdateState()

        ' Enabled only if a later element exists: with three elements, indices 0 and 1 qualify,
        ' while index 2 (Count - 1) does not.
        If Elements.IndexOf(Element) < Elements.Count - 1 Then
            CanExecute = True
        Else
            CanExecute = False
        End If
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        Dim pos As Integer = Elements.IndexOf(Element)
        ' Swaps the element with its right neighbour, for example index 1 to 2, and raises one
        ' CollectionChanged that refreshes all commands.
        Elements.Move(pos, pos + 1)

        Editor.UserMadeChanges()
    End Sub
End Class
