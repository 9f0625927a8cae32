' One name definition edited as a sequence of elements. Commands add and delete elements and move
' them left or right.
Namespace CopySettings.FileNames
Public Interface IDefinitionPresenter
    Inherits Application.IPresenter
    ReadOnly Property Id() As String
    Property Name() As String
    ReadOnly Property AddDefinitionElementCommand() As Application.ICommandPresenter
    ReadOnly Property DeleteDefinitionElementCommand() As Application.ICommandPresenter
    ReadOnly Property MoveDefinitionElementLeftCommand() As Application.ICommandPresenter
    ReadOnly Property MoveDefinitionElementRightCommand() As Application.ICommandPresenter
    ''' <summary>
    ''' Elements is read-only, so changes go through the commands, and SelectedElement holds the
    ''' element the user picked.
    ''' </summary>
    ReadOnly Property Elements() As IEnumerable(Of IDefinitionElementPresenter)
    Property SelectedElement() As IDefinitionElementPresenter
End Interface
End Namespace
