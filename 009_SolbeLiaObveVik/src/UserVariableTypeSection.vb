' Variable type for a user variable that has no settings of its own; it only supplies a User
' element with a fresh Guid Id.
Namespace SolbeLia.ObveVik
<CanBeCreatedByUser(False), CanBeDeletedByUser(False)> _
Public Class UserVariableTypeSection
    Inherits VariableTypeSection

#Region " SERIALIZATION "

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Protected Overrides Function CreateElement() As XElement
        Dim result As XElement = <var:User xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"
                                     Id=<%= Guid.NewGuid.ToString() %>/>
        Return result
    End Function
#End Region

#Region " CONSTRUCTION "

    Public Sub New()
        MyBase.New()
    End Sub

#End Region

End Class
End Namespace
