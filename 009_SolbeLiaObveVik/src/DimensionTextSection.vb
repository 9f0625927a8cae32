Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik
''' <summary>
''' A literal text part; ToString returns its raw Value.
''' </summary>
Public Class DimensionTextSection
    Inherits DimensionTypePartSection

#Region "Constructor"
    ''' <summary>
    ''' Creates a section and assigns the parent an Xml Serialized Item
    ''' </summary>
    ''' <param name="parent"></param>
    ''' <param name="serializedSection"></param>
    ''' <remarks></remarks>
    Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    ''' <summary>
    ''' Creates a section without an Xml Serialized Item.
    ''' </summary>
    Public Sub New()
        'Default constructor for deserialization or general creation
    End Sub

#End Region

#Region "Properties"

    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property Value As String
        Get
            Return [Property]("Value").Value
        End Get
        Set(ByVal value As String)
            [Property]("Value").Value = value
        End Set
    End Property

#End Region

#Region "Methods (5)"

    ''' <summary>
    ''' Remove additional properties
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Overrides Function ToXmlWithoutValues() As XElement
        Dim e As XElement = Me.ToXml
        Dim a As XAttribute = e.Attribute("Id")
        If a IsNot Nothing Then a.Remove()
        Return e
    End Function
    ''' <summary>
    ''' Text has no values to hide, so both exports are the same: the element without its Id.
    ''' </summary>
    Friend Overrides Function ToXmlWithValues() As XElement
        Return ToXmlWithoutValues()
    End Function

    Public Overrides Function ToString() As String
        Return Me.Value
    End Function

    Protected Overrides Function CreateElement() As XElement
        Return <var:DimensionText Id=<%= Guid.NewGuid.ToString %>/>
    End Function

    Protected Overrides Sub ParseLegacyData()
        ' Legacy files kept the text as element content. It moves to the Value attribute and the
        ' content is cleared, e.g. <DimensionText>mm</DimensionText> gains Value="mm". Empty
        ' content leaves the element unchanged.
        Dim legacyValue As String = Element.Value
        If Not String.IsNullOrEmpty(legacyValue) Then
            Element.@Value = legacyValue
            Element.Value = String.Empty
        End If
        MyBase.ParseLegacyData()
    End Sub

#End Region

End Class
End Namespace
