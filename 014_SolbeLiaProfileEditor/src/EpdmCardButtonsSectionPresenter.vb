Imports SolbeLia.ObveVik

''' <summary>
''' The EPDM card buttons node.
''' </summary>
Public Class EpdmCardButtonsSectionPresenter
    Inherits ProfileSectionPresenter(Of EpdmCardButtonsSection)

    Public Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, section As EpdmCardButtonsSection)
        MyBase.New(serviceContainer, section)
    End Sub

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New EpdmCardButtonsSectionEditorPresenter(Me, editorClosed)
    End Function

End Class
