' Presenter for an XML file section that opens an XML file list editor and takes its header text
' from the section name.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class XmlFileSectionPresenter
    Inherits ProfileSectionPresenter(Of XmlFileSection)

    Public Sub New(services As IServiceContainer, profileSection As XmlFileSection)
        MyBase.New(services, profileSection)
    End Sub

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New XmlFileListEditorPresenter(Me, editorClosed)
    End Function

    Friend Overrides Sub UpdateHeader()
        Header = Section.Name
    End Sub
End Class
