' Defines the command variable type, whose only setting is the activity to run. That activity is
' tagged as an OnCommand activity reference and kept in the typed property keyed Activity. The
' constructors just pass through to the base section.
Imports System.ComponentModel

Namespace SolbeLia.ObveVik
<CanBeCreatedByUser(False)>
<CanBeDeletedByUser(False)>
Public Class CommandVariableTypeSection
    Inherits VariableTypeSection
    Public Sub New(ByVal parent As VariableSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
    End Sub

    <Category("Behavior")>
    <IsActivityReference("OnCommand")>
    Public Property Activity As ActivitySection
        Get
            ' Get and set both use the key Activity, so the two accessors must keep the same key
            ' string.
            Return TypedProperty(Of ActivitySection)("Activity").TypedValue
        End Get
        Set(value As ActivitySection)
            TypedProperty(Of ActivitySection)("Activity").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Builds an empty var:Command element with a fresh GUID Id.
    ''' </summary>
    Protected Overrides Function CreateElement() As XElement
        Dim e =
<var:Command Id=<%= Guid.NewGuid.ToString %>
    xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">
</var:Command>
        Return e
    End Function
End Class
End Namespace
