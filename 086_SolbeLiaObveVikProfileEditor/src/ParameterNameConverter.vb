' Converts a parameter reference element to the Name of its definition. It searches every
' descendant of the document root with local name ParameterDefinition, whatever its namespace, and
' picks the one whose Id equals the reference's ParameterRef. Conversion back leaves the source
' unchanged.
Imports System.Globalization

Public Class ParameterNameConverter
    Implements System.Windows.Data.IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim referenceElement As XElement = TryCast(value, XElement)

        If Not referenceElement Is Nothing Then
            Dim parameterDefinitions = From n In referenceElement.Document.Root.Descendants Where n.Name.LocalName = "ParameterDefinition" Select n
            If Not parameterDefinitions Is Nothing AndAlso parameterDefinitions.Count > 0 Then
                ' String Equals is ordinal, so Id and ParameterRef must match exactly, including
                ' case.
                Dim parameterDefinition = From n In parameterDefinitions Where n.@Id IsNot Nothing AndAlso n.@Id.Equals(referenceElement.@ParameterRef) Select n
                ' If no definition matches, or several share the Id, the result is DoNothing, so
                ' the binding target keeps its current value rather than showing an ambiguous
                ' name.
                If Not parameterDefinition Is Nothing AndAlso parameterDefinition.Count = 1 Then
                    Return parameterDefinition.First.@Name
                End If
            End If
        End If
        Return System.Windows.Data.Binding.DoNothing
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        ' The name is for display only, and edits never write back to the reference.
        Return System.Windows.Data.Binding.DoNothing
    End Function
End Class
