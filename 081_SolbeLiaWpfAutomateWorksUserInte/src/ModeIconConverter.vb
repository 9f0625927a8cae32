' Turns an icon name string from a binding into an icon object: only "ActivationIcon" yields a new
' ActivationModeIcon, any other value yields Nothing, and the conversion is one-way.
Imports System.Globalization
Imports SolbeLia.Wpf.Icons

Public Class ModeIconConverter
  Implements System.Windows.Data.IValueConverter

  Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object,
                   ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
    Dim iconReference = TryCast(value, String)
    ' Non-string or empty values give no icon instead of an exception.
    If String.IsNullOrEmpty(iconReference) Then Return Nothing
    Select Case iconReference
      Case "ActivationIcon"
        Return New Wpf.Icons.ActivationModeIcon
      Case Else
        Return Nothing
    End Select
  End Function

  Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack

    ' DoNothing tells WPF to leave the binding source untouched.
    Return System.Windows.Data.Binding.DoNothing
  End Function
End Class
