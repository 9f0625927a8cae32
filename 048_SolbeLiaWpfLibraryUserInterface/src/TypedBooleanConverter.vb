' Base for converters that map a Boolean to one of two values of type T and back; Convert and
' ConvertBack delegate to overridable methods, so subclasses such as BooleanToStringConverter can
' change only the comparison.
Imports System.Windows
Imports System.Windows.Data
Imports System.Globalization

Public Class TypedBooleanConverter(Of T)
    Inherits DependencyObject
    Implements IValueConverter


    Public Property ValueWhenTrue As T


    Public Property ValueWhenFalse As T


    Public Function Convert(value As Object,
                            targetType As Type,
                            parameter As Object,
                            culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return DoConvert(value, targetType, parameter, culture)
    End Function


    Public Function ConvertBack(value As Object,
                                targetType As Type,
                                parameter As Object,
                                culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return DoConvertBack(value, targetType, parameter, culture)
    End Function


    Protected Overridable Function DoConvertBack(value As Object,
                                                 targetType As Type,
                                                 parameter As Object,
                                                 culture As CultureInfo) As Boolean
        ' For a value type T the null check always passes; Equals then needs the same type, so
        ' with T Double and ValueWhenTrue 1.0 an Integer 1 reads back False. Any other value,
        ' including ValueWhenFalse, gives False.
        If Me.ValueWhenTrue IsNot Nothing AndAlso Me.ValueWhenTrue.Equals(value) Then
            Return True
        End If

        Return False
    End Function


    Protected Overridable Function DoConvert(value As Object,
                                             targetType As Type,
                                             parameter As Object,
                                             culture As CultureInfo) As T
        ' Only a boxed Boolean True counts; Nothing, False or the text "True" all return
        ' ValueWhenFalse.
        If (value IsNot Nothing) AndAlso (Object.Equals(value, True)) Then
            Return Me.ValueWhenTrue
        Else
            Return Me.ValueWhenFalse
        End If
    End Function
End Class
