' Shows a table-export document output section under its name and edits it through a
' TableExportDocumentOutputEditorPresenter.
Imports SolbeLia.ObveVik

Public Class TableExportDocumentOutputSectionPresenter
    Inherits PrintModeOutputSectionPresenter(Of TableExportDocumentOutputSection)

    Public Sub New(serviceContainer As Interfaces.Application.IServiceContainer, section As TableExportDocumentOutputSection)
        MyBase.New(serviceContainer, section)
    End Sub

    ''' <summary>
    ''' Does not call the base, which assigns the same section name.
    ''' </summary>
    Friend Overrides Sub UpdateHeader()
        Header = Section.Name
    End Sub

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New TableExportDocumentOutputEditorPresenter(Me, editorClosed)
    End Function

End Class
