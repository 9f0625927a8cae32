Imports System.ComponentModel
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library

''' <summary>
''' One step of the configurator being edited, with the editor of its command type (Nothing when
''' the type has none). Save applies the editor and writes the step back to its row.
''' </summary>
Public Class CommandPresenter
    Inherits PresenterBase

    Private ReadOnly _linkModePresenter As LinkModePresenter
    Private ReadOnly _command As Command
    Private ReadOnly _editor As CommandEditorPresenter

    Public Sub New(linkModePresenter As LinkModePresenter, command As Command)
        MyBase.New(linkModePresenter.ServiceContainer)
        _linkModePresenter = linkModePresenter
        _command = command
        Dim editorType = CommandEditorPresenter.FindEditorType(command.GetType())
        If editorType IsNot Nothing Then _editor = DirectCast(Activator.CreateInstance(editorType, Me), CommandEditorPresenter)
    End Sub

    Public ReadOnly Property LinkModePresenter As LinkModePresenter
        Get
            Return _linkModePresenter
        End Get
    End Property

    Public ReadOnly Property Command As Command
        Get
            Return _command
        End Get
    End Property

    Public ReadOnly Property Editor As CommandEditorPresenter
        Get
            Return _editor
        End Get
    End Property

    ''' <summary>
    ''' Applies the editor's values (a ValidationException leaves the row as it was) and writes the
    ''' step to its row; the workbook is saved by the spreadsheet program.
    ''' </summary>
    Public Sub Save()
        If _editor IsNot Nothing Then _editor.Apply()
        _linkModePresenter.Mode.Source.WriteCommand(_command)
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Command)))
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso _editor IsNot Nothing Then _editor.Dispose()
        MyBase.Dispose(disposing)
    End Sub

End Class
