' Defines label-type variable sections: an abstract base holding the ShowHeader, UseConstantValue
' and Value settings, and a concrete label section that adds hyperlink display settings and builds
' its own XML element. Every property reads and writes a named entry through the inherited
' [Property] or TypedProperty accessors, so the section's values live in those entries and not in
' fields of these classes.
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik
''' <summary>
''' The constructors only forward to VariableTypeSection, so loading from a serialized section or
''' from an XElement follows the base class behavior unchanged.
''' </summary>
Public MustInherit Class LabelVariableTypeSectionBase
    Inherits VariableTypeSection

#Region "Constructors"
    Protected Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub
    Protected Sub New(e As XElement)
        MyBase.New(e)
    End Sub
    Protected Sub New()

    End Sub

#End Region

#Region "Public Properties"
    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property ShowHeader As Boolean
        Get
            Return TypedProperty(Of Boolean)("ShowHeader").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("ShowHeader").TypedValue = value
        End Set
    End Property

    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property UseConstantValue As Boolean
        Get
            Return TypedProperty(Of Boolean)("UseConstantValue").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("UseConstantValue").TypedValue = value
        End Set
    End Property

    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property Value As String
        Get
            ' Value is read through the untyped [Property] accessor and stays a raw string, unlike
            ' the Boolean settings, which go through TypedProperty(Of Boolean).
            Return [Property]("Value").Value
        End Get
        Set(newValue As String)
            [Property]("Value").Value = newValue
        End Set
    End Property

#End Region

End Class

''' <summary>
''' Marked with CanBeCreatedByUser(False) and CanBeDeletedByUser(False), as are the other variable
''' type sections in these files.
''' </summary>
<CanBeCreatedByUser(False)>
<CanBeDeletedByUser(False)>
Public Class LabelVariableTypeSection
    Inherits LabelVariableTypeSectionBase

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
        ' A new GUID is generated on each call, so every freshly created label element gets a
        ' distinct Id; no other attributes are written here.
        Dim result As XElement = <var:Label Id=<%= Guid.NewGuid().ToString() %>/>

        Return result
    End Function
#End Region

#Region "Public Properties"
    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property ShowAsHyperlink As Boolean
        Get
            Return TypedProperty(Of Boolean)("ShowAsHyperlink").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("ShowAsHyperlink").TypedValue = value
        End Set
    End Property

    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property HyperlinkFormat As String
        Get
            ' The format is stored as plain text, and nothing in this class checks or applies it.
            Return [Property]("HyperlinkFormat").Value
        End Get
        Set(value As String)
            [Property]("HyperlinkFormat").Value = value
        End Set
    End Property

#End Region

End Class
End Namespace
