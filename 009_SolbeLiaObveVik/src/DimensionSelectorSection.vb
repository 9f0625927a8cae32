' Defines a type part that refers to a variable and holds selection data, a value and an
' expression, all stored as properties of its XML element. Its two exports differ in what they
' strip: the export without values removes SelectionData, Value, Expression and Id and keeps its
' other attributes, while the export with values removes only Id. ToString renders the part as its
' name in braces, which is how the parent type's ToString shows it.
Imports System.Text
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik
Public Class DimensionSelectorSection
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
    <HideInEditor>
    Public Property Name As String
        Get
            Return [Property]("Name").Value
        End Get
        Set(ByVal value As String)
            [Property]("Name").Value = value
        End Set
    End Property


    ''' <summary>
    ''' Property for variable reference.
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property TargetVariableRef As String
        Get
            ' Returns the raw stored value of the TargetVariable property, while TargetVariable
            ' resolves that same entry to a VariableSection.
            Return [Property]("TargetVariable").Value
        End Get
    End Property


    ''' <summary>
    ''' The variable from which the value passed to the feature will originate from
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <PropertyCategory("Behavior")>
    Public Property TargetVariable As VariableSection
        Get
            Return Me.TypedProperty(Of VariableSection)("TargetVariable").TypedValue
        End Get
        Set(ByVal value As VariableSection)
            Me.TypedProperty(Of VariableSection)("TargetVariable").TypedValue = value
        End Set
    End Property

    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    <HideInEditor>
    Public Property SelectionData As String
        Get
            Return [Property]("SelectionData").Value
        End Get
        Set(ByVal value As String)
            [Property]("SelectionData").Value = value
        End Set
    End Property

    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    <HideInEditor>
    Public Property Value As String
        Get
            Return [Property]("Value").Value
        End Get
        Set(ByVal value As String)
            [Property]("Value").Value = value
        End Set
    End Property


    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    <HideInEditor>
    Public Property Expression As String
        Get
            Return [Property]("Expression").Value
        End Get
        Set(ByVal value As String)
            [Property]("Expression").Value = value
        End Set
    End Property

#End Region

#Region "Methods (3)"

    ' Protected Methods (1) 

    Protected Overrides Function CreateElement() As XElement
        ' The GUID Id is set on creation, and both exports of this part remove it again.
        Return <var:DimensionSelector Id=<%= Guid.NewGuid.ToString %>/>
    End Function

    ' Friend Methods (2) 

    Friend Overrides Function ToXmlWithoutValues() As System.Xml.Linq.XElement
        ' Each attribute is removed only if present, so a selector that never set SelectionData,
        ' Value or Expression still exports without error.
        Dim e As XElement = Me.ToXml
        Dim a As XAttribute = e.Attribute("SelectionData")
        If a IsNot Nothing Then a.Remove()
        a = e.Attribute("Value")
        If a IsNot Nothing Then a.Remove()
        a = e.Attribute("Expression")
        If a IsNot Nothing Then a.Remove()
        a = e.Attribute("Id")
        If a IsNot Nothing Then a.Remove()
        Return e
    End Function


    Friend Overrides Function ToXmlWithValues() As System.Xml.Linq.XElement
        ' Only Id is removed, so two selectors with equal settings export identical XML.
        Dim e As XElement = Me.ToXml
        Dim a As XAttribute = e.Attribute("Id")
        If a IsNot Nothing Then a.Remove()
        Return e
    End Function

    ' Public Methods (1) 

    Public Overrides Function ToString() As String
        Dim sb As New StringBuilder()
        ' A Name of "Width" gives "{Width}"; a null Name appends nothing and gives "{}".
        sb.Append("{"c)
        sb.Append(Me.Name)
        sb.Append("}")
        Return sb.ToString
    End Function
#End Region

End Class
End Namespace
