' Represents the fixed default variable group. It is a built-in section whose display name and
' string form are the constant text "Default Variable Group". When a fresh element is needed, it
' builds a VariableDefinitionGroup element with the fixed Id "DefaultVariableGroup".
Namespace SolbeLia.ObveVik
    Public Class DefaultVariableGroupSection
        Inherits VariableGroupSection

        Public Sub New(ByVal parent As ProfileSection,
                       ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As Xml.Linq.XElement)
            Mybase.new(e)
        End Sub

        Friend Sub New
            MyBase.new
        End Sub

        ''' <summary>
        ''' The Id is a constant rather than a new Guid, so every default group element built here
        ''' carries the same Id. The xmlns attribute binds the prefix var to the element's
        ''' namespace.
        ''' </summary>
        Protected Overrides Function CreateElement as Xml.Linq.XElement
            Dim ns As XNamespace = "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"
            Dim name = ns.GetName("VariableDefinitionGroup")

            Dim innerName = XNamespace.None.GetName("Id")
            Dim variableNamespaceName = XNamespace.Get("http://www.w3.org/2000/xmlns/").GetName("var")

            Dim result = New XElement(name)
            result.Add(New XAttribute(innerName, "DefaultVariableGroup"))
            result.Add(New XAttribute(variableNamespaceName, ns))
            Return result
        End Function

        Public Overrides ReadOnly Property IsBuiltinSection As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return "Default Variable Group"
        End Function

        Public Overrides ReadOnly Property DisplayName As String
            Get
                Return  "Default Variable Group"
            End Get
        End Property
    End Class
End Namespace
