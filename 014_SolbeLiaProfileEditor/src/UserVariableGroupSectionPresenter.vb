Imports SolbeLia.ObveVik

''' <summary>
''' A variable group made by the user.
''' </summary>
Public Class UserVariableGroupSectionPresenter
    Inherits VariableGroupSectionPresenter(Of UserVariableGroupSection)

    Public Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, section As UserVariableGroupSection)
        MyBase.New(serviceContainer, section)
    End Sub

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New VariableGroupEditorPresenter(Me, editorClosed)
    End Function

End Class
