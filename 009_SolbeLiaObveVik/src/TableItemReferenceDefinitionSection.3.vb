' Describes a reference to a table item. Its only setting is the activity used to create the
' reference, stored through TypedProperty. New instances create a TableItemReferenceDefinition
' element with a fresh Guid Id.
Imports System.ComponentModel

Namespace SolbeLia.ObveVik
''' <summary>
''' A class that represents a reference to an item that might
''' be shown on a table
''' </summary>
Public Class TableItemReferenceDefinitionSection
    Inherits TableItemDefinitionSectionBase

    Public Sub New(ByVal parent As TableViewsSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Each call produces a distinct Id, so separately created references never collide.
    ''' </summary>
    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        Dim root As XElement = <TableItemReferenceDefinition <%= New XAttribute(XNamespace.Xmlns + "cw", ProfileSection.rootNameSpace.NamespaceName) %>
                                   Id=<%= Guid.NewGuid %>/>
        Return root
    End Function

    ''' <summary>
    ''' Tagged with the "CreateItemReference" activity reference; it is stored under the
    ''' "CreateItemReferenceActivity" key.
    ''' </summary>
    <DisplayName("...create item reference using this activity:")> _
    <IsActivityReference("CreateItemReference")> _
    <Category("Behavior")> _
    Public Property CreateItemReferenceActivity() As ActivitySection
        Get
            Return Me.TypedProperty(Of ActivitySection)("CreateItemReferenceActivity").TypedValue
        End Get
        Set(ByVal value As ActivitySection)
            Me.TypedProperty(Of ActivitySection)("CreateItemReferenceActivity").TypedValue = value
        End Set
    End Property

End Class
End Namespace
