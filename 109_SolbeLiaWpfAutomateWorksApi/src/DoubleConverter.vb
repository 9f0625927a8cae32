' Converts values in both directions with Convert.ChangeType, always formatting and parsing with
' the culture given to the constructor. The culture WPF passes in and the converter parameter are
' ignored.
Imports System.Windows.Data
Imports System.Globalization

Public Class DoubleConverter
  Implements IValueConverter

  Private _culture As CultureInfo

  Friend Sub New(ByVal culture As CultureInfo)
    _culture = culture
  End Sub

  Public Function Convert(ByVal value As Object, ByVal targetType As Type, parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
    ' A value that cannot become targetType makes ChangeType throw rather than return a fallback.
    Return System.Convert.ChangeType(value, targetType, _culture)
  End Function

  Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
    Return System.Convert.ChangeType(value, targetType, _culture)
  End Function
End Class
