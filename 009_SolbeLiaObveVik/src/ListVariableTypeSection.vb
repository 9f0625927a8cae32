' Models a list-type variable that takes its values from a ListSection, with a display column, an
' ordering column, an edit mode, sort direction, distinct and search-filter settings, and child
' filter and distinct-column sections. The list and its columns are kept consistent in both
' directions: choosing a column while no list is set fills the list in from the column's
' ListSection, and changing the list clears columns that no longer belong to it. Column choices
' for this section and for its ListFilterSection and DistinctColumnSection children all come from
' the selected list. ParseLegacyData converts old filter and distinct-column XML into child
' sections.
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik
<CanBeCreatedByUser(False)>
<CanBeDeletedByUser(False)>
Public Class ListVariableTypeSection
    Inherits VariableTypeSection
#Region "Constructors"
    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub
    Public Sub New(e As XElement)
        MyBase.New(e)
    End Sub
    Public Sub New()

    End Sub
#End Region

#Region "Public Properties"
    ''' <summary>
    ''' Returns the raw stored reference text of the List entry without resolving it to a
    ''' ListSection; DisplayColumnRef and OrderByColumnRef follow the same pattern for their
    ''' entries.
    ''' </summary>
    Public ReadOnly Property ListRef As String
        Get
            Return [Property]("List").Value
        End Get
    End Property

    <IsProfileSectionReference(GetType(ListSection))>
    <PropertyCategory("Behavior")>
    Public Property List As ListSection
        Get
            Return TypedProperty(Of ListSection)("List").TypedValue
        End Get
        Set(value As ListSection)
            TypedProperty(Of ListSection)("List").TypedValue = value
        End Set
    End Property

    Public ReadOnly Property DisplayColumnRef As String
        Get
            Return [Property]("DisplayColumn").Value
        End Get
    End Property

    <PropertyCategory("Behavior")>
    Public Property DisplayColumn As DataColumnSection
        Get
            Return TypedProperty(Of DataColumnSection)("DisplayColumn").TypedValue
        End Get
        Set(value As DataColumnSection)
            TypedProperty(Of DataColumnSection)("DisplayColumn").TypedValue = value
            ' Setting a column while no list is chosen adopts the ListSection that FindParent
            ' returns for that column; a list that is already chosen is never replaced here, and a
            ' Nothing column leaves List alone.
            If value IsNot Nothing AndAlso List Is Nothing Then List = value.FindParent(Of ListSection)()
        End Set
    End Property

    Public ReadOnly Property OrderByColumnRef As String
        Get
            Return [Property]("OrderByColumn").Value
        End Get
    End Property

    <PropertyCategory("Behavior")>
    Public Property OrderByColumn As DataColumnSection
        Get
            Return TypedProperty(Of DataColumnSection)("OrderByColumn").TypedValue
        End Get
        Set(value As DataColumnSection)
            TypedProperty(Of DataColumnSection)("OrderByColumn").TypedValue = value
            If value IsNot Nothing AndAlso List Is Nothing Then List = value.FindParent(Of ListSection)()
        End Set
    End Property

    Public ReadOnly Property ListFilters As IEnumerable(Of ListFilterSection)
        Get
            ' Filters are immediate children of this section, which is where ParseLegacyData
            ' places converted ListFilter elements.
            Return FindImmediateChildren(Of ListFilterSection)(Nothing)
        End Get
    End Property

    Public ReadOnly Property DistinctColumns As IEnumerable(Of DistinctColumnSection)
        Get
            ' Distinct columns are likewise immediate children, also created from legacy
            ' DistinctColumn elements by ParseLegacyData.
            Return FindImmediateChildren(Of DistinctColumnSection)(Nothing)
        End Get
    End Property

    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property EditMode As ListEditMode
        Get
            Return TypedProperty(Of ListEditMode)("EditMode").TypedValue
        End Get
        Set(value As ListEditMode)
            TypedProperty(Of ListEditMode)("EditMode").TypedValue = value
        End Set
    End Property
    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property IsAscending As Boolean
        Get
            Return TypedProperty(Of Boolean)("IsAscending").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("IsAscending").TypedValue = value
        End Set
    End Property
    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property IsDistinct As Boolean
        Get
            Return TypedProperty(Of Boolean)("IsDistinct").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("IsDistinct").TypedValue = value
        End Set
    End Property

    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property SearchFilterMode As SearchFilterMode
        Get
            Return TypedProperty(Of SearchFilterMode)("SearchFilterMode").TypedValue
        End Get
        Set(value As SearchFilterMode)
            TypedProperty(Of SearchFilterMode)("SearchFilterMode").TypedValue = value
        End Set
    End Property
#End Region

#Region "Private Methods"
    Protected Overrides Function CreateElement() As XElement
        ' New list variables start with empty List, DisplayColumn and OrderByColumn references,
        ' the Editable edit mode, IsDistinct False, IsAscending True and the Contains search mode.
        ' The booleans are formatted with the invariant culture so the attribute text is the same
        ' under any current culture.
        Dim result As XElement = <var:List Id=<%= Guid.NewGuid().ToString() %> ListRef=<%= String.Empty %> DisplayColumnRef=<%= String.Empty %> OrderByColumnRef=<%= String.Empty %> EditMode=<%= ListEditMode.Editable.ToString() %> IsDistinct=<%= False.ToString(System.Globalization.CultureInfo.InvariantCulture) %> IsAscending=<%= True.ToString(System.Globalization.CultureInfo.InvariantCulture) %> SearchFilterMode=<%= ObveVik.SearchFilterMode.Contains %>/>

        Return result
    End Function
#End Region

#Region "Friend/Protected Methods"
    ''' <summary>
    ''' Runs the base legacy parsing first, then turns ListFilter and DistinctColumn child elements
    ''' of Element into child sections.
    ''' </summary>
    Protected Overrides Sub ParseLegacyData()
        MyBase.ParseLegacyData()

        ' Every converted child gets the UserDefinedFeatureSection found above CreatedByFeature,
        ' looked up once here and returned by the lambda passed to AddChild.
        Dim userDefinedSection As UserDefinedFeatureSection = CreatedByFeature.FindParent(Of UserDefinedFeatureSection)()
        ' ToArray takes a snapshot, so removing elements inside the loop does not disturb the
        ' query being enumerated.
        Dim listFilterElements As XElement() = Element.<var:ListFilter>.ToArray()
        For Each listFilterElement As XElement In listFilterElements
            ' An element with neither a ColumnRef nor a VariableRef is dropped without creating a
            ' section.
            If Not ListFilterSection.IsEmptyDefinition(listFilterElement) Then
                AddChild(Of ListFilterSection)(Function() userDefinedSection, Nothing, listFilterElement)
            End If

            ' Each element is removed from Element whether or not it was converted, so a later
            ' pass over Element finds no legacy filters to add a second time.
            listFilterElement.Remove()
        Next

        Dim distinctColumnElements As XElement() = Element.<var:DistinctColumn>.ToArray()
        For Each columnElement As XElement In distinctColumnElements
            ' For a distinct column, only a missing or empty ColumnRef makes the element empty.
            If Not DistinctColumnSection.IsEmptyDefinition(columnElement) Then
                AddChild(Of DistinctColumnSection)(Function() userDefinedSection, Nothing, columnElement)

            End If
            columnElement.Remove()
        Next
    End Sub

    ''' <summary>
    ''' For DisplayColumn and OrderByColumn the choices are narrowed to the DataColumnSection
    ''' children of the selected list; with no list selected, or for any other property, the base
    ''' class result is returned unchanged.
    ''' </summary>
    Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
        Dim result As IEnumerable(Of Object) = MyBase.GetPotentialValuesFor(prop)
        Select Case prop.PropertyInfo.Name
            Case "DisplayColumn", "OrderByColumn"
                Dim selectedList As ListSection = List
                If selectedList IsNot Nothing Then
                    Return selectedList.FindChildren(Of DataColumnSection)(Nothing)
                End If
        End Select

        Return result
    End Function

    Friend Overrides Sub OnPropertyChanged(prop As ProfileSectionProperty)
        Select Case prop.PropertyInfo.Name
            Case "DisplayColumn", "OrderByColumn"
                'Make sure the list is assigned when column is updated
                Dim column As DataColumnSection = DirectCast(prop, TypedProfileSectionProperty(Of DataColumnSection)).TypedValue
                ' Same rule as the column setters: an empty List is filled from the column's
                ' ListSection, and an existing list is never overwritten.
                If column IsNot Nothing AndAlso List Is Nothing Then
                    List = column.FindParent(Of ListSection)()
                End If
            Case "List"
                Dim selectedList As ListSection = DirectCast(prop, TypedProfileSectionProperty(Of ListSection)).TypedValue
                ' Clearing the list clears both columns, because their choices can only come from
                ' a list.
                If selectedList Is Nothing Then
                    DisplayColumn = Nothing
                    OrderByColumn = Nothing
                Else
                    ' Example: switching from list A to list B while DisplayColumn sits under A
                    ' and OrderByColumn under B clears DisplayColumn and keeps OrderByColumn. Only
                    ' a direct Parent match counts as belonging to the list.
                    If DisplayColumn IsNot Nothing AndAlso DisplayColumn.Parent IsNot selectedList Then DisplayColumn = Nothing
                    If OrderByColumn IsNot Nothing AndAlso OrderByColumn.Parent IsNot selectedList Then OrderByColumn = Nothing
                End If
                ' Refreshes the column choices, which GetPotentialValuesFor derives from the now
                ' current List.
                UpdatePotentialValues("DisplayColumn")
                UpdatePotentialValues("OrderByColumn")
        End Select
        ' Base handling runs only after the list and columns have been made consistent.
        MyBase.OnPropertyChanged(prop)
    End Sub
