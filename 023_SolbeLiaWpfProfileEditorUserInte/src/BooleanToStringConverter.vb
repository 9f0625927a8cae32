' Maps between Boolean and configured strings; only the reverse direction is overridden, matching
' text case-insensitively against ValueWhenTrue.
Imports System.Globalization

''' <summary>
''' An boolean to string converter.
''' </summary>
Public Class BooleanToStringConverter
    Inherits TypedBooleanConverter(Of String)

    Protected Overrides Function DoConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Boolean

        Dim str As String = String.Empty
        If Not value Is Nothing Then
            str = value.ToString
        End If
        ' For example, "YES" against a ValueWhenTrue of "Yes" gives True, and a null value is
        ' compared as the empty string.
        If (Not ValueWhenTrue Is Nothing) AndAlso String.Equals(ValueWhenTrue, str, StringComparison.CurrentCultureIgnoreCase) Then
            Return True
        End If
        Return False
    End Function
End Class
