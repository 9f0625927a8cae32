' Presenter for a lists section that opens a lists editor but does not override UpdateHeader, so
' its header handling stays with the base presenter.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class ListsSectionPresenter
    Inherits ProfileSectionPresenter(Of ListsSection)

    Public Sub New(services As IServiceContainer, profileSection As ListsSection)
        MyBase.New(services, profileSection)
    End Sub

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New ListsEditorPresenter(Me, editorClosed)
    End Function
End Class
