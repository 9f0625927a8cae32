Imports System.Xml.Linq
Imports <xmlns:res="http://www.solbelia.com/Schemas/Library/StringResource.1.2.0.xsd">

Partial Public Class StringCollection

    ''' <summary>
    ''' Holds the res:String children already under the section element.
    ''' </summary>
    Public Sub New(ByVal sectionElement As XElement, ByVal stringResource As StringResource)
        _sectionElement = sectionElement
        _stringResource = stringResource
        For Each stringElement As XElement In sectionElement.<res:String>
            Items.Add(New [String](stringElement, stringResource))
        Next
    End Sub

End Class
