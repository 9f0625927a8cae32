''' <summary>
''' Binds the generic editor to HttpConnectionSectionPresenter and adds no members of its own.
''' </summary>
Public Class HttpConnectionEditorPresenter
  Inherits GenericEditorPresenter(Of HttpConnectionSectionPresenter)

End Class
