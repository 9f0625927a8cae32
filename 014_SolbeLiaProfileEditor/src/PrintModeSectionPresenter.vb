' Presents a print-mode section. It reuses the batch-process header and classification check and
' supplies its own editor presenter.
Imports SolbeLia.ObveVik

Public Class PrintModeSectionPresenter
    Inherits BatchProcessModeSectionPresenter(Of PrintModeSection)

    Public Sub New(serviceContainer As Interfaces.Application.IServiceContainer, section As PrintModeSection)
        MyBase.New(serviceContainer, section)
    End Sub


    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New PrintModeEditorPresenter(Me, editorClosed)
    End Function

    Public Overrides Function InternalCreateContextMenu() As ProfileSectionContextMenuItem
        ' The base menu is built first, so the print-settings import entry is appended after the
        ' inherited children.
        Dim contextMenuItem = MyBase.InternalCreateContextMenu
        contextMenuItem.Children.Add(
            New ImportPrintSettingsMenuItem(contextMenuItem))
        Return contextMenuItem

    End Function

End Class
