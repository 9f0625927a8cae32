' Adapts a variable type section to the profile section presenter base and builds its editor as a
' generic editor presenter. CreateEditor passes only the section presenter and the close callback
' and ignores hideAdvancedSettings, so the editor is the same either way.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library
Imports SolbeLia.Library.Settings

Public Class VariableTypeSectionPresenter
    Inherits ProfileSectionPresenter(Of SolbeLia.ObveVik.VariableTypeSection)

    Public Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, section As SolbeLia.ObveVik.VariableTypeSection)
        MyBase.New(serviceContainer, section)
    End Sub

    Public Overrides Function CreateEditor(editorClosed As ObveVik.EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New VariableTypeSectionEditorPresenter(Me, editorClosed)
    End Function

End Class

Public Class VariableTypeSectionEditorPresenter
    Inherits GenericEditorPresenter(Of VariableTypeSectionPresenter)

    Friend Sub New(section As VariableTypeSectionPresenter, editorClosed As ObveVik.EditorClosedDelegate)
        MyBase.New(section, editorClosed)
    End Sub

End Class
