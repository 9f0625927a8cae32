Imports SolbeLia.ObveVik

''' <summary>
''' The save-as mode.
''' </summary>
Public Class SaveAsModeSectionPresenter
    Inherits ModeSectionPresenter(Of SaveAsModeSection)

    Public Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, section As SaveAsModeSection)
        MyBase.New(serviceContainer, section)
    End Sub

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New SaveAsModeEditorPresenter(Me, editorClosed)
    End Function

End Class
