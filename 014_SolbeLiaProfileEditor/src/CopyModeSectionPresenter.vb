' Presenter for a copy-mode section. It inherits the batch-process header and classification check
' and only supplies its own editor presenter.
Imports SolbeLia.ObveVik

Public Class CopyModeSectionPresenter
    Inherits BatchProcessModeSectionPresenter(Of CopyModeSection)

    Public Sub New(serviceContainer As Interfaces.Application.IServiceContainer, section As CopyModeSection)
        MyBase.New(serviceContainer, section)
    End Sub

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New CopyModeEditorPresenter(Me, editorClosed)
    End Function


End Class
