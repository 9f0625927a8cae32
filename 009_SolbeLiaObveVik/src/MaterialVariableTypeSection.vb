' Defines a material variable section that references a ListSection. A newly created one starts
' with an empty list reference and a fixed display column reference, and only List is exposed as a
' property.
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik
<CanBeCreatedByUser(False)>
<CanBeDeletedByUser(False)>
Public Class MaterialVariableTypeSection
    Inherits VariableTypeSection
#Region "Constructors"
    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub
    Public Sub New(e As XElement)
        MyBase.New(e)
    End Sub
    Public Sub New()

    End Sub
#End Region

#Region "Private Methods"
    Protected Overrides Function CreateElement() As XElement
        ' DisplayColumnRef is written as a fixed literal while ListRef starts empty, so a new
        ' section has a display column reference but no list until List is set.
        Dim result As XElement = <var:Material Id=<%= Guid.NewGuid().ToString() %> ListRef=<%= String.Empty %> DisplayColumnRef="MaterialNameColumn"/>

        Return result
    End Function
#End Region

#Region "Public Properties"
    Public ReadOnly Property ListRef As String
        Get
            Return [Property]("List").Value
        End Get
    End Property

    <IsProfileSectionReference(GetType(ListSection))>
    Public Property List As ListSection
        Get
            Return TypedProperty(Of ListSection)("List").TypedValue
        End Get
        Set(value As ListSection)
            TypedProperty(Of ListSection)("List").TypedValue = value
        End Set
    End Property
#End Region

End Class
End Namespace
