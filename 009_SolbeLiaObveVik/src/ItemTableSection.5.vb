Imports System.Linq
Imports System.Xml.Linq
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Represents a profile section for a table view.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ItemTableSection
        Inherits TableSectionBase

#Region "Constructors"

        ''' <summary>
        ''' Creates a new instance of the class and assigns a parent
        ''' </summary>
        ''' <param name="parent"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal parent As TableViewsSection, ByVal serializedSection As SerializedProfileSection)
            ' The parent must be a TableViewsSection. The cw:TableViews container converts legacy
            ' TableView elements into this type.
            MyBase.New(parent, serializedSection)
        End Sub


        ''' <summary>
        ''' Creates a new instance of the class and assigns a root element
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
        ''' Always False: table views are user-defined, unlike the built-in TableViews container.
        ''' </summary>
        Public Overrides ReadOnly Property IsBuiltinSection() As Boolean
            Get
                Return False
            End Get
        End Property

#Region "General"

        ''' <summary>
        ''' Gets or sets the table name
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Category("GeneralProperties")> _
        <IsEditableProperty()> _
        Public Property Name() As String
            Get
                ' Stored as an untyped string under the key "Name". DisplayName returns this
                ' value.
                Return Me.[Property]("Name").Value
            End Get
            Set(ByVal value As String)
                Me.[Property]("Name").Value = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets an optional text value containing additional information
        ''' about the table.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Category("GeneralProperties")> _
        <IsEditableProperty()> _
        Public Property Description() As String
            Get
                ' Free text with no effect on the other settings in this class.
                Return Me.[Property]("Description").Value
            End Get
            Set(ByVal value As String)
                Me.[Property]("Description").Value = value
            End Set
        End Property

#End Region

#Region "Behavior"

        ''' <summary>
        ''' Indicates whether or not to restrict the table to top-level items only
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <IsEditableProperty()>
        <Category("Behavior")>
        Public Property TopLevelOnly() As Boolean
            Get
                ' Each typed property reads and writes one stored key. Getter and setter must pass
                ' the same string, and the string, not the property name, identifies the value.
                Return Me.TypedProperty(Of Boolean)("TopLevelOnly").TypedValue
            End Get
            Set(ByVal value As Boolean)
                Me.TypedProperty(Of Boolean)("TopLevelOnly").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Variable that holds the id of the top-level item to start adding 
        ''' item children to the table.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Category("Behavior")>
        Public Property ItemIdVariable() As VariableSection
            Get
                ' This reference carries only a Category attribute. The count and quantity
                ' variables below also carry IsProfileSectionReference.
                Return Me.TypedProperty(Of VariableSection)("ItemIdVariable").TypedValue
            End Get
            Set(ByVal value As VariableSection)
                Me.TypedProperty(Of VariableSection)("ItemIdVariable").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Reference to the activity used to update the contents of this table.
        ''' </summary>
        ''' <remarks></remarks>
        <IsActivityReference("UpdateTable")> _
        <Category("Behavior")> _
        Public Property UpdateTableActivity() As ActivitySection
            Get
                ' Paired with PostProcessActivity. Each uses a different key in its
                ' IsActivityReference attribute: "UpdateTable" here and "PostProcessTable" there.
                Return Me.TypedProperty(Of ActivitySection)("UpdateTableActivity").TypedValue
            End Get
            Set(ByVal value As ActivitySection)
                Me.TypedProperty(Of ActivitySection)("UpdateTableActivity").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Reference to the activity used to make additional change to the contents of 
        ''' this table after other updates have been performed.
        ''' </summary>
        ''' <remarks></remarks>
        <IsActivityReference("PostProcessTable")> _
        <Category("Behavior")> _
        Public Property PostProcessActivity() As ActivitySection
            Get
                Return Me.TypedProperty(Of ActivitySection)("PostProcessActivity").TypedValue
            End Get
            Set(ByVal value As ActivitySection)
                Me.TypedProperty(Of ActivitySection)("PostProcessActivity").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Indicates where variable values should be read from or written to by default 
        ''' when the table section has focus.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks>This setting allows table columns to be tied to a specific scope
        ''' to avoid the possibility of showing a mix of values on a per-item basis
        ''' when performing fixups or updates on the parent item and its components.
        ''' </remarks>
        <IsEditableProperty()>
        <Category("Behavior")>
        Public Property VariableValueSource() As VariableValueSource
            Get
                ' Stored as a typed VariableValueSource enumeration value under the key
                ' "VariableValueSource".
                Return Me.TypedProperty(Of VariableValueSource)("VariableValueSource").TypedValue
            End Get
            Set(ByVal value As VariableValueSource)
                Me.TypedProperty(Of VariableValueSource)("VariableValueSource").TypedValue = value
            End Set
        End Property

#End Region

#Region "Count and Quantity"

        ''' <summary>
        ''' Counter variable that incrementally counts the instances of the current item.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <IsProfileSectionReference()>
        <Category("Count and Quantity")> _
        Public Property CountVariable() As VariableSection
            Get
                ' The four counter references below are independent keys. Any of them may be left
                ' unset without affecting the others.
                Return Me.TypedProperty(Of VariableSection)("CountVariable").TypedValue
            End Get
            Set(ByVal value As VariableSection)
                Me.TypedProperty(Of VariableSection)("CountVariable").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Counter variable that holds total instance count for the current item.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Category("Count and Quantity")> _
        <IsProfileSectionReference()> _
        Public Property TotalCountVariable() As VariableSection
            Get
                Return Me.TypedProperty(Of VariableSection)("TotalCountVariable").TypedValue
            End Get
            Set(ByVal value As VariableSection)
                Me.TypedProperty(Of VariableSection)("TotalCountVariable").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Counter variable that holds quantity for the current item.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Category("Count and Quantity")> _
        <IsProfileSectionReference()> _
        Public Property QuantityVariable() As VariableSection
            Get
                Return Me.TypedProperty(Of VariableSection)("QuantityVariable").TypedValue
            End Get
            Set(ByVal value As VariableSection)
                Me.TypedProperty(Of VariableSection)("QuantityVariable").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Counter variable that holds the total quantity for the current item.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Category("Count and Quantity")> _
        <IsProfileSectionReference()> _
        Public Property TotalQuantityVariable() As VariableSection
            Get
                Return Me.TypedProperty(Of VariableSection)("TotalQuantityVariable").TypedValue
            End Get
            Set(ByVal value As VariableSection)
                Me.TypedProperty(Of VariableSection)("TotalQuantityVariable").TypedValue = value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Indicates whether or not to ignore item hide show settings when reading or
        ''' updating table items.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks>This setting only applies to tables that include reference items.
        ''' </remarks>
        <Category("Behavior")> _
        <IsEditableProperty()> _
        Public Property IgnoreHideShowRules() As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("IgnoreHideShowRules").TypedValue
            End Get
            Set(ByVal value As Boolean)
                Me.TypedProperty(Of Boolean)("IgnoreHideShowRules").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Indicates whether or not to ignore item configuration bill of materials 
        ''' options or reading or updating table items.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks>This setting only applies to tables that include reference items.
        ''' </remarks>
        <Category("Behavior")> _
        <IsEditableProperty()> _
        <DisplayName("Ignore configuration bill of materials options")> _
        Public Property IgnoreConfigurationBillOfMaterialsOptions() As Boolean
            Get
                ' DisplayName overrides the generated label for this long property name.
                Return Me.TypedProperty(Of Boolean)("IgnoreConfigurationBillOfMaterialsOptions").TypedValue
            End Get
            Set(ByVal value As Boolean)
                Me.TypedProperty(Of Boolean)("IgnoreConfigurationBillOfMaterialsOptions").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Indicates whether or not items with components should be expanded by default
        ''' when the table is first shown.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <IsEditableProperty()>
        <Category("Behavior")>
        Public Property ExpandItemsByDefault() As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("ExpandItemsByDefault").TypedValue
            End Get
            Set(ByVal value As Boolean)
                Me.TypedProperty(Of Boolean)("ExpandItemsByDefault").TypedValue = value
            End Set
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' Returns a value indicating the display name for the section.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property DisplayName() As String
            Get
                ' Table views are listed by their Name rather than by a fixed label.
                Return Name
            End Get
        End Property

        ''' <summary>
        ''' Adds no conversion of its own and only defers to the base.
        ''' </summary>
        Protected Overrides Sub ParseLegacyData()
            MyBase.ParseLegacyData()
        End Sub

#End Region

    End Class

End Namespace
