Imports System.Globalization
Imports System.Windows

''' <summary>
''' Converter to map a boolean value to a string
''' </summary>
''' <remarks>By default the string values will map to an IsChecked value and use True and False states for the resulting string</remarks>
Public Class BooleanToStringConverter
    Inherits TypedBooleanConverter(Of String)

    ''' <summary>
    ''' Revert to the original value
    ''' </summary>
    ''' <param name="value">Value to convert back</param>
    ''' <param name="targetType">Type to convert to</param>
    ''' <param name="parameter">Conversion parameter</param>
    ''' <param name="culture">Cultural information</param>
    ''' <returns>The original value</returns>
    Protected Overrides Function DoConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Boolean

        ' Nothing becomes an empty string, so ToString is never called on Nothing.
        Dim stringValue As String = String.Empty

        If (value IsNot Nothing) Then
            stringValue = value.ToString()
        End If

        If Not ValueWhenTrue Is Nothing Then
            ' Case is ignored under the current culture, so "TRUE" matches a ValueWhenTrue of
            ' "True". Any other text, including ValueWhenFalse, gives False.
            If String.Equals(ValueWhenTrue, stringValue, StringComparison.CurrentCultureIgnoreCase) Then
                Return True
            End If
        End If

        Return False

    End Function

End Class
