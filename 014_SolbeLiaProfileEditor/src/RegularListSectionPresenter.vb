' Presenter for a regular list section that opens a regular list editor and shows the section name
' as header. It also adds a conversion to a text-file list to its context menu.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class RegularListSectionPresenter
    Inherits ProfileSectionPresenter(Of RegularListSection)

    Public Sub New(services As IServiceContainer, profileSection As RegularListSection)
        MyBase.New(services, profileSection)
    End Sub

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New RegularListEditorPresenter(Me, editorClosed)
    End Function

    Public Overrides Function InternalCreateContextMenu() As ProfileSectionContextMenuItem
        Dim menu = MyBase.InternalCreateContextMenu()
        ' The added item is disabled while the profile is new and not yet saved.
        menu.Children.Add(New ConvertToTextFileListMenuItem(menu))
        Return menu
    End Function

    Friend Overrides Sub UpdateHeader()
        Header = Section.Name
    End Sub
End Class
