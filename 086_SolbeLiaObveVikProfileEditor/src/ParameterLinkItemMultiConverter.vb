' Chooses the text shown for a parameter link item: the first bound value names the link type and
' decides which of the next two values is returned.
Imports System.Windows.Data

Public Class ParameterLinkItemMultiConverter
    Implements System.Windows.Data.IMultiValueConverter

    Public Function Convert(
        ByVal values() As Object,
        ByVal targetType As System.Type,
        ByVal parameter As Object,
        ByVal culture As System.Globalization.CultureInfo
    ) As Object Implements System.Windows.Data.IMultiValueConverter.Convert
        ' Ensure values has enough elements
        If values Is Nothing OrElse values.Count() = 0 Then
            Return System.Windows.Data.Binding.DoNothing
        End If

        Dim result As String = String.Empty

        ' Result depends on linktype ("text" or "selection")
        Dim linkType As String = TryCast(values(0), String)
        ' Matching is exact and case sensitive: "Selection" returns the second value, "Text" the
        ' third, and any other type, including Nothing, returns an empty string.
        Select Case linkType
            Case "Selection"
                ' A chosen value that is not a String gives Nothing, not an empty string.
                result = TryCast(values(1), String)

            Case "Text"
                result = TryCast(values(2), String)

        End Select

        Return result
    End Function

    Public Function ConvertBack(
        ByVal value As Object,
        ByVal targetTypes() As System.Type,
        ByVal parameter As Object,
        ByVal culture As System.Globalization.CultureInfo
    ) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack

        Dim targets As New List(Of Object)()

        For Each t In targetTypes
            targets.Add(Binding.DoNothing)
        Next

        Return targets.ToArray()

    End Function
End Class
