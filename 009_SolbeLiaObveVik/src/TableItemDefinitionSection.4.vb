Imports System.Linq
Imports System.Xml.Linq
Imports System.ComponentModel
Imports Z.Expressions
Imports <xmlns:cw="http://www.solbelia.example/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' A section that represents a table item definition.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class TableItemDefinitionSection
        Inherits TableItemDefinitionSectionBase

#Region "Constructors"

        ''' <summary>
        ''' Creates a new instance of the class and assigns a parent
        ''' </summary>
        ''' <param name="parent"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal parent As TableViewsSection, ByVal serializedSection As SerializedProfileSection)
            ' The parent must be a TableViewsSection. The serialized section is passed to the base
            ' as given.
            MyBase.New(parent, serializedSection)
        End Sub

        ''' <summary>
        ''' Creates a new instance of the class and assigns a source element
        ''' </summary>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Friend Sub New(ByVal e As XElement)
            ' Used when the section is built from an existing element.
            MyBase.New(e)
        End Sub

        ''' <summary>
        ''' Creates a new instance of the class
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            MyBase.New()
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Always False: every table item definition is user-defined, unlike the built-in
        ''' cw:TableItems container that holds them.
        ''' </summary>
        Public Overrides ReadOnly Property IsBuiltinSection() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Reference to an activity that will create an item for the table cell.
        ''' </summary> 
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Category("Behavior")> _
        <IsActivityReference("CreateItem")> _
        Public Property CreateItemActivity() As ActivitySection
            Get
                ' The stored key "CreateItemActivity" is shared by the getter and setter. Changing
                ' it in only one of them makes them read and write different values.
                Return Me.TypedProperty(Of ActivitySection)("CreateItemActivity").TypedValue
            End Get
            Set(ByVal value As ActivitySection)
                Me.TypedProperty(Of ActivitySection)("CreateItemActivity").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Indicates whether or not to include components
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Category("Behavior")>
        <IsEditableProperty()>
        Public Property IncludeComponents() As Boolean
            Get
                ' Stored as a typed Boolean under the key "IncludeComponents".
                Return Me.TypedProperty(Of Boolean)("IncludeComponents").TypedValue
            End Get
            Set(ByVal value As Boolean)
                Me.TypedProperty(Of Boolean)("IncludeComponents").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Reference to a table item definition that this item will inherit from.
        ''' Intended for local objects to inherit from global table items.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Category("Behavior")> _
        <IsProfileSectionReference()> _
        Public Property InheritFromTableItemDefinition() As TableItemDefinitionSection
            Get
                ' The reference is typed to TableItemDefinitionSection, so a
                ' TableItemReferenceDefinitionSection cannot be chosen as the base definition.
                Return Me.TypedProperty(Of TableItemDefinitionSection)("InheritFromTableItemDefinition").TypedValue
            End Get
            Set(ByVal value As TableItemDefinitionSection)
                Me.TypedProperty(Of TableItemDefinitionSection)("InheritFromTableItemDefinition").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Reference to a variable that holds the background color for this row.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <IsProfileSectionReference()>
        <Category("Behavior")>
        Public Property RowBackgroundVariable() As VariableSection
            Get
                ' Row counterpart of the cell background variable on VariableColumnSection.
                Return Me.TypedProperty(Of VariableSection)("RowBackgroundVariable").TypedValue
            End Get
            Set(ByVal value As VariableSection)
                Me.TypedProperty(Of VariableSection)("RowBackgroundVariable").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets a value indicating that the item and its components
        ''' should be promoted to the level of the table item.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Category("Behavior")>
        Public Property PromoteComponents() As Boolean
            Get
                ' Unlike IncludeComponents, RepresentsItem and TreatAsChildItem, this property
                ' carries no IsEditableProperty attribute.
                Return Me.TypedProperty(Of Boolean)("PromoteComponents").TypedValue
            End Get
            Set(ByVal value As Boolean)
                Me.TypedProperty(Of Boolean)("PromoteComponents").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Gets a value indicating whether or not the table item
        ''' definition represents a table item.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <IsEditableProperty()>
        <Category("Behavior")>
        Public Property RepresentsItem() As Boolean
            Get
                ' Stored as a typed Boolean under the key "RepresentsItem".
                Return Me.TypedProperty(Of Boolean)("RepresentsItem").TypedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("RepresentsItem").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Indicates, when true, that the item represents a child of the item or
        ''' an item reference created by the definition's parent table item definition.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <IsEditableProperty()>
        <Category("Behavior")>
        Public Property TreatAsChildItem() As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("TreatAsChildItem").TypedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("TreatAsChildItem").TypedValue = value
            End Set
        End Property

#End Region

#Region "Methods"

        Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
            ' The Guid is embedded without ToString. The XML literal still writes it in the same
            ' 36-character hyphenated text that the other sections produce with ToString.
            Dim e As XElement = <cw:TableItemDefinition Id=<%= Guid.NewGuid %>/>
            Return e
        End Function

#End Region

    End Class

    ''' <summary>
    ''' A section that represents a table item reference definition.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class TableItemReferenceDefinitionSection
        Inherits TableItemDefinitionSectionBase

