' Turns a number into a run of spaces, scaled by Multiplier; edits never flow back.
Imports System.Globalization
Imports System.Windows.Data
Imports System.Text

Public Class IntegerToWhiteSpaceConverter
    Implements IValueConverter


    Public Sub New()
        Me.Multiplier = 1
    End Sub


    Public Property Multiplier As Integer


    Public Function Convert(value As Object,
                            targetType As Type,
                            parameter As Object,
                            culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' With value 3 and Multiplier 2 this gives 6 spaces; zero or a negative product skips the
        ' loop and returns empty text, and CInt turns Nothing into 0.
        Dim valueAsInteger = CInt(Me.Multiplier * CInt(value))
        Dim stringBuilder As New Text.StringBuilder

        For counter = 0 To valueAsInteger - 1
            stringBuilder.Append(" ")
        Next

        Return stringBuilder.ToString
    End Function


    Public Function ConvertBack(value As Object,
                                targetType As Type,
                                parameter As Object,
                                culture As CultureInfo) As Object _
    Implements IValueConverter.ConvertBack
        ' DoNothing leaves the source untouched.
        Return Binding.DoNothing
    End Function
End Class
