#Region " Imports "

Imports System.Windows.Data
Imports System.Globalization
Imports System.Windows.Markup

#End Region ' Imports

''' <summary>
''' Provides values for multi-binding
''' </summary>
Public Class MultiBindingArrayConverter

    ' to join binding results into array
    Implements IMultiValueConverter


#Region " Methods "

    ' IMultiValueConverter - Join
    Function Convert(ByVal values() As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert

        ' Returns a copy of the array WPF passes in, so the target receives the source values in
        ' binding order, unset values included, and a later update does not change them.
        Return If(values Is Nothing, Nothing, values.Clone())

    End Function

    ' IMultiValueConverter - Split
    Function ConvertBack(ByVal value As Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack

        Dim results(targetTypes.Length - 1) As Object

        For i As Integer = 0 To targetTypes.Length - 1
            ' Binding.DoNothing leaves each source unchanged, so the binding works in one
            ' direction only.
            results(i) = Binding.DoNothing
        Next

        Return results

    End Function


#End Region ' Methods

End Class

''' <summary>
''' Provides instance of <see cref="MultiBindingArrayConverter"/>
''' </summary>
Public Class MultiBindingArrayConverterExtension

    Inherits MarkupExtension


#Region " Implementation - MarkupExtension "

    Public Overrides Function ProvideValue(ByVal serviceProvider As System.IServiceProvider) As Object

        ' Each use in XAML gets its own converter instance.
        Return New MultiBindingArrayConverter

    End Function

#End Region ' Implementation - MarkupExtension

End Class
