' Holds one variable reference, read from an element's VariableRef attribute and written back as a
' namespaced Variable element.
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik
Public Class ClassificationVariable

#Region " Private Fields "

    Private _variableRef As String

    Friend Sub New(ByVal e As XElement)

        Dim a As XName

        a = "VariableRef"
        ' A missing attribute converts to Nothing, so the field stays Nothing.
        _variableRef = CStr(e.Attribute(a))

    End Sub

#End Region

#Region " Properties "

    Public Property VariableRef() As String
        Get
            Return _variableRef
        End Get
        Set(ByVal value As String)
            _variableRef = value
        End Set
    End Property

#End Region

#Region " Constructors "

    Public Sub New()

    End Sub

#End Region

#Region " Methods "

    Public Function ToXml() As XElement

        Dim x As XElement, n As XName, a As XName

        n = "{http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd}Variable"

        a = "VariableRef"
        x = New XElement(n)
        ' When the reference is Nothing, no VariableRef attribute is written.
        x.SetAttributeValue(a, _variableRef)
        ' Declares the var prefix, so the element serializes as var:Variable.
        x.SetAttributeValue(XNamespace.Xmlns + "var", "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd")
        ToXml = x

        Return ToXml

    End Function

#End Region

End Class
End Namespace
