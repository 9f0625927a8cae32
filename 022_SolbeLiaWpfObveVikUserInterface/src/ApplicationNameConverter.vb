Imports System.Globalization
Imports System.Reflection

''' <summary>
''' Gives the product name of the object bound (the application), as its assembly names it.
''' </summary>
Public Class ApplicationNameConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        If value Is Nothing Then Return Nothing
        Dim assembly = value.GetType().Assembly
        Dim product = assembly.GetCustomAttributes(GetType(AssemblyProductAttribute), False).Cast(Of AssemblyProductAttribute)().FirstOrDefault()
        Return If(product Is Nothing, assembly.GetName().Name, product.Product)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function

End Class
