' Formats a nullable date for one-way WPF display using the thread's current culture.
Imports System
Imports System.Globalization
Imports System.Threading
Imports System.Windows.Data

Public Class CurrentCultureDateConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

        ' A value that is neither a date nor Nothing makes this conversion throw.
        Dim dateValue = CType(value, DateTime?)

        ' Nothing yields an empty string, so a missing date shows blank.
        If Not dateValue.HasValue Then Return String.Empty

        ' Uses the thread culture, not the culture argument that WPF takes from the element's
        ' Language.
        Dim localString = dateValue.Value.ToString(Thread.CurrentThread.CurrentCulture)

        Return localString

    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' DoNothing leaves the source untouched, so edits never write back.
        Return Binding.DoNothing

    End Function

End Class
