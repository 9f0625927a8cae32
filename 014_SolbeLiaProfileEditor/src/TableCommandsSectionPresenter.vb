Imports SolbeLia.ObveVik

''' <summary>
''' The commands of a table view.
''' </summary>
Public Class TableCommandsSectionPresenter
    Inherits ProfileSectionPresenter(Of TableCommandsSection)

    Public Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, section As TableCommandsSection)
        MyBase.New(serviceContainer, section)
    End Sub

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New TableCommandsEditorPresenter(Me, editorClosed)
    End Function

End Class
