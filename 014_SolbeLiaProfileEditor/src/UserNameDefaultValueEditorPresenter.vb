''' <summary>
''' Editor for the user-name default value; it keeps no fields beyond the base editor.
''' </summary>
Public Class UserNameDefaultValueEditorPresenter
  Inherits DefaultValueTypeEditorPresenter (Of SolbeLia.ObveVik.UserNameDefaultValue)

  Public Sub New(type As UserNameDefaultValuePresenter, parent As EditorPresenter)
    MyBase.New(type, parent)
  End Sub
End Class
