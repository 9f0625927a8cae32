''' <summary>
''' Carries a newly created editor to RequestEditorUserInterface handlers. A handler sets Handled to
''' show that it displayed the editor, and only then does LaunchEditor track the editor until
''' Finished.
''' </summary>
Public Class RequestEditorUserInterfaceEventArgs
  Inherits EventArgs

  Private _editor As DataTableEditor

  Sub New(ByVal editor As DataTableEditor)
    _editor = editor
  End Sub

  Public ReadOnly Property Editor() As DataTableEditor
    Get
      Return _editor
    End Get
  End Property

  Private _handled As Boolean
  Public Property Handled() As Boolean
    Get
      Return _handled
    End Get
    Set(ByVal value As Boolean)
      _handled = value
    End Set
  End Property

End Class
