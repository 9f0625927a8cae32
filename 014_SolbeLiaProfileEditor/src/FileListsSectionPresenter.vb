' Wraps a FileListsSection in the generic base presenter and extends the base context menu with
' one entry that adds a DataFolderSection child under this node.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Container node for file lists. Its menu adds data folders.
''' </summary>
Public Class FileListsSectionPresenter
    Inherits ProfileSectionPresenter(Of FileListsSection)

    Public Sub New(services As IServiceContainer, profileSection As FileListsSection)
        MyBase.New(services, profileSection)
    End Sub

    Public Overrides Function InternalCreateContextMenu() As ProfileSectionContextMenuItem
        Dim menu = MyBase.InternalCreateContextMenu()
        ' The new item gets the base menu as its parent, and its label key is built from
        ' LocalizationPath plus a fixed suffix.
        menu.Children.Add(New AddChildSectionMenuItem(Of DataFolderSection)(menu, $"{LocalizationPath}.AddDataFolderMenuItem"))
        Return menu
    End Function
End Class
