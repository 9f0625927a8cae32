' Negates a Boolean in both binding directions, so one instance serves two-way bindings.
Imports System.Windows.Data

''' <summary>
''' An convert back converter. 
''' </summary>
Public Class BooleanValueInverterConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' CBool turns Nothing into False, which gives True here, and it throws for values it
        ' cannot convert, such as non-numeric strings.
        Return Not CBool(value)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Not CBool(value)
    End Function
End Class
