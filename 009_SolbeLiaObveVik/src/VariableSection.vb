' Represents one variable in a profile tree. Its name, key, description, flags and data type are
' stored as element properties, and child sections hold its type, targets, validations and default
' value. Targets are split into a primary target (the first one), secondary targets and legacy
' data. The Resolve methods follow referenced-variable targets into the referenced variable's own
' targets. ParseLegacyData turns the older XML layout into child sections, then numbers their
' creating features so the type comes first, then the targets, then everything else.
' CreateAccessor turns a selection's stored string into a value typed by DataType.
Imports System.Globalization
Imports System.Windows.Media
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik
''' <summary>
''' ResolveUsedInClassifications compares a classification group's VariableGroup with this section's
''' Parent, so it depends on the variable sitting directly under its group section.
''' </summary>
<ParentSectionType(GetType(VariableGroupSection))> Public Class VariableSection
	Inherits UserDefinedProfileSection
	Implements IVariableDefinition

#Region "Constructors"

	''' <inheritdoc />
	Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
		MyBase.New(parent, serializedSection)
	End Sub

	''' <inheritdoc />
	Friend Sub New(e As XElement)
		MyBase.New(e)
	End Sub

	''' <summary>
	''' Constructor used by the activity templates.  Do not delete!
	''' </summary>
	Sub New()
		' this is for the activity templates.  do not delete!
	End Sub

#End Region


#Region "Properties - General"

	Public Overrides ReadOnly Property DisplayName As String
		Get
			Return Name
		End Get
	End Property

	Public ReadOnly Property IsUnused As Boolean
		Get


			' Flattens the variables of every ClassificationVariableSectionBase under Root and
			' compares each one by reference. Any classification listing this variable makes it
			' used, and a tree with no classifications reports it as unused.
			For Each variableItem In Root.FindChildren(Of ClassificationVariableSectionBase).SelectMany(Function(c) c.GetVariables())
				If variableItem Is Me Then
					Return False
				End If
			Next

			Return True
		End Get
	End Property

	''' <summary>
	''' Name of the variable, which should be unique for the profile
	''' </summary>
	<IsEditableProperty>
	<PropertyCategory("GeneralProperties")>
	Public Property Name As String
		Get
			Return [Property]("Name").Value
		End Get
		Set(value As String)
			' Writes only when the value differs, so assigning the current name leaves the stored
			' property untouched; the Key setter does the same.
			If value <> Me.[Property]("Name").Value Then
				Me.[Property]("Name").Value = value
			End If
		End Set
	End Property

	''' <summary>
	''' Key of the variable, which is used in variable lookups instead of the name
	''' </summary>
	<IsEditableProperty>
	<PropertyCategory("GeneralProperties")>
	Public Property Key As String
		Get
			Return [Property]("Key").Value
		End Get
		Set(value As String)
			If value <> Me.[Property]("Key").Value Then
				Me.[Property]("Key").Value = value
			End If
		End Set
	End Property

	Public ReadOnly Property UniqueKey As String
		Get
			Dim key As String = Me.Key
			' Falls back to Name when Key is null or empty, so a key always comes from somewhere;
			' for example Name "Width" with Key "" gives "Width".
			If String.IsNullOrEmpty(key) Then
				Return Name
			End If

			Return key
		End Get
	End Property

	Public ReadOnly Property EquationVariableName As String
		Get
			Dim key As String = UniqueKey

			' Strips space, hyphen, dot, comma, asterisk, slash and backslash so the key can serve
			' as an equation identifier; for example "Part No. 1/2" becomes "PartNo12". Other
			' characters, such as parentheses, are kept.
			For Each c In " -.,*/\".ToCharArray()
				key = key.Replace(c, "")
			Next

			Return key
		End Get
	End Property

	''' <summary>
	''' Discription of the variable, mostly used to to display a tool tip for the variable.
	''' </summary>
	<IsEditableProperty(IsMultiline:=True)>
	<PropertyCategory("GeneralProperties")>
	Public Property Description As String
		Get
			Return [Property]("Description").Value
		End Get
		Set(value As String)
			[Property]("Description").Value = value
		End Set
	End Property

	''' <summary>
	''' Indicates whether the variable is a read-only
	''' </summary>
	<IsEditableProperty>
	<PropertyCategory("Behavior")>
	Public Property IsReadOnly As Boolean
		Get
			Return TypedProperty(Of Boolean)("IsReadOnly").TypedValue
		End Get
		Set(value As Boolean)
			TypedProperty(Of Boolean)("IsReadOnly").TypedValue = value
		End Set
	End Property


	''' <summary>
	''' Toggles whether the variable should show the source selector in various input controls
	''' </summary>
	<IsEditableProperty>
	<PropertyCategory("Behavior")>
	Public Property ShowVariableSourceSelector As Boolean
		Get
			Return TypedProperty(Of Boolean)("ShowVariableSourceSelector").TypedValue
		End Get
		Set(value As Boolean)
			TypedProperty(Of Boolean)("ShowVariableSourceSelector").TypedValue = value
		End Set
	End Property

    ''' <summary>
    ''' Toggles whether the variable to exclude it in export dataset
    ''' </summary>
    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property ExcludeInExport As Boolean
        Get
            Return TypedProperty(Of Boolean)("ExcludeInExport").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("ExcludeInExport").TypedValue = value
        End Set
    End Property
    ''' <summary>
    ''' Defines which type of data 
    ''' </summary>
    <IsEditableProperty>
	<PropertyCategory("Behavior")>
	Public Property DataType As VariableDataType
		Get
			Return TypedProperty(Of VariableDataType)("DataType").TypedValue
		End Get
		Set(value As VariableDataType)
			TypedProperty(Of VariableDataType)("DataType").TypedValue = value
		End Set
	End Property

