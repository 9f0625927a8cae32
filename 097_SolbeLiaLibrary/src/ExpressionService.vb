''' <summary>
''' Turns a "tag:reference" fragment of an expression string back into a part: the reference is
''' looked up with getObject and the object found is wrapped by CreatePart.
''' </summary>
Public MustInherit Class ExpressionPartConverter(Of T)
    Implements IExpressionPartConverter

    Private ReadOnly _tag As String
    Private ReadOnly _getObject As Func(Of String, T)

    Protected Sub New(tag As String, getObject As Func(Of String, T))
        _tag = tag
        _getObject = getObject
    End Sub

    Protected MustOverride Function CreatePart(o As T) As ExpressionPart

    Public Function TryConvert(s As String) As ExpressionPart Implements IExpressionPartConverter.TryConvert
        If String.IsNullOrEmpty(s) Then Return Nothing
        Dim prefix = _tag & ":"
        If Not s.StartsWith(prefix, StringComparison.Ordinal) Then Return Nothing
        Dim o = _getObject(s.Substring(prefix.Length))
        If o Is Nothing Then Return Nothing
        Return CreatePart(o)
    End Function

End Class

''' <summary>
''' Turns a fragment that names no reference (no "tag:") into a separator part.
''' </summary>
Public Class SeparatorConverter
    Implements IExpressionPartConverter

    Public Function TryConvert(s As String) As ExpressionPart Implements IExpressionPartConverter.TryConvert
        If String.IsNullOrEmpty(s) OrElse s.Contains(":") Then Return Nothing
        Return New SeparatorPart(s)
    End Function

End Class

''' <summary>
''' Expression service over the parts and converters its owner supplies. The string form is the one
''' Expression.GetExpression writes: text as it is, every other part as ";" part ";".
''' </summary>
Public Class ExpressionService
    Implements IExpressionService

    Private ReadOnly _getAvailableParts As Func(Of IEnumerable(Of ExpressionPart))
    Private ReadOnly _getData As Func(Of String, Object)
    Private ReadOnly _converters As List(Of IExpressionPartConverter)

    Public Sub New(getAvailableParts As Func(Of IEnumerable(Of ExpressionPart)),
                   getData As Func(Of String, Object),
                   converters As IEnumerable(Of IExpressionPartConverter))
        _getAvailableParts = getAvailableParts
        _getData = getData
        _converters = If(converters Is Nothing, New List(Of IExpressionPartConverter), converters.ToList())
    End Sub

    Public Function GetConverter() As IExpressionPartConverter Implements IExpressionService.GetConverter
        Return New CompositeConverter(_converters)
    End Function

    Public Function GetAvailableParts() As IEnumerable(Of ExpressionPart) Implements IExpressionService.GetAvailableParts
        Return _getAvailableParts()
    End Function

    Public Function GetData(ref As String) As Object Implements IExpressionService.GetData
        Return _getData(ref)
    End Function

    Public Function ConvertToString(expression As Expression) As String Implements IExpressionService.ConvertToString
        If expression Is Nothing Then Return String.Empty
        Return expression.GetExpression()
    End Function

    Public Function ConvertToExpression(expression As String) As Expression Implements IExpressionService.ConvertToExpression
        Dim result As New Expression
        If String.IsNullOrEmpty(expression) Then Return result

        Dim converter = GetConverter()
        Dim pieces = expression.Split(";"c)
        For i = 0 To pieces.Length - 1
            Dim piece = pieces(i)
            If String.IsNullOrEmpty(piece) Then Continue For
            If i Mod 2 = 0 Then
                result.Add(New TextPart(piece))
            Else
                result.Add(If(converter.TryConvert(piece), New TextPart(piece)))
            End If
        Next
        Return result
    End Function

    Private Class CompositeConverter
        Implements IExpressionPartConverter

        Private ReadOnly _converters As IEnumerable(Of IExpressionPartConverter)

        Public Sub New(converters As IEnumerable(Of IExpressionPartConverter))
            _converters = converters
        End Sub

        Public Function TryConvert(s As String) As ExpressionPart Implements IExpressionPartConverter.TryConvert
            For Each c In _converters
                Dim part = c.TryConvert(s)
                If part IsNot Nothing Then Return part
            Next
            Return Nothing
        End Function
    End Class

End Class
