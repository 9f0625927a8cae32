''' <summary>
''' Lets an implementer accept ExpressionPart objects, one per Add call.
''' </summary>
Public Interface IExpressionPartManager
    Sub Add(vp As ExpressionPart)
End Interface
