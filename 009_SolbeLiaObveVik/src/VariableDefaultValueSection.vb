' Models a variable's default value. Its element holds a child describing the value kind, which
' CreateChildren parses into a default value type that supplies the display name. GetVariable
' finds the owning variable as the direct parent.
Namespace SolbeLia.ObveVik
    Public Class VariableDefaultValueSection
        Inherits DefaultValueBaseSection

        Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As Xml.Linq.XElement)
            MyBase.New(e)
        End Sub

        Protected Sub New
            Mybase.new
        End Sub

        Public Overrides Sub CreateChildren()
            MyBase.CreateChildren()

            ' Only the first child element is parsed, and First throws InvalidOperationException
            ' if there is none. Elements built by CreateElement always have one, a
            ' TextDefaultValue.
            _defaultValueType = DefaultValueType.Parse(Me, Element.Elements.First)
        End Sub

        Public Overrides ReadOnly Property DisplayName As String
            Get
                ' Before CreateChildren has run, or if parsing yields Nothing, the section shows
                ' as "Undefined".
                If _defaultValueType Is Nothing Then
                    Return "Undefined"
                Else
                    Return _defaultValueType.DisplayName
                End If
            End Get
        End Property

        Protected Overrides Function CreateElement() As Xml.Linq.XElement
            Dim ns As XNamespace = "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"

            Dim name = ns.GetName("VariableDefaultValue")
            Dim idName = XNamespace.None.GetName("Id")

            Dim varns as XNamespace = "http://www.w3.org/2000/xmlns/"

            Dim varnsName = varns.GetName("var")
            Dim defaultValueTypeName = ns.GetName("TextDefaultValue")
            Dim valueName = XNamespace.None.GetName("Value")

            Dim result = New XElement(name)
            result.Add(new XAttribute(idName, Guid.NewGuid.ToString))
            result.Add(new XAttribute(varnsName, ns))

            ' A new default starts as a text value with an empty Value attribute.
            result.Add(New XElement(defaultValueTypeName, New XAttribute(valueName, "")))

            Return result
        End Function

        Public Overrides Function GetVariable() As VariableSection
            ' Returns Nothing when the direct parent is not a VariableSection; ancestors further
            ' up are not searched.
            Return TryCast(Me.Parent, VariableSection)
        End Function
    End Class
End Namespace
