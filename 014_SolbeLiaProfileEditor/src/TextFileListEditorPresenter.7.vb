' Exported through MEF as a list editor for TextFileSection, adding no members.
Imports SolbeLia.ObveVik
Imports System.ComponentModel.Composition

<Export(GetType(TextFileListEditorPresenter))>
Public Class TextFileListEditorPresenter
    Inherits ListEditorPresenter(Of TextFileSection)

End Class
