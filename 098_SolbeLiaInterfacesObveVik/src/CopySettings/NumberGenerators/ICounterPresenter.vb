' A named counter with an Id, a current value, lower and upper bounds, and a format string for its
' text.
Namespace CopySettings.NumberGenerators
Public Interface ICounterPresenter
    Inherits Application.IPresenter
    ReadOnly Property Id() As String
    Property Name() As String
    Property CurrentValue() As Integer
    Property LowerBound() As Integer
    Property UpperBound() As Integer
    Property FormatString() As String
End Interface
End Namespace
