Imports SolbeLia.ObveVik

''' <summary>
''' An item definition of a table view.
''' </summary>
Public Class TableItemDefinitionSectionPresenter
    Inherits ProfileSectionPresenter(Of TableItemDefinitionSection)

    Public Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, section As TableItemDefinitionSection)
        MyBase.New(serviceContainer, section)
    End Sub

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New TableItemDefinitionEditorPresenter(Me, editorClosed)
    End Function

End Class
