' Turns a bound value into a bitmap image, using a function supplied by the caller to map the
' value to an image URI.
Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Media.Imaging

Public Class ResourceIconConverter(Of T)
  Implements IValueConverter

  Public Sub New(pathFormat As Func(Of T, String))
    _pathFormat = pathFormat
  End Sub

  Private ReadOnly _pathFormat As Func(Of T, String)

  Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
    ' A null value yields no image. A non-null value must convert to T and map to an absolute URI
    ' string, or the cast or the Uri constructor throws.
    If value IsNot Nothing Then
      Dim iconPath As String = _pathFormat.Invoke(CType(value, T))

      Dim bitmapImage = New BitmapImage
      ' UriSource has to be set between BeginInit and EndInit for the image to load from it.
      bitmapImage.BeginInit()
      bitmapImage.UriSource = New Uri(iconPath)
      bitmapImage.EndInit()

      Return bitmapImage
    Else
      Return Nothing
    End If
  End Function

  Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
    ' Passes the value through unchanged.
    Return value
  End Function
End Class
