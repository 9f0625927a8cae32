' Presenter for a number format section that opens a NumberFormatSectionEditorPresenter and titles
' itself with the section name.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class NumberFormatSectionPresenter
    Inherits ProfileSectionPresenter(Of NumberFormatSection)

    Public Sub New(services As IServiceContainer, profileSection As NumberFormatSection)
        MyBase.New(services, profileSection)
    End Sub

    ''' <summary>
    ''' The editor receives this presenter itself, typed as NumberFormatSectionPresenter.
    ''' </summary>
    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New NumberFormatSectionEditorPresenter(Me, editorClosed)
    End Function

    Friend Overrides Sub UpdateHeader()
        Header = Section.Name
    End Sub
End Class
