' Supplies WPF converters that turn XML elements and attribute values into display text for bound
' lists. Each one is one-way: ConvertBack always returns Binding.DoNothing, so edits never flow
' back through them. The assembly converter chooses between a name and a location, the parameter
' link converter lists link items after a parameter name, and the auto fill converter joins data
' references with a matching parameter definition from the same document.
Imports System.Windows.Data
Imports SolbeLia.Library.Xml
Imports System.Xml.Linq
Imports <xmlns:pl="http://www.solbelia.com/Schemas/Cad/ParameterLink.1.1.0.xsd">
Imports <xmlns:pd="http://www.solbelia.com/Schemas/Cad/ParameterDefinition.1.1.0.xsd">

Public Class AssemblyNameMultiConverter
    Implements IMultiValueConverter

    Public Function Convert(ByVal values() As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IMultiValueConverter.Convert
        ' Exactly two bound values are expected; any other count leaves the target unchanged.
        If values.Count <> 2 Then Return Binding.DoNothing

        ' 1st entry is assembly name, 2nd location
        Dim name As String = values(0)
        Dim location As String = values(1)

        ' depending on which of them is set will return the appropriate one
        Dim result As String = String.Empty
        ' The name wins over the location. With name "" and location "lib.dll" the result is
        ' "lib.dll"; when both are empty, the placeholder text below is used.
        If Not String.IsNullOrEmpty(name) Then
            result = name
        ElseIf (String.IsNullOrEmpty(name)) Then
            result = location
        End If

        If String.IsNullOrEmpty(result) Then
            result = "Empty Assembly Reference"
        End If

        Return result
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        ' The two DoNothing entries match the two source bindings, so nothing is written back.
        Return {Binding.DoNothing, Binding.DoNothing}
    End Function

End Class

Public Class ParameterLinkTypeNameMultiConverter
    Implements IMultiValueConverter

    Public Function Convert(ByVal values() As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IMultiValueConverter.Convert

        ' Values are read in order: the link element first, then the parameter name, then the
        ' value. At least three entries are needed for the dequeues below.
        If values Is Nothing OrElse values.Length = 0 Then
            Return Binding.DoNothing
        End If

        Dim parameterLink As XElement
        Dim parameterName As String
        Dim parameterValue As Object

        ' plac the values in the queue
        Dim queue As New Queue(Of Object)(values)

        ' Retreive the values from the queue
        parameterLink = queue.Dequeue
        parameterName = queue.Dequeue
        parameterValue = queue.Dequeue

        Dim result As New System.Text.StringBuilder
        ' Only placeholder {0} appears in the format, so the text begins with the parameter name
        ' alone.
        result.Append(String.Format("{0}", parameterName, parameterValue))

        If parameterLink IsNot Nothing Then
            ' Link items are listed in parentheses. A Text item "W=" followed by a Selection item
            ' named "Len" on parameter "A" gives "A (W={Len})"; items of any other Type are
            ' skipped.
            If parameterLink.<pl:ParameterLinkItem>.Count > 0 Then
                result.Append(" (")
                ' add the parameter link items
                For Each linkItem As XElement In parameterLink.<pl:ParameterLinkItem>

                    Dim linkItemType As String = linkItem.@<Type>

                    If linkItemType = "Selection" Then
                        result.Append("{")
                        result.Append(String.Format("{0}", linkItem.@<Name>))
                        result.Append("}")
                    ElseIf linkItemType = "Text" Then
                        result.Append(linkItem.@<Value>)
                    End If

                Next

                ' close the description of name, parameters
                result.Append(")")
            End If
        End If

        Return result.ToString

    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Dim values As New List(Of Object)
        ' One DoNothing per target type keeps the returned array the same length as the bindings.
        For Each t As Type In targetTypes
            values.Add(Binding.DoNothing)
        Next

        Return values.ToArray
    End Function

End Class

''' <summary>
''' The value is a column definition whose parent carries the DataSetRef and DataTableRef
''' attributes. A ParameterDefinition anywhere in the document whose Id equals the column's
''' ParameterRef supplies the names shown after the arrow.
''' </summary>
<ValueConversion(GetType(XElement), GetType(System.String))> _
Public Class AutoFillNameConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        Dim columnDefinition As XElement

        columnDefinition = TryCast(value, XElement)
        If columnDefinition Is Nothing Then
            Return Binding.DoNothing
        End If

        Dim parameterDefinition As XElement = columnDefinition.Parent

        ' try and find a matching parameterDefinition whose Id is the one the columnDefinition refers to
        Dim matchingParameters = From n In columnDefinition.Document.Root...<pd:ParameterDefinition> _
                                 Where n.@<Id> = columnDefinition.@<ParameterRef>

        Dim result As New System.Text.StringBuilder

        result.Append("AutoFill ")
        result.Append(String.Format("({0} / {1} / {2}", _
                                    columnDefinition.Parent.@<DataSetRef>, _
                                    columnDefinition.Parent.@<DataTableRef>, _
                                    columnDefinition.@<DataColumnRef>))
        result.Append("-->")

        ' With DataSetRef "S", DataTableRef "T", DataColumnRef "C" and a match named "P" under a
        ' parent named "G", the result is "AutoFill (S / T / C-->G / P)". With no match, the text
        ' ends at the arrow.
        If matchingParameters.Count > 0 Then
            ' print out the names of the matching parameter's parent and of the parameter
            Dim matchingParameter As XElement = matchingParameters.First

            result.Append(String.Format("{0} / {1})", _
                                        matchingParameter.Parent.@<Name>, _
                                        matchingParameter.@<Name>))
        End If

        Return result.ToString

    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' Display only; edits to the text never change the XML.
        Return Binding.DoNothing
    End Function
End Class
