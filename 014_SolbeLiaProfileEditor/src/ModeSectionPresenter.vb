Imports SolbeLia.ObveVik

''' <summary>
''' A mode of the profile; its editor is the generic mode editor.
''' </summary>
Public Class ModeSectionPresenter(Of T As ModeSection)
    Inherits ProfileSectionPresenter(Of T)

    Public Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, section As T)
        MyBase.New(serviceContainer, section)
    End Sub

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New ModeEditorPresenter(Of T)(Me, editorClosed)
    End Function

End Class
