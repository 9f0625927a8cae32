''' <summary>
''' Supplies a part converter, the available parts, data lookup by a reference string, and
''' conversion between Expression and string in both directions.
''' </summary>
Public Interface IExpressionService
    Function GetConverter() As IExpressionPartConverter
    Function GetAvailableParts() As IEnumerable(Of ExpressionPart)
    Function GetData(ByVal ref As String) As Object
    Function ConvertToString(ByVal expression As Expression) As String
    Function ConvertToExpression(ByVal expression As String) As Expression
End Interface
