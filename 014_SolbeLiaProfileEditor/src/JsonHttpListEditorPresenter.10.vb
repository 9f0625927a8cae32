' Adds no members; all behavior comes from ListEditorPresenter closed over JsonHttpListSection, a
' section type rather than a presenter.
Imports SolbeLia.Library.Common
Imports SolbeLia.ObveVik

Public Class JsonHttpListEditorPresenter
    Inherits ListEditorPresenter(Of JsonHttpListSection)

End Class
