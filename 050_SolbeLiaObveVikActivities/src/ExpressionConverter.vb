Imports System.Activities
Imports System.Activities.Expressions
Imports System.Activities.Presentation.Model
Imports System.Globalization
Imports System.Windows.Data

''' <summary>
''' Shows an activity argument in a designer's summary line as the text of its expression: the
''' expression text of a Visual Basic expression, or the value of a literal.
''' </summary>
Public Class ExpressionConverter
    Implements IValueConverter

    Public Shared ReadOnly Instance As New ExpressionConverter()

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim item = TryCast(value, ModelItem)
        Dim argument = TryCast(If(item Is Nothing, value, item.GetCurrentValue()), System.Activities.Argument)
        If argument Is Nothing OrElse argument.Expression Is Nothing Then Return String.Empty

        Dim text = TryCast(argument.Expression, ITextExpression)
        If text IsNot Nothing Then Return text.ExpressionText
        Return argument.Expression.ToString()
    End Function

    ''' <summary>
    ''' The summary line only shows the argument; it is edited in the property grid.
    ''' </summary>
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function
End Class

''' <summary>
''' Shows the operation of a comparison by its name.
''' </summary>
Public Class OperationToStringConverter
    Implements IValueConverter

    Public Shared ReadOnly Instance As New OperationToStringConverter()

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim item = TryCast(value, ModelItem)
        Dim operation = If(item Is Nothing, value, item.GetCurrentValue())
        If operation Is Nothing Then Return String.Empty
        Return operation.ToString()
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function
End Class
