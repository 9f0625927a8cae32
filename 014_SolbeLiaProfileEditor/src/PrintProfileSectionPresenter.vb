' Presents a print-profile section under its name and edits it through a
' PrintProfileEditorPresenter. Validation also checks the background window size.
Imports SolbeLia.ObveVik

Public Class PrintProfileSectionPresenter
    Inherits ProfileSectionPresenter(Of PrintProfileSection)

    Public Sub New(serviceContainer As Interfaces.Application.IServiceContainer, section As PrintProfileSection)
        MyBase.New(serviceContainer, section)
    End Sub

    Friend Overrides Sub UpdateHeader()
        MyBase.UpdateHeader()
        Header = Section.Name
    End Sub

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New PrintProfileEditorPresenter(Me, editorClosed)
    End Function

    Protected Overrides Function DoValidate() As ValidationResultPresenter
        Dim validationResult = MyBase.DoValidate
        ' The size must be positive only when the background window is neither hidden nor
        ' maximized. For example, width 800 and height 0 with both flags False adds the error.
        ' With hidden True, the size is not checked.
        If Not Section.HideBackgroundProcess And Not Section.MaximizeBackgroundProcess AndAlso (Section.BackgroundProcessWindowHeight <= 0 Or Section.BackgroundProcessWindowWidth <= 0) Then
            validationResult.TryAddError(New WindowWidthAndHeightHaveToBePositiveError(ServiceContainer))
        End If
        Return validationResult
    End Function
End Class
