''' <summary>
''' Buffers a text default value for editing. CommitChanges writes the buffer to the wrapped
''' TextDefaultValue and only then asks the parent's section presenter to rebuild its header, so the
''' header sees the stored value. RevertChanges reloads the buffer from the wrapped value.
''' </summary>
Public Class TextDefaultValueEditorPresenter
  Inherits DefaultValueTypeEditorPresenter (Of SolbeLia.ObveVik.TextDefaultValue)

  Public Sub New(type As TextDefaultValuePresenter, parent As EditorPresenter)
    MyBase.New(type, parent)
  End Sub

  Private _value As String
  Public Property Value As String
    Get
      Return _value
    End Get
    Set(v As String)
      If (_value <> v) Then
        _value = v
        UserMadeChanges()
        OnPropertyChanged("Value")
      End If
    End Set
  End Property

  Friend Overrides Sub CommitChanges()
    MyBase.CommitChanges()
    DefaultValueTypePresenter.DefaultValueType.Value = _value
    Me.Parent.SectionPresenter.UpdateHeader()
  End Sub

  Friend Overrides Sub RevertChanges()
    MyBase.RevertChanges()
    _value = DefaultValueTypePresenter.DefaultValueType.Value
  End Sub
End Class
