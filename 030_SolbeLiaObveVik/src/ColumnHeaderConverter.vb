Imports System.Windows.Data
Imports System.Xml.Linq
Imports SolbeLia.Library.Xml

''' <summary>
''' Converts a column element to its header text.
''' </summary>

<ValueConversion(GetType(XElement), GetType(String))> _
Public Class ColumnHeaderConverter
    Implements IValueConverter

    ''' <summary>
    ''' Returns header text for a column element, or passes a string through unchanged. Anything
    ''' else yields Nothing.
    ''' </summary>
    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim headerText As Object = vbNull
        Dim element As XElement = Nothing
        Dim labelElement As XElement = Nothing
        Dim headerName As XName = Nothing
        Dim defaultNamespace As XNamespace = XNamespace.Get("")
        ' The attribute is looked up with no namespace, so a prefixed attribute like x:Header does
        ' not match.
        headerName = defaultNamespace.GetName("Header")

        If value IsNot Nothing AndAlso value.GetType Is GetType(String) Then
            headerText = value
        Else
            ' Get the column element
            element = TryCast(value, XElement)
            If element Is Nothing Then
                headerText = Nothing
            Else
                ' If the column has no header attribute 
                If String.IsNullOrEmpty(element.AttributeValue(headerName)) Then
                    ' If there is a label before the column use the label text as the header
                    labelElement = TryCast(element.PreviousNode, XElement)
                    ' Only the node directly before the column counts. A comment or text node
                    ' there, or an element not locally named "Label", gives no header.
                    If labelElement IsNot Nothing AndAlso labelElement.Name.LocalName = "Label" Then
                        headerText = labelElement.AttributeValue(headerName)
                    Else
                        headerText = Nothing
                    End If
                Else
                    headerText = element.AttributeValue(headerName)
                End If
            End If
        End If
        Dim result = headerText

        Return result
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        ' This shouldn't happen in OneWay binding
        Return Binding.DoNothing
    End Function

End Class
