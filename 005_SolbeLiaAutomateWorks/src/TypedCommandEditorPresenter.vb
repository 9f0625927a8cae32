Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library

''' <summary>
''' Editor of a step: Activate reads the step into the editor's values, Apply validates them and
''' writes them to the step.
''' </summary>
Public MustInherit Class CommandEditorPresenter
    Inherits PresenterBase

    Private ReadOnly _commandPresenter As CommandPresenter

    Protected Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter.ServiceContainer)
        _commandPresenter = commandPresenter
    End Sub

    Public ReadOnly Property CommandPresenter As CommandPresenter
        Get
            Return _commandPresenter
        End Get
    End Property

    ''' <summary>
    ''' Reads the step's values into the editor.
    ''' </summary>
    Public Overridable Sub Activate(readDataFromModel As Boolean)
    End Sub

    ''' <summary>
    ''' Throws ValidationException when a value cannot be written to the step.
    ''' </summary>
    Protected Overridable Sub Validate()
    End Sub

    ''' <summary>
    ''' Writes the editor's values to the step.
    ''' </summary>
    Protected Overridable Sub UpdateCommand()
    End Sub

    Public Sub Apply()
        Validate()
        UpdateCommand()
    End Sub

    ''' <summary>
    ''' The editor of the given command type: the one typed on it, or on its nearest base type.
    ''' </summary>
    Friend Shared Function FindEditorType(commandType As Type) As Type
        Dim editors = GetType(CommandEditorPresenter).Assembly.GetTypes().Where(Function(t) Not t.IsAbstract AndAlso GetType(CommandEditorPresenter).IsAssignableFrom(t)).ToList()
        Dim current = commandType
        While current IsNot Nothing
            Dim match = editors.FirstOrDefault(Function(t) EditedType(t) Is current)
            If match IsNot Nothing Then Return match
            current = current.BaseType
        End While
        Return Nothing
    End Function

    Private Shared Function EditedType(editorType As Type) As Type
        Dim current = editorType
        While current IsNot Nothing
            If current.IsGenericType AndAlso current.GetGenericTypeDefinition() Is GetType(TypedCommandEditorPresenter(Of )) Then Return current.GetGenericArguments()(0)
            current = current.BaseType
        End While
        Return Nothing
    End Function

End Class

''' <summary>
''' Editor of the steps of type T.
''' </summary>
Public MustInherit Class TypedCommandEditorPresenter(Of T As Command)
    Inherits CommandEditorPresenter

    Protected Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

    Public ReadOnly Property Command As T
        Get
            Return DirectCast(CommandPresenter.Command, T)
        End Get
    End Property

End Class

''' <summary>
''' Editor of a PDM step.
''' </summary>
Public MustInherit Class PdmCommandEditor(Of T As Command)
    Inherits TypedCommandEditorPresenter(Of T)

    Protected Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

''' <summary>
''' Editor of a PDM step on one file.
''' </summary>
Public MustInherit Class PdmFileCommandEditor(Of T As Command)
    Inherits PdmCommandEditor(Of T)
    Implements IPdmFileCommandEditorPresenter

    Protected Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

''' <summary>
''' Editor of a PDM step on the files of a folder.
''' </summary>
Public MustInherit Class PdmFolderCommandEditor(Of T As Command)
    Inherits PdmCommandEditor(Of T)
    Implements IPdmFolderCommandEditorPresenter

    Protected Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class

Public Interface IPdmFileCommandEditorPresenter
    Inherits SolbeLia.Interfaces.Application.IPresenter
End Interface

Public Interface IPdmFolderCommandEditorPresenter
    Inherits SolbeLia.Interfaces.Application.IPresenter
End Interface

''' <summary>
''' A value of a step editor that cannot be written to the step.
''' </summary>
Public Class ValidationException
    Inherits Exception

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

End Class
