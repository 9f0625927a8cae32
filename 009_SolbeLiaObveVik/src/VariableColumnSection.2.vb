' Defines three profile section types that are backed by XML elements in the cw namespace: a
' user-defined table column, a user-defined item definition and an item reference definition.
' Every property reads and writes through TypedProperty, keyed by its own name through NameOf, so
' renaming a property also changes the key its value is stored under. Properties marked
' IsProfileSectionReference or IsActivityReference hold other sections rather than plain values.
' Each CreateElement override stamps a new element with a fresh GUID Id, and the column's XElement
' constructor also gives an Id to a loaded element that lacks one.
Imports System.Xml.Linq
Imports System.ComponentModel
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

  ''' <summary>
  ''' User-defined table column. Its values are stored as named profile properties, and Variable and
  ''' CellBackgroundVariable hold references to other sections.
  ''' </summary>
  Public Class VariableColumnSection
    Inherits UserDefinedProfileSection

#Region "Constructors"
    ''' <summary>
    ''' Builds the column from a parent and its serialized form; everything is done by the base
    ''' constructor.
    ''' </summary>
    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub
    Friend Sub New(e As XElement)
      MyBase.New(e)
      ' An element loaded without an Id gets a new GUID, so every column can be referenced. An
      ' existing Id is kept. The passed element itself is modified.
      If e.Attribute("Id") Is Nothing Then
        e.@Id = Guid.NewGuid().ToString()
      End If

    End Sub

    ''' <summary>
    ''' Does no work of its own; the base class's parameterless constructor runs implicitly.
    ''' </summary>
    Public Sub New()
    End Sub

#End Region

#Region "Public Properties"
    <IsProfileSectionReference>
    <System.ComponentModel.Category("GeneralProperties")>
    Public Property Variable() As VariableSection
      Get
        ' TypedProperty looks up the stored property named "Variable" and exposes it as a
        ' VariableSection, so the getter returns the referenced section itself, not a copy of its
        ' settings.
        Return Me.TypedProperty(Of VariableSection)(NameOf(Variable)).TypedValue
      End Get
      Set(value As VariableSection)
        Me.TypedProperty(Of VariableSection)(NameOf(Variable)).TypedValue = value
      End Set
    End Property
    <System.ComponentModel.Category("GeneralProperties")>
    <IsEditableProperty>
    Public Property ItemProperty() As Library.ItemProperty?
      Get
        Return Me.TypedProperty(Of Library.ItemProperty?)(NameOf(ItemProperty)).TypedValue
      End Get
      Set(value As Library.ItemProperty?)
        Me.TypedProperty(Of Library.ItemProperty?)(NameOf(ItemProperty)).TypedValue = value
      End Set
    End Property

    <System.ComponentModel.Category("Behavior")>
    <IsProfileSectionReference>
    Public Property CellBackgroundVariable() As VariableSection
      Get
        ' Uses the same lookup as Variable, under the key "CellBackgroundVariable", so the two
        ' properties can point at different variable sections.
        Return Me.TypedProperty(Of VariableSection)(NameOf(CellBackgroundVariable)).TypedValue
      End Get
      Set(value As VariableSection)
        Me.TypedProperty(Of VariableSection)(NameOf(CellBackgroundVariable)).TypedValue = value
      End Set
    End Property

    <System.ComponentModel.Category("Behavior")>
    <IsEditableProperty>
    Public Property UseParentValueIfEmpty() As Boolean
      Get
        ' Like every property here, the value comes only from the stored property, and this class
        ' sets no default of its own.
        Return Me.TypedProperty(Of Boolean)(NameOf(UseParentValueIfEmpty)).TypedValue
      End Get
      Set(value As Boolean)
        Me.TypedProperty(Of Boolean)(NameOf(UseParentValueIfEmpty)).TypedValue = value
      End Set
    End Property

    <System.ComponentModel.Category("Behavior")>
    <IsEditableProperty>
    Public Property IsReadOnly() As Boolean
      Get
        Return Me.TypedProperty(Of Boolean)(NameOf(IsReadOnly)).TypedValue
      End Get
      Set(value As Boolean)
        Me.TypedProperty(Of Boolean)(NameOf(IsReadOnly)).TypedValue = value
      End Set
    End Property
#End Region

#Region "Protected Overrides"

    Protected Overrides Function CreateElement() As XElement
      ' Each call creates a new element with a new GUID, so two columns created this way never
      ' share an Id. The GUID is turned into text with an explicit ToString().
      Dim result = <cw:VariableColumn Id=<%= Guid.NewGuid().ToString() %>/>
      Return result
    End Function

#End Region

  End Class

  ''' <summary>
  ''' User-defined item definition (IsBuiltinSection is False). Its reference properties point to
  ''' other sections or activities instead of storing values.
  ''' </summary>
  Public Class TableItemDefinitionSection
    Inherits TableItemDefinitionSectionBase

#Region "Constructors"
    ''' <summary>
    ''' Unlike the column, the parent here must be a TableViewsSection rather than any
    ''' ProfileSection.
    ''' </summary>
    Public Sub New(parent As TableViewsSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub
    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    Public Sub New()
    End Sub

#End Region

#Region "Public Overrides"

    Public Overrides ReadOnly Property IsBuiltinSection() As Boolean
      Get
        ' Always False for this type, which marks every instance as user-defined regardless of its
        ' content.
        Return False
      End Get
    End Property

#End Region

#Region "Public Properties"
    <System.ComponentModel.Category("Behavior")>
    <IsEditableProperty>
    Public Property IncludeComponents() As Boolean
      Get
        Return Me.TypedProperty(Of Boolean)(NameOf(IncludeComponents)).TypedValue
      End Get
      Set(ByVal value As Boolean)
        Me.TypedProperty(Of Boolean)(NameOf(IncludeComponents)).TypedValue = value
      End Set
    End Property

    ''' <summary>
    ''' Holds a reference to another TableItemDefinitionSection, not a copy of its settings.
    ''' </summary>
    <IsProfileSectionReference>
    <System.ComponentModel.Category("Behavior")>
    Public Property InheritFromTableItemDefinition As TableItemDefinitionSection
      Get
        ' The stored value is the other definition section itself, so any later change to that
        ' section is seen through this property.
        Return Me.TypedProperty(Of TableItemDefinitionSection)(NameOf(InheritFromTableItemDefinition)).TypedValue
      End Get
      Set(ByVal value As TableItemDefinitionSection)
        Me.TypedProperty(Of TableItemDefinitionSection)(NameOf(InheritFromTableItemDefinition)).TypedValue = value
      End Set
    End Property

    ''' <summary>
    ''' Unlike the Boolean properties around it, this one has no IsEditableProperty attribute.
    ''' </summary>
    <System.ComponentModel.Category("Behavior")>
    Public Property PromoteComponents As Boolean
      Get
        Return Me.TypedProperty(Of Boolean)(NameOf(PromoteComponents)).TypedValue
      End Get
      Set(ByVal value As Boolean)
        Me.TypedProperty(Of Boolean)(NameOf(PromoteComponents)).TypedValue = value
      End Set
    End Property

    <System.ComponentModel.Category("Behavior")>
    <IsEditableProperty>
    Public Property RepresentsItem As Boolean
      Get
        Return Me.TypedProperty(Of Boolean)(NameOf(RepresentsItem)).TypedValue
      End Get
      Set(ByVal value As Boolean)
        Me.TypedProperty(Of Boolean)(NameOf(RepresentsItem)).TypedValue = value
      End Set
    End Property


    <System.ComponentModel.Category("Behavior")>
    <IsEditableProperty>
    Public Property TreatAsChildItem As Boolean
      Get
        Return Me.TypedProperty(Of Boolean)(NameOf(TreatAsChildItem)).TypedValue
      End Get
      Set(ByVal value As Boolean)
        Me.TypedProperty(Of Boolean)(NameOf(TreatAsChildItem)).TypedValue = value
      End Set
    End Property


    <System.ComponentModel.Category("Behavior")>
    <IsEditableProperty>
    Public Property RequiresDirectParentItem As Boolean
      Get
        Return Me.TypedProperty(Of Boolean)(NameOf(RequiresDirectParentItem)).TypedValue
      End Get
      Set(ByVal value As Boolean)
        Me.TypedProperty(Of Boolean)(NameOf(RequiresDirectParentItem)).TypedValue = value
      End Set
    End Property

    <IsProfileSectionReference>
    <System.ComponentModel.Category("Behavior")>
    Public Property RowBackgroundVariable As VariableSection
      Get
        ' Applies to the whole row, where CellBackgroundVariable on a column applies to single
        ' cells; both hold a VariableSection reference.
        Return Me.TypedProperty(Of VariableSection)(NameOf(RowBackgroundVariable)).TypedValue
      End Get
      Set(ByVal value As VariableSection)
        Me.TypedProperty(Of VariableSection)(NameOf(RowBackgroundVariable)).TypedValue = value
      End Set
    End Property

    ''' <summary>
    ''' The attribute argument "CreateItem" is what separates this activity reference from the
    ''' "CreateItemReference" one on TableItemReferenceDefinitionSection.
    ''' </summary>
    <IsActivityReference("CreateItem")>
    <System.ComponentModel.Category("Behavior")>
    Public Property CreateItemActivity As ActivitySection
      Get
        Return Me.TypedProperty(Of ActivitySection)(NameOf(CreateItemActivity)).TypedValue
      End Get
      Set(ByVal value As ActivitySection)
        Me.TypedProperty(Of ActivitySection)(NameOf(CreateItemActivity)).TypedValue = value
      End Set
    End Property
#End Region


#Region "Protected Overrides"

    Protected Overrides Function CreateElement() As XElement
      ' The Guid is converted when the attribute is built, giving the same hyphenated text as the
      ' explicit ToString() used by other sections.
      Dim result = <cw:TableItemDefinition Id=<%= Guid.NewGuid() %>/>
      Return result
    End Function

#End Region


  End Class

  ''' <summary>
  ''' Does not override IsBuiltinSection, so the inherited value applies.
  ''' </summary>
  Public Class TableItemReferenceDefinitionSection
    Inherits TableItemDefinitionSectionBase

