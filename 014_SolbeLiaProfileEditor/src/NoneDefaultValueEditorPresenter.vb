''' <summary>
''' Editor for the none default value; it adds nothing to the base editor.
''' </summary>
Public Class NoneDefaultValueEditorPresenter
  Inherits DefaultValueTypeEditorPresenter (Of SolbeLia.ObveVik.NoneDefaultValue)

  Public Sub New(type As NoneDefaultValuePresenter, parent As EditorPresenter)
    MyBase.New(type, parent)
  End Sub
End Class
