' A user-defined table column bound to a variable, with an optional item property and a variable
' for the cell background. It also has flags for falling back to the parent value and for making
' cells read-only. Settings are named typed properties of its cw:VariableColumn element. Every
' column ends up with an Id attribute, supplied either by CreateElement or by the XElement
' constructor.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Xml.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
Public Class VariableColumnSection
    Inherits UserDefinedProfileSection

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)

    End Sub

    Friend Sub New(e As XElement)
        MyBase.New(e)
        ' Elements loaded without an Id get a new GUID written into the given element itself, so
        ' the XML passed in is changed.
        If e.Attribute("Id") Is Nothing Then
            e.@Id = Guid.NewGuid().ToString()
        End If
    End Sub

    Public Sub New()
    End Sub

    <IsProfileSectionReference>
    <Category("GeneralProperties")>
    Public Property Variable As VariableSection
        Get
            Return TypedProperty(Of VariableSection)("Variable").TypedValue
        End Get
        Set(ByVal value As VariableSection)
            TypedProperty(Of VariableSection)("Variable").TypedValue = value
        End Set
    End Property

    <IsEditableProperty>
    <Category("GeneralProperties")>
    Public Property ItemProperty As ItemProperty?
        Get
            Return TypedProperty(Of ItemProperty?)("ItemProperty").TypedValue
        End Get
        Set(ByVal value As ItemProperty?)
            TypedProperty(Of ItemProperty?)("ItemProperty").TypedValue = value
        End Set
    End Property

    <Category("Behavior")>
    <IsProfileSectionReference>
    Public Property CellBackgroundVariable As VariableSection
        Get
            Return TypedProperty(Of VariableSection)("CellBackgroundVariable").TypedValue
        End Get
        Set(value As VariableSection)
            TypedProperty(Of VariableSection)("CellBackgroundVariable").TypedValue = value
        End Set
    End Property


    <IsEditableProperty>
    <Category("Behavior")>
    Public Property UseParentValueIfEmpty As Boolean
        Get
            Return TypedProperty(Of Boolean)("UseParentValueIfEmpty").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("UseParentValueIfEmpty").TypedValue = value
        End Set
    End Property

    <IsEditableProperty>
    <Category("Behavior")>
    Public Property IsReadOnly As Boolean
        Get
            Return TypedProperty(Of Boolean)("IsReadOnly").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("IsReadOnly").TypedValue = value
        End Set
    End Property


    Protected Overrides Function CreateElement() As XElement
        ' The Id is written as a GUID string here, the same form the constructor adds to loaded
        ' elements.
        Dim e = <cw:VariableColumn Id=<%= Guid.NewGuid().ToString() %>/>
        Return e
    End Function

End Class
End Namespace
