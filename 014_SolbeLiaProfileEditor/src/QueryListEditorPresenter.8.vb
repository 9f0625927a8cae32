' List editor over QueryListSection whose behaviour comes wholly from ListEditorPresenter.
Imports SolbeLia.ObveVik

Public Class QueryListEditorPresenter
    Inherits ListEditorPresenter(Of QueryListSection)

End Class
