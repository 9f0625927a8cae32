' Models a literal text part of a dimension link, holding its text in a Value attribute. It also
' migrates an older form in which the text was the element's content.
Imports System.ComponentModel

Namespace SolbeLia.ObveVik
Public Class DimensionTextSection
    Inherits DimensionTypePartSection

    ''' <summary>
    ''' Creates an new instance of a <see cref="DimensionTextSection" />
    ''' </summary>
    Public Sub New(ByVal parent As VariableSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
    End Sub

    <Category("Behavior")>
    <IsEditableProperty>
    Public Property Value As String
        Get
            Return [Property]("Value").Value
        End Get
        Set(v As String)
            [Property]("Value").Value = v
        End Set
    End Property

    Friend Overrides Function ToXmlWithoutValues() As XElement
        Dim result = ToXml()
        ' Remove unwanted attributes
        result.Attribute("Id")?.Remove()
        Return result
    End Function

    ''' <summary>
    ''' A text part has no separate selection state, so both export forms are identical: the ToXml
    ''' copy minus its Id.
    ''' </summary>
    Friend Overrides Function ToXmlWithValues() As XElement
        Return ToXmlWithoutValues()
    End Function

    ''' <summary>
    ''' The raw Value is the display text with no wrapping, unlike a selector's braces.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Value
    End Function

    Protected Overrides Function CreateElement() As XElement
        Dim e =
<var:DimensionText Id=<%= Guid.NewGuid.ToString %>
    xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">
</var:DimensionText>
        Return e
    End Function

    ''' <summary>
    ''' An old element such as &lt;DimensionText&gt;mm&lt;/DimensionText&gt; becomes one with
    ''' Value="mm" and empty content, while an element without content keeps its Value as is. The
    ''' base class's legacy step runs afterwards in both cases.
    ''' </summary>
    Protected Overrides Sub ParseLegacyData()
        Dim oldValue As String
        ' Old style dimension text on
        oldValue = Me.Element.Value
        If Not String.IsNullOrEmpty(oldValue) Then
            ' Migrate to new version
            Me.Element.@Value = oldValue
            Me.Element.Value = String.Empty
        End If

        MyBase.ParseLegacyData()
    End Sub
End Class
End Namespace
