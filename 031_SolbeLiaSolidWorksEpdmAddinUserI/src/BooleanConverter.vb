' A generic WPF value converter that maps a Boolean to one of two settable values of type T and
' back. Convert and ConvertBack only forward to overridable methods, so subclasses can change the
' mapping. BooleanToVisibilityConverter fixes T to Visibility and leaves both values to be set.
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
        ' Back-conversion is one-sided: only a value equal to ValueWhenTrue gives True, so
        ' anything else, including ValueWhenFalse, gives False.
        If Not ValueWhenTrue Is Nothing Then
            If ValueWhenTrue.Equals(value) Then Return True
        End If

        Return False
    End Function

    Protected Overridable Function DoConvert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As T
        ' Only a boxed True selects ValueWhenTrue; Nothing, False and non-Boolean input such as
        ' the string "True" all yield ValueWhenFalse.
        If Not value Is Nothing AndAlso Object.Equals(value, True) Then
            Return ValueWhenTrue
        End If
        Return ValueWhenFalse
    End Function

End Class

''' <summary>
''' Converts a Boolean to a Visibility value.
''' </summary>
Public Class BooleanToVisibilityConverter
    Inherits TypedBooleanConverter(Of Visibility)

End Class
