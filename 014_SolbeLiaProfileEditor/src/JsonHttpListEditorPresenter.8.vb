' List editor over JsonHttpListSection with no members; all behaviour comes from
' ListEditorPresenter.
Imports SolbeLia.ObveVik

Public Class JsonHttpListEditorPresenter
    Inherits ListEditorPresenter(Of JsonHttpListSection)

End Class
