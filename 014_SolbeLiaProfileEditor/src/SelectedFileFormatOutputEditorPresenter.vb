Imports SolbeLia.ObveVik

''' <summary>
''' Export editor that also clears a file format no longer offered after the classification
''' changes.
''' </summary>
Public Class SelectedFileFormatOutputEditorPresenter
    Inherits PrintModeDocumentExportEditorPresenter

    ''' <summary>
    ''' Guards against re-entry if updating the file-format editor leads back here with another
    ''' Classification change.
    ''' </summary>
    Private _editingClassification As Boolean = False

    Friend Sub New(section As SelectedFileFormatOutputSectionPresenter, editorClosed As EditorClosedDelegate)
        MyBase.New(section, editorClosed)
    End Sub

    Friend Overrides Sub OnProfileEditorPropertyChanged(p As ProfileSectionProperty)
        Select Case p.PropertyInfo.Name
            Case "Classification"
                If Not _editingClassification Then
                    Try
                        _editingClassification = True
                        Dim fileFormatEditor = Me.TypedEditor(Of FileFormat)("FileFormat")

                        Dim tmp = fileFormatEditor.TypedValue
                        If Not fileFormatEditor.PotentialValues.Contains(fileFormatEditor.TypedValue) Then
                            ' If the current editor value is not part of the potential values range, then set the value to nothing.
                            ' Since the potential values have changed, the potential values may no longer contain the previously selected value. 
                            fileFormatEditor.TypedValue = Nothing
                        End If
                        ' Refreshes the editor after the value may have been cleared.
                        fileFormatEditor.Update()
                    Finally
                        ' Resets even if the update throws, so later changes are still
                        ' handled.
                        _editingClassification = False
                    End Try
                End If
        End Select
        MyBase.OnProfileEditorPropertyChanged(p)
    End Sub

End Class
