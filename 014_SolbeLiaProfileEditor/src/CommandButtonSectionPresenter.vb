' Presents a command-button section. Its tree header is the section's own Header, and editing goes
' to CommandButtonEditorPresenter. Validation requires the button to run exactly one of three
' things: a custom action, an activity or a SolidWorks macro. A macro additionally needs an
' existing file, a module name and a method name. Each failed rule adds a separate error.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports System.IO

Public Class CommandButtonSectionPresenter
  Inherits ProfileSectionPresenter(Of CommandButtonSection)

  Public Sub New(serviceContainer As IServiceContainer,
                 section As CommandButtonSection)
    MyBase.New(serviceContainer, section)
  End Sub

#Region "Methods"

  Protected Overrides Function DoValidate() As ValidationResultPresenter
    Dim validationResult = MyBase.DoValidate()

    ' Macro checks apply only when neither a custom action nor an activity is set.
    If Section.CustomAction Is Nothing And Section.Activity Is Nothing Then
      If String.IsNullOrEmpty(Section.MacroFileName) Then
        validationResult.TryAddError("Custom action, activity or macro filename is not set.", "Please select either custom action or activity, or enter file name for SolidWorks macro.")
      End If

      Dim macroFilePath = Section.MacroFileName
      If Not String.IsNullOrEmpty(macroFilePath) Then
        ' A relative macro path is resolved against the folder holding the profile file. For
        ' example, macros\run.swp with a profile in folder D is checked as D\macros\run.swp.
        If Not Path.IsPathRooted(macroFilePath) Then
          macroFilePath = Path.Combine(Path.GetDirectoryName(Section.RootSection.Profile.FullPath), macroFilePath)
        End If
        If Not File.Exists(macroFilePath) Then
          validationResult.TryAddError("Macro file does not exist.", $"File {macroFilePath} does not exist.")
        End If

        ' The module and method names are required only once a macro file name has been entered.
        If String.IsNullOrEmpty(Section.MacroModuleName) Then
          validationResult.TryAddError("Macro module name is not set.", "Please enter macro module name.")
        End If

        If String.IsNullOrEmpty(Section.MacroMethodName) Then
          validationResult.TryAddError("Macro method name is not set.", "Please enter macro method name.")
        End If
      End If
    End If

    If Section.CustomAction IsNot Nothing And Section.Activity IsNot Nothing Then
      validationResult.TryAddError("Both custom action and activity are set.", "Please select either custom action or activity.")
    End If

    ' This check catches a macro name combined with an action or activity, a case the first block
    ' skips.
    If Not String.IsNullOrEmpty(Section.MacroFileName) And (Section.CustomAction IsNot Nothing Or Section.Activity IsNot Nothing) Then
      validationResult.TryAddError("Macro file name is set, but either Activity or CustomAction is set.", "Please select either custom action or activity, or enter file name for SolidWorks macro.")
    End If

    Return validationResult
  End Function

  Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
    Return New CommandButtonEditorPresenter(Me, editorClosed)
  End Function

  Friend Overrides Sub UpdateHeader()
    Header = Section.Header
  End Sub

#End Region

End Class
