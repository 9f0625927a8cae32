' Lets the user edit an UploadFileCommand's file name and choose it through a single browse dialog
' that accepts any file. A chosen path goes through the link mode's GetRelativePath before it is
' stored, and the FileName getter applies GetRelativePath again to whatever the command holds.
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library.Application
Imports System.ComponentModel

Public Class UploadFileCommandEditorPresenter
    Inherits TypedCommandEditorPresenter(Of UploadFileCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)

        Dim fileFilter As New Text.StringBuilder
        fileFilter.Append("All files (*.*)|*.*")
        _browseCommand = New BrowseForFileCommand(commandPresenter.ServiceContainer, String.Empty, fileFilter.ToString, True, False)
    End Sub


#Region " Properties "
    Public Property FileName As String
        Get
            Return Me.CommandPresenter.LinkModePresenter.Mode.GetRelativePath(Me.Command.FileName)
        End Get
        Set(value As String)
            ' The value is stored exactly as given; only reading converts it.
            Me.Command.FileName = value
            OnPropertyChanged(New PropertyChangedEventArgs("FileName"))
        End Set
    End Property

    Private WithEvents _browseCommand As FileDialogCommand
    Public ReadOnly Property BrowseCommand As FileDialogCommand
        Get
            Return _browseCommand
        End Get
    End Property

#End Region

#Region " Command Handlers "
    Private Sub _browseCommand_Executed(sender As Object, e As EventArgs) Handles _browseCommand.Executed
        If CType(e, DialogResultEventArgs).Result = Windows.Forms.DialogResult.OK Then
            Me.FileName = Me.CommandPresenter.LinkModePresenter.Mode.GetRelativePath(Me._browseCommand.SelectedFileName)
        End If
    End Sub

    Private Sub _browseCommand_Executing(sender As Object, e As EventArgs) Handles _browseCommand.Executing
        ' Only the selected file is seeded here, with no initial directory; a cancelled dialog
        ' leaves FileName unchanged because the Executed handler checks for OK.
        Me._browseCommand.SelectedFileName = Me.CommandPresenter.LinkModePresenter.Mode.GetRelativePath(Me.FileName)
    End Sub
#End Region

End Class
