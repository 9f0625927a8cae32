' Describes a color variable type that users can neither create nor delete. It is built from a
' parent section and serialized data, or from an existing XML element, with both handed to the
' base class, or built empty; its backing element lives in the variable-definition namespace.
Namespace SolbeLia.ObveVik
    <CanBeDeletedByUser(False)>
    <CanBeCreatedByUser(False)>
    Public Class ColorVariableTypeSection
        Inherits VariableTypeSection

        Public Sub New(parent As VariableSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        ''' <summary>
        ''' The parameterless constructor only runs the base class's parameterless constructor, so
        ''' no parent or element is set here.
        ''' </summary>
        Public Sub New()
        End Sub

        Protected Overrides Function CreateElement() As XElement
            Dim xv As XNamespace = "http://schemas.vendor.example/Schemas/VariableDefinition.1.0.0.xsd"
            ' Each new element gets a fresh GUID Id. The xmlns declaration makes the element
            ' serialize as var:Color.
            Dim el = New XElement(xv + "Color", New XAttribute("Id", Guid.NewGuid().ToString()), New XAttribute(XNamespace.Xmlns + "var", xv))
            Return el
        End Function
    End Class
End Namespace
