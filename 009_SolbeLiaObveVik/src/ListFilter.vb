' Wraps one `var:ListFilter` XML element pairing a column reference with a variable reference,
' both kept as attributes and read or written live on the element. A filter counts as usable only
' when both references are filled in. A new instance starts with an empty element.
Imports System.Xml.Linq
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik
    Public Class ListFilter
        Friend Sub New(e As XElement)
            _element = e
        End Sub

        Public Sub New()
            _element = CreateElement()
        End Sub

        ''' <summary>
        ''' Set only in the constructors, so each instance stays bound to one element for its
        ''' lifetime.
        ''' </summary>
        Friend ReadOnly Property Element As XElement

        Public Property ColumnRef As String
            Get
                Return AttributeValue("ColumnRef", Element)
            End Get
            Set(value As String)
                AttributeValue("ColumnRef", Element) = value
            End Set
        End Property

        Public Property VariableRef As String
            Get
                Return AttributeValue("VariableRef", Element)
            End Get
            Set(value As String)
                AttributeValue("VariableRef", Element) = value
            End Set
        End Property

        Private Function CreateElement() As XElement
            Dim e As XElement = <var:ListFilter/>
            Return e

        End Function

        Public ReadOnly Property IsFullyDefined As Boolean
            Get
                ' Missing attributes read as "", so for example ColumnRef "Col1" with no
                ' `VariableRef` gives False. Only two non-empty values give True.
                Return Not String.IsNullOrEmpty(ColumnRef) And Not String.IsNullOrEmpty(VariableRef)
            End Get
        End Property

        ''' <summary>
        ''' Both properties pass `Element` explicitly. Reads of a missing attribute return an empty
        ''' string, and writes create the attribute on first use.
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
