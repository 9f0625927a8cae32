' Presents the TableViewsSection, whose context menu gains an item that creates an
' ItemTableSection child. The localization path comes from the runtime type name. For a plain
' TableViewsSection, the menu label key therefore becomes
' Modes.ProfileEditorMode.ProfileSections.TableViewsSection.CreateTableViewMenuItem.
Imports SolbeLia.ObveVik

Public Class TableViewsSectionPresenter
    Inherits ProfileSectionPresenter(Of TableViewsSection)

    Sub New(parent As ProfileSectionPresenter, section As TableViewsSection)
        MyBase.New(parent, section)
    End Sub

    Friend Overrides Function CreateContextMenu() As ProfileSectionContextMenuItem
        Dim menu = MyBase.CreateContextMenu()
        menu.Children.Add(New AddChildSectionMenuItem(Of ItemTableSection)(menu, $"{LocalizationPath}.CreateTableViewMenuItem"))
        Return menu
    End Function

    Protected Friend Overrides ReadOnly Property LocalizationPath As String
        Get
            Return $"Modes.ProfileEditorMode.ProfileSections.{Section.GetType().Name}"
        End Get
    End Property

End Class
