' Presenter for a data folder section that opens a data folder editor and titles itself with the
' section name. It extends the base context menu with items that add text file, XML file and Excel
' column list child sections.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class DataFolderSectionPresenter
    Inherits ProfileSectionPresenter(Of DataFolderSection)

    Public Sub New(services As IServiceContainer, profileSection As DataFolderSection)
        MyBase.New(services, profileSection)
    End Sub

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New DataFolderEditorPresenter(Me, editorClosed)
    End Function

    Public Overrides Function InternalCreateContextMenu() As ProfileSectionContextMenuItem
        Dim menu = MyBase.InternalCreateContextMenu()
        ' Each item's localization key is built from this presenter's LocalizationPath, e.g.
        ' "<path>.AddTextFileMenuItem".
        menu.Children.Add(New AddChildSectionMenuItem(Of TextFileSection)(menu, $"{LocalizationPath}.AddTextFileMenuItem"))
        menu.Children.Add(New AddChildSectionMenuItem(Of XmlFileSection)(menu, $"{LocalizationPath}.AddXmlFileMenuItem"))
        menu.Children.Add(New AddChildSectionMenuItem(Of ExcelColumnListSection)(menu, $"{LocalizationPath}.AddExcelColumnListMenuItem"))
        Return menu
    End Function

    Friend Overrides Sub UpdateHeader()
        Header = Section.Name
    End Sub
End Class
