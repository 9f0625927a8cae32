' Presenter for a JSON HTTP list section that opens a JSON HTTP list editor and uses the section's
' name as its header text.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class JsonHttpListSectionPresenter
    Inherits ProfileSectionPresenter(Of JsonHttpListSection)

    Public Sub New(services As IServiceContainer, profileSection As JsonHttpListSection)
        MyBase.New(services, profileSection)
    End Sub

    ''' <summary>
    ''' The hideAdvancedSettings flag is not used.
    ''' </summary>
    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New JsonHttpListEditorPresenter(Me, editorClosed)
    End Function

    Friend Overrides Sub UpdateHeader()
        Header = Section.Name
    End Sub
End Class
