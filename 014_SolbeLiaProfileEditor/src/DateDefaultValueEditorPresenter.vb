''' <summary>
''' Buffers the date default value's Format for editing. The setter marks the editor dirty and
''' notifies only on a real change. CommitChanges copies the buffer into the wrapped
''' DateDefaultValue after the base commit, and RevertChanges reloads it from there and notifies
''' bindings.
''' </summary>
Public Class DateDefaultValueEditorPresenter
  Inherits DefaultValueTypeEditorPresenter (Of SolbeLia.ObveVik.DateDefaultValue)

  Public Sub New(type As DateDefaultValuePresenter, parent As EditorPresenter)
    MyBase.New(type, parent)
  End Sub

  Private _format As String
  Public Property Format As String
    Get
      Return _format
    End Get
    Set(v As String)
      If (_format <> v) Then
        _format = v
        UserMadeChanges()
        OnPropertyChanged("Format")
      End If
    End Set
  End Property

  Friend Overrides Sub CommitChanges()
    MyBase.CommitChanges()
    DefaultValueTypePresenter.DefaultValueType.Format = _format
  End Sub

  Friend Overrides Sub RevertChanges()
    MyBase.RevertChanges()
    With DefaultValueTypePresenter.DefaultValueType
      _format = .Format
      OnPropertyChanged("Format")
    End With
  End Sub
End Class
