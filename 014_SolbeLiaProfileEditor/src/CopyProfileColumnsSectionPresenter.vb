' Shows a BatchProfileColumnsSection under a fixed header and edits it through a
' CopyProfileColumnsEditorPresenter.
Imports SolbeLia.ObveVik

Public Class CopyProfileColumnsSectionPresenter
    Inherits ProfileSectionPresenter(Of BatchProfileColumnsSection)

    Public Sub New(serviceContainer As Interfaces.Application.IServiceContainer, section As BatchProfileColumnsSection)
        MyBase.New(serviceContainer, section)
    End Sub

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New CopyProfileColumnsEditorPresenter(Me, editorClosed)
    End Function

    Friend Overrides Sub UpdateHeader()
        MyBase.UpdateHeader()
        ' The constant replaces whatever the base update set and ignores the section's name.
        Header = "Columns"
    End Sub


End Class
