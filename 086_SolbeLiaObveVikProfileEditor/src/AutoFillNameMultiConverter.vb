' Builds the one-line label shown for an AutoFill XML element in a WPF multi-binding, in the form
' "AutoFill (Table/Column)->(Source)". Convert reads only the first bound value. The element's
' parent supplies DataSetRef and DataTableRef, which are matched against ds:DataSet and
' ds:DataTable elements in the same XDocument. The element's own reference attributes then choose
' the column and the source, and any reference that does not resolve prints as "?". ConvertBack
' pushes nothing back, so the binding is display-only.
Imports System.Windows.Data
Imports System.Globalization
Imports System.Xml.Linq
Imports System.Text
Imports <xmlns:ds="http://www.solbelia.example/Schemas/Data.1.1.0.xsd">
Imports <xmlns:pd="http://www.solbelia.example/Schemas/Cad/ParameterDefinition.1.1.0.xsd">

Public Class AutoFillNameMultiConverter
  Implements IMultiValueConverter

  ''' <summary>
  ''' Display the name in the List of Component View
  ''' </summary>
  Public Function Convert(ByVal values() As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert
    Dim autoFill As XElement
    Dim queue As Queue(Of Object)
    Dim value As String
    Dim autofillName As StringBuilder

    ' First Element should be the InternalXml of the Autofill element
    queue = New Queue(Of Object)(values)

    ' values must hold at least one item, because Dequeue throws on an empty queue; if the first
    ' value is not an XElement, Binding.DoNothing leaves the target unchanged.
    autoFill = TryCast(queue.Dequeue(), XElement)
    If autoFill Is Nothing Then Return Binding.DoNothing

    ' Start with the name
    autofillName = New StringBuilder()
    autofillName.Append("AutoFill")
    ' Table references are read from the parent element, so the AutoFill must have a parent; the
    ' DataSet is searched across the whole document, not only under that parent.
    value = autoFill.Parent.@DataSetRef
    Dim dataSets As IEnumerable(Of XElement) = _
      From ds As XElement In autoFill.Document...<ds:DataSet> _
      Where ds.@Id = value _
      Select ds

    If dataSets.Count > 0 Then
      Dim dataTables As IEnumerable(Of XElement) = _
        From dt As XElement In dataSets.<ds:DataTable> _
        Where dt.@Id = autoFill.Parent.@DataTableRef _
        Select dt

      ' Process the Data Table
      If dataTables.Count > 0 Then
        ' Opens the table/column pair, e.g. " (Orders/"; each branch below closes it with a column
        ' name or "?" followed by ")".
        autofillName.Append(String.Format(" ({0}/", dataTables.First.@Name))
        ' Get the column name 
        ' If dataColumnRef is set for the autofill, we know which column is set.
        ' So, just take the name of that column
        ' If not, we do a little guess work.
        If String.IsNullOrEmpty(autoFill.@DataColumnRef) Then
          Dim columnList As List(Of XElement)
          Dim index As Integer
          Dim columnListIndex As Integer
          ' We assume that the Position of the Autofill element equals to the 
          ' index of the related column.
          columnList = autoFill.Parent.<pd:AutoFill>.ToList()
          index = columnList.IndexOf(autoFill)
          columnList = dataTables.First()...<ds:Column>.ToList()
          columnListIndex = index + 1
          ' index + 1 > Count means the index is past the last column: an AutoFill third among its
          ' siblings (index 2) with a two-column table gives 3 > 2, so "?)" is appended.
          If columnListIndex > columnList.Count Then
            autofillName.Append("?)")
          Else
            autofillName.Append(String.Format("{0})", columnList(index).@Name))
          End If
        Else
          ' An explicit DataColumnRef takes priority over the positional guess; only the first
          ' matching table's columns are searched, and an unknown Id prints "?)".
          Dim columns As IEnumerable(Of XElement) = _
          From c As XElement In dataTables.First...<ds:Column> _
          Where c.@Id = autoFill.@DataColumnRef _
          Select c
          If columns.Count > 0 Then
            autofillName.Append(String.Format("{0})", columns.First.@Name))
          Else
            autofillName.Append("?)")
          End If

        End If
      Else
        autofillName.Append(" (?/?)")
      End If

    Else
      autofillName.Append(" (?/?)")
    End If

    ' Sources are checked in order: ParameterRef first, then DataFileRef, then QueryParameterRef.
    ' Only the first non-empty one is used, and if none is set the result is "->(?)".
    If String.IsNullOrEmpty(autoFill.@ParameterRef) Then
      If String.IsNullOrEmpty(autoFill.@DataFileRef) Then
        If String.IsNullOrEmpty(autoFill.@QueryParameterRef) Then
          autofillName.Append("->(?)")
        Else
          Dim queryParameters As IEnumerable(Of XElement) = _
          From qp As XElement In autoFill.Document...<ds:Parameter> _
          Where qp.@Id = autoFill.@QueryParameterRef _
          Select qp

          If queryParameters.Count > 0 Then
            Dim queryParameter As XElement = queryParameters.First
            ' A query parameter is shown as grandparent name, parent name and its own name, e.g.
            ' "->(A/B/C)" where C is the parameter.
            autofillName.Append(String.Format("->({0}/{1}/{2})", _
             queryParameter.Parent.Parent.@Name, queryParameter.Parent.@Name, _
             queryParameter.@Name))
          Else
            autofillName.Append("->(?)")
          End If

        End If
      Else
        If String.IsNullOrEmpty(autoFill.@DataFileRef) Then
          autofillName.Append("->(?)")
        Else
          Dim pTextFiles As IEnumerable(Of XElement) = _
            From f As XElement In autoFill.Document...<ds:TextFile> _
            Where f.@Id = autoFill.@DataFileRef
          Dim pXmlFiles As IEnumerable(Of XElement) = _
            From f As XElement In autoFill.Document...<ds:XmlFile> _
            Where f.@Id = autoFill.@DataFileRef
          ' A data file may be a TextFile or an XmlFile with the given Id; Union keeps the
          ' text-file matches first, so a text file wins when both match.
          Dim autoFillFiles As IEnumerable(Of XElement) = pTextFiles.Union(pXmlFiles)
          If autoFillFiles.Count > 0 Then
            Dim autoFillFile As XElement = autoFillFiles.First
            autofillName.Append(String.Format("->({0}/{1})", autoFillFile.Parent.@Name, autoFillFile.@Name))
          Else
            autofillName.Append("->(?)")
          End If
        End If
      End If
    Else
      Dim parameterDefinitions As IEnumerable(Of XElement) = _
            From f As XElement In autoFill.Document...<pd:ParameterDefinition> _
            Where f.@Id = autoFill.@ParameterRef _
            Select f
      If parameterDefinitions.Count > 0 Then
        Dim definition As XElement = parameterDefinitions.First
        autofillName.Append(String.Format("->({0}/{1})", definition.Parent.@Name, definition.@Name))
      Else
        autofillName.Append("->(?)")
      End If
    End If

    Return autofillName.ToString
  End Function

  ''' <summary>
  ''' Returns one Binding.DoNothing per target type, so edits to the label never flow back into the
  ''' XML.
  ''' </summary>
  Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
    Dim result As New List(Of Object)
    For Each targetType As System.Type In targetTypes
      result.Add(Binding.DoNothing)
    Next
    Return result.ToArray
  End Function
End Class