#Region "Constructors"
    ''' <summary>
    ''' Takes the same TableViewsSection parent as TableItemDefinitionSection, since both derive
    ''' from TableItemDefinitionSectionBase.
    ''' </summary>
    Public Sub New(parent As TableViewsSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub
    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    Public Sub New()
    End Sub

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' The Category attribute files this property under "Deprecated" in components that group
    ''' properties by category, such as a property grid; it is still read and written like the other
    ''' properties.
    ''' </summary>
    <System.ComponentModel.Category("Deprecated")>
    <IsActivityReference("CreateItemReference")>
    Public Property CreateItemReferenceActivity As ActivitySection
      Get
        Return Me.TypedProperty(Of ActivitySection)(NameOf(CreateItemReferenceActivity)).TypedValue
      End Get
      Set(ByVal value As ActivitySection)
        Me.TypedProperty(Of ActivitySection)(NameOf(CreateItemReferenceActivity)).TypedValue = value
      End Set
    End Property

#End Region


#Region "Protected Overrides"

    Protected Overrides Function CreateElement() As XElement
      ' Like TableItemDefinitionSection, this puts the Guid straight into the attribute without
      ' calling ToString(), and every call produces a new Id.
      Dim result = <cw:TableItemReferenceDefinition Id=<%= Guid.NewGuid() %>/>
      Return result
    End Function

#End Region


  End Class


End Namespace
