Imports SolbeLia.ObveVik

''' <summary>
''' A group of modes.
''' </summary>
Public Class ModeGroupSectionPresenter
    Inherits ProfileSectionPresenter(Of ModeGroupSection)

    Public Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, section As ModeGroupSection)
        MyBase.New(serviceContainer, section)
    End Sub

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New ModeGroupEditorPresenter(Me, editorClosed)
    End Function

End Class
