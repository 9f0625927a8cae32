' WPF view marked as representing the activity editor; it holds the application and session passed
' in and, on load, puts the session in activity mode and shows any selected profile.
#Region " Imports "

Imports System.Activities.Presentation


#End Region
<SolbeLia.Interfaces.Application.Represents(GetType(SolbeLia.ProfileEditor.ActivityEditor))>
Partial Public Class ActivityEditorView
  Implements SolbeLia.Interfaces.Application.IView


#Region " Initialization "
  Public Sub New(application As SolbeLia.ProfileEditor.IApplication, session As SolbeLia.ProfileEditor.IProfileEditorSession)

    ' Do not remove. This initializes the editor
    Dim activityInitializer As New System.Activities.Statements.WriteLine()

    InitializeComponent()

    Me.Application = application
    Me.Session = session

  End Sub

  Private Sub ProfileActivityView00_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
    Me.Session.Mode = SolbeLia.ProfileEditor.ProfileEditorMode.Activity
    ' Nothing is shown when no profile is selected; the mode still changes.
    If Not Me.Application.SelectedProfile Is Nothing Then
      Me.Settings.ShowProfile(Me.Application.SelectedProfile)
    End If

  End Sub


#End Region

#Region " Properties "

  ''' <summary>
  ''' Read-only auto properties, so only the constructor can assign them.
  ''' </summary>
  Public ReadOnly Property Session As SolbeLia.ProfileEditor.IProfileEditorSession Implements SolbeLia.Interfaces.Application.IView.Session
  Public ReadOnly Property Application As SolbeLia.ProfileEditor.IApplication Implements SolbeLia.Interfaces.Application.IView.Application

#End Region

End Class
