' Builds the tooltip for an AutoFill entry from five bound values, taken in this order: the
' AutoFill XElement, the selected profile, library and view names, and the Id of a parameter
' definition. The three selection names are joined with the definition's parent name and own name,
' e.g. "AutoFill (P / L / V --> Group / Param)". ConvertBack returns Binding.DoNothing for every
' target, which keeps the binding one-way.
Imports System.Windows.Data
Imports System.Globalization
Imports System.Xml.Linq
Imports System.Text
Imports <xmlns:pd="http://www.solbelia.example/Schemas/Cad/ParameterDefinition.1.1.0.xsd">

Public Class AutoFillToolTipMultiConverter
  Implements IMultiValueConverter

  Public Function Convert(ByVal values() As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert
    Dim autoFill As XElement
    Dim queue As Queue(Of Object)
    Dim selectedProfile As String
    Dim selectedLibrary As String
    Dim selectedView As String
    Dim parameterDefinitionName As String
    Dim columns As IEnumerable(Of XElement)
    Dim fullAutofillName As StringBuilder
    Dim column As XElement

    queue = New Queue(Of Object)(values)
    ' values must hold at least five items, because each Dequeue throws on an empty queue; a
    ' non-XElement first value yields an empty tooltip.
    autoFill = TryCast(queue.Dequeue(), XElement)
    If autoFill Is Nothing Then Return String.Empty
    selectedProfile = TryCast(queue.Dequeue(), String)
    selectedLibrary = TryCast(queue.Dequeue(), String)
    selectedView = TryCast(queue.Dequeue(), String)
    parameterDefinitionName = TryCast(queue.Dequeue(), String)

    ' Or evaluates all four tests; any missing or non-string value gives an empty tooltip rather
    ' than a partial one.
    If selectedProfile Is Nothing Or selectedLibrary Is Nothing Or selectedView Is Nothing Or parameterDefinitionName Is Nothing Then
      Return String.Empty
    Else
      fullAutofillName = New StringBuilder
      fullAutofillName.Append("AutoFill ")
      fullAutofillName.Append(String.Format("({0} / {1} / {2}", selectedProfile, selectedLibrary, selectedView))
      fullAutofillName.Append(" --> ")
      ' The Id is looked up among every ParameterDefinition under the document root. If none
      ' matches, the arrow is left with nothing after it: "... --> )".
      columns = From c As XElement In autoFill.Document.Root...<pd:ParameterDefinition> _
        Where c.@Id = parameterDefinitionName
      If columns.Count > 0 Then
        column = columns.First
        fullAutofillName.Append(String.Format("{0} / {1}", column.Parent.@Name, column.@Name))
      End If
      fullAutofillName.Append(")")
      Return fullAutofillName.ToString
    End If
  End Function

  Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
    Dim result As New List(Of Object)
    For Each targetType As System.Type In targetTypes
      result.Add(Binding.DoNothing)
    Next
    Return result.ToArray
  End Function
End Class
