' Presenter for a directory name definition, built on the file name definition presenter base. It
' opens a directory name editor and adds context menu items that add the name to a classification
' or remove it from one.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class DirectoryNameDefinitionSectionPresenter
    Inherits FileNameDefinitionSectionPresenterBase

    ''' <summary>
    ''' Only this constructor sets Header immediately from the section name; the service-container
    ''' constructor leaves it to UpdateHeader.
    ''' </summary>
    Public Sub New(modePresenter As ProfileEditorModePresenter, profileSection As FileNameDefinitionSectionBase)
        MyBase.New(modePresenter, profileSection)
        Header = profileSection.Name
    End Sub

    Public Sub New(services As IServiceContainer, profileSection As FileNameDefinitionSectionBase)
        MyBase.New(services, profileSection)
    End Sub

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New DirectoryNameDefinitionEditorPresenter(Me, editorClosed)
    End Function

    Friend Overrides Sub UpdateHeader()
        Header = Section.Name
    End Sub

    Public Overrides Function InternalCreateContextMenu() As ProfileSectionContextMenuItem
        Dim menu = MyBase.InternalCreateContextMenu()
        menu.Children.Add(New AddFileNameToClassificationContextMenu(menu))
        menu.Children.Add(New RemoveFileNameFromClassificationContextMenu(menu))
        Return menu
    End Function
End Class
