' Shows a printer output section under its name and edits it through a
' PrinterOutputEditorPresenter.
Imports SolbeLia.ObveVik

Public Class PrinterOutputSectionPresenter
    Inherits PrintModeOutputSectionPresenter(Of PrinterOutputSection)

    Public Sub New(serviceContainer As Interfaces.Application.IServiceContainer, section As PrinterOutputSection)
        MyBase.New(serviceContainer, section)
    End Sub

    ''' <summary>
    ''' Does not call the base, which sets the same header.
    ''' </summary>
    Friend Overrides Sub UpdateHeader()
        Header = Section.Name
    End Sub

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New PrinterOutputEditorPresenter(Me, editorClosed)
    End Function

End Class
