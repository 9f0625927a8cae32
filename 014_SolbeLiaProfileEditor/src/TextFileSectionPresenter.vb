' Presenter for a text-file list section that opens a text-file list editor and uses the section
' name as header. Its context menu offers an item that converts the section back to a regular
' list.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class TextFileSectionPresenter
    Inherits ProfileSectionPresenter(Of TextFileSection)

    ''' <summary>
    ''' It can be built from a mode presenter or a service container; both go straight to the base.
    ''' </summary>
    Public Sub New(modePresenter As ProfileEditorModePresenter, profileSection As TextFileSection)
        MyBase.New(modePresenter, profileSection)
    End Sub

    Public Sub New(services As IServiceContainer, profileSection As TextFileSection)
        MyBase.New(services, profileSection)
    End Sub

    Public Overrides Function InternalCreateContextMenu() As ProfileSectionContextMenuItem
        Dim menu = MyBase.InternalCreateContextMenu()
        menu.Children.Add(New ConvertToRegularListMenuItem(menu))
        Return menu
    End Function

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New TextFileListEditorPresenter(Me, editorClosed)
    End Function

    Friend Overrides Sub UpdateHeader()
        Header = Section.Name
    End Sub
End Class
