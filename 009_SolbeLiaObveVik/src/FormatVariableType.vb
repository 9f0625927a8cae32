' Describes a format-style variable type whose three string settings (source variable reference,
' target and expression) are kept on its XML element through the base indexer. Properties read and
' write the element directly, with no cached copies. CreateElement builds a new Format element in
' the variable-definition namespace and seeds two of the settings as empty attributes. The
' element-taking constructor wraps existing XML, and the section-only constructor relies on the
' base class for a new element.
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik
    Public Class FormatVariableType
        Inherits VariableType

        Friend Sub New(e As XElement, s As VariableSection)
            MyBase.New(e, s)
        End Sub


        Public Sub New(s As VariableSection)
            MyBase.New(s)
        End Sub


        ''' <summary>
        ''' The getter and setter go through the base indexer on Element, so a change is visible in
        ''' the element's XML as soon as it is set.
        ''' </summary>
        Public Property FormatVariableRef As String
            Get
                Return Me("FormatVariableRef", Element)
            End Get
            Set(value As String)
                Me("FormatVariableRef", Element) = value
            End Set
        End Property

        Public Property FormatTarget As String
            Get
                Return Me("FormatTarget", Element)
            End Get
            Set(value As String)
                Me("FormatTarget", Element) = value
            End Set
        End Property

        Public Property FormatExpression As String
            Get
                Return Me("FormatExpression", Element)
            End Get
            Set(value As String)
                Me("FormatExpression", Element) = value
            End Set
        End Property


        Friend Overrides Function CreateElement() As XElement
            Dim ns As XNamespace = "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"
            Dim variablens As XNamespace = "http://www.w3.org/2000/xmlns/"
            Dim emptyns As XNamespace = ""
            Dim variableName = ns.GetName("Format")
            Dim variableType As XName = variablens.GetName("var")

            ' These names come from the empty namespace, so the attributes are written unqualified
            ' rather than with the var prefix.
            Dim formatVariableRef = emptyns.GetName("FormatVariableRef")
            Dim formatTarget = emptyns.GetName("FormatTarget")

            Dim e = <var:Format
                        xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

                    </var:Format>
            ' Only FormatVariableRef and FormatTarget are seeded with empty strings.
            ' FormatExpression gets no attribute here, and unlike the Command type no
            ' AddDefaultValue call is made.
            e.Add(New XAttribute(formatVariableRef, ""))
            e.Add(New XAttribute(formatTarget, ""))
            Return e
        End Function
    End Class
End Namespace
