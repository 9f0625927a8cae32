' Produces a string of spaces whose length is the bound integer times a configurable multiplier.
Imports System.Globalization
Imports System.Text
Imports System.Windows.Data
Public Class IntegerToWhiteSpaceConverter
    Implements IValueConverter

    Public Sub New()
        ' Defaults to one space per unit; set Multiplier in XAML to scale the result.
        Multiplier = 1
    End Sub

    Public Property Multiplier As Integer

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' With Multiplier 4 and a value of 3 the result is 12 spaces; a zero or negative product
        ' gives an empty string.
        Dim max = Multiplier * CInt(value)
        Dim spaces = New StringBuilder()
        For i = 0 To max - 1
            spaces.Append(" ")
        Next
        Return spaces.ToString()
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function
End Class
