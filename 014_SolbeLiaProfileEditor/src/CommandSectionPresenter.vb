' Presents a command section. It shows the section's Header as its tree text, opens
' CommandEditorPresenter for editing, and requires exactly one of an activity or a custom action
' to be set.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class CommandSectionPresenter
  Inherits ProfileSectionPresenter(Of CommandSection)

  Public Sub New(serviceContainer As IServiceContainer,
                 section As SolbeLia.ObveVik.CommandSection)
    MyBase.New(serviceContainer, section)
  End Sub

#Region "Methods"

  Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
    Return New CommandEditorPresenter(Me, editorClosed)
  End Function

  Friend Overrides Sub UpdateHeader()
    Header = Section.Header
  End Sub

  Protected Overrides Function DoValidate() As ValidationResultPresenter
    Dim validationResult = MyBase.DoValidate()

    ' Having neither set and having both set each produce their own typed error object, built with
    ' this presenter's service container.
    If Section.Activity Is Nothing Then
      If Section.CustomAction Is Nothing Then
        validationResult.TryAddError(New CommandActivityNotSetError(Me.ServiceContainer))
      End If
    Else
      If Section.CustomAction IsNot Nothing Then
        validationResult.TryAddError(New CommandActivityAndCustomActionSetError(Me.ServiceContainer))
      End If
    End If

    Return validationResult
  End Function

#End Region

End Class
