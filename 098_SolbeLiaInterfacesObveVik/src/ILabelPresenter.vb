''' <summary>
''' Defines a label presenter with header text and alignment given as a string.
''' </summary>
Public Interface ILabelPresenter
    Inherits SolbeLia.Interfaces.Application.IControlPresenter

    ReadOnly Property Header As String

    ReadOnly Property HorizontalAlignment As String
End Interface
