' Wraps one `var:DistinctColumn` XML element and exposes its `ColumnRef` attribute as a property.
' It keeps no copy of the value: each read or write goes to the element directly, either a parsed
' one or a new empty one.
Imports System.Xml.Linq
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik
    Public Class DistinctColumn
        Friend Sub New(e As XElement)
            _element = e
        End Sub

        Public Sub New()
            _element = CreateElement()
        End Sub

        Friend ReadOnly Property Element As XElement

        Public Property ColumnRef As String
            Get
                Return AttributeValue("ColumnRef", Element)
            End Get
            Set(value As String)
                AttributeValue("ColumnRef", Element) = value
            End Set
        End Property

        Private Function CreateElement() As XElement
            Dim e As XElement = <var:DistinctColumn/>
            Return e

        End Function

        ''' <summary>
        ''' Works on the element it is given, which `ColumnRef` always passes as `Element`. A
        ''' missing attribute reads as an empty string, and setting it adds the attribute if it is
        ''' absent or overwrites it otherwise.
        ''' </summary>
        Protected Default Property AttributeValue(attributeName As String, Optional element As XElement = Nothing) As String
            Get
                Dim a As XAttribute = element.Attribute(attributeName)
                If a Is Nothing Then
                    Return String.Empty
                End If
                Return a.Value
            End Get
            Set(value As String)
                Dim a As XAttribute = element.Attribute(attributeName)
                If a Is Nothing Then
                    element.Add(New XAttribute(attributeName, value))
                Else
                    a.Value = value
                End If
            End Set
        End Property

    End Class
End Namespace
