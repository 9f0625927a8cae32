Imports SolbeLia.ObveVik

''' <summary>
''' A file name definition.
''' </summary>
Public Class FileNameDefinitionSectionPresenter
    Inherits FileNameDefinitionSectionPresenterBase

    Public Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, section As FileNameDefinitionSectionBase)
        MyBase.New(serviceContainer, section)
    End Sub

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New FileNameDefinitionEditorPresenter(Me, editorClosed)
    End Function

    Friend Overrides Sub UpdateHeader()
        Header = Section.Name
    End Sub

End Class
