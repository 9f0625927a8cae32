' Shifts integers between a 1-based source and a 0-based target: a source of 1 becomes index 0,
' and a target index of 2 is written back as 3.
Imports System.Globalization
Imports System.Windows.Data

<ValueConversion(GetType(Integer), GetType(Integer))>
Public Class ListIndexConverter
  Implements IValueConverter

  Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
    ' CInt(Nothing) is 0, so an empty source yields -1.
    Return CInt(value) - 1
  End Function

  Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
    Return CInt(value) + 1
  End Function

End Class
