' Maps a Boolean to one of two strings and reads text back as True only when it matches the true
' string.
Imports System.Globalization
Imports System.Windows

Public Class BooleanToStringConverter
    Inherits TypedBooleanConverter(Of String)


    Protected Overrides Function DoConvertBack(value As Object,
                                               targetType As Type,
                                               parameter As Object,
                                               culture As CultureInfo) As Boolean
        Dim valueAsString = String.Empty

        If value IsNot Nothing Then
            valueAsString = value.ToString
        End If

        If ValueWhenTrue IsNot Nothing Then
            ' The comparison ignores case under the current culture: with ValueWhenTrue "Yes",
            ' input "yes" gives True, while "No" or any other text gives False.
            If String.Equals(ValueWhenTrue,
                             valueAsString,
                             StringComparison.CurrentCultureIgnoreCase) Then
                Return True
            Else
                Return False
            End If
        End If

        Return False
    End Function
End Class
