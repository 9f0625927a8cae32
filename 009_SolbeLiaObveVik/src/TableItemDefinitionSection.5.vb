' Holds the settings for one kind of table item: the activity that creates it, several true/false
' behavior flags, and an optional reference to another definition it inherits from. Every property
' reads and writes through TypedProperty, keyed by the property's own name. New instances create a
' TableItemDefinition element with a fresh Guid Id. The section reports itself as user-defined,
' not built-in.
Imports System.ComponentModel

Namespace SolbeLia.ObveVik
''' <summary>
''' A class that represents an item that might be represented as a table
''' (for example, an item in a SolidWorks assembly)
''' </summary>
Public Class TableItemDefinitionSection
    Inherits TableItemDefinitionSectionBase

    ''' <summary>
    ''' Builds the definition under a table-views parent from serialized section data.
    ''' </summary>
    Public Sub New(ByVal parent As TableViewsSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    ''' <summary>
    ''' Wraps an existing XML element loaded from a profile.
    ''' </summary>
    Friend Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Declares the cw prefix and gives each new element an Id from Guid.NewGuid, which is written
    ''' out as text.
    ''' </summary>
    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        Dim root As XElement = <TableItemDefinition <%= New XAttribute(XNamespace.Xmlns + "cw", ProfileSection.rootNameSpace.NamespaceName) %>
                                   Id=<%= Guid.NewGuid %>/>
        Return root
    End Function

    ''' <summary>
    ''' Tagged with the "CreateItem" activity reference, so it holds the activity run to create an
    ''' item of this kind.
    ''' </summary>
    <Category("Behavior")>
    <DisplayName("...create item using this activity:")> _
    <IsActivityReference("CreateItem")> _
    Public Property CreateItemActivity() As ActivitySection
        Get
            Return Me.TypedProperty(Of ActivitySection)("CreateItemActivity").TypedValue
        End Get
        Set(ByVal value As ActivitySection)
            Me.TypedProperty(Of ActivitySection)("CreateItemActivity").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as a Boolean under "IncludeComponents"; it is editable in place.
    ''' </summary>
    <DisplayName("Include components")> _
    <Category("Behavior")> _
    <IsEditableProperty> _
    Public Property IncludeComponents() As Boolean
        Get
            Return Me.TypedProperty(Of Boolean)("IncludeComponents").TypedValue
        End Get
        Set(ByVal value As Boolean)
            Me.TypedProperty(Of Boolean)("IncludeComponents").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' The value has this same class as its type, so one definition can point at another to inherit
    ''' from.
    ''' </summary>
    <DisplayName("Inherit from")> _
    <Category("Behavior")> _
    <IsProfileSectionReference()> _
    Public Property InheritFromTableItemDefinition() As TableItemDefinitionSection
        Get
            Return Me.TypedProperty(Of TableItemDefinitionSection)("InheritFromTableItemDefinition").TypedValue
        End Get
        Set(ByVal value As TableItemDefinitionSection)
            Me.TypedProperty(Of TableItemDefinitionSection)("InheritFromTableItemDefinition").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other flags in this class, this one carries no IsEditableProperty attribute.
    ''' </summary>
    <DisplayName("Promote components")> _
    <Category("Behavior")> _
     Public Property PromoteComponents() As Boolean
        Get
            Return Me.TypedProperty(Of Boolean)("PromoteComponents").TypedValue
        End Get
        Set(ByVal value As Boolean)
            Me.TypedProperty(Of Boolean)("PromoteComponents").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Editable Boolean stored under "RepresentsItem".
    ''' </summary>
    <DisplayName("Represents Item")> _
    <Category("Behavior")> _
    <IsEditableProperty()> _
    Public Property RepresentsItem() As Boolean
        Get
            Return Me.TypedProperty(Of Boolean)("RepresentsItem").TypedValue
        End Get
        Set(ByVal value As Boolean)
            Me.TypedProperty(Of Boolean)("RepresentsItem").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Editable Boolean stored under "TreatAsChildItem".
    ''' </summary>
    <DisplayName("Treat as child item")> _
    <Category("Behavior")> _
    <IsEditableProperty()> _
    Public Property TreatAsChildItem() As Boolean
        Get
            Return Me.TypedProperty(Of Boolean)("TreatAsChildItem").TypedValue
        End Get
        Set(ByVal value As Boolean)
            Me.TypedProperty(Of Boolean)("TreatAsChildItem").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Marks the definition as user-defined rather than built-in.
    ''' </summary>
    Public Overrides ReadOnly Property IsBuiltinSection() As Boolean
        Get
            Return False
        End Get
    End Property

End Class
End Namespace
