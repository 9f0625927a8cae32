' Models a dimension selector part: a named slot that points at a target variable and carries
' selection data, a value and an expression. Its XML export has two forms, one without the
' selection state and one with it. Its display text is the name in braces, which
' DimensionLinkTypeSection.ToString splices into the link's text.
Imports System.ComponentModel

Namespace SolbeLia.ObveVik
Public Class DimensionSelectorSection
    Inherits DimensionTypePartSection

    ''' <summary>
    ''' Creates an new instance of a <see cref="DimensionSelectorSection" />
    ''' </summary>
    Public Sub New(ByVal parent As VariableSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
    End Sub

    <IsEditableProperty>
    <Category("Behavior")>
    <HideInEditor>
    Public Property Name As String
        Get
            Return [Property]("Name").Value
        End Get
        Set(value As String)
            [Property]("Name").Value = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the raw text stored under TargetVariable, while TargetVariable below resolves the
    ''' same key as a typed VariableSection.
    ''' </summary>
    Public ReadOnly Property TargetVariableRef As String
        Get
            Return [Property]("TargetVariable").Value
        End Get
    End Property

    <Category("Behavior")>
    Public Property TargetVariable As VariableSection
        Get
            Return TypedProperty(Of VariableSection)("TargetVariable").TypedValue
        End Get
        Set(value As VariableSection)
            TypedProperty(Of VariableSection)("TargetVariable").TypedValue = value
        End Set
    End Property

    <IsEditableProperty>
    <Category("Behavior")>
    <HideInEditor>
    Public Property SelectionData As String
        Get
            Return [Property]("SelectionData").Value
        End Get
        Set(value As String)
            [Property]("SelectionData").Value = value
        End Set
    End Property

    <IsEditableProperty>
    <Category("Behavior")>
    <HideInEditor>
    Public Property Value As String
        Get
            Return [Property]("Value").Value
        End Get
        Set(value As String)
            [Property]("Value").Value = value
        End Set
    End Property

    <IsEditableProperty>
    <Category("Behavior")>
    <HideInEditor>
    Public Property Expression As String
        Get
            Return [Property]("Expression").Value
        End Get
        Set(value As String)
            [Property]("Expression").Value = value
        End Set
    End Property

    Protected Overrides Function CreateElement() As XElement
        Dim e =
<var:DimensionSelector Id=<%= Guid.NewGuid.ToString %>
    xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">
</var:DimensionSelector>
        Return e
    End Function

    ''' <summary>
    ''' Starts from ToXml and strips SelectionData, Value, Expression and Id, so two selectors that
    ''' differ only in their current selection export the same XML.
    ''' </summary>
    Friend Overrides Function ToXmlWithoutValues() As XElement
        Dim result = Me.ToXml
        ' Remove unwanted attributes
        result.Attribute("SelectionData")?.Remove()
        result.Attribute("Value")?.Remove()
        result.Attribute("Expression")?.Remove()
        result.Attribute("Id")?.Remove()
        Return result
    End Function

    ''' <summary>
    ''' Only the Id is stripped here, so the selection data, value and expression stay on the
    ''' exported element.
    ''' </summary>
    Friend Overrides Function ToXmlWithValues() As XElement
        Dim result = Me.ToXml
        ' Remove unwanted attributes
        result.Attribute("Id")?.Remove()
        Return result
    End Function

    ''' <summary>
    ''' Wraps Name in braces, so "Region" gives "{Region}"; a Nothing Name gives "{}" because
    ''' appending a null string adds nothing.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim builder As Text.StringBuilder = New Text.StringBuilder()
        builder.Append("{"c)
        builder.Append(Name)
        builder.Append("}")
        Return builder.ToString()
    End Function

End Class
End Namespace
