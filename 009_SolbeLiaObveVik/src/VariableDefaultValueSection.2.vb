' Models the default value of an ordinary variable, stored as an XML element whose first child
' holds the kind of default. That child is parsed by CreateChildren and shown by DisplayName.
' Unlike the classification default, it finds its variable through its parent section.
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik

Public Class VariableDefaultValueSection
    Inherits DefaultValueBaseSection

    Public Sub New(parent As Api.ProfileSection, serializedSection As Api.SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Protected Sub New()
        MyBase.New()
    End Sub

    Public Overrides Sub CreateChildren()
        MyBase.CreateChildren()
        ' First requires a child element; for new sections CreateElement supplies a text default.
        Me._defaultValueType = DefaultValueType.Parse(Me, Element.Elements.First)
    End Sub

    Public Overrides ReadOnly Property DisplayName() As String
        Get
            If Me._defaultValueType Is Nothing Then
                Return "Undefined"
            Else
                Return Me._defaultValueType.DisplayName()
            End If
        End Get
    End Property

    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        Dim element = <var:VariableDefaultValue xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"
                          Id=<%= Guid.NewGuid.ToString() %>>
                          <var:TextDefaultValue Value=""/>
                      </var:VariableDefaultValue>
        Return element
    End Function

    Public Overrides Function GetVariable() As VariableSection
        ' TryCast yields Nothing when the parent is absent or is not a VariableSection, so callers
        ' must handle a missing variable.
        Return TryCast(Me.Parent, VariableSection)

    End Function
End Class
End Namespace
