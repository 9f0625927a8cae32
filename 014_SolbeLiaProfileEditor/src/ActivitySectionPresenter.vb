Imports SolbeLia.ObveVik

''' <summary>
''' An activity: its editor is the workflow designer.
''' </summary>
Public Class ActivitySectionPresenter
    Inherits ProfileSectionPresenter(Of ActivitySection)

    Public Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, section As ActivitySection)
        MyBase.New(serviceContainer, section)
    End Sub

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New ActivityEditor(Me, editorClosed)
    End Function

End Class
