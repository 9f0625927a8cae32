' Defines a table-view section listing items. Its settings include a name and description, item-id
' and count/quantity variable references, activities for updating and post-processing the table,
' and the source of item values. Flags control hidden items, bill-of-materials sub-item options,
' and default expansion. Every property reads or writes a named property on the section's XML
' element, and the display name is the Name property defined here.
Imports System.IO
Imports System.Xml.Linq
Imports System.ComponentModel

Namespace SolbeLia.ObveVik

Public Class ItemTableSection
    Inherits TableSectionBase

    Public Sub New()
    End Sub

    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New(parent As TableViewsSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    ''' <summary>
    ''' Returning False marks this as a user-defined section rather than a built-in one.
    ''' </summary>
    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Shadows hides the base Name, so code that reaches this object through a base-class reference
    ''' gets the base member, not this stored property.
    ''' </summary>
    <Category("GeneralProperties")>
    <IsEditableProperty>
    Public Shadows Property Name As String
        Get
            Return Me.[Property]("Name").Value
        End Get
        Set(value As String)
            Me.[Property]("Name").Value = value
        End Set
    End Property

    <Category("GeneralProperties")>
    <IsEditableProperty>
    Public Property Description As String
        Get
            Return Me.[Property]("Description").Value
        End Get
        Set(value As String)
            Me.[Property]("Description").Value = value
        End Set
    End Property

    <IsEditableProperty>
    <Category("Behavior")>
    Public Property TopLevelOnly As Boolean
        Get
            Return TypedProperty(Of Boolean)("TopLevelOnly").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("TopLevelOnly").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the count and quantity references below, this property carries neither
    ''' IsProfileSectionReference nor IsEditableProperty.
    ''' </summary>
    <Category("Behavior")>
    Public Property ItemIdVariable As VariableSection
        Get
            Return TypedProperty(Of VariableSection)("ItemIdVariable").TypedValue
        End Get
        Set(value As VariableSection)
            TypedProperty(Of VariableSection)("ItemIdVariable").TypedValue = value
        End Set
    End Property


    ''' <summary>
    ''' The IsActivityReference attribute ties this property to the activity slot named
    ''' "UpdateTable".
    ''' </summary>
    <IsActivityReference("UpdateTable")>
    <Category("Behavior")>
    Public Property UpdateTableActivity As ActivitySection
        Get
            Return TypedProperty(Of ActivitySection)("UpdateTableActivity").TypedValue
        End Get
        Set(value As ActivitySection)
            TypedProperty(Of ActivitySection)("UpdateTableActivity").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' The IsActivityReference attribute ties this property to the activity slot named
    ''' "PostProcessTable".
    ''' </summary>
    <IsActivityReference("PostProcessTable")>
    <Category("Behavior")>
    Public Property PostProcessActivity As ActivitySection
        Get
            Return TypedProperty(Of ActivitySection)("PostProcessActivity").TypedValue
        End Get
        Set(value As ActivitySection)
            TypedProperty(Of ActivitySection)("PostProcessActivity").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Whether to load item values from a file or variable input.
    ''' </summary>
    ''' <returns></returns>
    <Category("Behavior")>
    <IsEditableProperty>
    Public Property VariableValueSource As Activities.Api.VariableValueSource
        Get
            ' The value is read back as the VariableValueSource type rather than as raw text.
            Return TypedProperty(Of Activities.Api.VariableValueSource)("VariableValueSource").TypedValue
        End Get
        Set(value As Activities.Api.VariableValueSource)
            TypedProperty(Of Activities.Api.VariableValueSource)("VariableValueSource").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' The four CountAndQuantity properties hold references to variable sections, not the counts
    ''' themselves.
    ''' </summary>
    <Category("CountAndQuantity")>
    <IsProfileSectionReference>
    Public Property CountVariable As VariableSection
        Get
            Return TypedProperty(Of VariableSection)("CountVariable").TypedValue
        End Get
        Set(value As VariableSection)
            TypedProperty(Of VariableSection)("CountVariable").TypedValue = value
        End Set
    End Property

    <IsProfileSectionReference>
    <Category("CountAndQuantity")>
    Public Property TotalCountVariable As VariableSection
        Get
            Return TypedProperty(Of VariableSection)("TotalCountVariable").TypedValue
        End Get
        Set(value As VariableSection)
            TypedProperty(Of VariableSection)("TotalCountVariable").TypedValue = value
        End Set
    End Property

    <IsProfileSectionReference>
    <Category("CountAndQuantity")>
    Public Property QuantityVariable As VariableSection
        Get
            Return TypedProperty(Of VariableSection)("QuantityVariable").TypedValue
        End Get
        Set(value As VariableSection)
            TypedProperty(Of VariableSection)("QuantityVariable").TypedValue = value
        End Set
    End Property

    <IsProfileSectionReference>
    <Category("CountAndQuantity")>
    Public Property TotalQuantityVariable As VariableSection
        Get
            Return TypedProperty(Of VariableSection)("TotalQuantityVariable").TypedValue
        End Get
        Set(value As VariableSection)
            TypedProperty(Of VariableSection)("TotalQuantityVariable").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' If true the table will include items not visible in the part.
    ''' </summary>
    ''' <returns></returns>
    <IsEditableProperty>
    <Category("Behavior")>
    Public Property IgnoreHideShowRules As Boolean
        Get
            Return TypedProperty(Of Boolean)("IgnoreHideShowRules").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("IgnoreHideShowRules").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' If true the table will include all sub items even if the bill of materials
    ''' configuration options are set to exclude sub items.
    ''' </summary>
    ''' <returns></returns>
    <IsEditableProperty>
    <Category("Behavior")>
    Public Property IgnoreConfigurationBillOfMaterialsOptions As Boolean
        Get
            Return TypedProperty(Of Boolean)("IgnoreConfigurationBillOfMaterialsOptions").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("IgnoreConfigurationBillOfMaterialsOptions").TypedValue = value
        End Set
    End Property

    <Category("Behavior")>
    <IsEditableProperty>
    Public Property ExpandItemsByDefault As Boolean
        Get
            ' The flag is stored as a Boolean through TypedProperty, like the other behaviour
            ' flags.
            Return TypedProperty(Of Boolean)("ExpandItemsByDefault").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("ExpandItemsByDefault").TypedValue = value
        End Set
    End Property

    Public Overrides ReadOnly Property DisplayName As String
        Get
            ' Uses the shadowing Name declared in this class, so the display name follows the
            ' editable stored name.
            Return Name
        End Get
    End Property

    Protected Overrides Sub ParseLegacyData()
        ' Adds no table-specific legacy conversion and only runs the base step.
        MyBase.ParseLegacyData()
    End Sub

End Class
End Namespace
