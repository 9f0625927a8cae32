' Presents the ModesSection and opens a ModesEditorPresenter as its editor. It extends the base
' context menu with an entry that adds a UserDefinedModeSection child.
Imports SolbeLia.ObveVik

Public Class ModesSectionPresenter
    Inherits ProfileSectionPresenter(Of ModesSection)

    Sub New(parent As ProfileSectionPresenter, section As ModesSection)
        MyBase.New(parent, section)
    End Sub

    ''' <summary>
    ''' hideAdvancedSettings is ignored; the same editor type is returned either way.
    ''' </summary>
    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New ModesEditorPresenter(Me, editorClosed)
    End Function

    Friend Overrides Function CreateContextMenu() As ProfileSectionContextMenuItem
        Dim menu = MyBase.CreateContextMenu()
        menu.Children.Add(New AddChildSectionMenuItem(Of UserDefinedModeSection)(menu, $"{LocalizationPath}.AddUserDefinedModeMenuItem"))
        Return menu
    End Function
End Class
