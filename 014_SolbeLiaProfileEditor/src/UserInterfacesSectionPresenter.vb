' Presents the UserInterfacesSection, whose context menu gains an item that creates a
' UserInterfaceSection child. The localization path comes from the runtime type name. For a plain
' UserInterfacesSection, the label key becomes
' Modes.ProfileEditorMode.ProfileSections.UserInterfacesSection.CreateUserInterfaceMenuItem.
Imports SolbeLia.ObveVik

Public Class UserInterfacesSectionPresenter
    Inherits ProfileSectionPresenter(Of UserInterfacesSection)

    Sub New(parent As ProfileSectionPresenter, section As UserInterfacesSection)
        MyBase.New(parent, section)
    End Sub

    Friend Overrides Function CreateContextMenu() As ProfileSectionContextMenuItem
        Dim menu = MyBase.CreateContextMenu()
        menu.Children.Add(New AddChildSectionMenuItem(Of UserInterfaceSection)(menu, $"{LocalizationPath}.CreateUserInterfaceMenuItem"))
        Return menu
    End Function

    Protected Friend Overrides ReadOnly Property LocalizationPath As String
        Get
            Return $"Modes.ProfileEditorMode.ProfileSections.{Section.GetType().Name}"
        End Get
    End Property

End Class
