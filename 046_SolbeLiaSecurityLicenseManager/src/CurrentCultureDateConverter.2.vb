' Formats nullable dates for WPF bindings, showing an empty string for null, and never writes
' edits back to the source.
Imports System.Windows.Data
Imports System.Globalization
Imports System.Threading

Public Class CurrentCultureDateConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim s As DateTime? = CType(value, DateTime?)
        If Not s.HasValue Then
            Return String.Empty
        End If

        ' Uses the thread's culture rather than the culture argument, giving the general date and
        ' time pattern.
        Dim d As String = s.Value.ToString(Thread.CurrentThread.CurrentCulture)
        Return d
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function
End Class
