' Defines a user-configurable item table section. It holds a name and description, Boolean and
' enum settings named for how items are gathered from the model, and references to the variables
' that receive counts and quantities. Two activity references attach to table updating and
' post-processing. QuantityVariableRef chooses between the per-item and grouped quantity
' variables. ParseLegacyData converts an older boolean attribute into the
' PartConfigurationGrouping setting. All settings are stored as named properties of the underlying
' element.
Imports System.Collections.Generic
Imports System.Xml.Linq
Imports System.Linq
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik
    Public Class ItemTableSection
        Inherits TableSectionBase

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub
        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub
        Public Sub New()
            MyBase.New()
        End Sub
        ''' <summary>
        ''' Always False for this type, unlike TableViewsSection, which derives from
        ''' BuiltinProfileSection.
        ''' </summary>
        Public Overrides ReadOnly Property IsBuiltinSection() As Boolean
            Get
                Return False
            End Get
        End Property
#Region "General Properties"
        ''' <summary>
        ''' Shadows rather than overrides the base member, so code holding a base-typed reference
        ''' reaches the base Name, not this property.
        ''' </summary>
        <IsEditableProperty()>
        <PropertyCategory("GeneralProperties")>
        Public Shadows Property Name() As String
            Get
                Return MyBase.Property("Name").Value
            End Get
            Set(ByVal value As String)
                MyBase.Property("Name").Value = value
            End Set
        End Property
        <IsEditableProperty()>
        <PropertyCategory("GeneralProperties")>
        Public Overloads Property Description() As String
            Get
                ' Stored as raw text through the untyped accessor, like Name.
                Return MyBase.Property("Description").Value
            End Get
            Set(ByVal value As String)
                MyBase.Property("Description").Value = value
            End Set
        End Property
