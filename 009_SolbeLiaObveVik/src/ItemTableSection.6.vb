Imports System.ComponentModel

Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik
''' <summary>
''' A class that represents a table that can be generated from the model
''' </summary>
Public Class ItemTableSection
    Inherits TableSectionBase

    Public Sub New(ByVal parent As TableViewsSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Always False, so an item table is never treated as a built-in section.
    ''' </summary>
    Public Overrides ReadOnly Property IsBuiltinSection() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Adds no legacy conversion of its own; only the base class parsing runs.
    ''' </summary>
    Protected Overrides Sub ParseLegacyData()
        MyBase.ParseLegacyData()
    End Sub

    ''' <summary>
    ''' Sets or gets the name of the Table
    ''' </summary>    
    <IsEditableProperty()> _
    Public Property Name() As String
        Get
            ' Name is kept as a plain string property rather than a typed one, and DisplayName
            ' returns it as well.
            Return Me.Property("Name").Value
        End Get
        Set(ByVal value As String)
            Me.Property("Name").Value = value
        End Set
    End Property

    ''' <summary>
    ''' Sets or gets the description of the Table
    ''' </summary>   
    <IsEditableProperty()> _
    Public Property Description() As String
        Get
            ' Description is stored as a plain string like Name and has no effect on DisplayName.
            Return Me.Property("Description").Value
        End Get
        Set(ByVal value As String)
            Me.Property("Description").Value = value
        End Set
    End Property

    ''' <summary>
    ''' Sets whether to show only top-level items
    ''' </summary>  
    <IsEditableProperty()> _
    <DisplayName("Top-level only")> _
    <Category("Behavior")> _
    Public Property TopLevelOnly() As Boolean
        Get
            ' TopLevelOnly is read through the typed Boolean key "TopLevelOnly"; both accessors
            ' must keep using the same key.
            Return Me.TypedProperty(Of Boolean)("TopLevelOnly").TypedValue
        End Get
        Set(ByVal value As Boolean)
            Me.TypedProperty(Of Boolean)("TopLevelOnly").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Sets the name of the output variable used to track structure IDs
    ''' if a table display row is expanded
    ''' </summary>    
    <DisplayName("Flatten table rows using variable")> _
    <Category("Behavior")> _
    Public Property ItemIdVariable() As VariableSection
        Get
            Return Me.TypedProperty(Of VariableSection)("ItemIdVariable").TypedValue
        End Get
        Set(ByVal value As VariableSection)
            Me.TypedProperty(Of VariableSection)("ItemIdVariable").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Sets or gets the name of the activity to run to populate
    ''' the table
    ''' </summary>
    <IsActivityReference("UpdateTable")> _
    <DisplayName("Update table using activity")> _
    <Category("Behavior")> _
    Public Property UpdateTableActivity() As ActivitySection
        Get
            Return Me.TypedProperty(Of ActivitySection)("UpdateTableActivity").TypedValue
        End Get
        Set(ByVal value As ActivitySection)
            Me.TypedProperty(Of ActivitySection)("UpdateTableActivity").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Sets or gets the name of the post-processing activity
    ''' </summary>    
    <IsActivityReference("PostProcessTable")> _
    <DisplayName("Post-process table items using activity")> _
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
    ''' Sets or gets the value of the source variables used
    ''' to populate the table
    ''' </summary>
    <IsEditableProperty()> _
    <DisplayName("Variable value source")> _
    <Category("Behavior")> _
    Public Property VariableValueSource As VariableValueSource
        Get
            ' Stored as the VariableValueSource enum under the key of the same name.
            Return Me.TypedProperty(Of VariableValueSource)("VariableValueSource").TypedValue
        End Get
        Set(value As VariableValueSource)
            Me.TypedProperty(Of VariableValueSource)("VariableValueSource").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Sets or gets the variable used to track an individual
    ''' item's count
    ''' </summary>    
    '''  <remarks>
    ''' This is typically an integer
    ''' </remarks>
    <IsProfileSectionReference()> _
    <DisplayName("Count variable")> _
    <Category("Count and Quantity")> _
    Public Property CountVariable() As VariableSection
        Get
            Return Me.TypedProperty(Of VariableSection)("CountVariable").TypedValue
        End Get
        Set(ByVal value As VariableSection)
            Me.TypedProperty(Of VariableSection)("CountVariable").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Sets or gets the variable used to track the item's count
    ''' in parent levels
    ''' </summary>    
    '''  <remarks>
    ''' This is typically an integer
    ''' </remarks>
    <DisplayName("Total count variable")> _
    <IsProfileSectionReference()> _
    <Category("Count and Quantity")> _
    Public Property TotalCountVariable() As VariableSection
        Get
            Return Me.TypedProperty(Of VariableSection)("TotalCountVariable").TypedValue
        End Get
        Set(ByVal value As VariableSection)
            Me.TypedProperty(Of VariableSection)("TotalCountVariable").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Sets or gets the variable used to track the item's quantity
    ''' </summary>    
    '''  <remarks>
    ''' This is typically a decimal value
    ''' </remarks>
    <DisplayName("Quantity variable")> _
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
    ''' Sets or gets the variable used to track the total
    ''' parent item's quantity
    ''' </summary>    
    '''  <remarks>
    ''' This is typically a decimal value
    ''' </remarks>
    <IsProfileSectionReference()> _
    <Category("Count and Quantity")> _
    <DisplayName("Total Quantity variable")> _
    Public Property TotalQuantityVariable() As VariableSection
        Get
            Return Me.TypedProperty(Of VariableSection)("TotalQuantityVariable").TypedValue
        End Get
        Set(ByVal value As VariableSection)
            Me.TypedProperty(Of VariableSection)("TotalQuantityVariable").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' IgnoreHideShowRules is a plain Boolean flag stored under its own key; it does not alter the
    ''' other behavior settings.
    ''' </summary>
    <Category("Behavior")> _
    <DisplayName("Ignore SolidWorks Hide / Show Rules")> _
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
    ''' Sets whether items should be expanded
    '''  when the table is first shown
    ''' </summary>  
    <DisplayName("Expand items by default")> _
     <IsEditableProperty()> _
     <Category("Behavior")> _
    Public Property ExpandItemsByDefault() As Boolean
        Get
            Return Me.TypedProperty(Of Boolean)("ExpandItemsByDefault").TypedValue
        End Get
        Set(ByVal value As Boolean)
            Me.TypedProperty(Of Boolean)("ExpandItemsByDefault").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' The table appears under its Name; changing Name changes what DisplayName returns.
    ''' </summary>
    Public Overrides ReadOnly Property DisplayName() As String
        Get
            Return Me.Name
        End Get
    End Property

End Class
End Namespace