#End Region


#Region "Properties - Associations"


	''' <summary>
	''' Gets or sets the Sub-Part Number of the variable.
	''' </summary>
	''' <remarks>
	''' This property is a helper to access the custom property name ("Sub-Part Number") of the primary target.
	''' </remarks>
	Public Property PrimaryCustomPropertyName As String
		Get
			Dim primaryTarget = Me.PrimaryTarget

			' A custom-property target gives its PropertyName, and a referenced target defers to
			' the referenced variable, recursively. Any other target, no target at all, or a
			' reference with no variable yields an empty string.
			If TypeOf primaryTarget Is CustomPropertyVariableTargetSection Then
				Return DirectCast(primaryTarget, CustomPropertyVariableTargetSection).PropertyName

			ElseIf TypeOf primaryTarget Is ReferencedVariableTargetSection Then
				Dim referencedTarget = DirectCast(primaryTarget, ReferencedVariableTargetSection)
				If referencedTarget.Variable IsNot Nothing Then
					Return referencedTarget.Variable.PrimaryCustomPropertyName
				End If

			End If

			Return String.Empty
		End Get
		Set(value As String)
			Dim primaryTarget = Me.PrimaryTarget

			' Only a custom-property primary target can be written. For a referenced or other
			' target, or when there is no target, the assignment is silently ignored.
			If TypeOf primaryTarget Is CustomPropertyVariableTargetSection Then
				DirectCast(primaryTarget, CustomPropertyVariableTargetSection).PropertyName = value

			End If
		End Set
	End Property


	''' <summary>
	''' Gets all sections where this variable is consumed
	''' </summary>
	Public ReadOnly Property VariableInputSections As IEnumerable(Of VariableInputSection)
		Get
			' Without a root, an empty array is returned instead of querying. Matching compares
			' Variable by reference, not by name or key.
			If RootSection Is Nothing Then
				Return {}
			End If
			Return (From v In RootSection.FindChildren(Of VariableInputSection)() Where v.Variable Is Me Select v)
		End Get
	End Property


	''' <summary>
	'''  Get defined default value
	''' </summary>
	Public ReadOnly Property DefaultValue As VariableDefaultValueSection
		Get
			' Only the first default value section found is used; any further ones are ignored
			' here.
			Return FindChildren(Of VariableDefaultValueSection)().FirstOrDefault()
		End Get
	End Property

	''' <summary>
	'''  Gets the classification variables that refer to this variable
	''' </summary>
	Public ReadOnly Property ClassificationVariables As IEnumerable(Of ClassificationVariableSection)
		Get
			If RootSection Is Nothing Then
				Return {}
			End If
			Return (From v In RootSection.FindChildren(Of ClassificationVariableSection)() Where v.Variable Is Me Select v)
		End Get
	End Property

#End Region

#Region "Properties - Type"

	Public ReadOnly Property VariableTypeSection As VariableTypeSection
		Get
			Return FindImmediateChildren(Of VariableTypeSection).FirstOrDefault()
		End Get
	End Property

	''' <summary>
	''' Gets or sets the property for the variable - e.g. text, selector, number, ...
	''' </summary>
	''' <remarks>
	''' Always returns a non-null value, if it was not set to return a text property.
	''' </remarks>
	Public Property Type As VariableTypeSection
		Get
			' When no type child exists, a new detached TextVariableTypeSection is built on every
			' call. It has no Parent, which is why the setter checks Parent before calling Remove.
			Dim typeSection = FindImmediateChildren(Of VariableTypeSection).FirstOrDefault()
			If typeSection Is Nothing Then
				Return New TextVariableTypeSection
			End If
			Return typeSection
		End Get
		Set(value As VariableTypeSection)
			Dim currentType = Me.Type
			' Compares by reference, so assigning the current type object does nothing.
			If currentType IsNot value Then
				' The owning feature is looked up before the old type is removed, then handed to
				' AddChild as the feature that creates the new type.
				Dim feature = Me.CreatedByFeature.FindParent(Of UserDefinedFeatureSection)()
				If currentType.Parent IsNot Nothing Then
					currentType.Remove()
				End If
				AddChild(value, Function() feature)
			End If
		End Set
	End Property

#End Region

#Region "Properties - Values and Targets"

	Public ReadOnly Property Validations As IEnumerable(Of VariableValidationSection)
		Get
			Return FindChildren(Of VariableValidationSection)()
		End Get
	End Property

	Public ReadOnly Property PrimaryTarget As VariableTargetSection
		Get
			' The primary target is simply the first target child found, so the order of the
			' target children decides which one is primary.
			Return FindChildren(Of VariableTargetSection)().FirstOrDefault()
		End Get
	End Property

	Public ReadOnly Property SecondaryTargets As IEnumerable(Of VariableTargetSection)
		Get
			' PrimaryTarget is re-evaluated for each element. The result excludes the primary
			' target and every legacy-data target.
			Return FindChildren(Of VariableTargetSection)().Where(Function(vt) vt IsNot PrimaryTarget AndAlso Not vt.IsLegacyData)
		End Get
	End Property

	''' <summary>
	''' Gets targets whose values were frozen in a previous version
	''' </summary>
	Public ReadOnly Property LegacyDatas As IEnumerable(Of VariableTargetSection)
		Get
			Return FindChildren(Of VariableTargetSection)().Where(Function(child) child.IsLegacyData)
		End Get
	End Property

	''' <summary>
	''' Gets all targets.  This includes the primary target, secondary target, and legacy data.
	''' </summary>
	Public ReadOnly Property AllTargets As IEnumerable(Of VariableTargetSection)
		Get
			Return FindChildren(Of VariableTargetSection)()
		End Get
	End Property

	''' <summary>
	''' Resolves all targets, and also in the scenario of a referenced variabvle targets a referenced variable, resolves the targets for that variable.
	''' </summary>
	Public Iterator Function ResolveValueSources() As IEnumerable(Of VariableTargetSection)
		' Legacy targets are skipped. A referenced target is replaced by whatever the referenced
		' variable itself resolves to, so chains of references flatten into their final targets,
		' and a reference with no variable contributes nothing.
		For Each variableTargetType In Me.AllTargets
			If variableTargetType.IsLegacyData Then
				Continue For
			End If

			If TypeOf variableTargetType Is ReferencedVariableTargetSection Then
				Dim referencedVariable = DirectCast(variableTargetType, ReferencedVariableTargetSection).Variable
				If referencedVariable IsNot Nothing Then
					For Each child In referencedVariable.ResolveValueSources()
						Yield child
					Next
				End If
			Else
				Yield variableTargetType
			End If
		Next
	End Function

	''' <summary>
	''' Follows only the primary target of each referenced variable until it reaches a
	''' non-referenced target. If the reference has no variable, Nothing is returned. If the
	''' referenced variable has no targets, the recursive call receives Nothing and also returns
	''' Nothing.
	''' </summary>
	Public Function ResolveValueTarget(variableTargetType As VariableTargetSection) As VariableTargetSection
		' for a referenced target, we want to resolve it to the primary target for the referenced
		If TypeOf variableTargetType Is ReferencedVariableTargetSection Then
			Dim referencedVariable = DirectCast(variableTargetType, ReferencedVariableTargetSection).Variable
			If referencedVariable Is Nothing Then
				Return Nothing
			End If
			Return ResolveValueTarget(referencedVariable.PrimaryTarget)
		End If
		Return variableTargetType
	End Function

	''' <summary>
	''' Resolves all targets without a column, and also in the scenario of a referenced variabvle targets a referenced variable, resolves the targets for that variable.
	''' </summary>
	Public Iterator Function ResolveValueTargets() As IEnumerable(Of VariableTargetSection)
		For Each variableTargetType In Me.AllTargets
			' Also skips targets that are bound to a column. A referenced target still expands
			' through ResolveValueSources, which does not filter by column, so column-bound
			' targets of the referenced variable are included.
			If variableTargetType.IsLegacyData OrElse variableTargetType.Column IsNot Nothing Then
				Continue For
			End If

			If TypeOf variableTargetType Is ReferencedVariableTargetSection Then
				Dim referencedVariable = DirectCast(variableTargetType, ReferencedVariableTargetSection).Variable
				If referencedVariable IsNot Nothing Then
					For Each child In referencedVariable.ResolveValueSources()
						Yield child
					Next
				End If
			Else
				Yield variableTargetType
			End If
		Next
	End Function


	''' <summary>
	''' Resolves the legacy data targets, and for a referenced variable the value sources of that variable.
	''' </summary>
	Public Iterator Function ResolveLegacyDatas() As IEnumerable(Of VariableTargetSection)
		For Each variableTargetType In Me.AllTargets
			' Keeps only legacy targets. A legacy referenced target, however, expands into the
			' referenced variable's non-legacy value sources.
			If Not variableTargetType.IsLegacyData Then
				Continue For
			End If

			If TypeOf variableTargetType Is ReferencedVariableTargetSection Then
				Dim referencedVariable = DirectCast(variableTargetType, ReferencedVariableTargetSection).Variable
				If referencedVariable IsNot Nothing Then
					For Each child In referencedVariable.ResolveValueSources()
						Yield child
					Next
				End If
			Else
				Yield variableTargetType
			End If
		Next
	End Function

	Public Overrides Function GetReferences() As System.Collections.Generic.List(Of ProfileSectionReference)
		' Adds, in order, one reference for each validation, the type's own references (the
		' default text type when none is set) and one reference for each target.
		Dim result = MyBase.GetReferences

		For Each validation In Me.Validations
			result.AddRange(ProfileSectionReference.Create(Me, validation))
		Next

		result.AddRange(Me.Type.GetReferences())

		For Each variableTarget In Me.AllTargets
			result.AddRange(ProfileSectionReference.Create(Me, variableTarget))
		Next

		Return result
	End Function

	Public Function ResolveUsedInClassifications() As IEnumerable(Of ClassificationSectionBase)
		If RootSection Is Nothing Then
			Return {}
		End If
		' A classification uses the variable either directly, through a
		' ClassificationVariableSection, or indirectly, through a
		' ClassificationVariableGroupSection that points at this variable's parent group.
		Dim classificationVariableResult As IEnumerable(Of ClassificationSectionBase) =
			From cv In RootSection.FindChildren(Of ClassificationVariableSection)()
			Where cv.Variable Is Me
			Select cv.FindParent(Of ClassificationSectionBase)()

		Dim classificationVariableGroupResult As IEnumerable(Of ClassificationSectionBase) =
			From cg In RootSection.FindChildren(Of ClassificationVariableGroupSection)()
			Where cg.VariableGroup Is Parent
			Select cg.FindParent(Of ClassificationSectionBase)()

		' Union merges both lists without duplicates, so a classification reached both ways
		' appears only once.
		Return classificationVariableResult.Union(classificationVariableGroupResult).Distinct()
	End Function

#End Region


	Protected Overrides Function CreateElement() As XElement

		' Every new element gets a fresh GUID Id in the VariableDefinition namespace.
		Dim e As XElement = <var:VariableDefinition Id=<%= System.Guid.NewGuid.ToString() %> xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"/>

		Return e
	End Function

#Region "LegacyData"

	Public Overrides Function ToString() As String
		Return $"Variable {Name}"
	End Function


	''' <remarks>
	''' <code>
	'''          <Variables>
	'''            <Variable Name="NameofDrawingAnnotationIsBasedOn">
	'''              <Classifications>
	'''                <Classification>DrawingAnnotation_BomReference</Classification>
	'''              </Classifications>
	'''              <Options>
	'''                <ReadOnly>True</ReadOnly>
	'''              </Options>
	'''              <VariableType>
	'''                <Text />
	'''              </VariableType>
	'''              <Assignments>
	'''                <Assignment Irrelevant="True">
	'''                  <Condition />
	'''                  <LiteralValue />
	'''                  <AttributeLink ObjectType="BomComponent">
	'''                    <Key>_XrefDrawingReference</Key>
	'''                  </AttributeLink>
	'''                </Assignment>
	'''              </Assignments>
	'''            </Variable>
	'''          </Variables>
	''' </code>
	''' </remarks>
	Protected Overrides Sub ParseLegacyData()
		MyBase.ParseLegacyData()


		' Legacy wrappers such as PrimaryTarget hold the real target as their first child element.
		' That child is detached, given a new Id and the wrapper's ColumnRef when it is non-empty,
		' then mapped by local name to a target section. An empty wrapper, or any unrecognised
		' name, gives Nothing.
		Dim parseTarget = Function(e As XElement) As VariableTargetSection
							  Select Case e.Name.LocalName
								  Case "PrimaryTarget", "SecondaryTarget", "LegacyData", "VariableTarget"
									  Dim columnRef = e.Attribute("ColumnRef")
									  Dim childElement = e.Elements().FirstOrDefault()
									  If childElement Is Nothing Then
										  Return Nothing
									  End If
									  ' The child is detached from its wrapper before the new Id
									  ' and the moved ColumnRef are added, and it is the child,
									  ' not the wrapper, that backs the new section.
									  childElement.Remove()
									  childElement.Add(New XAttribute("Id", System.Guid.NewGuid.ToString()))
									  If columnRef IsNot Nothing AndAlso Not String.IsNullOrEmpty(columnRef.Value) Then
										  columnRef.Remove()
										  childElement.Add(columnRef)
									  End If

									  Dim i As VariableTargetSection = Nothing
									  Select Case childElement.Name.LocalName
										  Case "TemporaryVariable"
											  i = New TemporaryVariableTargetSection(childElement)
										  Case "EpdmVariable"
											  i = New EpdmVariableTargetSection(childElement)
										  Case "ReferencedVariable"
											  i = New ReferencedVariableTargetSection(childElement)
										  Case "Attribute"
											  i = New AttributeVariableTargetSection(childElement)
										  Case "Setting"
											  i = New SettingVariableTargetSection(childElement)
										  Case "CustomProperty"
											  i = New CustomPropertyVariableTargetSection(childElement)
										  Case "SummaryInfo"
											  i = New SummaryInfoVariableTargetSection(childElement)
										  Case "SolidWorksMaterialData"
											  i = New SolidWorksMaterialDataVariableTargetSection(childElement)
										  Case "ActivityVariable"
											  i = New ActivityVariableTargetSection(childElement)
									  End Select
									  Return i
								  Case Else
									  Return Nothing


							  End Select
						  End Function
		ParseLegacyData(Of VariableTargetSection)(Element.Elements(), Nothing, parseTarget)

		' parse legacy default values
		Dim parseDefaultValue = Function(e As XElement) As VariableDefaultValueSection
									' A legacy DefaultValue wrapper is replaced in place by a
									' VariableDefaultValue element with a fresh Id that wraps its
									' first child. An empty wrapper is simply deleted.
									Select Case e.Name.LocalName
										Case "DefaultValue"

											Dim childElement = e.Elements().FirstOrDefault()
											If childElement Is Nothing Then
												e.Remove()
												Return Nothing
											End If

											Dim newElement = <var:VariableDefaultValue Id=<%= System.Guid.NewGuid.ToString() %> xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"><%= childElement %></var:VariableDefaultValue>

											e.ReplaceWith(newElement)

											Return New VariableDefaultValueSection(newElement)
										Case Else
											Return Nothing


									End Select
								End Function
		ParseLegacyData(Of VariableDefaultValueSection)(Element.Elements(), Nothing, parseDefaultValue)

		' The VariableType element is captured before the conversion lambda is defined. Only its
		' first child element is parsed, and only when no type section exists yet, so an existing
		' type is never duplicated.
		Dim variableTypeSectionElement = Element.Elements().Where(Function(e) e.Name.LocalName = "VariableType").FirstOrDefault()

		Dim parseType = Function(e As XElement) As VariableTypeSection
							e.Remove()

							' Makes sure the type element carries a non-blank Id; a missing or
							' whitespace Id gets a fresh GUID.
							Dim idAttrib = e.Attribute("Id")
							If idAttrib Is Nothing Then
								e.Add(New XAttribute("Id", System.Guid.NewGuid.ToString()))
							ElseIf String.IsNullOrWhiteSpace(idAttrib.Value) Then
								idAttrib.Value = System.Guid.NewGuid.ToString()
							End If

							Select Case e.Name.LocalName
								Case "Color"
									Return New ColorVariableTypeSection(e)
								Case "Command"
									Return New CommandVariableTypeSection(e)
								Case "DateTime"
									Return New DateVariableTypeSection(e)
								Case "DimensionLink"
									Return New DimensionLinkVariableTypeSection(e)
								Case "Format"
									Return New FormatVariableTypeSection(e)
								Case "List"
									Return New ListVariableTypeSection(e)
								Case "Material"
									Return New MaterialVariableTypeSection(e)
								Case "NumberSequence"
									Return New NumberSequenceVariableTypeSection(e)
								Case "Selector"
									Return New SelectorVariableTypeSection(e)
								Case "Text"
									Return New TextVariableTypeSection(e)
								Case "Toggle"
									Return New ToggleVariableTypeSection(e)
								Case "User"
									Return New UserVariableTypeSection(e)
							End Select
							Return Nothing
						End Function


		If variableTypeSectionElement IsNot Nothing Then
			variableTypeSectionElement.Remove()
			variableTypeSectionElement = variableTypeSectionElement.Elements().FirstOrDefault()

			If variableTypeSectionElement IsNot Nothing AndAlso Me.FindChildren(Of VariableTypeSection).Count = 0 Then
				ParseLegacyData(Of VariableTypeSection)(New XElement() {variableTypeSectionElement}, Nothing, parseType)
			End If

		End If

		' When no child elements remain after conversion, leftover nodes such as text or
		' whitespace are cleared from the element.
		If Element.Elements().Count = 0 Then
			Element.Nodes().Remove()
		End If


		' set the createdby index to establish an order for the variables
		' Also, make sure the type comes first
		Dim children = Me.Children.ToList()
		' The type's feature gets index 0, targets get 1 to n in tree order, then the remaining
		' children follow. For example, a type, two targets and one validation give 0, 1, 2 and 3.
		Dim index = 0

		' set the index for the type section
		Dim typeSection = Me.FindChildren(Of VariableTypeSection).FirstOrDefault()
		If typeSection IsNot Nothing Then
			If typeSection.CreatedByFeature IsNot Nothing Then
				typeSection.CreatedByFeature.Index = index
			End If
			children.Remove(typeSection)
		End If

		' now for the target sections
		For Each target In Me.FindChildren(Of VariableTargetSection)()
			index = index + 1
			If target.CreatedByFeature IsNot Nothing Then
				target.CreatedByFeature.Index = index
			End If
			children.Remove(target)
		Next

		' add anything else to the rest of the list.
		For Each child In children
			index = index + 1
			If child.CreatedByFeature IsNot Nothing Then
				child.CreatedByFeature.Index = index
			End If
		Next
	End Sub

#End Region

#Region "Conversion"

	Public Function CreateAccessor() As Func(Of ISelection, Object)
		Dim converter As Func(Of String, Object)
		' Integer and Float values parse with the invariant culture, and a failed parse leaves the
		' default of 0. So "12" gives 12, while "1.5" as Integer gives 0. As Float, "1.5" gives
		' 1.5, but "1,5" gives 0 because thousands separators are not allowed. Any other data type
		' passes the string through unchanged.
		Select Case Me.DataType
			Case VariableDataType.Integer
				converter = Function(value)
								If value Is Nothing Then
									Return 0
								End If
								Dim result As Integer
								Integer.TryParse(value, NumberStyles.Integer, CultureInfo.InvariantCulture, result)
								Return result
							End Function
			Case VariableDataType.Float
				converter = Function(value)
								If value Is Nothing Then
									Return 0.0
								End If
								Dim result As Double
								Double.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, result)
								Return result
							End Function
			Case Else
				converter = Function(value) value
		End Select

		' DataType is read once, when the accessor is created, so later changes need a new
		' accessor. A selection lacking this variable's Id passes Nothing, which gives 0 for
		' numeric types and Nothing otherwise.
		Return Function(vs)
				   If vs.HasVariable(Id) Then
					   Return converter(vs.VariableValue(Id))
				   Else
					   Return converter(Nothing)
				   End If
			   End Function
	End Function

	''' <summary>
	''' Both explicit interface members simply return the public Description and Name properties.
	''' </summary>
	Private ReadOnly Property IVariableDefinition_Description As String Implements IVariableDefinition.Description
		Get
			Return Description
		End Get
	End Property

	Private ReadOnly Property IVariableDefinition_Name As String Implements IVariableDefinition.Name
		Get
			Return Name
		End Get
	End Property

#End Region

End Class
End Namespace
