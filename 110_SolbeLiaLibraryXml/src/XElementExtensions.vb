Imports System.Runtime.CompilerServices
Imports System.Xml.Linq

''' <summary>
''' Attribute lookup of the XML readers (column headers, component processors, languages and sections, selectors).
''' </summary>
Public Module XElementExtensions

    ''' <summary>
    ''' The value of the named attribute, or Nothing when the element has none.
    ''' </summary>
    <Extension()>
    Public Function AttributeValue(ByVal element As XElement, ByVal name As XName) As String
        Dim attribute As XAttribute = element.Attribute(name)
        If attribute Is Nothing Then
            Return Nothing
        End If
        Return attribute.Value
    End Function

End Module
