Imports System.ComponentModel
Imports System.Globalization
Imports System.Xml.Linq
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik
	<CanBeCreatedByUser(False)>
	<CanBeDeletedByUser(False)>
	Public Class ListVariableTypeSection
		Inherits VariableTypeSection

		Public Sub New(parent As VariableSection, serializedSection As SerializedProfileSection)
			MyBase.New(parent, serializedSection)
		End Sub

		Public Sub New(e As XElement)
			MyBase.New(e)
		End Sub

		Public Sub New()
		End Sub

		''' <summary>
		''' Raw reference text stored for the List property.
		''' </summary>
		Public ReadOnly Property ListRef As String
			Get
				Return [Property]("List").Value
			End Get
		End Property

		<Category("Behavior")>
		<IsProfileSectionReference(GetType(ListSection))>
		Public Property List As ListSection
			Get
				Return TypedProperty(Of ListSection)("List").TypedValue
			End Get
			Set
				TypedProperty(Of ListSection)("List").TypedValue = Value
			End Set
		End Property

		Public ReadOnly Property DisplayColumnRef As String
			Get
				Return [Property]("DisplayColumn").Value
			End Get
		End Property

		<Category("Behavior")>
		Public Property DisplayColumn() As DataColumnSection
			Get
				Return TypedProperty(Of DataColumnSection)("DisplayColumn").TypedValue
			End Get
			Set
				TypedProperty(Of DataColumnSection)("DisplayColumn").TypedValue = Value
				' If a column is chosen before any list, the list is taken from the column's
				' parent ListSection. The column is stored first, so the List change handler sees
				' it and keeps it when its parent is that list.
				If Value IsNot Nothing Then
					If List Is Nothing Then
						List = Value.FindParent(Of ListSection)()
					End If
				End If
			End Set
		End Property

		Public ReadOnly Property OrderByColumnRef As String
			Get
				Return [Property]("OrderByColumn").Value
			End Get
		End Property

		<Category("Behavior")>
		Public Property OrderByColumn() As DataColumnSection
			Get
				Return TypedProperty(Of DataColumnSection)("OrderByColumn").TypedValue
			End Get
			Set
				TypedProperty(Of DataColumnSection)("OrderByColumn").TypedValue = Value
				If Value IsNot Nothing Then
					If List Is Nothing Then
						List = Value.FindParent(Of ListSection)()
					End If
				End If
			End Set
		End Property

		''' <summary>
		''' Only direct children are returned, not filters nested deeper.
		''' </summary>
		Public ReadOnly Property ListFilters As IEnumerable(Of ListFilterSection)
			Get
				Return FindImmediateChildren(Of ListFilterSection)(Nothing)
			End Get
		End Property

		Public ReadOnly Property DistinctColumns As IEnumerable(Of DistinctColumnSection)
			Get
				Return FindImmediateChildren(Of DistinctColumnSection)(Nothing)
			End Get
		End Property

		<IsEditableProperty>
		<Category("Behavior")>
		Public Property EditMode As ListEditMode
			Get
				Return TypedProperty(Of ListEditMode)("EditMode").TypedValue
			End Get
			Set
				TypedProperty(Of ListEditMode)("EditMode").TypedValue = Value
			End Set
		End Property

		<IsEditableProperty>
		<Category("Behavior")>
		Public Property IsAscending As Boolean
			Get
				Return TypedProperty(Of Boolean)("IsAscending").TypedValue
			End Get
			Set
				TypedProperty(Of Boolean)("IsAscending").TypedValue = Value
			End Set
		End Property

		<IsEditableProperty>
		<Category("Behavior")>
		Public Property IsDistinct As Boolean
			Get
				Return TypedProperty(Of Boolean)("IsDistinct").TypedValue
			End Get
			Set
				TypedProperty(Of Boolean)("IsDistinct").TypedValue = Value
			End Set
		End Property

		<IsEditableProperty>
		<Category("Behavior")>
		Public Property SearchFilterMode As SearchFilterMode
			Get
				Return TypedProperty(Of SearchFilterMode)("SearchFilterMode").TypedValue
			End Get
			Set(value As SearchFilterMode)
				TypedProperty(Of SearchFilterMode)("SearchFilterMode").TypedValue = value
			End Set
		End Property

		''' <summary>
		''' Each call builds a new element with a fresh GUID as its Id. Booleans are written with
		''' the invariant culture so the text does not depend on the user's locale. Defaults are
		''' editable, not distinct, ascending and Contains search, with no list or columns chosen.
		''' </summary>
		Protected Overrides Function CreateElement() As XElement
			Return <var:List Id=<%= Guid.NewGuid.ToString %>
					   ListRef=<%= String.Empty %>
					   DisplayColumnRef=<%= String.Empty %>
					   OrderByColumnRef=<%= String.Empty %>
					   EditMode=<%= ListEditMode.Editable.ToString() %>
					   IsDistinct=<%= False.ToString(CultureInfo.InvariantCulture) %>
					   IsAscending=<%= True.ToString(CultureInfo.InvariantCulture) %>
					   SearchFilterMode=<%= SearchFilterMode.Contains %>/>
		End Function

		''' <summary>
		''' Moves ListFilter and DistinctColumn child elements out of the raw element and re-adds
		''' each as a child section. The base conversion runs first.
		''' </summary>
		Protected Overrides Sub ParseLegacyData()
			'Namespaces
			Dim nsVar As XNamespace = "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"

			'Element names
			Dim xListFilter = nsVar + "ListFilter"
			Dim xDistinctColumn = nsVar + "DistinctColumn"

			MyBase.ParseLegacyData()

			'Create a list filter for each legacy definition.
			Dim userDefinedFeature = CreatedByFeature.FindParent(Of UserDefinedFeatureSection)()
			' ToList takes a snapshot so that removing elements does not disturb the enumeration.
			For Each legacy As XElement In Element.Elements(xListFilter).ToList()
				legacy.Remove()
				' The element is removed before the empty check, so empty legacy definitions are
				' dropped rather than kept.
				If ListFilterSection.IsEmptyDefinition(legacy) Then Continue For
				Dim listFilter = AddChild(Of ListFilterSection)(Function() userDefinedFeature, Nothing, legacy)
			Next

			'Create a distinct column for each legacy definition.
			For Each legacy As XElement In Element.Elements(xDistinctColumn).ToList()
				legacy.Remove()
				If DistinctColumnSection.IsEmptyDefinition(legacy) Then Continue For
				Dim distinctColumn = AddChild(Of DistinctColumnSection)(Function() userDefinedFeature, Nothing, legacy)
			Next
		End Sub

		''' <summary>
		''' For DisplayColumn and OrderByColumn, the choices are narrowed to the columns of the
		''' selected list. With no list selected, the base values are returned unchanged.
		''' </summary>
		Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
			Dim values As IEnumerable(Of Object) = MyBase.GetPotentialValuesFor(prop)
			Select Case prop.PropertyInfo.Name
				Case "DisplayColumn", "OrderByColumn"                                                  'Returns only data columns referenced from the list section.
					Dim parentList As ListSection = List
					If parentList IsNot Nothing Then									            'Confirm a reference to the list section is available.
						Return parentList.FindChildren(Of DataColumnSection)(Nothing)		        'Return references to the list's data column sections.
					End If
			End Select
			Return values
		End Function

		''' <summary>
		''' Local adjustments run before the base handler.
		''' </summary>
		Friend Overrides Sub OnPropertyChanged(prop As ProfileSectionProperty)
			Select Case prop.PropertyInfo.Name
				Case "DisplayColumn", "OrderByColumn"
					Dim dataColumn = DirectCast(prop, TypedProfileSectionProperty(Of DataColumnSection)).TypedValue
					If dataColumn IsNot Nothing Then                                            'If the value was set (not cleared),
						If List Is Nothing Then List = dataColumn.FindParent(Of ListSection)()  'Confirm a reference to the list is available
					End If
				Case "List"                                         'Changing the reference to the list affects data column selections.
					' A column chosen from a different list would no longer match, so it is
					' cleared. A cleared list clears both columns. In either case the candidate
					' lists are rebuilt for the new list.
					Dim newList = DirectCast(prop, TypedProfileSectionProperty(Of ListSection)).TypedValue
					If newList Is Nothing Then
						DisplayColumn = Nothing
						OrderByColumn = Nothing
					Else
						If (DisplayColumn IsNot Nothing) AndAlso (DisplayColumn.Parent IsNot newList) Then DisplayColumn = Nothing
						If (OrderByColumn IsNot Nothing) AndAlso (OrderByColumn.Parent IsNot newList) Then OrderByColumn = Nothing
					End If
					UpdatePotentialValues("DisplayColumn")
					UpdatePotentialValues("OrderByColumn")
			End Select
			MyBase.OnPropertyChanged(prop)
		End Sub
	End Class

	''' <summary>
	''' Pairs a data column of the list with a variable.
	''' </summary>
	Public Class ListFilterSection
		Inherits UserDefinedProfileSection

		Public Sub New(parent As VariableSection, serializedSection As SerializedProfileSection)
			MyBase.New(parent, serializedSection)
		End Sub

		Public Sub New(e As XElement)
			MyBase.New(e)
		End Sub

		Public Sub New()
		End Sub

		''' <summary>
		''' A definition counts as empty only when both references are missing or empty. A
		''' definition with just one of them is still migrated.
		''' </summary>
		Friend Shared Function IsEmptyDefinition(e As XElement) As Boolean
			Return (String.IsNullOrEmpty(e.@ColumnRef) And String.IsNullOrEmpty(e.@VariableRef))
		End Function

		Protected Overrides Function CreateElement() As XElement
			Return <var:ListFilter Id=<%= Guid.NewGuid.ToString %>/>
		End Function

		Public ReadOnly Property ColumnRef() As String
			Get
				Return [Property]("Column").Value
			End Get
		End Property

		<Category("Behavior")>
		Public Property Column() As DataColumnSection
			Get
				Return TypedProperty(Of DataColumnSection)("Column").TypedValue
			End Get
			Set(value As DataColumnSection)
				TypedProperty(Of DataColumnSection)("Column").TypedValue = value
			End Set
		End Property

		Public ReadOnly Property VariableRef() As String
			Get
				Return [Property]("Variable").Value
			End Get
		End Property

		<Category("Behavior")>
		Public Property Variable() As VariableSection
			Get
				Return TypedProperty(Of VariableSection)("Variable").TypedValue
			End Get
			Set(value As VariableSection)
				TypedProperty(Of VariableSection)("Variable").TypedValue = value
			End Set
		End Property

		''' <summary>
		''' Both references are required here. A migrated filter with only one reference therefore
		''' exists but is not fully defined.
		''' </summary>
		Public ReadOnly Property IsFullyDefined As Boolean
			Get
				Return ((Not String.IsNullOrEmpty(ColumnRef)) And (Not String.IsNullOrEmpty(VariableRef)))
			End Get
		End Property

		''' <summary>
		''' Candidates come from the list selected on the enclosing list-variable type, not from
		''' this filter itself.
		''' </summary>
		Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
			Dim values As IEnumerable(Of Object) = MyBase.GetPotentialValuesFor(prop)
			Select Case prop.PropertyInfo.Name
				Case "Column"                                                                           'Returns only data columns referenced from the list section.
					'Example: A list filter compares a data column value to a variable.
					'         The list section has references to multiple data column sections.
					'         In this case, the list filter should only show the data columns of the list section.
					Dim listVariableType = FindParent(Of ListVariableTypeSection)()                     'Get the list section starting with the list filter's parent list-variable type.
					If listVariableType IsNot Nothing Then                                              'Confirm a reference to the list-variable type is available.
						Dim parentList = listVariableType.List                                              'Get a list section.
						If parentList IsNot Nothing Then                                                    'Confirm a reference to the list section is available.
							Return parentList.FindChildren(Of DataColumnSection)(Nothing)                       'Return references to the list's data column sections.
						End If
					End If
			End Select
			Return values
		End Function

		''' <summary>
		''' Choosing a column when the enclosing list variable has no list sets that list from the
		''' column's parent. An existing list is never replaced.
		''' </summary>
		Friend Overrides Sub OnPropertyChanged(prop As ProfileSectionProperty)
			Select Case prop.PropertyInfo.Name
				Case "Column"
					Dim dataColumn = DirectCast(prop, TypedProfileSectionProperty(Of DataColumnSection)).TypedValue
					If dataColumn IsNot Nothing Then                                                'If the value was set (not cleared),
						Dim listVariableType = FindParent(Of ListVariableTypeSection)()             '...get a reference to the list section. This is set through the list filter's parent.
						If listVariableType IsNot Nothing Then                                      'Confirm a reference to the list-variable type is available.
							Dim parentList = listVariableType.List
							If parentList Is Nothing Then listVariableType.List = dataColumn.FindParent(Of ListSection)()
						End If
					End If
			End Select
			MyBase.OnPropertyChanged(prop)
		End Sub
	End Class

	''' <summary>
	''' Names a column of the list whose values should be distinct.
	''' </summary>
	Public Class DistinctColumnSection
		Inherits UserDefinedProfileSection

		Public Sub New(parent As VariableSection, serializedSection As SerializedProfileSection)
			MyBase.New(parent, serializedSection)
		End Sub

		Public Sub New(e As XElement)
			MyBase.New(e)
		End Sub

		Public Sub New()
		End Sub

		''' <summary>
		''' A missing ColumnRef attribute reads as Nothing and so counts as empty.
		''' </summary>
		Friend Shared Function IsEmptyDefinition(e As XElement) As Boolean
			Return (String.IsNullOrEmpty(e.@ColumnRef))
		End Function

		Public ReadOnly Property ColumnRef() As String
			Get
				Return [Property]("Column").Value
			End Get
		End Property

		<Category("Behavior")>
		Public Property Column() As DataColumnSection
			Get
				Return TypedProperty(Of DataColumnSection)("Column").TypedValue
			End Get
			Set(value As DataColumnSection)
				TypedProperty(Of DataColumnSection)("Column").TypedValue = value
				If value IsNot Nothing Then							'When being set, use the data column's parent list to set the list reference if it is not already set.
					Dim listVariableType = FindParent(Of ListVariableTypeSection)()
					If listVariableType IsNot Nothing AndAlso listVariableType.List Is Nothing Then
						listVariableType.List = value.FindParent(Of ListSection)()
					End If
				End If
			End Set
		End Property

		Protected Overrides Function CreateElement() As XElement
			Return <var:DistinctColumn Id=<%= Guid.NewGuid.ToString %>/>
		End Function

		Public ReadOnly Property IsFullyDefined As Boolean
			Get
				Return Not String.IsNullOrEmpty(ColumnRef)
			End Get
		End Property

		''' <summary>
		''' Candidates come from the list selected on the enclosing list-variable type.
		''' </summary>
		Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
			Dim values As IEnumerable(Of Object) = MyBase.GetPotentialValuesFor(prop)
			Select Case prop.PropertyInfo.Name
				Case "Column"                                                                           'Returns only data columns referenced from the list section.
					Dim listVariableType = FindParent(Of ListVariableTypeSection)()                     'Get the list section starting with the distinct column's parent list-variable type.
					If listVariableType IsNot Nothing Then                                              'Confirm a reference to the list-variable type is available.
						Dim parentList = listVariableType.List                                              'Get a list section.
						If parentList IsNot Nothing Then                                                    'Confirm a reference to the list section is available.
							Return parentList.FindChildren(Of DataColumnSection)(Nothing)                       'Return references to the list's data column sections.
						End If
					End If
			End Select
			Return values
		End Function

		''' <summary>
		''' Repeats the list inference done in the Column setter. When the list is already set, this
		''' does nothing.
		''' </summary>
		Friend Overrides Sub OnPropertyChanged(prop As ProfileSectionProperty)
			Select Case prop.PropertyInfo.Name
				Case "Column"
					Dim dataColumn = DirectCast(prop, TypedProfileSectionProperty(Of DataColumnSection)).TypedValue
					If dataColumn IsNot Nothing Then                                                'If the value was set (not cleared),
						Dim listVariableType = FindParent(Of ListVariableTypeSection)()             '...get a reference to the list section. This is set through the distinct column's parent.
						If listVariableType IsNot Nothing Then                                      'Confirm a reference to the list-variable type is available.
							Dim parentList = listVariableType.List
							If parentList Is Nothing Then listVariableType.List = dataColumn.FindParent(Of ListSection)()
						End If
					End If
			End Select
			MyBase.OnPropertyChanged(prop)
		End Sub
	End Class
End Namespace
