' Shows a combined-PDF output section under its name and edits it through a
' CombinedPdfOutputEditorPresenter.
Imports SolbeLia.ObveVik

Public Class CombinedPdfOutputSectionPresenter
    Inherits PrintModeOutputSectionPresenter(Of CombinedPdfOutputSection)

    Public Sub New(serviceContainer As Interfaces.Application.IServiceContainer, section As CombinedPdfOutputSection)
        MyBase.New(serviceContainer, section)
    End Sub


    ''' <summary>
    ''' Skips the base call, but the base print-output presenter sets the same value.
    ''' </summary>
    Friend Overrides Sub UpdateHeader()
        Header = Section.Name
    End Sub

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New CombinedPdfOutputEditorPresenter(Me, editorClosed)
    End Function


End Class
