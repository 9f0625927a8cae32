' Presents XML document output with the print-mode document export editor, but hides the sheet
' handling property group.
Imports SolbeLia.ObveVik

Public Class XmlDocumentOutputEditorPresenter
    Inherits PrintModeDocumentExportEditorPresenter

    Friend Sub New(section As XmlDocumentOutputSectionPresenter, editorClosed As EditorClosedDelegate)
        MyBase.New(section, editorClosed)
    End Sub

    Protected Overrides Function IncludeEditor(editor As ProfileSectionPropertyEditorPresenter) As Boolean
        If editor.Property.GroupName = "SheetHandling" Then
            ' Never include editors for the sheet handling group in this editor.
            Return False
        End If
        ' Editors in all other groups follow the base inclusion rule.
        Return MyBase.IncludeEditor(editor)
    End Function

End Class
