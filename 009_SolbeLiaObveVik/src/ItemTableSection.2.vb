' Holds the settings of one user-defined item table and exposes them as typed properties, without
' any fields of its own. Each property reads and writes an entry of the base section, either
' through the untyped indexer for text or through TypedProperty for typed values. Attributes such
' as IsEditableProperty, PropertyCategory, IsProfileSectionReference and IsActivityReference tag
' the properties with a category and a role. The three constructors leave all storage setup to the
' base class. QuantityVariableRef and DisplayName are computed from other properties.
' ParseLegacyData lets the base conversion run first, then turns an old XML attribute into
' PartConfigurationGrouping.
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik

  ''' <summary>
  ''' User-defined item table: name, reading behavior, the activities it triggers, and the variables
  ''' that receive counts and quantities.
  ''' </summary>
  Public Class ItemTableSection
    Inherits TableSectionBase

    ''' <summary>
    ''' Creates the section under a parent profile section from its serialized form. The base
    ''' constructor does all of the storage setup.
    ''' </summary>
    Public Sub New (parent As ProfileSection, serializedSection As SerializedProfileSection)
      MyBase.New (parent, serializedSection)
    End Sub

    ''' <summary>
    ''' Loads the section from an XElement, which ParseLegacyData later reads as Me.Element. Being
    ''' Friend, only code in the same assembly can call it.
    ''' </summary>
    Friend Sub New (e As XElement)
      MyBase.New (e)
    End Sub

    ''' <summary>
    ''' Calls the parameterless base constructor implicitly, so its entries start at whatever
    ''' defaults the base sets up.
    ''' </summary>
    Public Sub New ()
    End Sub


    ''' <summary>
    ''' False marks this as a user-defined section, unlike the built-in TableViews container.
    ''' </summary>
    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
      Get
        Return False
      End Get
    End Property

    <IsEditableProperty>
    <PropertyCategory("GeneralProperties")>
    Public Property Name As String
      Get
        ' Name and Description go through the untyped indexer and its Value rather than
        ' TypedProperty, so they are read and stored as text. DisplayName returns this same value.
        Return Me("Name").Value
      End Get
      Set (value As String)
        Me("Name").Value = value
      End Set
    End Property

    <PropertyCategory("GeneralProperties")>
    <IsEditableProperty>
    Public Property Description As String
      Get
        Return Me("Description").Value
      End Get
      Set (value As String)
        Me("Description").Value = value
      End Set
    End Property

    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property TopLevelOnly As Boolean
      Get
        ' Every property in this class reads and writes through TypedProperty or the indexer,
        ' using a string key equal to its own name. Changing a key changes which stored value the
        ' property maps to.
        Return Me.TypedProperty(Of Boolean)("TopLevelOnly").TypedValue
      End Get
      Set (value As Boolean)
        Me.TypedProperty(Of Boolean)("TopLevelOnly").TypedValue = value
      End Set
    End Property

    <PropertyCategory("Behavior")>
    <IsEditableProperty>
    Public Property ReadMassProperties As Boolean
      Get
        Return Me.TypedProperty(Of Boolean)("ReadMassProperties").TypedValue
      End Get
      Set (value As Boolean)
        Me.TypedProperty(Of Boolean)("ReadMassProperties").TypedValue = value
      End Set
    End Property

    <PropertyCategory("Behavior")>
    <IsEditableProperty>
    Public Property Flatten As Boolean
      Get
        Return Me.TypedProperty(Of Boolean)("Flatten").TypedValue
      End Get
      Set (value As Boolean)
        Me.TypedProperty(Of Boolean)("Flatten").TypedValue = value
      End Set
    End Property
    
    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property SelectFirstRow As Boolean
      Get
        ' Like the other Boolean flags, this only stores the setting. Nothing in this class acts
        ' on it, so any change in table behavior comes from code that reads the property.
        Return Me.TypedProperty(Of Boolean)("SelectFirstRow").TypedValue
      End Get
      Set (value As Boolean)
        Me.TypedProperty(Of Boolean)("SelectFirstRow").TypedValue = value
      End Set
    End Property

    <PropertyCategory("Behavior")>
    <IsEditableProperty>
    Public Property ExpandItemsByDefault As Boolean
      Get
        Return Me.TypedProperty(Of Boolean)("ExpandItemsByDefault").TypedValue
      End Get
      Set (value As Boolean)
        Me.TypedProperty(Of Boolean)("ExpandItemsByDefault").TypedValue = value
      End Set
    End Property

    ''' <summary>
    ''' Unlike the other variable properties, this one has neither IsEditableProperty nor
    ''' IsProfileSectionReference.
    ''' </summary>
    <PropertyCategory("Behavior")>
    Public Property ItemIdVariable As VariableSection
      Get
        ' Stored under the key "ItemIdVariable" like any other VariableSection reference. Because
        ' it lacks IsProfileSectionReference, anything driven by that attribute does not see it.
        Return Me.TypedProperty(Of VariableSection)("ItemIdVariable").TypedValue
      End Get
      Set (value As VariableSection)
        Me.TypedProperty(Of VariableSection)("ItemIdVariable").TypedValue = value
      End Set
    End Property

    ''' <summary>
    ''' The attribute argument "UpdateTable" names the activity role, while "UpdateTableActivity" is
    ''' the storage key. Renaming one does not change the other, and only the key decides which
    ''' stored value is used.
    ''' </summary>
    <IsActivityReference("UpdateTable")>
    <PropertyCategory("Behavior")>
    Public Property UpdateTableActivity As ActivitySection
      Get
        Return Me.TypedProperty(Of ActivitySection)("UpdateTableActivity").TypedValue
      End Get
      Set (value As ActivitySection)
        Me.TypedProperty(Of ActivitySection)("UpdateTableActivity").TypedValue = value
      End Set
    End Property

    ''' <summary>
    ''' Same pattern as UpdateTableActivity: the role "PostProcessTable" in the attribute is
    ''' separate from the storage key "PostProcessActivity".
    ''' </summary>
    <PropertyCategory("Behavior")>
    <IsActivityReference("PostProcessTable")>
    Public Property PostProcessActivity As ActivitySection
      Get
        Return Me.TypedProperty(Of ActivitySection)("PostProcessActivity").TypedValue
      End Get
      Set (value As ActivitySection)
        Me.TypedProperty(Of ActivitySection)("PostProcessActivity").TypedValue = value
      End Set
    End Property
    
    <PropertyCategory("Behavior")>
    <IsEditableProperty>
    Public Property VariableValueSource As VariableValueSource
      Get
        Return Me.TypedProperty(Of VariableValueSource)("VariableValueSource").TypedValue
      End Get
      Set (value As VariableValueSource)
        Me.TypedProperty(Of VariableValueSource)("VariableValueSource").TypedValue = value
      End Set
    End Property

    ''' <summary>
    ''' The four count and quantity properties hold VariableSection references. They may be Nothing
    ''' when unset, a case QuantityVariableRef checks for explicitly.
    ''' </summary>
    <PropertyCategory("CountAndQuantity")>
    <IsProfileSectionReference>
    Public Property CountVariable As VariableSection
      Get
        Return Me.TypedProperty(Of VariableSection)("CountVariable").TypedValue
      End Get
      Set (value As VariableSection)
        Me.TypedProperty(Of VariableSection)("CountVariable").TypedValue = value
      End Set
    End Property

    <PropertyCategory("CountAndQuantity")>
    <IsProfileSectionReference>
    Public Property TotalCountVariable As VariableSection
      Get
        Return Me.TypedProperty(Of VariableSection)("TotalCountVariable").TypedValue
      End Get
      Set (value As VariableSection)
        Me.TypedProperty(Of VariableSection)("TotalCountVariable").TypedValue = value
      End Set
    End Property

    <PropertyCategory("CountAndQuantity")>
    <IsProfileSectionReference>
    Public Property QuantityPerItemVariable As VariableSection
      Get
        ' In QuantityVariableRef this property takes precedence over QuantityVariable whenever
        ' both are set.
        Return Me.TypedProperty(Of VariableSection)("QuantityPerItemVariable").TypedValue
      End Get
      Set (value As VariableSection)
        Me.TypedProperty(Of VariableSection)("QuantityPerItemVariable").TypedValue = value
      End Set
    End Property

    <PropertyCategory("CountAndQuantity")>
    <IsProfileSectionReference>
    Public Property QuantityVariable As VariableSection
      Get
        Return Me.TypedProperty(Of VariableSection)("QuantityVariable").TypedValue
      End Get
      Set (value As VariableSection)
        Me.TypedProperty(Of VariableSection)("QuantityVariable").TypedValue = value
      End Set
    End Property

    ''' <summary>
    ''' Returns the Id of QuantityPerItemVariable when it is set, otherwise QuantityVariable's Id,
    ''' and String.Empty when neither is set.
    ''' </summary>
    Public ReadOnly Property QuantityVariableRef As String
      Get
        ' Each check reads the property again through TypedProperty, so nothing is cached. For
        ' example, with QuantityPerItemVariable Id "A" and QuantityVariable Id "B" the result is
        ' "A". With only QuantityVariable set it is "B", and with neither set it is String.Empty.
        If QuantityPerItemVariable Is Nothing Then
          If QuantityVariable Is Nothing Then
            Return String.Empty
          Else
            Return QuantityVariable.Id
          End If
        Else
          Return QuantityPerItemVariable.Id
        End If
      End Get
    End Property

    <PropertyCategory("CountAndQuantity")>
    <IsProfileSectionReference>
    Public Property TotalQuantityVariable As VariableSection
      Get
        ' QuantityVariableRef never looks at this property. A total quantity variable alone
        ' therefore still gives String.Empty there.
        Return Me.TypedProperty(Of VariableSection)("TotalQuantityVariable").TypedValue
      End Get
      Set (value As VariableSection)
        Me.TypedProperty(Of VariableSection)("TotalQuantityVariable").TypedValue = value
      End Set
    End Property

    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property IgnoreHideShowRules As Boolean
      Get
        Return Me.TypedProperty(Of Boolean)("IgnoreHideShowRules").TypedValue
      End Get
      Set (value As Boolean)
        Me.TypedProperty(Of Boolean)("IgnoreHideShowRules").TypedValue = value
      End Set
    End Property

    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property PartConfigurationGrouping As PartConfigurationGrouping
      Get
        ' The enum comes from the imported Interfaces.Cad namespace. ParseLegacyData also writes
        ' through this setter, so a converted legacy flag ends up in the
        ' "PartConfigurationGrouping" entry.
        Return Me.TypedProperty(Of PartConfigurationGrouping)("PartConfigurationGrouping").TypedValue
      End Get
      Set (value As PartConfigurationGrouping)
        Me.TypedProperty(Of PartConfigurationGrouping)("PartConfigurationGrouping").TypedValue = value
      End Set
    End Property
    
    <PropertyCategory("Behavior")>
    <IsEditableProperty>
    Public Property SupportSheetMetalBodyCutListItems As Boolean
      Get
        Return Me.TypedProperty(Of Boolean)("SupportSheetMetalBodyCutListItems").TypedValue
      End Get
      Set (value As Boolean)
        Me.TypedProperty(Of Boolean)("SupportSheetMetalBodyCutListItems").TypedValue = value
      End Set
    End Property

    <PropertyCategory("Behavior")>
    <IsEditableProperty>
    Public Property ResolveComponents As ResolveComponentType
      Get
        ' The storage key "ResolveComponents" differs from the type name ResolveComponentType.
        ' Only the key string matters for which value is read.
        Return Me.TypedProperty(Of ResolveComponentType)("ResolveComponents").TypedValue
      End Get
      Set (value As ResolveComponentType)
        Me.TypedProperty(Of ResolveComponentType)("ResolveComponents").TypedValue = value
      End Set
    End Property

    ''' <summary>
    ''' Shows the user-entered Name, which may be empty.
    ''' </summary>
    Public Overrides ReadOnly Property DisplayName As String
      Get
        ' Because this returns Name, it goes through the "Name" indexer entry. Changing that key
        ' also changes what is displayed.
        Return Me.Name
      End Get
    End Property

    ''' <summary>
    ''' Older profiles stored a flag in the un-namespaced attribute
    ''' IgnoreConfigurationBillOfMaterialsOptions. The base conversion runs first.
    ''' </summary>
    Protected Overrides Sub ParseLegacyData()
      MyBase.ParseLegacyData
      ' The lookup uses a plain attribute name, so it matches only the un-namespaced form. An
      ' attribute with the same local name in a namespace is not found.
      Dim legacyAttribute = Me.Element.Attribute("IgnoreConfigurationBillOfMaterialsOptions")
      ' When the attribute is absent, PartConfigurationGrouping keeps whatever value is already
      ' stored.
      If legacyAttribute IsNot Nothing Then
        ' Only the exact text "True" maps to Ignore. Any other value, such as "False" or "", maps
        ' to Include.
        If legacyAttribute.Value = "True" Then
          ' The comparison is an ordinary VB string equality, so "true" or " True" do not count as
          ' "True" and fall to Include.
          Me.PartConfigurationGrouping = Interfaces.Cad.PartConfigurationGrouping.Ignore
        Else
          Me.PartConfigurationGrouping = Interfaces.Cad.PartConfigurationGrouping.Include
        End If
        ' The attribute is removed after conversion, so it is not written back and a second pass
        ' does nothing.
        legacyAttribute.Remove
      End If
    End Sub

  End Class

End Namespace
