' Variable type for a selector whose only persisted, editable setting is TargetType. New elements
' start with empty TargetType and Group and a GroupIndex of 0. SelectionData, Value and Expression
' are plain auto-properties and do not go through the element's property store.
Namespace SolbeLia.ObveVik
<CanBeCreatedByUser(false), CanBeDeletedByUser(false)> _
Public Class SelectorVariableTypeSection
    Inherits VariableTypeSection

#Region " SERIALIZATION "

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Protected Overrides Function CreateElement() As XElement
        ' Group and GroupIndex are written into the element but have no properties on this class.
        Dim result As XElement = <var:Selector xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"
                                     Id=<%= Guid.NewGuid.ToString() %>
                                     TargetType=""
                                     Group=""
                                     GroupIndex="0"/>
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
    Public Property TargetType As SelectorVariableTargetType
        Get
            Return TypedProperty(Of SelectorVariableTargetType)("TargetType").TypedValue
        End Get
        Set(ByVal value As SelectorVariableTargetType)
            TypedProperty(Of SelectorVariableTargetType)("TargetType").TypedValue = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Held only in this object's fields; nothing here reads them from the element or writes them
    ''' back.
    ''' </summary>
    Public Property SelectionData As String

    Public Property Value As String

    Public Property Expression As String

End Class
End Namespace
