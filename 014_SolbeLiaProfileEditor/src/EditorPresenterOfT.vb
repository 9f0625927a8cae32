' Generic editor presenter that fixes the section presenter type to T and always passes False as
' the base constructor's third argument. SectionPresenter is re-exposed, cast to T.
Imports SolbeLia.ObveVik

Public Class EditorPresenter(Of T As ProfileSectionPresenter)
    Inherits EditorPresenter

    Friend Sub New(section As T, ByVal editorClosed As EditorClosedDelegate)
        MyBase.New(section, editorClosed, False)
    End Sub

    Public Shadows ReadOnly Property SectionPresenter As T
        Get
            Return CType(MyBase.SectionPresenter, T)
        End Get
    End Property
End Class
