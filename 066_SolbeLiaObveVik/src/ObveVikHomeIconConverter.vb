' A WPF value converter that picks a mode icon for a ResourceControllerCommand by its Header text.
' Any other value, or a header that is not listed, leaves the bound target unchanged.
Imports SolbeLia.ObveVik.Controllers

' SDK_SKIP_CONTENT_START
Public Class ObveVikHomeIconConverter
  Implements System.Windows.Data.IValueConverter

  Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
    ' Handle ResourceControllerCommand
    Dim l_command As ResourceControllerCommand = TryCast(value, ResourceControllerCommand)
    If l_command IsNot Nothing Then
      ' Headers are matched exactly, so for example "Properties in Table" gets TableModeIcon,
      ' while a header such as "Setup" gets no icon.
      Select Case l_command.Header
        Case "Properties"
          Return New Wpf.Icons.PropertiesModeIcon
        Case "Properties in Table"
          Return New Wpf.Icons.TableModeIcon
        Case "Copy"
          Return New Wpf.Icons.CopyModeIcon
        Case "Print"
          Return New Wpf.Icons.PrintModeIcon
      End Select
    End If
    ' Binding.DoNothing tells WPF to keep the target's current value instead of clearing it.
    Return System.Windows.Data.Binding.DoNothing
  End Function

  Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
    ' The binding is one-way only, so converting back never changes the source.
    Return System.Windows.Data.Binding.DoNothing
  End Function
End Class
' SDK_SKIP_CONTENT_END
