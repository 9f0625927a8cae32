' Builds the tree icon for a parameter definition by running ParameterValidationRule on the first
' bound value and choosing a plain, warning or error look. Only that first value is read; any
' further values in the multi-binding serve only to make the icon be rebuilt when they change.
Imports System.Xml.Linq
Imports System.Windows.Controls
Imports System.Windows.Data

''' <summary>
''' Check validation summary, create icon depends on parameter validation.
''' </summary>
Public Class ParameterDefinitionIconConverter
    Implements System.Windows.Data.IMultiValueConverter

    Public Function Convert(
        ByVal values() As Object,
        ByVal targetType As System.Type,
        ByVal parameter As Object,
        ByVal culture As System.Globalization.CultureInfo
    ) As Object Implements System.Windows.Data.IMultiValueConverter.Convert

        'init
        Dim queue As New Queue(Of Object)(values)
        Dim parameterDefinition As XElement = TryCast(queue.Dequeue(), XElement)
        Dim validationRule As New ParameterValidationRule()

        'check validation summary
        Dim validationResult = validationRule.Validate(parameterDefinition, System.Globalization.CultureInfo.CurrentCulture)

        ' IsValid is False whenever ValidationInfo holds any message, so warnings alone also reach
        ' the overlay branch.
        If validationResult.IsValid Then

            ' Return parameter icon
            Return New ProfileIcons.ParameterIcon()
        Else
            'create grid container for icon
            Dim iconContainer As New Grid()

            'insert base icon to container
            iconContainer.Children.Add(New ProfileIcons.ParameterIcon())

            'insert overlay icon depends on found issue
            If CType(validationResult.ErrorContent, ValidationInfo).Errors.Count = 0 Then
                iconContainer.Children.Add(New ProfileIcons.WarningIcon())
            Else
                iconContainer.Children.Add(New ProfileIcons.ErrorIcon())
            End If

            Return iconContainer
        End If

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
