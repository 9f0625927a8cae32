' Flips a Boolean in both directions; unlike BooleanInverterConverter it has a public constructor,
' so XAML can create its own instances.
Imports System.Globalization
Imports System.Windows.Data

Public Class BooleanValueInverterConverter
    Implements IValueConverter


    Public Function Convert(value As Object,
                            targetType As Type,
                            parameter As Object,
                            culture As CultureInfo) As Object _
    Implements IValueConverter.Convert
        ' Nothing becomes False before the Not, so a null source yields True.
        Return Not CBool(value)
    End Function

    Public Function ConvertBack(value As Object,
                                targetType As Type,
                                parameter As Object,
                                culture As CultureInfo) As Object _
    Implements IValueConverter.ConvertBack
        Return Not CBool(value)
    End Function
End Class
