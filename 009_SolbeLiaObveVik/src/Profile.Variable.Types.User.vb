' Variable type for user values with no settings of its own. The legacy parser's "User" case
' selects it, and a new instance is just an empty User element with a fresh GUID Id.
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik
    <CanBeCreatedByUser(False), CanBeDeletedByUser(False)>
    Partial Public Class UserVariableTypeSection
        Inherits VariableTypeSection
        Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub
        Public Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub
        Public Sub New()
            MyBase.New()
        End Sub
        Protected Overrides Function CreateElement() As XElement
            Return <var:User Id=<%= Guid.NewGuid.ToString %>/>
        End Function
    End Class
End Namespace
