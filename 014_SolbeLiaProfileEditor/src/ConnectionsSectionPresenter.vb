Imports SolbeLia.ObveVik

''' <summary>
''' The connections node.
''' </summary>
Public Class ConnectionsSectionPresenter
    Inherits ProfileSectionPresenter(Of ConnectionsSection)

    Public Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, section As ConnectionsSection)
        MyBase.New(serviceContainer, section)
    End Sub

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New ConnectionsEditorPresenter(Me, editorClosed)
    End Function

End Class
