' Presenter for an executable number generator section, built on the shared number generator
' presenter, that opens an executable number generator editor and shows the section name as its
' header.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class ExecutableNumberGeneratorSectionPresenter
    Inherits NumberGeneratorSectionPresenter(Of ExecutableNumberGeneratorSection)

    Public Sub New(services As IServiceContainer, profileSection As ExecutableNumberGeneratorSection)
        MyBase.New(services, profileSection)
    End Sub

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New ExecutableNumberGeneratorEditorPresenter(Me, editorClosed)
    End Function

    Friend Overrides Sub UpdateHeader()
        Header = Section.Name
    End Sub
End Class
