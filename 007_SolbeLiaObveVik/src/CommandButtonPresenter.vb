' Presents one command button from its configuration section and exposes a command that runs one
' target: a custom action, a workflow activity or a macro file. The constructor enables the
' command only when at least one target is set, and Executed picks the first one present in that
' order. Macro and custom-action runs are queued as tasks on the application, while activities go
' through the mode's workflow runner. UpdateVisibility shows or hides the button by testing the
' section's classification against the current selection or the active document.
Imports SolbeLia.Cad.DocumentManagerModes
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.ObveVik.CustomActions
Imports SolbeLia.ObveVik.Presentation
Imports SolbeLia.ObveVik.Profile
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library.Application
Imports SolbeLia.Library.Controls

Namespace SolbeLia.ObveVik

  Public Class CommandButtonPresenter
    Inherits UserInterfaceElementPresenter

    Private _section As CommandButtonSection

    Private _executeCommand As Library.SimpleCommand

    ''' <summary>
    ''' CanExecute is set only here in this class, from the section as it stands at construction.
    ''' </summary>
    Friend Sub New(parent As UserInterfaceElementPresenter, section As CommandButtonSection)
      MyBase.New(parent)
      _section = section
      _executeCommand = New Library.SimpleCommand(ServiceContainer, AddressOf Executed)
      If String.IsNullOrEmpty(section.MacroFileName) And section.Activity Is Nothing And section.CustomAction Is Nothing Then
        _executeCommand.CanExecute = False
      Else
        _executeCommand.CanExecute = True
      End If

    End Sub

    Public ReadOnly Property Section As CommandButtonSection
      Get
        Return _section
      End Get
    End Property

    Public ReadOnly Property Header As String
      Get
        Return _section.Header
      End Get
    End Property

    Public ReadOnly Property ExecuteCommand As Library.SimpleCommand
      Get
        Return _executeCommand
      End Get
    End Property

    ''' <summary>
    ''' Only one target runs even when several are set. For example, a section with both an Activity
    ''' and a MacroFileName runs only the activity.
    ''' </summary>
    Private Sub Executed()

      If Section.CustomAction IsNot Nothing Then
        ExecuteCustomAction()
      ElseIf Section.Activity IsNot Nothing Then
        ExecuteActivity()
      ElseIf Not String.IsNullOrEmpty(Section.MacroFileName) Then
        RunSolidWorksMacro()
      End If

    End Sub

    Private Sub RunSolidWorksMacro()

      Dim application = DocumentManagerModePresenter.Mode.Application.Presenter
      Dim mode = DocumentManagerModePresenter.Mode
      Dim app = mode.Application
      Dim fileName = Section.MacroFileName

      ' For example, a name "tools\m.bas" with the profile at C:\P\profile.xml becomes
      ' C:\P\tools\m.bas.
      If Not IO.Path.IsPathRooted(fileName) Then
        ' Macro file is element of the profile, except when full path to macro file is defined
        Dim dir = IO.Path.GetDirectoryName(app.Profile.FullPath)
        fileName = IO.Path.Combine(dir, fileName)
      End If

      ' These checks run before anything is queued, so a missing file, module name or method name
      ' is reported at once and no task is enqueued.
      If Not IO.File.Exists(fileName) Then
        app.SubmitError(Me, "Failed to run macro: file not found.")
      ElseIf String.IsNullOrEmpty(Section.MacroModuleName) Then
        app.SubmitError(Me, "Failed to run macro: module name is not defined.")
      ElseIf String.IsNullOrEmpty(Section.MacroMethodName) Then
        app.SubmitError(Me, "Failed to run macro: method name is not defined.")
      Else
        app.EnqueueTask(Sub(token As Threading.CancellationToken)
                          ' The CAD session context is looked up when the queued task runs, not
                          ' when the button is clicked.
                          Dim context = ServiceContainer.GetService(Of SolbeLia.Cad.DocumentContextService).GetContext(DocumentContextType.CadSession)
                          If context Is Nothing Then
                            app.SubmitError(Me, "Failed to run macro: document context is null.")
                          Else
                            Try
                              ' Document events stay off only while the macro runs. Finally turns
                              ' them back on even if RunMacro throws, and the exception is
                              ' reported through SubmitError rather than rethrown.
                              app.DisableDocumentEvents()
                              context.RunMacro(fileName, Section.MacroModuleName, Section.MacroMethodName)
                            Catch ex As Exception
                              app.SubmitError(Me, ex.Message)
                            Finally
                              app.EnableDocumentEvents()
                            End Try
                          End If
                        End Sub, "Run SolidWorks macro", Nothing, Nothing, False, False)
      End If
    End Sub

    Private Sub ExecuteActivity()

      Dim application = DocumentManagerModePresenter.Mode.Application.Presenter
      Dim mode = DocumentManagerModePresenter.Mode
      ' When no helper is found for the activity, nothing runs and no error is submitted.
      Dim helper = mode.Activities.GetHelper(_section.Activity)

      If helper IsNot Nothing Then
        Dim arguments = New Dictionary(Of String, Object)
        ' The activity gets an empty argument dictionary, and the completion callback ignores the
        ' abort flag, message and output.
        mode.RunWorkflowActivity(helper, Section.CreatedByFeature, arguments, Sub(wasAborted, message, output)
                                                                              End Sub, Nothing, False)
      End If

    End Sub

    Private Sub ExecuteCustomAction()

      Dim application = DocumentManagerModePresenter.Mode.Application.Presenter
      Dim mode = DocumentManagerModePresenter.Mode
      Dim app = mode.Application
      Dim customAction = Section.CustomAction
      If customAction IsNot Nothing Then
        ' The action is wrapped in a new reference section under the action's root section, so it
        ' runs the same way as a referenced action.
        Dim definition = New CustomActionReferenceSection(customAction.RootSection)
        definition.CustomAction = customAction
        Dim action As New CustomAction(definition)
        Dim context As New ApplicationExecutionContext(app, definition)
        app.EnqueueTask(Sub(token As Threading.CancellationToken)
                          Try
                            ' The queue's cancellation token is passed through to the action. The
                            ' context is disposed whether Execute returns or throws.
                            action.Execute(context, token)
                          Finally
                            context.Dispose()
                          End Try
                        End Sub, "Run custom action", Nothing, Nothing, False, False)
      End If

    End Sub

    ''' <summary>
    ''' With no classification the button is always visible. With no selections, the active document
    ''' row decides; otherwise one matching selected item is enough. For example, if only the second
    ''' of three items matches, the button is visible and the loop stops at that item.
    ''' </summary>
    Public Overrides Sub UpdateVisibility(token As Threading.CancellationToken)

      MyBase.UpdateVisibility(token)
      Dim classification = Section.Classification
      If classification Is Nothing Then
        IsVisible = True
      Else
        Dim dmp = DocumentManagerModePresenter
        ' When the mode presenter or its mode is Nothing, IsVisible keeps whatever value it had
        ' before.
        If dmp IsNot Nothing Then
          Dim mode = dmp.Mode
          If mode IsNot Nothing Then
            Dim visible = False
            If mode.Selections.Count = 0 Then
              visible = classification.AppliesTo(mode.GetActiveDocumentRow, mode.Application)
              IsVisible = visible
            Else
              For Each item In mode.Selections
                If classification.AppliesTo(item, mode.Application) Then
                  visible = True
                  Exit For
                End If
              Next
              IsVisible = visible
            End If
          End If
        End If
      End If

    End Sub

  End Class

End Namespace
