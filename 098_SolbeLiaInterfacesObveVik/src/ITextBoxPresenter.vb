''' <summary>
''' Defines a parameter control with a header and an editable string value.
''' </summary>
Public Interface ITextBoxPresenter
    Inherits IParameterControlPresenter

    ReadOnly Property Header As String

    Property Value As String

End Interface
