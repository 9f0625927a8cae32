''' <summary>
''' Menu item that copies the current section's id to the clipboard as a brace-wrapped placeholder,
''' after the base item's execute step; it is enabled as soon as it is built.
''' </summary>
Public Class CopyVariableIdToClipboardContextMenu
    Inherits ProfileSectionContextMenuItem

    Friend Sub New(parent As ProfileSectionContextMenuItem)
        MyBase.New(parent, "Modes.ProfileEditorMode.ProfileSections.ByType.VariablesSection.CopyVariableIdToClipboardContextMenu")
        CanExecute = True
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)
        ' The id is read when the command runs, so it follows whichever section the presenter
        ' holds at that moment.
        Dim id = SectionPresenter.Section.Id
        ' The doubled braces are escapes, so the placeholder for id "X" is "{var:X}".
        System.Windows.Clipboard.SetText($"{{var:{id}}}")
    End Sub

    Public Overrides ReadOnly Property IconResourceKey As Type
        Get
            ' The icon is keyed by a section type rather than by a resource name.
            Return GetType(SolbeLia.ObveVik.DefaultValueBaseSection)
        End Get
    End Property
End Class
