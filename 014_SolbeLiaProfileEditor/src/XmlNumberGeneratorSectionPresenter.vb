' Presenter for an XML number generator section, built on the shared number generator presenter,
' that opens an XML number generator editor and uses the section name as header.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class XmlNumberGeneratorSectionPresenter
    Inherits NumberGeneratorSectionPresenter(Of XmlNumberGeneratorSection)

    Public Sub New(services As IServiceContainer, profileSection As XmlNumberGeneratorSection)
        MyBase.New(services, profileSection)
    End Sub

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New XmlNumberGeneratorEditorPresenter(Me, editorClosed)
    End Function

    Friend Overrides Sub UpdateHeader()
        Header = Section.Name
    End Sub
End Class
