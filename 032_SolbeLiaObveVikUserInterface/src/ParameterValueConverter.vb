' Shows the evaluated value of a ParameterValue. On the way back it starts from
' ParameterValue.Empty and sets only EvaluatedValue to the edited value, so nothing else from the
' original source value is carried over.
Imports System.Windows.Data
Imports SolbeLia.Interfaces

<ValueConversion(GetType(ParameterValue), GetType(Object))> _
Public Class ParameterValueConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' Nothing maps to Nothing; any other input that is not a ParameterValue makes DirectCast
        ' throw.
        If value Is Nothing Then
            Return Nothing
        End If
        Dim parameterValue As ParameterValue = DirectCast(value, Interfaces.Cad.ParameterValue)
        Return parameterValue.EvaluatedValue
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Dim p As ParameterValue = ParameterValue.Empty
        p.EvaluatedValue = value
        Return p
    End Function
End Class
