' User-defined table view holding a name and description, with the name doubling as display name.
' It also holds Behavior switches, activity references tagged UpdateTable and PostProcessTable, an
' ItemIdVariable reference, and four variables grouped under CountAndQuantity. Every setting is
' read and written through the section's named XML properties. Section references are resolved by
' TypedProperty as VariableSection or ActivitySection values. Legacy upgrade adds no
' table-specific step and defers entirely to the base class.
Imports System.ComponentModel

Namespace SolbeLia.ObveVik

Public Class ItemTableSection
    Inherits TableSectionBase

    Public Sub New( ByVal parent As TableViewsSection , ByVal serializedSection As SerializedProfileSection )
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
        'for internal use only 
    End Sub

    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Uses Name, so renaming the table also changes how it is displayed.
    ''' </summary>
    Public Overrides ReadOnly Property DisplayName As String
        Get
            Return Name
        End Get
    End Property


    ''' <summary>
    ''' Name and Description are plain string values stored under properties of the same names.
    ''' </summary>
    <Category("GeneralProperties"), IsEditableProperty()>
    Public Property Name As String
        Set(ByVal value As String)
            Me.Property("Name").Value = value
        End Set
        Get
            Return Me.Property("Name").Value
        End Get
    End Property

    <Category("GeneralProperties"), IsEditableProperty()>
    Public Property Description As String
        Set(ByVal value As String)
            Me.Property("Description").Value = value
        End Set
        Get
            Return Me.Property("Description").Value
        End Get
    End Property

    <Category("Behavior"), IsEditableProperty()>
    Public Property TopLevelOnly As Boolean
        Set(ByVal value As Boolean)
            Me.TypedProperty(Of Boolean)("TopLevelOnly").TypedValue = value
        End Set
        Get
            Return Me.TypedProperty(Of Boolean)("TopLevelOnly").TypedValue
        End Get
    End Property

    ''' <summary>
    ''' Carries only a Category attribute, yet its value is stored and resolved as a VariableSection
    ''' through TypedProperty, the same way the marked references below are.
    ''' </summary>
    <Category("Behavior")> _
    Public Property ItemIdVariable As VariableSection
        Set(ByVal value As VariableSection)
            Me.TypedProperty(Of VariableSection)("ItemIdVariable").TypedValue = value
        End Set
        Get
            Return Me.TypedProperty(Of VariableSection)("ItemIdVariable").TypedValue
        End Get
    End Property

    ''' <summary>
    ''' The IsActivityReference tag ties this property to the UpdateTable activity kind;
    ''' PostProcessActivity uses the PostProcessTable kind in the same way.
    ''' </summary>
    <Category("Behavior"), IsActivityReference("UpdateTable")>
    Public Property UpdateTableActivity As ActivitySection
        Set(ByVal value As ActivitySection)
            Me.TypedProperty(Of ActivitySection)("UpdateTableActivity").TypedValue = value
        End Set
        Get
            Return Me.TypedProperty(Of ActivitySection)("UpdateTableActivity").TypedValue
        End Get
    End Property

    <Category("Behavior"), IsActivityReference("PostProcessTable")>
    Public Property PostProcessActivity As ActivitySection
        Set(ByVal value As ActivitySection)
            Me.TypedProperty(Of ActivitySection)("PostProcessActivity").TypedValue = value
        End Set
        Get
            Return Me.TypedProperty(Of ActivitySection)("PostProcessActivity").TypedValue
        End Get
    End Property
    ''' <summary>
    ''' Typed as the Activities.Api VariableValueSource enumeration, so the stored value is read and
    ''' written through TypedProperty as that enum.
    ''' </summary>
    <Category("Behavior"), IsEditableProperty()>
    Public Property VariableValueSource As Activities.Api.VariableValueSource
        Set(ByVal value As Activities.Api.VariableValueSource)
            Me.TypedProperty(Of Activities.Api.VariableValueSource)("VariableValueSource").TypedValue = value
        End Set
        Get
            Return Me.TypedProperty(Of Activities.Api.VariableValueSource)("VariableValueSource").TypedValue
        End Get
    End Property

    ''' <summary>
    ''' CountVariable, TotalCountVariable, QuantityVariable and TotalQuantityVariable are four
    ''' separate references sharing the CountAndQuantity category. Setting one does not touch the
    ''' others.
    ''' </summary>
    <Category("CountAndQuantity"), IsProfileSectionReference()> _
    Public Property CountVariable As VariableSection
        Set(ByVal value As VariableSection)
            Me.TypedProperty(Of VariableSection)("CountVariable").TypedValue = value
        End Set
        Get
            Return Me.TypedProperty(Of VariableSection)("CountVariable").TypedValue
        End Get
    End Property

    <Category("CountAndQuantity"), IsProfileSectionReference()> _
    Public Property TotalCountVariable As VariableSection
        Set(ByVal value As VariableSection)
            Me.TypedProperty(Of VariableSection)("TotalCountVariable").TypedValue = value
        End Set
        Get
            Return Me.TypedProperty(Of VariableSection)("TotalCountVariable").TypedValue
        End Get
    End Property

    <Category("CountAndQuantity"), IsProfileSectionReference()>
    Public Property QuantityVariable As VariableSection
        Set(ByVal value As VariableSection)
            Me.TypedProperty(Of VariableSection)("QuantityVariable").TypedValue = value
        End Set
        Get
            Return Me.TypedProperty(Of VariableSection)("QuantityVariable").TypedValue
        End Get
    End Property

    <Category("CountAndQuantity"), IsProfileSectionReference()>
    Public Property TotalQuantityVariable As VariableSection
        Set(ByVal value As VariableSection)
            Me.TypedProperty(Of VariableSection)("TotalQuantityVariable").TypedValue = value
        End Set
        Get
            Return Me.TypedProperty(Of VariableSection)("TotalQuantityVariable").TypedValue
        End Get
    End Property


    ''' <summary>
    ''' IgnoreHideShowRules, IgnoreConfigurationBillOfMaterialsOptions and ExpandItemsByDefault are
    ''' plain typed Booleans; this class stores them and does not act on them.
    ''' </summary>
    <Category("Behavior"), IsEditableProperty()>
    Public Property IgnoreHideShowRules As Boolean
        Set(ByVal value As Boolean)
            Me.TypedProperty(Of Boolean)("IgnoreHideShowRules").TypedValue = value
        End Set
        Get
            Return Me.TypedProperty(Of Boolean)("IgnoreHideShowRules").TypedValue
        End Get
    End Property

    <Category("Behavior"), IsEditableProperty()>
    Public Property IgnoreConfigurationBillOfMaterialsOptions As Boolean
        Set(ByVal value As Boolean)
            Me.TypedProperty(Of Boolean)("IgnoreConfigurationBillOfMaterialsOptions").TypedValue = value
        End Set
        Get
            Return Me.TypedProperty(Of Boolean)("IgnoreConfigurationBillOfMaterialsOptions").TypedValue
        End Get
    End Property

    <Category("Behavior")>
    <IsEditableProperty()>
    Public Property ExpandItemsByDefault As Boolean
        Set(ByVal value As Boolean)
            Me.TypedProperty(Of Boolean)("ExpandItemsByDefault").TypedValue = value
        End Set
        Get
            Return Me.TypedProperty(Of Boolean)("ExpandItemsByDefault").TypedValue
        End Get
    End Property
    ''' <summary>
    ''' Overrides only to call the base; no conversion specific to item tables happens at this
    ''' level.
    ''' </summary>
    Protected Overrides Sub ParseLegacyData()


        MyBase.ParseLegacyData()


    End Sub

End Class


End Namespace
