''' <summary>
''' List editor presenter specialised for JsonHttpListSection items via ListEditorPresenter.
''' </summary>
Public Class JsonHttpListEditorPresenter

    Inherits ListEditorPresenter(Of ObveVik.JsonHttpListSection)
End Class
