''' <summary>
''' A profile check box bound to a parameter id, with a header and a Boolean value.
''' </summary>
Public Interface ICheckBoxPresenter
    Inherits IProfileElementPresenter
    Inherits IParameterControlPresenter
    ReadOnly Property Header() As String
    Property Value() As Boolean
End Interface
