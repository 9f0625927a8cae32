''' <summary>
''' Editor presenter for HTTP connection sections, built on GenericEditorPresenter.
''' </summary>
Public Class HttpConnectionEditorPresenter

    Inherits GenericEditorPresenter(Of HttpConnectionSectionPresenter)

End Class
