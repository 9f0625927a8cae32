Imports System.Xml.Linq
Imports <xmlns:res="http://www.solbelia.com/Schemas/Library/StringResource.1.2.0.xsd">

Partial Public Class LanguageCollection

    ''' <summary>
    ''' Holds the res:Language elements of the res:Languages child of the resource root, where
    ''' [String] looks up its values; the element is added when the document has none.
    ''' </summary>
    Public Sub New(ByVal rootElement As XElement, ByVal stringResource As StringResource)
        _rootElement = rootElement.<res:Languages>.FirstOrDefault()
        If _rootElement Is Nothing Then
            _rootElement = <res:Languages/>
            rootElement.Add(_rootElement)
        End If
        _stringResource = stringResource
        For Each languageElement As XElement In _rootElement.<res:Language>
            Items.Add(New Language(languageElement, stringResource))
        Next
    End Sub

End Class
