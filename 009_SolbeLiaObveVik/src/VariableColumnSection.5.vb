' Describes a table column filled from a variable, with an optional item property alongside it.
' Both settings are stored through TypedProperty under their property names. Elements loaded
' without an Id receive one at construction, so every column has an Id whether it was created new
' or read from a stored profile.
Imports System.ComponentModel

Namespace SolbeLia.ObveVik
''' <summary>
''' A class that represents a column on a table whose values are defined
''' by a variable on each item (i.e., the item property "dimension"
''' has a "length" variable defined)
''' </summary>
Public Class VariableColumnSection
    Inherits UserDefinedProfileSection

    ''' <summary>
    ''' Accepts any ProfileSection parent together with its serialized data.
    ''' </summary>
    Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    ''' <summary>
    ''' Runs the base constructor first, then checks the element that was just wrapped.
    ''' </summary>
    Friend Sub New(ByVal e As XElement)
        MyBase.New(e)
        ' Older elements may lack an Id. A new Guid is written straight into the passed element,
        ' so the change stays with that XML.
        If e.Attribute("Id") Is Nothing Then
            e.@Id = Guid.NewGuid().ToString
        End If
    End Sub

    Public Sub New()

    End Sub

    ''' <summary>
    ''' New columns get a fresh Guid Id and the cw prefix declaration.
    ''' </summary>
    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        Dim root As XElement = <VariableColumn <%= New XAttribute(XNamespace.Xmlns + "cw", ProfileSection.rootNameSpace.NamespaceName) %>
                                   Id=<%= Guid.NewGuid.ToString %>/>
        Return root
    End Function

    ''' <summary>
    ''' Stored under the "Variable" key; this is the variable whose value each row shows in the
    ''' column.
    ''' </summary>
    <IsProfileSectionReference()> _
    <DisplayName("Variable to show in column")> _
    Public Property Variable() As VariableSection
        Get
            Return Me.TypedProperty(Of VariableSection)("Variable").TypedValue
        End Get
        Set(ByVal value As VariableSection)
            Me.TypedProperty(Of VariableSection)("Variable").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Nullable, so Nothing means no item property has been chosen; the value is stored as
    ''' Nullable(Of ItemProperty).
    ''' </summary>
    <DisplayName("Item property")> _
    <IsEditableProperty()> _
    Public Property ItemProperty As ItemProperty?
        Get
            Return Me.TypedProperty(Of System.Nullable(Of ItemProperty))("ItemProperty").TypedValue
        End Get
        Set(value As ItemProperty?)
            Me.TypedProperty(Of System.Nullable(Of ItemProperty))("ItemProperty").TypedValue = value
        End Set
    End Property


End Class
End Namespace
