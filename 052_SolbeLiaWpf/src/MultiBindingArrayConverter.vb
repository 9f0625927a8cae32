Imports System
Imports System.Globalization
Imports System.Windows.Data

''' <summary>
''' Provides a converter which directly returns the values given to it as an array of values.
''' </summary>
Public Class MultiBindingArrayConverter
    Implements IMultiValueConverter

    ''' <summary>
    ''' Hands back a copy of the array the binding supplied, so element i is the value of the i-th child
    ''' binding.
    ''' </summary>
    Public Function Convert(ByVal values() As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        Return If(values Is Nothing, Nothing, values.Clone())
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        ' One Binding.DoNothing per target type leaves every source untouched, and the array
        ' length matches targetTypes.
        Dim values(targetTypes.Length - 1) As Object

        For i As Integer = 0 To targetTypes.Length - 1
            values(i) = Binding.DoNothing
        Next

        Return values
    End Function
End Class
