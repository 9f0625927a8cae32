' Translates a bound value by formatting it into a translation path and looking that path up with
' the translation provider.
Imports SolbeLia.Interfaces.Application
Imports System.Globalization
Imports System.Windows.Data

Public Class TranslateValueConverter
  Implements IValueConverter

  Public Sub New(tp As ITranslationProvider, pathFormat As String)
    _tp = tp
    _pathFormat = pathFormat
  End Sub

  Private ReadOnly _tp As ITranslationProvider
  Private ReadOnly _pathFormat As String

  Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
    If value IsNot Nothing Then
      ' The value fills placeholder {0}: a format Modes.{0} with value Print gives Modes.Print.
      ' The value's own text is also passed to the lookup.
      Dim translationPath = String.Format(_pathFormat, value)
      Return _tp.Translate(translationPath, value.ToString())
    Else
      ' Null is returned unchanged, without a lookup.
      Return value
    End If
  End Function

  Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
    Return value
  End Function
End Class
