' Exported through MEF as a list editor for JsonHttpListSection, adding no members.
Imports SolbeLia.ObveVik
Imports System.ComponentModel.Composition

<Export(GetType(JsonHttpListEditorPresenter))>
Public Class JsonHttpListEditorPresenter
    Inherits ListEditorPresenter(Of JsonHttpListSection)

End Class
