' Generic base for converters that map a Boolean to one of two values of type T and back. Convert
' and ConvertBack pass through to overridable DoConvert and DoConvertBack. Subclasses such as
' BooleanToStringConverter can therefore replace one direction only.
Option Explicit On
Option Strict On

Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data


Public Class TypedBooleanConverter(Of T)
  Inherits DependencyObject
  Implements IValueConverter

  Property ValueWhenTrue As T
  Property ValueWhenFalse As T

  Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
    Return Me.DoConvert(value, targetType, parameter, culture)
  End Function


  Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
    Return Me.DoConvertBack(value, targetType, parameter, culture)
  End Function

  Protected Overridable Function DoConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Boolean
    ' Returns True only when the value equals ValueWhenTrue. Every other value, including
    ' ValueWhenFalse, gives False.
    If Me.ValueWhenTrue IsNot Nothing = True AndAlso Me.ValueWhenTrue.Equals(value) = True Then
      Return True
    Else
      Return False
    End If
  End Function

  Protected Overridable Function DoConvert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As T
    ' Only a boxed True yields ValueWhenTrue. Nothing, False and any non-Boolean value, such as
    ' the string "True", give ValueWhenFalse.
    If value IsNot Nothing = True AndAlso Object.Equals(value, True) = True Then
      Return Me.ValueWhenTrue
    Else
      Return Me.ValueWhenFalse
    End If
  End Function


End Class