#End Region
#Region "Behavior Properties"
        <IsEditableProperty()>
        <PropertyCategory("Behavior")>
        Public Property TopLevelOnly() As Boolean
            Get
                ' Each flag in this region is read and written through TypedProperty with a key
                ' equal to the property name, so renaming a key changes which stored value is
                ' used.
                Return Me.TypedProperty(Of Boolean)("TopLevelOnly").TypedValue
            End Get
            Set(ByVal value As Boolean)
                Me.TypedProperty(Of Boolean)("TopLevelOnly").TypedValue = value
            End Set
        End Property
        <IsEditableProperty()>
        <PropertyCategory("Behavior")>
        Public Property ReadMassProperties() As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("ReadMassProperties").TypedValue
            End Get
            Set(ByVal value As Boolean)
                Me.TypedProperty(Of Boolean)("ReadMassProperties").TypedValue = value
            End Set
        End Property
        <IsEditableProperty()>
        <PropertyCategory("Behavior")>
        Public Property Flatten() As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("Flatten").TypedValue
            End Get
            Set(ByVal value As Boolean)
                Me.TypedProperty(Of Boolean)("Flatten").TypedValue = value
            End Set
        End Property
        <IsEditableProperty()>
        <PropertyCategory("Behavior")>
        Public Property SelectFirstRow() As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("SelectFirstRow").TypedValue
            End Get
            Set(ByVal value As Boolean)
                Me.TypedProperty(Of Boolean)("SelectFirstRow").TypedValue = value
            End Set
        End Property
        <IsEditableProperty()>
        <PropertyCategory("Behavior")>
        Public Property ExpandItemsByDefault() As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("ExpandItemsByDefault").TypedValue
            End Get
            Set(ByVal value As Boolean)
                Me.TypedProperty(Of Boolean)("ExpandItemsByDefault").TypedValue = value
            End Set
        End Property
        ''' <summary>
        ''' Unlike the other variable references in this class, this property carries neither
        ''' IsProfileSectionReference nor IsEditableProperty.
        ''' </summary>
        <PropertyCategory("Behavior")>
        Public Property ItemIdVariable() As VariableSection
            Get
                Return Me.TypedProperty(Of VariableSection)("ItemIdVariable").TypedValue
            End Get
            Set(ByVal value As VariableSection)
                Me.TypedProperty(Of VariableSection)("ItemIdVariable").TypedValue = value
            End Set
        End Property
        ''' <summary>
        ''' Stored under the key UpdateTableActivity, while the attribute carries the separate name
        ''' UpdateTable.
        ''' </summary>
        <IsActivityReference("UpdateTable")>
        <PropertyCategory("Behavior")>
        Public Overloads Property UpdateTableActivity() As ActivitySection
            Get
                Return Me.TypedProperty(Of ActivitySection)("UpdateTableActivity").TypedValue
            End Get
            Set(ByVal value As ActivitySection)
                Me.TypedProperty(Of ActivitySection)("UpdateTableActivity").TypedValue = value
            End Set
        End Property
        ''' <summary>
        ''' Stored under the key PostProcessActivity, while the attribute carries PostProcessTable.
        ''' </summary>
        <IsActivityReference("PostProcessTable")>
        <PropertyCategory("Behavior")>
        Public Overloads Property PostProcessActivity() As ActivitySection
            Get
                Return Me.TypedProperty(Of ActivitySection)("PostProcessActivity").TypedValue
            End Get
            Set(ByVal value As ActivitySection)
                Me.TypedProperty(Of ActivitySection)("PostProcessActivity").TypedValue = value
            End Set
        End Property
        <IsEditableProperty()>
        <PropertyCategory("Behavior")>
        Public Property VariableValueSource() As VariableValueSource
            Get
                Return Me.TypedProperty(Of VariableValueSource)("VariableValueSource").TypedValue
            End Get
            Set(value As VariableValueSource)
                Me.TypedProperty(Of VariableValueSource)("VariableValueSource").TypedValue = value
            End Set
        End Property
#End Region
#Region "Count and Quantity"
        ''' <summary>
        ''' Like the other references in this region, the stored value is resolved to a
        ''' VariableSection by TypedProperty on each read.
        ''' </summary>
        <IsProfileSectionReference()>
        <PropertyCategory("CountAndQuantity")>
        Public Property CountVariable As VariableSection
            Get
                Return Me.TypedProperty(Of VariableSection)("CountVariable").TypedValue
            End Get
            Set(value As VariableSection)
                Me.TypedProperty(Of VariableSection)("CountVariable").TypedValue = value
            End Set
        End Property
        ''' <summary>
        ''' The variable that is incremented with the total number of occurances of the item in the model, also taking into account sub-levels.
        ''' </summary>
        ''' 
        ''' <value>
        ''' A <see cref="VariableSection"/> object.
        ''' </value>
        ''' 
        ''' <category>CountAndQuantity</category>
        ''' <version>5.3.76.5144</version>
        ''' 
        <IsProfileSectionReference()>
        <PropertyCategory("CountAndQuantity")>
        Public Property TotalCountVariable As VariableSection
            Get
                Return Me.TypedProperty(Of VariableSection)("TotalCountVariable").TypedValue
            End Get
            Set(value As VariableSection)
                Me.TypedProperty(Of VariableSection)("TotalCountVariable").TypedValue = value
            End Set
        End Property
        ''' <summary>
        ''' The variable that stores the unit quantity of the item.
        ''' </summary>
        ''' 
        ''' <value>
        ''' A <see cref="VariableSection"/> object.
        ''' </value>
        ''' 
        ''' <remarks>
        ''' The Unit quantity variable stores the number of occurances of the item for each parent item in the Item Tree. 
        ''' Examples include the number of pallets or bundles that contain an item, without considering the actual number of items.
        ''' 
        ''' Note: For top level items, each item will have a single unit.
        ''' </remarks>
        ''' 
        ''' <category>CountAndQuantity</category>
        ''' <version>5.3.76.5144</version>
        ''' 
        <IsProfileSectionReference()>
        <PropertyCategory("CountAndQuantity")>
        Public Property QuantityPerItemVariable As VariableSection
            Get
                Return Me.TypedProperty(Of VariableSection)("QuantityPerItemVariable").TypedValue
            End Get
            Set(value As VariableSection)
                Me.TypedProperty(Of VariableSection)("QuantityPerItemVariable").TypedValue = value
            End Set
        End Property
        ''' <summary>
        ''' The variable that stores the quantity per grouped item of the item.
        ''' </summary>
        ''' 
        ''' <value>
        ''' A <see cref="VariableSection"/> object.
        ''' </value>
        <IsProfileSectionReference()>
        <PropertyCategory("CountAndQuantity")>
        Public Property QuantityVariable As VariableSection
            Get
                Return Me.TypedProperty(Of VariableSection)("QuantityVariable").TypedValue
            End Get
            Set(value As VariableSection)
                Me.TypedProperty(Of VariableSection)("QuantityVariable").TypedValue = value
            End Set
        End Property
        ''' <summary>
        ''' Picks the Id of the quantity variable. QuantityPerItemVariable wins when set, then
        ''' QuantityVariable, and otherwise the result is an empty string. With only
        ''' QuantityVariable set, the result is its Id; with both set, the per-item Id is returned
        ''' and QuantityVariable is ignored.
        ''' </summary>
        Public ReadOnly Property QuantityVariableRef As String
            Get
                Return If(Me.QuantityPerItemVariable Is Nothing,
               If(Me.QuantityVariable Is Nothing, String.Empty, Me.QuantityVariable.Id),
               Me.QuantityPerItemVariable.Id)
            End Get
        End Property

        ''' <summary>
        ''' The variable that stores the total number of items based on their grouped quantity selection (Summary settings).
        ''' </summary>
        ''' 
        ''' <value>
        ''' A <see cref="VariableSection"/> object.
        ''' </value>
        ''' 
        ''' <remarks>
        ''' Unlike the quantity variable, this variable functions like the count or total count variables.
        ''' </remarks>
        ''' 
        ''' <category>CountAndQuantity</category>
        ''' <version>5.3.76.5144</version>
        ''' 
        <IsProfileSectionReference()>
        <PropertyCategory("CountAndQuantity")>
        Public Property TotalQuantityVariable As VariableSection
            Get
                Return Me.TypedProperty(Of VariableSection)("TotalQuantityVariable").TypedValue
            End Get
            Set(value As VariableSection)
                Me.TypedProperty(Of VariableSection)("TotalQuantityVariable").TypedValue = value
            End Set
        End Property
