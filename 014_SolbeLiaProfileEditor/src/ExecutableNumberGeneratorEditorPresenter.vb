' Holds the editing state for a section whose number generator is built from the section's own
' settings. It exposes a help command, a test command, the last test number and a flag that
' enables the counter editor. UpdateState sets the flag by trying to build a generator. It reruns
' when the profile is loaded, saved or given another directory, and after each commit or revert.
' The test command writes its result back through CounterTestValue.
Imports SolbeLia.ObveVik
Imports System.ComponentModel
Imports SolbeLia.Library
Imports SolbeLia.NumberGenerator


Public Class ExecutableNumberGeneratorEditorPresenter
  Inherits GenericEditorPresenter(Of ExecutableNumberGeneratorSectionPresenter)

#Region " Private data "

  ''' <summary>
  ''' Declared WithEvents so the three profile handlers below attach to it; clearing it in Dispose
  ''' detaches them, so later profile events no longer reach UpdateState.
  ''' </summary>
  Private WithEvents _profile As Profile
  Private _counterValueHelpCommand As ShowHelpTopicCommand
  Private _testNumberGeneratorCommand As TestExecutableNumberGeneratorCommand
  Private _counterTestValue As String
  Private _enableCounterEditor As Boolean

#End Region

#Region " Constructors "

  Friend Sub New(section As ExecutableNumberGeneratorSectionPresenter, editorClosed As EditorClosedDelegate)

    MyBase.New(section, editorClosed)

    Me._testNumberGeneratorCommand = New TestExecutableNumberGeneratorCommand(Me)
    Me._profile = section.RootSectionPresenter.Profile

    ' Runs only after _profile is set, because UpdateState does nothing while _profile is Nothing.
    UpdateState()

    Me._counterValueHelpCommand = New ShowHelpTopicCommand(Me.ServiceContainer, Function() section.Section.GetHelpTopic("CounterValue"))
  End Sub

#End Region

#Region " Public methods "

#Region " Public properties "

  Public ReadOnly Property CounterValueHelpCommand As ShowHelpTopicCommand
    Get
      Return Me._counterValueHelpCommand
    End Get
  End Property

  Public ReadOnly Property TestNumberGeneratorCommand As TestExecutableNumberGeneratorCommand
    Get
      Return Me._testNumberGeneratorCommand
    End Get
  End Property

  Public Property CounterTestValue As String
    Get
      Return Me._counterTestValue
    End Get
    Set(value As String)
      ' Raises PropertyChanged only on a real change, so storing the same test number twice
      ' notifies once.
      If Me._counterTestValue <> value Then
        Me._counterTestValue = value

        Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Me.CounterTestValue)))
      End If
    End Set
  End Property

  Public ReadOnly Property EnableCounterEditor As Boolean
    Get
      Return Me._enableCounterEditor
    End Get
  End Property

  Private Sub _profile_DirectoryNameChanged(sender As Object, e As EventArgs) Handles _profile.DirectoryNameChanged

    UpdateState()
  End Sub

  Private Sub _profile_Loaded(sender As Object, e As EventArgs) Handles _profile.Loaded

    UpdateState()
  End Sub

  Private Sub _profile_Saved(sender As Object, e As EventArgs) Handles _profile.Saved

    UpdateState()
  End Sub

#End Region

#Region " Protected methods "

  Protected Overrides Sub CommitChanges()

    MyBase.CommitChanges()

    Me.UpdateState()
  End Sub

  Protected Overrides Sub RevertChanges()

    MyBase.RevertChanges()

    Me.UpdateState()
  End Sub

#End Region

#Region " Private methods "

  Private Sub UpdateState()

    ' If a generator builds without throwing, the counter editor is enabled; any exception,
    ' whatever its type, disables it. The notification is raised even when the flag keeps its
    ' value.
    If Not Me.IsDisposed AndAlso Me._profile IsNot Nothing Then

      Try

        Me.SectionPresenter.Section.CreateGenerator()
        Me._enableCounterEditor = True
      Catch ex As Exception

        Me._enableCounterEditor = False
      End Try
      Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Me.EnableCounterEditor)))
    End If
  End Sub

#End Region

#Region " Protected methods "

  Protected Overrides Sub Dispose(disposing As Boolean)

    MyBase.Dispose(disposing)

    Me._testNumberGeneratorCommand.Dispose()
    Me._profile = Nothing
  End Sub

#End Region

#End Region

End Class
