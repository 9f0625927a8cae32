' Value converters that map a Boolean binding source to one of two configured values of type T,
' and map back by matching against the true value.
Imports System.Windows

Public Class TypedBooleanConverter(Of T)
    Inherits DependencyObject
    Implements System.Windows.Data.IValueConverter

    Public Property ValueWhenTrue As T
    Public Property ValueWhenFalse As T

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Return DoConvert(value, targetType, parameter, culture)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return DoConvertBack(value, targetType, parameter, culture)
    End Function

    Protected Overridable Function DoConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Boolean
        ' Anything that doesn't equal ValueWhenTrue, including ValueWhenFalse itself, maps back to
        ' False.
        If Me.ValueWhenTrue IsNot Nothing Then
            If Me.ValueWhenTrue.Equals(value) Then
                Return True
            End If
        End If
        Return False
    End Function
    Protected Overridable Function DoConvert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As T
        ' Only a boxed True gives ValueWhenTrue; Nothing, False or text such as "true" all give
        ' ValueWhenFalse.
        If value IsNot Nothing AndAlso Object.Equals(value, True) Then
            Return Me.ValueWhenTrue
        Else
            Return Me.ValueWhenFalse
        End If
    End Function
End Class


Public Class BooleanToStringConverter
    Inherits TypedBooleanConverter(Of String)

    ''' <summary>
    ''' Compares as text, ignoring case under the current culture, and reads Nothing as an empty
    ''' string. With ValueWhenTrue "Yes", the input "yes" gives True and "No" gives False.
    ''' </summary>
    Protected Overrides Function DoConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Boolean
        Dim sourceString As String = String.Empty
        If value IsNot Nothing Then sourceString = value.ToString()

        If Me.ValueWhenTrue IsNot Nothing Then
            If String.Equals(ValueWhenTrue, sourceString, StringComparison.CurrentCultureIgnoreCase) Then
                Return True
            End If
        End If
        Return False
    End Function
End Class

''' <summary>
''' Supplies the types only; set ValueWhenTrue and ValueWhenFalse, for example Visible and
''' Collapsed, where the converter is declared.
''' </summary>
Public Class BooleanToVisibilityConverter
    Inherits TypedBooleanConverter(Of Visibility)
End Class
