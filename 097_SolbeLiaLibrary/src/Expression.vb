''' <summary>
''' One part of an expression: plain text, a separator, or a reference to a target object.
''' </summary>
Public Class ExpressionPart

    Public Property Target As Object
    Public Property Category As String

    Public Overridable ReadOnly Property Name As String
        Get
            If Target Is Nothing Then Return String.Empty
            Return Target.ToString()
        End Get
    End Property

    ''' <summary>
    ''' The text that stands for this part in the string form of an expression.
    ''' </summary>
    Public Overridable Function GetExpression() As String
        Return Name
    End Function

    Public Overrides Function ToString() As String
        Return Name
    End Function

End Class

''' <summary>
''' Literal text inside an expression.
''' </summary>
Public Class TextPart
    Inherits ExpressionPart

    Public Sub New(text As String)
        Me.Text = text
    End Sub

    Public Property Text As String

    Public Overrides ReadOnly Property Name As String
        Get
            Return Text
        End Get
    End Property

End Class

''' <summary>
''' A separator that is written only between two non-empty values.
''' </summary>
Public Class SeparatorPart
    Inherits ExpressionPart

    Public Sub New(separator As String)
        Me.Separator = separator
    End Sub

    Public Property Separator As String

    Public Overrides ReadOnly Property Name As String
        Get
            Return Separator
        End Get
    End Property

End Class

''' <summary>
''' The parts of an expression in order. Text parts are written as they are, and every other part as
''' ";" &amp; its expression &amp; ";".
''' </summary>
Public Class Expression
    Inherits List(Of ExpressionPart)

    ''' <summary>
    ''' The expression that GetExpression wrote the text from: the text between two ";" is a part
    ''' named by it, and the rest is text.
    ''' </summary>
    Public Shared Function Parse(text As String) As Expression
        Dim result As New Expression
        Dim pieces = If(text, String.Empty).Split(";"c)
        For i = 0 To pieces.Length - 1
            If i Mod 2 = 1 Then
                result.Add(New ExpressionPart With {.Target = pieces(i)})
            ElseIf pieces(i).Length > 0 Then
                result.Add(New TextPart(pieces(i)))
            End If
        Next
        Return result
    End Function

    Public Function GetExpression() As String
        Dim builder As New System.Text.StringBuilder
        For Each part In Me
            If TypeOf part Is TextPart Then
                builder.Append(part.GetExpression())
            Else
                builder.Append(";").Append(part.GetExpression()).Append(";")
            End If
        Next
        Return builder.ToString()
    End Function

End Class