#End Region
End Class

''' <summary>
''' One filter of a list variable, pairing a column of the list with a variable; it reads its
''' ancestor ListVariableTypeSection's list to offer columns and to infer that list.
''' </summary>
Public Class ListFilterSection
    Inherits UserDefinedProfileSection

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub
    Public Sub New(e As XElement)
        MyBase.New(e)
    End Sub
    Public Sub New()

    End Sub
    Friend Shared Function IsEmptyDefinition(e As XElement) As Boolean
        ' Uses the non-short-circuit And, so both attributes are read; the element is empty only
        ' when ColumnRef and VariableRef are both missing or empty, since an absent attribute
        ' yields Nothing.
        Return String.IsNullOrEmpty(e.@ColumnRef) And String.IsNullOrEmpty(e.@VariableRef)
    End Function
    Protected Overrides Function CreateElement() As XElement
        Dim result As XElement = <var:ListFilter Id=<%= Guid.NewGuid().ToString() %>/>

        Return result
    End Function

    Public ReadOnly Property ColumnRef As String
        Get
            Return [Property]("Column").Value
        End Get
    End Property

    <PropertyCategory("Behavior")>
    Public Property Column As DataColumnSection
        Get
            Return TypedProperty(Of DataColumnSection)("Column").TypedValue
        End Get
        Set(value As DataColumnSection)
            TypedProperty(Of DataColumnSection)("Column").TypedValue = value
        End Set
    End Property

    Public ReadOnly Property VariableRef As String
        Get
            Return [Property]("Variable").Value
        End Get
    End Property

    <PropertyCategory("Behavior")>
    Public Property Variable As VariableSection
        Get
            Return TypedProperty(Of VariableSection)("Variable").TypedValue
        End Get
        Set(value As VariableSection)
            TypedProperty(Of VariableSection)("Variable").TypedValue = value
        End Set
    End Property

    Public ReadOnly Property IsFullyDefined As Boolean
        Get
            ' True only when both references are non-empty, so a filter with just one side set is
            ' neither empty by IsEmptyDefinition nor fully defined.
            Return Not String.IsNullOrEmpty(ColumnRef) And Not String.IsNullOrEmpty(VariableRef)
        End Get
    End Property
