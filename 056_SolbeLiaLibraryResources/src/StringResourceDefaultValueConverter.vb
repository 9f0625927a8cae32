' Shows a resource String's text in the current language, using the binding's ConverterParameter
' as a fallback that is written back into the resource when the text is empty.
Imports System
Imports System.Windows.Data
Imports System.Windows.Markup
Imports SolbeLia.Interfaces.Application

<ValueConversion(GetType([String]), GetType(String))> _
Public Class StringResourceDefaultValueConverter
    Implements IValueConverter

    ''' <summary>
    ''' Converts a String value to its Value or DefaultValue
    ''' </summary>
    ''' <param name="value">The value resulting from the binding</param>
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object _
        Implements IValueConverter.Convert

        ' DirectCast throws if the bound value is not a [String]; reading Value may also add an
        ' empty value entry to the document.
        Dim resourceString As [String] = DirectCast(value, [String])
        If resourceString.Value.Equals(String.Empty) Then
            resourceString.Value = CType(parameter, String)
        End If
        Return resourceString.Value
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object _
        Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function
End Class