#Region "Constructors"

        ''' <summary>
        ''' Creates a new instance of the class and assigns a parent
        ''' </summary>
        ''' <param name="parent"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal parent As TableViewsSection, ByVal serializedSection As SerializedProfileSection)
            ' Takes the same parent type as TableItemDefinitionSection. Both derive from
            ' TableItemDefinitionSectionBase.
            MyBase.New(parent, serializedSection)
        End Sub

        ''' <summary>
        ''' Creates a new instance of the class and assigns a source element
        ''' </summary>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub

        ''' <summary>
        ''' Creates a new instance of the class
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            MyBase.New()
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Reference to an activity that will create an item reference for the table 
        ''' cell.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <IsActivityReference("CreateItemReference")> _
        <Category("Behavior")> _
        Public Property CreateItemReferenceActivity() As ActivitySection
            Get
                ' This class adds only this one property to the shared base. The item-related
                ' flags live on TableItemDefinitionSection alone.
                Return Me.TypedProperty(Of ActivitySection)("CreateItemReferenceActivity").TypedValue
            End Get
            Set(ByVal value As ActivitySection)
                Me.TypedProperty(Of ActivitySection)("CreateItemReferenceActivity").TypedValue = value
            End Set
        End Property

#End Region

#Region "Methods"

        Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
            ' Element name cw:TableItemReferenceDefinition. The container reads legacy children
            ' under the name TableItemReferenceDefinitionSection instead.
            Dim e As XElement = <cw:TableItemReferenceDefinition Id=<%= Guid.NewGuid %>/>
            Return e
        End Function

#End Region

    End Class

    ''' <summary>
    ''' A section that assigns a value to a variable.
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class AssignVariableValueSection
        Inherits UserDefinedProfileSection


#Region "Constructors"

        ''' <summary>
        ''' Creates a new instance of the class and assigns a parent
        ''' </summary>
        ''' <param name="parent"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal parent As TableViewsSection, ByVal serializedSection As SerializedProfileSection)
            ' The parent must be a TableViewsSection.
            MyBase.New(parent, serializedSection)
        End Sub

        ''' <summary>
        ''' Creates a new instance of the class and assigns a source element
        ''' </summary>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub

        ''' <summary>
        ''' Creates a new instance of the class
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            MyBase.New()
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Reference to the variable whose value is assigned by this reference
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <IsProfileSectionReference()>
        <Category("General Properties")>
        Public Property Variable() As VariableSection
            Get
                ' This is the target of the assignment. The other references and Expression
                ' describe where the value comes from.
                Return Me.TypedProperty(Of VariableSection)("Variable").TypedValue
            End Get
            Set(ByVal value As VariableSection)
                Me.TypedProperty(Of VariableSection)("Variable").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Variable providing a source for the value to assign to the referenced variable
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Category("General Properties")>
        <IsProfileSectionReference()>
        Public Property SourceVariable() As VariableSection
            Get
                ' One possible value source, alongside LookupTable with KeyColumn and ValueColumn,
                ' and Expression.
                Return Me.TypedProperty(Of VariableSection)("SourceVariable").TypedValue
            End Get
            Set(ByVal value As VariableSection)
                Me.TypedProperty(Of VariableSection)("SourceVariable").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Lookup table providing the value to assign to the referenced variable
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <IsProfileSectionReference()>
        <Category("General Properties")>
        Public Property LookupTable() As ListSection
            Get
                ' Used together with KeyColumn and ValueColumn.
                Return Me.TypedProperty(Of ListSection)("LookupTable").TypedValue
            End Get
            Set(ByVal value As ListSection)
                Me.TypedProperty(Of ListSection)("LookupTable").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Data column whose value is used to find a matching value in the lookup table
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Category("General Properties")>
        <IsProfileSectionReference()>
        Public Property KeyColumn() As DataColumnSection
            Get
                ' Holds the value that is matched against the lookup table.
                Return Me.TypedProperty(Of DataColumnSection)("KeyColumn").TypedValue
            End Get
            Set(ByVal value As DataColumnSection)
                Me.TypedProperty(Of DataColumnSection)("KeyColumn").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Data column whose value is copied to the referenced variable
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <IsProfileSectionReference()>
        <Category("General Properties")>
        Public Property ValueColumn() As DataColumnSection
            Get
                ' Supplies the value copied to the target variable.
                Return Me.TypedProperty(Of DataColumnSection)("ValueColumn").TypedValue
            End Get
            Set(ByVal value As DataColumnSection)
                Me.TypedProperty(Of DataColumnSection)("ValueColumn").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Expression used to assign a value to the referenced variable
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Category("General Properties")>
        <IsEditableProperty()>
        Public Property Expression() As String
            Get
                ' Of the value sources, only this one is read by Compile.
                Return Me.TypedProperty(Of String)("Expression").TypedValue
            End Get
            Set(ByVal value As String)
                Me.TypedProperty(Of String)("Expression").TypedValue = value
            End Set
        End Property

#End Region

#Region "Methods"

        Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
            ' Each new element gets a fresh GUID as its Id.
            Dim e As XElement = <cw:AssignVariableValue Id=<%= Guid.NewGuid %>/>
            Return e
        End Function


#End Region

        ''' <summary>
        ''' Compiles Expression on the first call and caches the delegate. Later calls return the
        ''' same delegate, so a changed Expression or changed variable types take effect only after
        ''' _cachedDelegate is set back to Nothing.
        ''' </summary>
        Public Function Compile() As Func(Of IDictionary, Object)
            If _cachedDelegate Is Nothing Then
                ' Expression names resolve against the root profile's variable names and their
                ' cached types. The returned delegate takes a dictionary of values keyed by those
                ' same names.
                Dim dataTypes As Dictionary(Of String, Type) = Me.RootSection.Variables.CachedDataTypes
                _cachedDelegate = Eval.Compile(Me.Expression, dataTypes)
            End If
            Return _cachedDelegate
        End Function

    End Class

End Namespace
