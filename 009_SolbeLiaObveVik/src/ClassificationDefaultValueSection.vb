' Models the default value given to a classification variable. It is stored as an XML element
' whose first child describes the kind of default. CreateChildren runs the base step first, then
' parses that child into the cached default-value type, and DisplayName reports that type. The
' variable the default applies to is found through the ClassificationVariable reference, not
' through the parent section.
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik

<ParentSectionType(GetType(ClassificationSectionBase))> _
Public Class ClassificationDefaultValueSection
    Inherits DefaultValueBaseSection

    Public Sub New(parent As Api.ProfileSection, serializedSection As Api.SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Protected Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Protected Sub New()
        MyBase.New()
    End Sub

    Public Overrides Sub CreateChildren()
        MyBase.CreateChildren()
        ' Elements.First throws when the element has no child, so a default-value child must exist
        ' before this runs; CreateElement provides one for new sections.
        Me._defaultValueType = DefaultValueType.Parse(Me, Element.Elements.First)
    End Sub

    <System.ComponentModel.Category("Variable"), Api.IsProfileSectionReference()> _
    Public Property ClassificationVariable() As ClassificationVariableSection
        Get
            Return Me.TypedProperty(Of ClassificationVariableSection)("ClassificationVariable").TypedValue
        End Get
        Set(ByVal value As ClassificationVariableSection)
            Me.TypedProperty(Of ClassificationVariableSection)("ClassificationVariable").TypedValue = value
        End Set
    End Property

    Public Overrides ReadOnly Property DisplayName() As String
        Get
            ' Until CreateChildren has parsed a type the cached value is Nothing, so the name
            ' falls back to "Undefined".
            If Me._defaultValueType Is Nothing Then
                Return "Undefined"
            Else
                Return Me._defaultValueType.DisplayName()
            End If
        End Get
    End Property

    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        ' A fresh GUID gives each new section its own Id, and the TextDefaultValue child means a
        ' new section starts as a text default.
        Dim element = <var:ClassificationDefaultValue xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"
                          Id=<%= Guid.NewGuid.ToString() %>>
                          <var:TextDefaultValue Value=""/>
                      </var:ClassificationDefaultValue>
        Return element
    End Function

    Public Overrides Function GetVariable() As VariableSection
        ' With no classification variable referenced there is nothing to dereference, so Nothing
        ' is returned.
        If Me.ClassificationVariable Is Nothing Then
            Return Nothing
        Else
            Return ClassificationVariable.Variable
        End If

    End Function
End Class
End Namespace
