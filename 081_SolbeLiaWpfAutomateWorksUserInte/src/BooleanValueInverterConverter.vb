' Negates a Boolean in Convert and in ConvertBack, behaving the same as BooleanInverterConverter.
' The value goes through CType to Boolean first, so input that cannot convert throws.
Option Explicit On
Option Strict On

Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data


Public Class BooleanValueInverterConverter
  Implements IValueConverter

  Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
    Return Not CType(value, Boolean)
  End Function


  Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
    Return Not CType(value, Boolean)
  End Function

End Class
