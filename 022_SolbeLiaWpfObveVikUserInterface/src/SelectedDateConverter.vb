Imports System.Globalization

''' <summary>
''' Hands a date picker's date to its calendar: an unset date (DateTime.MinValue) selects no day.
''' </summary>
Public Class SelectedDateConverter
    Implements IValueConverter

    Public Shared ReadOnly Instance As New SelectedDateConverter()

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        If TypeOf value Is Date AndAlso CDate(value) = Date.MinValue Then Return Nothing
        Return value
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return value
    End Function

End Class
