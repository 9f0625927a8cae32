' A table item reference definition that adds one setting to its base type: the activity that
' creates an item reference. That activity is tagged with the "CreateItemReference" kind and
' listed under the Deprecated category. New sections start from a cw:TableItemReferenceDefinition
' element with a fresh GUID as its Id.
Imports System.Security
Imports System.Xml.Linq
Imports SolbeLia.Library
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
Public Class TableItemReferenceDefinitionSection
    Inherits TableItemDefinitionSectionBase

    Public Sub New(parent As TableViewsSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub


    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub


    Public Sub New()
    End Sub

    <IsActivityReference("CreateItemReference")>
    <Category("Deprecated")>
    Public Property CreateItemReferenceActivity As ActivitySection
        Get
            Return TypedProperty(Of ActivitySection)("CreateItemReferenceActivity").TypedValue
        End Get
        Set(value As ActivitySection)
            TypedProperty(Of ActivitySection)("CreateItemReferenceActivity").TypedValue = value
        End Set
    End Property


    Protected Overrides Function CreateElement() As XElement
        Return <cw:TableItemReferenceDefinition Id=<%= Guid.NewGuid() %>/>

    End Function
End Class
End Namespace
