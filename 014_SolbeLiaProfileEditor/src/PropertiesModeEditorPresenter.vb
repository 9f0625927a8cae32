' Defines editor presenters for properties-style mode sections: a generic base constrained to
' PropertiesModeSection that only forwards to ModeEditorPresenter, and two concrete types fixing
' the section type to PropertiesModeSection or UserDefinedModeSection with no behaviour of their
' own.
Imports SolbeLia.ObveVik

Public Class PropertiesModeEditorPresenterBase(Of T As PropertiesModeSection)
    Inherits ModeEditorPresenter(Of T)

    Friend Sub New(section As ModeSectionPresenter(Of T), editorClosed As EditorClosedDelegate)
        MyBase.New(section, editorClosed)
    End Sub
End Class

Public Class PropertiesModeEditorPresenter
    Inherits PropertiesModeEditorPresenterBase(Of PropertiesModeSection)


    Friend Sub New(section As ModeSectionPresenter(Of PropertiesModeSection), editorClosed As EditorClosedDelegate)
        MyBase.New(section, editorClosed)
    End Sub
End Class

Public Class UserDefinedModeEditorPresenter
    Inherits PropertiesModeEditorPresenterBase(Of UserDefinedModeSection)

    Friend Sub New(section As ModeSectionPresenter(Of UserDefinedModeSection), editorClosed As EditorClosedDelegate)
        MyBase.New(section, editorClosed)
    End Sub

End Class
