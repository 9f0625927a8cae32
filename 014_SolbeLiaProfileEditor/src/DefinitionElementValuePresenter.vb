''' <summary>
''' Base for value items in a file name definition editor. At construction, each item builds its own
''' delete, move-left and move-right commands, all bound to the owning editor. Each item exposes a
''' DisplayName that raises change notification and renders itself through ToXml. ValuePresenters is
''' a fixed item that always shows "{Parent Value}" and serializes to an empty ParentValue element;
''' its editable flag defaults to False.
''' </summary>
Public MustInherit Class DefinitionElementValuePresenter
    Inherits DefinitionElementPresenter

#Region "Class Variables"

    Private _displayName As String
    Private _deleteCommand As Interfaces.Application.ICommandPresenter
    Private _moveLeftCommand As Interfaces.Application.ICommandPresenter
    Private _moveRightCommand As Interfaces.Application.ICommandPresenter

#End Region 'Class Variables

    ''' <summary>
    ''' Each subclass returns the element that stands for this value in the definition.
    ''' </summary>
    Friend MustOverride Function ToXml() As XElement

#Region "Constructor(s) & Finalizer(s)"

    Friend Sub New(editor As FileNameDefinitionEditorPresenterBase)
        MyBase.New(editor)

        _deleteCommand = New DeleteValueElementCommand(editor, Me)
        _moveLeftCommand = New MoveValueElementLeftCommand(editor, Me)
        _moveRightCommand = New MoveValueElementRightCommand(editor, Me)
    End Sub
#End Region 'Constructor(s) & Finalizer(s)

#Region "Public Properties"

    Public Property DisplayName As String
        Get
            Return _displayName
        End Get
        Protected Set(value As String)
            ' PropertyChanged is raised only when the name actually changes, so assigning the same
            ' name twice notifies once.
            If _displayName <> value Then
                _displayName = value
                OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(NameOf(DisplayName)))
            End If
        End Set
    End Property

    Public ReadOnly Property DeleteCommand As Interfaces.Application.ICommandPresenter
        Get
            Return _deleteCommand
        End Get
    End Property

    Public ReadOnly Property MoveLeftCommand As Interfaces.Application.ICommandPresenter
        Get
            Return _moveLeftCommand
        End Get
    End Property

    Public ReadOnly Property MoveRightCommand As Interfaces.Application.ICommandPresenter
        Get
            Return _moveRightCommand
        End Get
    End Property

#End Region 'Public Properties

#Region "Protected Methods"

    ''' <summary>
    ''' Forwards to FilenameEditor.UserMadeChanges, so every value item reports its edits through
    ''' the one shared editor.
    ''' </summary>
    Protected Sub UserMadeChanges()
        FilenameEditor.UserMadeChanges()
    End Sub

    ''' <summary>
    ''' Empty by default. Subclasses can override it to recompute DisplayName from their own state.
    ''' </summary>
    Protected Overridable Sub UpdateDisplayName()
    End Sub

#End Region 'Protected Methods

End Class

Public Class ValuePresenters
    Inherits DefinitionElementValuePresenter

    Friend Sub New(editor As FileNameDefinitionEditorPresenterBase, Optional editable As Boolean = False)
        MyBase.New(editor)
        DisplayName = "{Parent Value}"
        IsEditable = editable
    End Sub

    Friend Overrides Function ToXml() As XElement
        Return <fn:ParentValue
                       xmlns:fn="http://www.solbelia.com/Schemas/Cad/FileNames.1.2.0.xsd"/>
    End Function

End Class
