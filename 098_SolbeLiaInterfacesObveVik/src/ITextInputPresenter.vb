''' <summary>
''' A text input bound to a parameter id, with a header and a text value.
''' </summary>
Public Interface ITextInputPresenter
    Inherits IProfileElementPresenter
    Inherits IParameterControlPresenter
    ReadOnly Property Header() As String
    Property Value() As String
End Interface
