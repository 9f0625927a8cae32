' Presenter for the material lists container. It swaps the base context menu's generic
' add-material-list item for AddMaterialListMenuItem, so new material lists start with their
' column children.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class MaterialListsSectionPresenter
    Inherits ProfileSectionPresenter(Of MaterialListsSection)

    Public Sub New(services As IServiceContainer, profileSection As MaterialListsSection)
        MyBase.New(services, profileSection)
    End Sub

    Public Overrides Function InternalCreateContextMenu() As ProfileSectionContextMenuItem
        Dim menu = MyBase.InternalCreateContextMenu()

        ' Matches the exact generic type, so subclasses of that item are not swapped; with no
        ' match the menu is returned unchanged.
        Dim addMenuItem = (From item In menu.Children
                           Where item.GetType() Is GetType(AddChildSectionMenuItem(Of MaterialListSection))
                           Select item).FirstOrDefault()

        If addMenuItem IsNot Nothing Then
            menu.Children.Remove(addMenuItem)
            ' With a context menu path "P" the key becomes "P.AddMaterialListSectionMenuItem"; the
            ' new item is appended at the end of the menu.
            Dim localizationPath = String.Format("{0}.Add{1}MenuItem", LocalizationPathForContextMenu, GetType(MaterialListSection).Name)
            menu.Children.Add(New AddMaterialListMenuItem(menu, localizationPath))
        End If

        Return menu
    End Function
End Class
