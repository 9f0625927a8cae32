' Presents a make-independent mode section under its name, with its own editor presenter.
' Validation fails when no classifications are selected.
Imports SolbeLia.ObveVik

Public Class MakeIndependentModeSectionPresenter
    Inherits ModeSectionPresenter(Of MakeIndependentModeSection)

    Public Sub New(serviceContainer As Interfaces.Application.IServiceContainer, section As MakeIndependentModeSection)
        MyBase.New(serviceContainer, section)
    End Sub

    Friend Overrides Sub UpdateHeader()
        MyBase.UpdateHeader()
        Header = Section.Name
    End Sub

    Protected Overrides Function DoValidate() As ValidationResultPresenter
        Dim validationResult = MyBase.DoValidate
        If Section.Classifications Is Nothing Then
            ' Unlike the batch-process presenter, this error is built from literal title and hint
            ' strings rather than a ClassificationsNotSelectedError object.
            validationResult.TryAddError("Classifications is not set.", "Please select classifications to be used.")
        End If
        Return validationResult
    End Function

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New MakeIndependentModeEditorPresenter(Me, editorClosed)
    End Function
End Class
