' Reads the Id attribute of a bound XML element for display, one way only: ConvertBack returns
' Binding.DoNothing, so edits never flow back into the element.
Imports System.Xml.Linq
Imports System.Windows.Data

''' <summary>
''' This converter extracts Id attribute from XElement
''' </summary>
<ValueConversion(GetType(XElement), GetType(String))>
Public Class IdAttributeToStringConverter
    Implements IValueConverter

    Public Function Convert(
            ByVal value As Object,
            ByVal targetType As System.Type,
            ByVal parameter As Object,
            ByVal culture As System.Globalization.CultureInfo
        ) As Object Implements System.Windows.Data.IValueConverter.Convert
        'init
        Dim ns As XNamespace = XNamespace.Get("")
        ' The name is built in the empty namespace, so only an unprefixed Id attribute matches; an
        ' Id in any other namespace is not read.
        Dim id As XName = ns.GetName("Id")
        Dim element As XElement = TryCast(value, XElement)

        ' Non-element input, including Nothing, leaves the target untouched instead of showing
        ' text.
        If element Is Nothing Then
            Return Binding.DoNothing
        End If

        Return My.InternalXmlHelper.AttributeValue(element, id)
    End Function

    Public Function ConvertBack(
        ByVal value As Object,
        ByVal targetType As System.Type,
        ByVal parameter As Object,
        ByVal culture As System.Globalization.CultureInfo
    ) As Object Implements System.Windows.Data.IValueConverter.ConvertBack

        Return Binding.DoNothing
    End Function
End Class
