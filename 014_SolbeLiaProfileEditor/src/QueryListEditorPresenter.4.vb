''' <summary>
''' List editor presenter specialised for QueryListSection items via ListEditorPresenter.
''' </summary>
Public Class QueryListEditorPresenter

    Inherits ListEditorPresenter(Of ObveVik.QueryListSection)

End Class
