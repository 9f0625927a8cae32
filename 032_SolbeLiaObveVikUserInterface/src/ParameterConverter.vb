' One-way converter that turns a ParameterInfo into the Parameter the document stores for one
' configuration. The configuration arrives as the converter parameter. ConvertBack returns
' Binding.DoNothing, so edits through the binding never reach the source.
Imports SolbeLia.Cad
Imports System.Windows.Data

<ValueConversion(GetType(ParameterInfo), GetType(Object))> _
Public Class ParameterConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim conf As Configuration
        If value Is Nothing Then
            Return Nothing
        End If
        Dim returnParameter As Parameter
        Dim pi As ParameterInfo
        ' DirectCast throws if value or parameter has another type; a Nothing parameter passes
        ' through as a Nothing configuration.
        pi = DirectCast(value, ParameterInfo)
        conf = DirectCast(parameter, Configuration)
        returnParameter = pi.Feature.Document.ParameterValues(pi, conf)
        Return returnParameter
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function
End Class
