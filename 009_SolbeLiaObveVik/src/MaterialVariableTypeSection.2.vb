' Variable type for a material picked from a list: it stores a reference to a ListSection under
' the property name List. New elements start with an empty list reference and a display column
' reference of MaterialNameColumn.
Namespace SolbeLia.ObveVik
<CanBeCreatedByUser(false), CanBeDeletedByUser(false)> _
Public Class MaterialVariableTypeSection
    Inherits VariableTypeSection

#Region " SERIALIZATION "

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Protected Overrides Function CreateElement() As XElement
        ' DisplayColumnRef is written into the element, but this class has no property that
        ' exposes it.
        Dim result As XElement = <var:Material xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"
                                     Id=<%= Guid.NewGuid.ToString() %>
                                     ListRef=<%= String.Empty %>
                                     DisplayColumnRef="MaterialNameColumn"/>
        Return result
    End Function
#End Region

#Region " CONSTRUCTION "

    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region " PROPERTIES "

    <IsProfileSectionReference(GetType(ListSection))> _
    Public Property List As ListSection
        Get
            Return TypedProperty(Of ListSection)("List").TypedValue
        End Get
        Set(ByVal value As ListSection)
            TypedProperty(Of ListSection)("List").TypedValue = value
        End Set
    End Property
    ''' <summary>
    ''' Gives the stored reference text, while List gives the resolved ListSection.
    ''' </summary>
    Public ReadOnly Property ListRef As String
        Get
            Return [Property]("List").Value
        End Get
    End Property
#End Region
End Class
End Namespace
