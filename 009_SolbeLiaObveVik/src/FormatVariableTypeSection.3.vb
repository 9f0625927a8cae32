' Defines the format variable type, which links to another variable, names what to format through
' FormatTarget and holds a format expression. FormatTarget is a multiple-choice property whose
' allowed values come from GetPotentialValuesFor, and the other properties read and write stored
' values by key.
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik
<CanBeCreatedByUser(False)>
<CanBeDeletedByUser(False)>
Public Class FormatVariableTypeSection
    Inherits VariableTypeSection

    Public Sub New(ByVal parent As VariableSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Returns the raw text stored under FormatVariable; the typed FormatVariable property resolves
    ''' the same key as a VariableSection.
    ''' </summary>
    Public ReadOnly Property FormatVariableRef As String
        Get
            Return [Property]("FormatVariable").Value
        End Get
    End Property

    <Category("Behavior")>
    Public Property FormatVariable As VariableSection
        Get
            Return TypedProperty(Of VariableSection)("FormatVariable").TypedValue
        End Get
        Set(value As VariableSection)
            TypedProperty(Of VariableSection)("FormatVariable").TypedValue = value
        End Set
    End Property

    <Category("Behavior")>
    <IsMultipleChoiceProperty>
    Public Property FormatTarget As String
        Get
            Return [Property]("FormatTarget").Value
        End Get
        Set(v As String)
            [Property]("FormatTarget").Value = v
        End Set
    End Property

    <IsEditableProperty>
    <Category("Behavior")>
    Public Property FormatExpression As String
        Get
            Return [Property]("FormatExpression").Value
        End Get
        Set(value As String)
            [Property]("FormatExpression").Value = value
        End Set
    End Property

    ''' <summary>
    ''' Matches on the property's reflected name, so renaming FormatTarget would send it back to the
    ''' base list. For FormatTarget it offers exactly "Value" and "ValueSource".
    ''' </summary>
    Friend Overrides Function GetPotentialValuesFor(ByVal prop As ProfileSectionProperty) As IEnumerable(Of Object)
        If prop.PropertyInfo.Name = "FormatTarget" Then
            Return {"Value", "ValueSource"}
        Else
            Return MyBase.GetPotentialValuesFor(prop)
        End If
    End Function

    ''' <summary>
    ''' Starts with a fresh GUID Id and empty FormatVariableRef and FormatTarget attributes.
    ''' </summary>
    Protected Overrides Function CreateElement() As XElement
        Dim e =
<var:Format Id=<%= Guid.NewGuid.ToString %> FormatVariableRef="" FormatTarget=""
    xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">
</var:Format>
        Return e
    End Function
End Class
End Namespace
