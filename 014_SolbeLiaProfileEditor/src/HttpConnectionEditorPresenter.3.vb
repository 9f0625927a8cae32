''' <summary>
''' Specializes the generic editor presenter for HttpConnectionSectionPresenter sections.
''' </summary>
Public Class HttpConnectionEditorPresenter
    Inherits GenericEditorPresenter(Of HttpConnectionSectionPresenter)

End Class
