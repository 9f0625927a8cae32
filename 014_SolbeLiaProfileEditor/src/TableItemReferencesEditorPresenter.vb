' Editor presenter for table item reference sections; its commit and revert overrides only call
' the base class, so all editing comes from the generic editor.
Imports SolbeLia.ObveVik

Public Class TableItemReferencesEditorPresenter
    Inherits GenericEditorPresenter(Of TableItemReferencesSectionPresenter)

    Friend Sub New(section As TableItemReferencesSectionPresenter, editorClosed As EditorClosedDelegate)
        MyBase.New(section, editorClosed)
    End Sub

    Protected Overrides Sub CommitChanges()
        MyBase.CommitChanges()
    End Sub

    Protected Overrides Sub RevertChanges()
        MyBase.RevertChanges()
    End Sub
End Class
