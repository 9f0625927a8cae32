' Variable type for free text, persisting whether input is multiline and how many lines to show,
' both as editable Behavior properties backed by the element.
Imports System.Globalization
Namespace SolbeLia.ObveVik
<CanBeCreatedByUser(False), CanBeDeletedByUser(False)> _
Public Class TextVariableTypeSection
    Inherits VariableTypeSection

#Region " SERIALIZATION "

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Protected Overrides Function CreateElement() As XElement
        ' InvariantCulture keeps the written Boolean text independent of the current culture; new
        ' text variables start single-line with Lines set to 1.
        Dim result As XElement = <var:Text xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"
                                     Id=<%= Guid.NewGuid.ToString() %>
                                     IsMultiline=<%= False.ToString(CultureInfo.InvariantCulture) %>
                                     Lines="1"/>
        Return result
    End Function
#End Region

#Region " CONSTRUCTION "

    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region " PROPERTIES "

    <PropertyCategory("Behavior")> _
    <IsEditableProperty()> _
    Public Property IsMultiline As Boolean
        Get
            Return TypedProperty(Of Boolean)("IsMultiline").TypedValue
        End Get
        Set(ByVal value As Boolean)
            TypedProperty(Of Boolean)("IsMultiline").TypedValue = value
        End Set
    End Property

    <IsEditableProperty()> _
    <PropertyCategory("Behavior")> _
    Public Property Lines As Integer
        Get
            ' Lines is not checked against IsMultiline or any range here, so any Integer can be
            ' stored.
            Return TypedProperty(Of Integer)("Lines").TypedValue
        End Get
        Set(ByVal value As Integer)
            TypedProperty(Of Integer)("Lines").TypedValue = value
        End Set
    End Property
#End Region

End Class
End Namespace
