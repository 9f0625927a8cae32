' Presenter for a query list section that opens a query list editor and sets its header from the
' section name. It can be built from a mode presenter or a service container, each passed straight
' to the base.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class QueryListSectionPresenter
    Inherits ProfileSectionPresenter(Of QueryListSection)

    Public Sub New(modePresenter As ProfileEditorModePresenter, profileSection As QueryListSection)
        MyBase.New(modePresenter, profileSection)
    End Sub

    Public Sub New(services As IServiceContainer, profileSection As QueryListSection)
        MyBase.New(services, profileSection)
    End Sub

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New QueryListEditorPresenter(Me, editorClosed)
    End Function

    Friend Overrides Sub UpdateHeader()
        Header = Section.Name
    End Sub
End Class
