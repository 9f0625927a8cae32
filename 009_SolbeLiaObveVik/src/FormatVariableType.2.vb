' Describes a format variable as a Format element in the variable-definition namespace. Its three
' string properties read and write the FormatVariableRef, FormatTarget and FormatExpression
' attributes through the base class's default indexer on Element. CreateElement builds the
' starting element for a new variable.
Namespace SolbeLia.ObveVik
Public Class FormatVariableType
    Inherits VariableType

    Friend Sub New(e As XElement, s As VariableSection)
        MyBase.New(e, s)
    End Sub

    Sub New(ByVal s As VariableSection)
        MyBase.New(s)
    End Sub

    Public Property FormatVariableRef() As String
        Get
            Return Me("FormatVariableRef", Element)
        End Get
        Set(ByVal Value As String)
            Me("FormatVariableRef", Element) = Value
        End Set
    End Property

    Public Property FormatTarget() As String
        Get
            Return Me("FormatTarget", Element)
        End Get
        Set(ByVal Value As String)
            Me("FormatTarget", Element) = Value
        End Set
    End Property

    Public Property FormatExpression() As String
        Get
            Return Me("FormatExpression", Element)
        End Get
        Set(ByVal Value As String)
            Me("FormatExpression", Element) = Value
        End Set
    End Property

    Friend Overrides Function CreateElement() As XElement
        Dim ns As XNamespace = "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"
        Dim xformat = ns.GetName("Format")
        Dim xformatVariableRef = XNamespace.None.GetName("FormatVariableRef")
        Dim xformatTarget = XNamespace.None.GetName("FormatTarget")
        ' The var prefix is declared by an attribute in the reserved xmlns namespace, so the
        ' element serializes with var bound to the variable-definition namespace.
        Dim varNs As XNamespace = "http://www.w3.org/2000/xmlns/"
        Dim varNsName = varNs.GetName("var")

        ' A new element gets FormatVariableRef and FormatTarget as empty strings, and no
        ' FormatExpression attribute is added here.
        Dim result = New XElement(xformat)
        result.Add(New XAttribute(xformatVariableRef, ""))
        result.Add(New XAttribute(xformatTarget, ""))
        result.Add(New XAttribute(varNsName, ns.NamespaceName))
        Return result
    End Function
End Class
End Namespace
