Imports System.Xml.Linq
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' A variable whose value is the dimension links of a document: its link types are the child
    ''' DimensionLinkTypeSection sections, the raw link data is kept through LinkDataTargetType.
    ''' </summary>
    <CanBeCreatedByUser(False)>
    <CanBeDeletedByUser(False)>
    Public Class DimensionLinkVariableTypeSection
        Inherits VariableTypeSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

        Public ReadOnly Property LinkTypes As IEnumerable(Of DimensionLinkTypeSection)
            Get
                Return FindImmediateChildren(Of DimensionLinkTypeSection)(Nothing)
            End Get
        End Property

        ''' <summary>
        ''' Where the link data is read from and written to.
        ''' </summary>
        Public ReadOnly Property LinkDataTargetType As AttributeVariableTargetSection
            Get
                Return FindImmediateChildren(Of AttributeVariableTargetSection)(Nothing).FirstOrDefault()
            End Get
        End Property

        ''' <summary>
        ''' Also reads and writes the links kept by older versions in the "ParameterLinks" property.
        ''' </summary>
        <IsEditableProperty>
        <PropertyCategory("Behavior")>
        Public Property SupportLegacyData As Boolean
            Get
                Return TypedProperty(Of Boolean)("SupportLegacyData").CachedValue
            End Get
            Set(value As Boolean)
                TypedProperty(Of Boolean)("SupportLegacyData").TypedValue = value
            End Set
        End Property

        <IsEditableProperty>
        <PropertyCategory("Behavior")>
        Public Property LegacyVariableRef As String
            Get
                Return [Property]("LegacyVariableRef").Value
            End Get
            Set(value As String)
                [Property]("LegacyVariableRef").Value = value
            End Set
        End Property

        ''' <summary>
        ''' The Id of the variable that holds the chosen link type.
        ''' </summary>
        <IsEditableProperty>
        <PropertyCategory("Behavior")>
        Public Property LinkTypeVariableRef As String
            Get
                Return [Property]("LinkTypeVariableRef").Value
            End Get
            Set(value As String)
                [Property]("LinkTypeVariableRef").Value = value
            End Set
        End Property

        ''' <summary>
        ''' The Id of the variable whose value limits the link types to one group.
        ''' </summary>
        <IsEditableProperty>
        <PropertyCategory("Behavior")>
        Public Property GroupFilterVariableRef As String
            Get
                Return [Property]("GroupFilterVariableRef").Value
            End Get
            Set(value As String)
                [Property]("GroupFilterVariableRef").Value = value
            End Set
        End Property

        Protected Overrides Function CreateElement() As XElement
            Return <var:DimensionLink Id=<%= Guid.NewGuid().ToString() %> SupportLegacyData="False"/>
        End Function

    End Class

End Namespace
