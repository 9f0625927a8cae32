' Shows a selected-file-format output section under its name and edits it through a
' SelectedFileFormatOutputEditorPresenter.
Imports SolbeLia.ObveVik

Public Class SelectedFileFormatOutputSectionPresenter
    Inherits PrintModeOutputSectionPresenter(Of SelectedFileFormatOutputSection)

    Public Sub New(serviceContainer As Interfaces.Application.IServiceContainer, section As SelectedFileFormatOutputSection)
        MyBase.New(serviceContainer, section)
    End Sub


    ''' <summary>
    ''' Does not call the base, which assigns the same section name.
    ''' </summary>
    Friend Overrides Sub UpdateHeader()
        Header = Section.Name
    End Sub

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New SelectedFileFormatOutputEditorPresenter(Me, editorClosed)
    End Function

End Class