#Region "Friend/Protected Methods"
    Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
        Dim result As IEnumerable(Of Object) = MyBase.GetPotentialValuesFor(prop)

        Select Case prop.PropertyInfo.Name
            Case NameOf(Column)
                ' The null-conditional ?. yields Nothing when there is no ListVariableTypeSection
                ' ancestor, which falls through to the base result just like an unset list.
                Dim list As ListSection = FindParent(Of ListVariableTypeSection)()?.List
                If list IsNot Nothing Then
                    Return list.FindChildren(Of DataColumnSection)(Nothing)
                End If
        End Select

        Return result
    End Function

    Friend Overrides Sub OnPropertyChanged(prop As ProfileSectionProperty)
        Select Case prop.PropertyInfo.Name
            Case NameOf(Column)
                'Make sure the list is assigned when the column is updated
                Dim selectedColumn As DataColumnSection = DirectCast(prop, TypedProfileSectionProperty(Of DataColumnSection)).TypedValue
                ' Choosing a column can set the list on the ancestor list variable while that list
                ' is still empty, the same rule the list variable applies to its own columns.
                If selectedColumn IsNot Nothing Then
                    Dim listVariable As ListVariableTypeSection = FindParent(Of ListVariableTypeSection)()
                    If listVariable IsNot Nothing AndAlso listVariable.List Is Nothing Then listVariable.List = selectedColumn.FindParent(Of ListSection)()
                End If
        End Select
        MyBase.OnPropertyChanged(prop)
    End Sub

