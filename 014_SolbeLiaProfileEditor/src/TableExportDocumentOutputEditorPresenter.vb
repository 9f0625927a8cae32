''' <summary>
''' Hides the sheet handling, file naming and target directory groups, which other properties
''' edit. Group names are matched as literal strings.
''' </summary>
Public Class TableExportDocumentOutputEditorPresenter
    Inherits PrintModeDocumentExportEditorPresenter

    Friend Sub New(section As TableExportDocumentOutputSectionPresenter, editorClosed As ObveVik.EditorClosedDelegate)
        MyBase.New(section, editorClosed)
    End Sub

    Protected Overrides Function IncludeEditor(editor As ProfileSectionPropertyEditorPresenter) As Boolean
        Select Case editor.Property.GroupName
            Case "SheetHandling"
                'These properties are excluded because of the new sheet property.
                Return False
            Case "FileNaming"
                'These properties are excluded because of the new output file naming property.
                Return False
            Case "TargetDirectory"
                'These properties are excluded because of the target directory property.
                Return False
            Case Else
                Return MyBase.IncludeEditor(editor)
        End Select
    End Function
End Class