#End Region
        <IsEditableProperty()>
        <PropertyCategory("Behavior")>
        Public Overloads Property IgnoreHideShowRules() As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("IgnoreHideShowRules").TypedValue
            End Get
            Set(ByVal value As Boolean)
                Me.TypedProperty(Of Boolean)("IgnoreHideShowRules").TypedValue = value
            End Set
        End Property
        ''' <summary>
        ''' Also assigned by ParseLegacyData when an older element still carries the legacy grouping
        ''' attribute.
        ''' </summary>
        <IsEditableProperty()>
        <PropertyCategory("Behavior")>
        Public Overloads Property PartConfigurationGrouping() As PartConfigurationGrouping
            Get
                Return Me.TypedProperty(Of PartConfigurationGrouping)("PartConfigurationGrouping").TypedValue
            End Get
            Set(value As PartConfigurationGrouping)
                Me.TypedProperty(Of PartConfigurationGrouping)("PartConfigurationGrouping").TypedValue = value
            End Set
        End Property
        <IsEditableProperty()>
        <PropertyCategory("Behavior")>
        Public Property SupportSheetMetalBodyCutListItems() As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("SupportSheetMetalBodyCutListItems").TypedValue
            End Get
            Set(ByVal value As Boolean)
                Me.TypedProperty(Of Boolean)("SupportSheetMetalBodyCutListItems").TypedValue = value
            End Set
        End Property
        <IsEditableProperty()>
        <PropertyCategory("Behavior")>
        Public Overloads Property ResolveComponents() As SolbeLia.Interfaces.Cad.ResolveComponentType
            Get
                Return Me.TypedProperty(Of SolbeLia.Interfaces.Cad.ResolveComponentType)("ResolveComponents").TypedValue
            End Get
            Set(value As SolbeLia.Interfaces.Cad.ResolveComponentType)
                Me.TypedProperty(Of SolbeLia.Interfaces.Cad.ResolveComponentType)("ResolveComponents").TypedValue = value
            End Set
        End Property
        ''' <summary>
        ''' The display name is the Name property, so renaming the table renames it wherever
        ''' DisplayName is shown.
        ''' </summary>
        Public Overrides ReadOnly Property DisplayName() As String
            Get
                Return Me.Name
            End Get
        End Property
        ''' <summary>
        ''' Runs the base conversion first, then converts the legacy attribute
        ''' IgnoreConfigurationBillOfMaterialsOptions. The text "True" maps to GroupByDocumentName,
        ''' and any other value maps to GroupByConfigurationName. When the attribute is absent,
        ''' PartConfigurationGrouping is left as stored.
        ''' </summary>
        Protected Overrides Sub ParseLegacyData()
            MyBase.ParseLegacyData()
            Dim a = Me.Element.Attribute("IgnoreConfigurationBillOfMaterialsOptions")
            If Not a Is Nothing Then
                If (a.Value = "True") Then
                    Me.PartConfigurationGrouping = Interfaces.Cad.PartConfigurationGrouping.GroupByDocumentName
                Else
                    Me.PartConfigurationGrouping = Interfaces.Cad.PartConfigurationGrouping.GroupByConfigurationName
                End If
                ' Removing the attribute after conversion means a later call finds nothing to
                ' convert, so the converted value is not overwritten again.
                a.Remove()
            End If
        End Sub
    End Class
End Namespace
