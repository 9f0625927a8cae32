' Formats a heading for a parameter definition from two bound values, name then type, taken in
' binding order. ConvertBack supplies Binding.DoNothing for every target.
Imports System.Text
Imports System.Windows.Data

Public Class ParameterDefinitionNameConverter
    Implements System.Windows.Data.IMultiValueConverter

    Public Function Convert(
        ByVal values() As Object,
        ByVal targetType As System.Type,
        ByVal parameter As Object,
        ByVal culture As System.Globalization.CultureInfo
    ) As Object Implements System.Windows.Data.IMultiValueConverter.Convert

        'init
        Dim queue As New Queue(Of Object)(values)
        Dim parameterName As String = TryCast(queue.Dequeue(), String)
        Dim parameterType As String = TryCast(queue.Dequeue(), String)

        Dim sb As New Text.StringBuilder()
        ' For example "Count" and "Integer" give "Parameter Count (Integer)"; a value that is not
        ' a String becomes Nothing and prints as empty, giving "Parameter Count ()".
        sb.Append(String.Format("Parameter {0} ({1})", parameterName, parameterType))

        Return sb.ToString()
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
