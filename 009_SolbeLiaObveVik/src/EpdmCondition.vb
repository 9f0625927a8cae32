' Abstract base for Epdm conditions read from profile XML; each keeps the element it was built
' from and can write itself back through ToXml.
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik
Public MustInherit Class EpdmCondition
    Private _element As XElement
    Public MustOverride Function ToXml() As XElement
    Public ReadOnly Property Element() As XElement
        Get
            Return _element
        End Get
    End Property

    Public Sub New(ByVal e As XElement)
        _element = e
    End Sub

    Public Shared Function Parse(ByVal e As XElement) As EpdmCondition
        ' Dispatch looks only at the local name, not the namespace, and any other name gives
        ' Nothing, which callers must handle.
        Select Case e.Name.LocalName
            Case "EpdmTransition"
                Return EpdmTransition.Parse(e)
            Case "EpdmState"
                Return EpdmState.Parse(e)
            Case "EpdmFolder"
                Return EpdmFolder.Parse(e)
            Case Else
                Return Nothing
        End Select
    End Function
End Class
End Namespace
