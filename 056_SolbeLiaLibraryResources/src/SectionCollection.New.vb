Imports System.Xml.Linq
Imports <xmlns:res="http://www.solbelia.com/Schemas/Library/StringResource.1.2.0.xsd">

Partial Public Class SectionCollection

    ''' <summary>
    ''' Holds the res:Section children already under the parent element.
    ''' </summary>
    Public Sub New(ByVal parentElement As XElement, ByVal stringResource As StringResource)
        _parentElement = parentElement
        _stringResource = stringResource
        For Each sectionElement As XElement In parentElement.<res:Section>
            Items.Add(New Section(sectionElement, stringResource))
        Next
    End Sub

End Class
