' Presenter for a database connection section that opens a database connection editor and uses the
' section name as its header.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class DatabaseConnectionSectionPresenter
    Inherits ProfileSectionPresenter(Of DatabaseConnectionSection)

    ''' <summary>
    ''' It can be built from a mode presenter or from a service container; both constructors just
    ''' forward to the base.
    ''' </summary>
    Public Sub New(modePresenter As ProfileEditorModePresenter, profileSection As DatabaseConnectionSection)
        MyBase.New(modePresenter, profileSection)
    End Sub

    Public Sub New(services As IServiceContainer, profileSection As DatabaseConnectionSection)
        MyBase.New(services, profileSection)
    End Sub

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New DatabaseConnectionEditorPresenter(Me, editorClosed)
    End Function

    Friend Overrides Sub UpdateHeader()
        Header = Section.Name
    End Sub
End Class
