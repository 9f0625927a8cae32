' Edits the lists section's cache path: the value is buffered in CachePath, loaded by
' RevertChanges and written back by CommitChanges. A browse-for-directory command can fill it from
' a folder dialog, and a help command shows the settings topic.
Imports SolbeLia.ObveVik
Imports System.ComponentModel
Imports SolbeLia.Library.Application
Imports System.Windows.Forms
Imports System.Windows.Input

Public Class ListsEditorPresenter
  Inherits GenericEditorPresenter(Of ListsSectionPresenter)

  Friend Sub New(ByVal section As ListsSectionPresenter,
                 ByVal editorClosed As EditorClosedDelegate)
    MyBase.New(section, editorClosed)

    _browseCommand = New BrowseForDirectoryCommand(Me.ServiceContainer, "Modes.ProfileEditorMode.ProfileSections.ByType.ClassificationSection.Rules.DirectoryRule.BrowseForFolderCommand")
    _showHelpCommand = New ShowHelpTopicCommand(Me.ServiceContainer, Function() section.Section.GetHelpTopic("Settings"))
  End Sub

  Private _showHelpCommand As ShowHelpTopicCommand
  Public ReadOnly Property ShowHelpCommand As ShowHelpTopicCommand
    Get
      Return _showHelpCommand
    End Get
  End Property

  Private _cachePath As String
  Public Property CachePath As String
    Get
      Return _cachePath
    End Get
    Set(ByVal value As String)
      ' VB string inequality treats Nothing and an empty string as equal, so switching between
      ' them raises no notification and reports no change.
      If _cachePath <> value Then
        _cachePath = value
        OnPropertyChanged("CachePath")
        UserMadeChanges()
      End If
    End Set
  End Property

  Protected Overrides Sub CommitChanges()
    MyBase.CommitChanges()
    SectionPresenter.Section.CachePath = _cachePath
  End Sub

  Protected Overrides Sub RevertChanges()
    MyBase.RevertChanges()
    ' Goes through the setter, so reloading a different stored value also calls UserMadeChanges.
    CachePath = SectionPresenter.Section.CachePath
  End Sub

  Private WithEvents _browseCommand As BrowseForDirectoryCommand

  Public ReadOnly Property BrowseForDirectoryCommand As ICommand
    Get
      Return _browseCommand
    End Get
  End Property

  Private Sub _browseCommand_Executed(sender As Object, e As EventArgs) Handles _browseCommand.Executed
    Dim dialogResult = TryCast(e, BrowseForDirectoryCommandExecutedEventArgs)
    ' Only a dialog closed with OK changes the path; other results or event argument types are
    ' ignored.
    If dialogResult IsNot Nothing AndAlso dialogResult.Result = Windows.Forms.DialogResult.OK Then
      CachePath = _browseCommand.SelectedDirectoryName
      OnPropertyChanged(New PropertyChangedEventArgs("CachePath"))
    End If
  End Sub

End Class
