Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Tree node for a spreadsheet-column list. The header follows the section name.
''' </summary>
Public Class ExcelColumnListSectionPresenter
    Inherits ProfileSectionPresenter(Of ExcelColumnListSection)

    Public Sub New(services As IServiceContainer, profileSection As ExcelColumnListSection)
        MyBase.New(services, profileSection)
    End Sub

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New ExcelColumnListEditorPresenter(Me, editorClosed)
    End Function

    Friend Overrides Sub UpdateHeader()
        Header = Section.Name
    End Sub
End Class
