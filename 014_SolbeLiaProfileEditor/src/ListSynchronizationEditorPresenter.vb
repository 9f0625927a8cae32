' Wraps one list synchronization section as an editable enabled flag that is buffered here, loaded
' by RevertChanges and written back by CommitChanges.
Imports System.ComponentModel
Imports SolbeLia.ObveVik

Public Class ListSynchronizationEditorPresenter(Of T As ListSection)
  Inherits EditorDetailsPresenter(Of ListEditorPresenter(Of T))

  Friend Sub New(parent As ListEditorPresenter(Of T),
                 synchro As ListSynchronizationSection)
    MyBase.New(parent)
    _synchro = synchro
    RevertChanges()
  End Sub

  Private _synchro As ListSynchronizationSection

  Public ReadOnly Property Name As String
    Get
      ' Local name of the section's XML element, without its namespace.
      Return _synchro.Element.Name.LocalName
    End Get
  End Property

  Private _isSynchronizationEnabled As Boolean
  Public Property IsSynchronizationEnabled As Boolean
    Get
      Return _isSynchronizationEnabled
    End Get
    Set(value As Boolean)
      If _isSynchronizationEnabled <> value Then
        _isSynchronizationEnabled = value
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(IsSynchronizationEnabled)))
        ' Every real change reports a user change to the parent list editor, including the initial
        ' load from RevertChanges in the constructor when the section is enabled.
        Parent.UserMadeChanges()
      End If
    End Set
  End Property

  Friend Overrides Sub RevertChanges()
    MyBase.RevertChanges()
    IsSynchronizationEnabled = _synchro.IsEnabled
  End Sub

  Friend Overrides Sub CommitChanges()
    MyBase.CommitChanges()
    _synchro.IsEnabled = IsSynchronizationEnabled
  End Sub

End Class
