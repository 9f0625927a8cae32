' Presents a macro mode section under its name and edits it through a MacroModeEditorPresenter.
' With no validation override, only the base mode checks apply.
Imports SolbeLia.ObveVik

Public Class MacroModeSectionPresenter
    Inherits ModeSectionPresenter(Of MacroModeSection)

    Public Sub New(serviceContainer As Interfaces.Application.IServiceContainer, section As MacroModeSection)
        MyBase.New(serviceContainer, section)
    End Sub

    Friend Overrides Sub UpdateHeader()
        MyBase.UpdateHeader()
        Header = Section.Name
    End Sub

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New MacroModeEditorPresenter(Me, editorClosed)
    End Function
End Class
