' Presents an XML document output section in print mode, titling it with the section's name and
' opening an editor bound to this presenter.
Imports SolbeLia.ObveVik

Public Class XmlDocumentOutputSectionPresenter
    Inherits PrintModeOutputSectionPresenter(Of XmlDocumentOutputSection)

    Public Sub New(serviceContainer As Interfaces.Application.IServiceContainer, section As XmlDocumentOutputSection)
        MyBase.New(serviceContainer, section)
    End Sub

    Friend Overrides Sub UpdateHeader()
        Header = Section.Name
    End Sub

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        ' The editor gets only this presenter and the close callback; hideAdvancedSettings is not
        ' passed on.
        Return New XmlDocumentOutputEditorPresenter(Me, editorClosed)
    End Function

End Class
