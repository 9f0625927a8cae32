Imports SolbeLia.ObveVik

''' <summary>
''' The item definitions of a table view.
''' </summary>
Public Class TableItemDefinitionsSectionPresenter
    Inherits ProfileSectionPresenter(Of TableItemDefinitionsSection)

    Public Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, section As TableItemDefinitionsSection)
        MyBase.New(serviceContainer, section)
    End Sub

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New TableItemDefinitionsEditorPresenter(Me, editorClosed)
    End Function

End Class