#End Region
End Class

''' <summary>
''' One column used for distinct selection in a list variable; like ListFilterSection, it takes its
''' column choices from the ancestor ListVariableTypeSection and infers that section's list.
''' </summary>
Public Class DistinctColumnSection
    Inherits UserDefinedProfileSection

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub
    Public Sub New(e As XElement)
        MyBase.New(e)
    End Sub
    Public Sub New()

    End Sub
    Friend Shared Function IsEmptyDefinition(e As XElement) As Boolean
        Return String.IsNullOrEmpty(e.@ColumnRef)
    End Function

    Public ReadOnly Property ColumnRef As String
        Get
            Return [Property]("Column").Value
        End Get
    End Property

    <PropertyCategory("Behavior")>
    Public Property Column As DataColumnSection
        Get
            Return TypedProperty(Of DataColumnSection)("Column").TypedValue
        End Get
        Set(value As DataColumnSection)
            TypedProperty(Of DataColumnSection)("Column").TypedValue = value
            ' A Nothing column leaves the ancestor's list untouched; a non-empty list is never
            ' replaced.
            If value IsNot Nothing Then
                Dim listVariable As ListVariableTypeSection = FindParent(Of ListVariableTypeSection)()
                If listVariable IsNot Nothing AndAlso listVariable.List Is Nothing Then listVariable.List = value.FindParent(Of ListSection)()
            End If
        End Set
    End Property
    Protected Overrides Function CreateElement() As XElement
        Dim result As XElement = <var:DistinctColumn Id=<%= Guid.NewGuid().ToString() %>/>

        Return result
    End Function
    Public ReadOnly Property IsFullyDefined As Boolean
        Get
            ' Matches IsEmptyDefinition: only the column reference matters, so any non-empty
            ' ColumnRef counts as fully defined.
            Return Not String.IsNullOrEmpty(ColumnRef)
        End Get
    End Property
#Region "Friend/Protected Methods"
    Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
        Dim result As IEnumerable(Of Object) = MyBase.GetPotentialValuesFor(prop)

        Select Case prop.PropertyInfo.Name
            Case NameOf(Column)
                ' With no ancestor list variable or no selected list, the base choices are
                ' returned.
                Dim list As ListSection = FindParent(Of ListVariableTypeSection)()?.List
                If list IsNot Nothing Then
                    Return list.FindChildren(Of DataColumnSection)(Nothing)
                End If
        End Select

        Return result
    End Function

    Friend Overrides Sub OnPropertyChanged(prop As ProfileSectionProperty)
        Select Case prop.PropertyInfo.Name
            Case NameOf(Column)
                'Make sure the list is assigned when the column is updated
                Dim selectedColumn As DataColumnSection = DirectCast(prop, TypedProfileSectionProperty(Of DataColumnSection)).TypedValue
                If selectedColumn IsNot Nothing Then
                    Dim listVariable As ListVariableTypeSection = FindParent(Of ListVariableTypeSection)()
                    If listVariable IsNot Nothing AndAlso listVariable.List Is Nothing Then listVariable.List = selectedColumn.FindParent(Of ListSection)()
                End If
        End Select
        MyBase.OnPropertyChanged(prop)
    End Sub

#End Region
End Class

End Namespace
