Imports SolbeLia.ObveVik

''' <summary>
''' The EPDM hooks node.
''' </summary>
Public Class EpdmHooksSectionPresenter
    Inherits ProfileSectionPresenter(Of EpdmHooksSection)

    Public Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, section As EpdmHooksSection)
        MyBase.New(serviceContainer, section)
    End Sub

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New EpdmHooksSectionEditorPresenter(Me, editorClosed)
    End Function

End Class
