' Defines a text variable section with two editable Behavior properties, IsMultiline and Lines,
' each read and written through TypedProperty by name. CreateElement supplies the XML for a new
' instance: a var:Text element with a fresh GUID Id, single-line and one line by default.
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik
<CanBeCreatedByUser(False)>
<CanBeDeletedByUser(False)>
Public Class TextVariableTypeSection
    Inherits VariableTypeSection
#Region "Constructors"
    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        ' Each constructor only forwards to the matching VariableTypeSection constructor.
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
        ' A new text variable is single-line with Lines set to 1. IsMultiline is written with the
        ' invariant culture, giving "False".
        Dim result As XElement = <var:Text Id=<%= Guid.NewGuid().ToString() %> IsMultiline=<%= False.ToString(System.Globalization.CultureInfo.InvariantCulture) %> Lines="1"/>

        Return result
    End Function
#End Region

#Region "Public Properties"
    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property IsMultiline As Boolean
        Get
            ' The key "IsMultiline" is spelled the same as the attribute CreateElement writes, so
            ' rename the two together.
            Return TypedProperty(Of Boolean)("IsMultiline").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("IsMultiline").TypedValue = value
        End Set
    End Property

    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property Lines As Integer
        Get
            ' The key "Lines" likewise is spelled the same as the attribute CreateElement writes,
            ' as the literal "1".
            Return TypedProperty(Of Integer)("Lines").TypedValue
        End Get
        Set(value As Integer)
            TypedProperty(Of Integer)("Lines").TypedValue = value
        End Set
    End Property
#End Region

End Class
End Namespace
