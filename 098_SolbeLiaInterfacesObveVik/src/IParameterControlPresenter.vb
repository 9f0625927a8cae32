''' <summary>
''' Marks a control bound to a parameter through its id.
''' </summary>
Public Interface IParameterControlPresenter
    ReadOnly Property ParameterId() As String
End Interface
