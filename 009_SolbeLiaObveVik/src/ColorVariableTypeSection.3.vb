' Defines the color variable type, which adds nothing to its base section except the XML element
' it creates; its attributes mark it as neither user-creatable nor user-deletable.
Namespace SolbeLia.ObveVik
<CanBeDeletedByUser(False)>
<CanBeCreatedByUser(False)>
Public Class ColorVariableTypeSection
    Inherits VariableTypeSection
    Public Sub New(ByVal parent As VariableSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Builds a var:Color element whose only content is a new GUID string as its Id.
    ''' </summary>
    Protected Overrides Function CreateElement() As XElement
        Dim e =
<var:Color Id=<%= Guid.NewGuid.ToString %>
    xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">
</var:Color>
        Return e
    End Function
End Class
End Namespace
