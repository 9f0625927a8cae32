' Flips a bound Boolean for display, and declines to write anything back to the source.
Imports System.Windows.Data
Imports System.Globalization

Public Class BooleanInverterConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' CBool maps Nothing to False, so a null value displays as True.
        Dim isInverted As Boolean = Not CBool(value)

        Return isInverted
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return System.Windows.Data.Binding.DoNothing
    End Function
End Class
