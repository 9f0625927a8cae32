' Boolean negation converter that behaves like BooleanInverterConverter but has no markup
' extension, so XAML must declare it as a resource. Both directions flip the value, so a round
' trip returns the original.
Imports System.Text
Imports System.Windows
Imports System.Windows.Data

Public Class BooleanValueInverterConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Return Not CBool(value)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Not CBool(value)
    End Function
End Class
