' Describes a user-defined table item definition whose settings are named typed properties of its
' cw:TableItemDefinition element. Behaviour flags decide whether components are included or
' promoted and whether the item counts as an item or as a child item. References point to another
' definition to inherit from, a variable for the row background, and a CreateItem activity. Each
' property reads and writes through TypedProperty under its own name string, so changing a string
' changes which stored value is used.
Imports System.Xml.Linq
Imports System.ComponentModel
Imports SolbeLia.Library
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
Public Class TableItemDefinitionSection
    Inherits TableItemDefinitionSectionBase

    Public Sub New(parent As TableViewsSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub


    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub


    Public Sub New()
    End Sub

    ''' <summary>
    ''' Returns False, unlike the root section, so this section counts as user-defined rather than
    ''' built-in.
    ''' </summary>
    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
        Get
            Return False
        End Get
    End Property

    <IsEditableProperty>
    <Category("Behavior")>
    Public Property IncludeComponents As Boolean
        Get
            Return TypedProperty(Of Boolean)("IncludeComponents").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("IncludeComponents").TypedValue = value
        End Set
    End Property

    <IsProfileSectionReference>
    <Category("Behavior")>
    Public Property InheritFromTableItemDefinition As TableItemDefinitionSection
        Get
            Return TypedProperty(Of TableItemDefinitionSection)("InheritFromTableItemDefinition").TypedValue
        End Get
        Set(value As TableItemDefinitionSection)
            TypedProperty(Of TableItemDefinitionSection)("InheritFromTableItemDefinition").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Carries only a Category attribute, without the IsEditableProperty marker that the other
    ''' flags have.
    ''' </summary>
    <Category("Behavior")>
    Public Property PromoteComponents As Boolean
        Get
            Return TypedProperty(Of Boolean)("PromoteComponents").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("PromoteComponents").TypedValue = value
        End Set
    End Property

    <IsEditableProperty>
    <Category("Behavior")>
    Public Property RepresentsItem As Boolean
        Get
            Return TypedProperty(Of Boolean)("RepresentsItem").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("RepresentsItem").TypedValue = value
        End Set
    End Property

    <Category("Behavior")>
    <IsEditableProperty>
    Public Property TreatAsChildItem As Boolean
        Get
            Return TypedProperty(Of Boolean)("TreatAsChildItem").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("TreatAsChildItem").TypedValue = value
        End Set
    End Property

    <IsProfileSectionReference>
    <Category("Behavior")>
    Public Property RowBackgroundVariable As VariableSection
        Get
            Return TypedProperty(Of VariableSection)("RowBackgroundVariable").TypedValue
        End Get
        Set(value As VariableSection)
            TypedProperty(Of VariableSection)("RowBackgroundVariable").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' The attribute tags this property as a reference to an activity of kind "CreateItem".
    ''' </summary>
    <IsActivityReference("CreateItem")>
    <Category("Behavior")>
    Public Property CreateItemActivity As ActivitySection
        Get
            Return TypedProperty(Of ActivitySection)("CreateItemActivity").TypedValue
        End Get
        Set(value As ActivitySection)
            TypedProperty(Of ActivitySection)("CreateItemActivity").TypedValue = value
        End Set
    End Property

    Protected Overrides Function CreateElement() As XElement
        ' Each new element gets a fresh GUID Id, which gives every definition created this way its
        ' own identity.
        Return <cw:TableItemDefinition Id=<%= Guid.NewGuid() %>/>

    End Function
End Class
End Namespace
