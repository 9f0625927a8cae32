' Presents a copy-profile section. After the base header update, the header becomes the section
' name, and editing opens a CopyProfileEditorPresenter.
Imports SolbeLia.ObveVik

Public Class CopyProfileSectionPresenter
    Inherits ProfileSectionPresenter(Of CopyProfileSection)

    Public Sub New(serviceContainer As Interfaces.Application.IServiceContainer, section As CopyProfileSection)
        MyBase.New(serviceContainer, section)
    End Sub

    Friend Overrides Sub UpdateHeader()
        MyBase.UpdateHeader()
        Header = Section.Name
    End Sub

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New CopyProfileEditorPresenter(Me, editorClosed)
    End Function


End Class
