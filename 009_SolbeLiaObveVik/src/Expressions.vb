' Parses loosely typed values, picks between values, and sums one variable across an item's child
' dictionaries. Each Is* check and its To* conversion apply the same parsing rules, so a string
' that IsFloat accepts is one that ToFloat converts. The To* functions return 0 for Nothing or
' unparsable input instead of throwing. IsLateBoundExpression flags expression text that contains
' item.Sum(, which matches the name of Sum below.
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik

Public Module Expressions
    Public Function IsBoolean(value As String) As Boolean
        If value Is Nothing Then Return False
        Dim result As Boolean
        Return Boolean.TryParse(value, result)
    End Function

    Public Function IsFloat(value As String) As Boolean
        If value Is Nothing Then Return False

        ' The current culture's decimal separator. Every "." is swapped for it because
        ' Double.TryParse reads the current culture; under a comma culture, "3.5" becomes "3,5"
        ' and parses as 3.5.
        Dim decimals As String = CType(System.Globalization.CultureInfo.CurrentCulture.Clone(), System.Globalization.CultureInfo).NumberFormat.NumberDecimalSeparator
        If value.Contains(".") Then
            value = value.Replace(".", decimals)
        End If

        Dim result As Double
        Return Double.TryParse(value, result)
    End Function

    ''' <summary>
    ''' A boxed value goes through its ToString text, so a boxed 2.5 is formatted and then parsed
    ''' back under the same culture.
    ''' </summary>
    Public Function ToFloat(value As Object) As Double
        If value Is Nothing Then Return 0
        Return ToFloat(value.ToString())
    End Function

    Public Function ToFloat(value As String) As Double
        If value Is Nothing Then Return 0

        Dim decimals As String = CType(System.Globalization.CultureInfo.CurrentCulture.Clone(), System.Globalization.CultureInfo).NumberFormat.NumberDecimalSeparator
        If value.Contains(".") Then
            value = value.Replace(".", decimals)
        End If

        Dim result As Double = 0
        ' TryParse sets result to 0 on failure, so "0" and "abc" both return 0.
        Double.TryParse(value, result)
        Return result
    End Function

    Public Function IsInteger(value As String) As Boolean
        If value Is Nothing Then Return False

        Dim result As Integer
        Return Integer.TryParse(value, result)
    End Function

    ''' <summary>
    ''' No separator swap here, and Integer.TryParse rejects decimals, so "12.0" returns 0.
    ''' </summary>
    Public Function ToInteger(value As String) As Integer
        If value Is Nothing Then Return 0

        Dim result As Integer = 0
        Integer.TryParse(value, result)
        Return result
    End Function

    Public Function ToInteger(value As Object) As Integer
        If value Is Nothing Then Return 0
        Return ToInteger(value.ToString())
    End Function

    ''' <summary>
    ''' True when either the culture-adjusted Double parse or the Integer parse succeeds.
    ''' </summary>
    Public Function IsNumeric(value As String) As Boolean
        Return IsFloat(value) OrElse IsInteger(value)
    End Function


    ''' <summary>
    ''' Runs func and returns its result. Any exception is handed to catchFunc, whose return becomes
    ''' the result, and an exception thrown inside catchFunc itself propagates.
    ''' </summary>
    Public Function TryCatch(func As System.Func(Of Object), catchFunc As System.Func(Of System.Exception, Object)) As Object
        Try
            Return func.Invoke()
        Catch ex As Exception
            Return catchFunc(ex)
        End Try
    End Function

    ''' <summary>
    ''' Returns a deferred function that evaluates condition again on every invocation and runs only
    ''' the chosen branch. In the overload below, the caller has already evaluated both results.
    ''' </summary>
    Public Function IIf(condition As Func(Of Boolean), resultIfTrue As Func(Of Object), resultIfFalse As Func(Of Object)) As Func(Of Object)
        Return Function()
                   If condition.Invoke Then
                       Return resultIfTrue.Invoke
                   Else
                       Return resultIfFalse.Invoke
                   End If
               End Function
    End Function

    Public Function IIf(condition As Boolean, resultIfTrue As Object, resultIfFalse As Object) As Object
        If condition Then
            Return resultIfTrue
        Else
            Return resultIfFalse
        End If
    End Function

    ''' <summary>
    ''' The check is case-insensitive through ToLower, so "Item.SUM(" also matches; expression must
    ''' not be Nothing.
    ''' </summary>
    Public Function IsLateBoundExpression(expression As String) As Boolean
        If expression.ToLower().Contains("item.sum(") Then Return True
        Return False
    End Function

    Public Function Sum(item As IItem, variableKey As String) As Object

        ' Every child must be an IDictionary, or Cast throws when ToArray enumerates it. Entries
        ' lacking variableKey, or holding Nothing, are dropped.
        Dim values = item.ChildItems.Cast(Of System.Collections.IDictionary).Select(Function(i As System.Collections.IDictionary)
                                                                                        If i.Contains(variableKey) Then
                                                                                            Return i(variableKey)
                                                                                        Else
                                                                                            Return Nothing
                                                                                        End If
                                                                                    End Function).Where(Function(o) o IsNot Nothing).ToArray()


        ' The type of the first value picks the arithmetic. For example, {"Qty":2}, {"Qty":3}, {}
        ' gives Integer 5, Doubles give a Double sum, and a first value of any other type, such as
        ' a string, gives 0.
        If values.Count = 0 Then
            Return 0
        ElseIf TypeOf values.First() Is Integer Then
            Return values.Aggregate(0, Function(previous, o) previous + CType(o, Integer))
        ElseIf TypeOf values.First() Is Double Then
            Return values.Aggregate(0.0, Function(previous, o) previous + CType(o, Double))
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Depth-first, pre-order walk that starts with item itself. Children are pushed in order, so
    ''' the last child is popped first: a root with children A, B yields root, B, B's descendants,
    ''' then A.
    ''' </summary>
    Private Iterator Function ChildrenAndSelf(item As IItem) As IEnumerable(Of IItem)
        Dim s As New Stack(Of IItem)
        s.Push(item)
        While s.Count <> 0
            Dim current = s.Pop
            Yield current
            For Each child In current.ChildItems
                s.Push(child)
            Next
        End While
    End Function
End Module
End Namespace
