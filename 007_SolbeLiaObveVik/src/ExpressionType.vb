' Two expression kinds: FormatExpression is zero and CustomExpression is one.
Namespace SolbeLia.ObveVik
    Public Enum ExpressionType
        FormatExpression = 0
        CustomExpression = 1
    End Enum
End Namespace
