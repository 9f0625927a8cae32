''' <summary>
''' Contract for turning a single string into an ExpressionPart.
''' </summary>
Public Interface IExpressionPartConverter
    Function TryConvert(ByVal s As String) As ExpressionPart
End Interface
