' Exported through MEF as a list editor for QueryListSection; it declares no members beyond the
' inherited ones.
Imports System.ComponentModel.Composition
Imports SolbeLia.ObveVik
Imports System.Reactive.Linq
Imports SolbeLia.Interfaces.Application

<Export(GetType(QueryListEditorPresenter))>
Public Class QueryListEditorPresenter
    Inherits ListEditorPresenter(Of QueryListSection)
End Class
