Imports System.Globalization

''' <summary>
''' Shortens a text to its first <see cref="Count"/> characters.
''' </summary>
Public Class TrimCountConverter
    Implements IValueConverter

    Public Property Count As Integer

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim text = TryCast(value, String)
        If text Is Nothing OrElse text.Length <= Count Then Return value
        Return text.Substring(0, Count)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function

End Class
