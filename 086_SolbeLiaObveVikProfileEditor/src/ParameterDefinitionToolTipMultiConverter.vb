' Turns the validation result of a parameter definition into tooltip text. The first bound value
' is checked with ParameterValidationRule, and its error content is shown when the check fails;
' other bound values are not read.
Imports System.Windows.Data
Imports System.Globalization
Imports System.Xml.Linq
Imports System.Windows.Controls

Public Class ParameterDefinitionToolTipMultiConverter
  Implements IMultiValueConverter

  Public Function Convert(ByVal values() As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert
    ' Validate the Parameter Definition
    Dim parameterDefinition As XElement
    Dim validationRule As ParameterValidationRule
    Dim validationResult As ValidationResult
    Dim queue As New Queue(Of Object)(values)

    ' At least one value is required because Dequeue throws on an empty queue; a value that is not
    ' an XElement is passed on as Nothing.
    parameterDefinition = TryCast(queue.Dequeue, XElement)

    validationRule = New ParameterValidationRule
    ' Uses CultureInfo.CurrentCulture rather than the culture argument the binding supplies.
    validationResult = validationRule.Validate(parameterDefinition, CultureInfo.CurrentCulture)

    If validationResult.IsValid Then
      ' Nothing gives no tooltip text when the definition passes validation.
      Return Nothing
    Else
      Return validationResult.ErrorContent.ToString
    End If

  End Function

  ''' <summary>
  ''' Returns one Binding.DoNothing per target type, so nothing is written back to the sources.
  ''' </summary>
  Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
    Dim result As New List(Of Object)
    For Each targetType As System.Type In targetTypes
      result.Add(Binding.DoNothing)
    Next
    Return result.ToArray
  End Function
End Class
