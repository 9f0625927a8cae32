' Defines XML-backed profile sections for three things: a dimension link type built from ordered
' text and selector parts, format and list variable types, and filters on those lists. Each
' class's CreateElement builds a fresh element with a new GUID Id and a declaration that binds the
' var prefix to the schema namespace. Settings are read and written through named properties of
' the base section. DimensionLinkTypeSection.Parse turns an XML string into a section tree and
' forces legacy parsing on each part it attaches. ListVariableTypeSection and ListFilterSection
' keep List, DisplayColumn, OrderByColumn and Column consistent in OnPropertyChanged and offer the
' columns of the chosen list as candidate values.
Imports System.Linq
Imports System.Text
Namespace SolbeLia.ObveVik

  Public Class DimensionLinkTypeSection
    Inherits UserDefinedProfileSection

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Shared instance that Parse returns for null or empty input, so every such call hands back
    ''' this same object rather than a new one.
    ''' </summary>
    Private Shared ReadOnly _empty As New DimensionLinkTypeSection()

    Public Shared ReadOnly Property [Empty] As DimensionLinkTypeSection
      Get
        Return _empty
      End Get
    End Property

    ''' <summary>
    ''' Name, Key and GroupName all take part in Equals, and Name also leads the ToString text.
    ''' </summary>
    <PropertyCategory("Behavior")>
    <IsEditableProperty>
    Public Property Name As String
      Get
        Return Me.Property("Name").Value
      End Get
      Set(value As String)
        Me.Property("Name").Value = value
      End Set
    End Property

    <PropertyCategory("Behavior")>
    <IsEditableProperty>
    Public Property Key As String
      Get
        Return Me.Property("Key").Value
      End Get
      Set(value As String)
        Me.Property("Key").Value = value
      End Set
    End Property

    <PropertyCategory("Behavior")>
    <IsEditableProperty>
    Public Property GroupName As String
      Get
        Return Me.Property("GroupName").Value
      End Get
      Set(value As String)
        Me.Property("GroupName").Value = value
      End Set
    End Property

    ''' <summary>
    ''' Yields only direct child part sections, in child order; that order drives ToString, Equals
    ''' and both XML exports.
    ''' </summary>
    Public ReadOnly Property Parts As IEnumerable(Of DimensionTypePartSection)
      Get
        Return Me.FindImmediateChildren(Of DimensionTypePartSection)()
      End Get
    End Property

    ''' <summary>
    ''' An attribute in the xmlns namespace is a namespace declaration, so the written element binds
    ''' the schema namespace to the var prefix. A new GUID is generated on every call, so two
    ''' freshly created sections never share an Id.
    ''' </summary>
    Protected Overrides Function CreateElement() As XElement
      Dim xnamespace = XNamespace.Get("http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd")
      Dim element_name = xnamespace.GetName("DimensionLinkType")
      Dim xnamespaceempty = XNamespace.Get("")
      Dim id_name = xnamespaceempty.GetName("Id")
      Dim attrnamespace = XNamespace.Get("http://www.w3.org/2000/xmlns/")
      Dim attrname = attrnamespace.GetName("var")
      Dim e As New XElement(element_name)
      e.Add(New XAttribute(id_name, Guid.NewGuid.ToString))
      e.Add(New XAttribute(attrname, xnamespace.NamespaceName))

      Return e
    End Function

    ''' <summary>
    ''' Appends the name, one space, then each part's text with no separator. For example, Name
    ''' "Size" with a text part "W=" and a selector named "Width" gives "Size W={Width}". With no
    ''' parts the result still ends in the space.
    ''' </summary>
    Public Overrides Function ToString() As String
      Dim b As New StringBuilder
      b.Append(Me.Name)
      b.Append(" ")
      For Each Part In Parts
        b.Append(Part.ToString)
      Next
      Return b.ToString
    End Function
    ''' <summary>
    ''' Null or empty input yields the shared Empty instance, and malformed XML makes XElement.Parse
    ''' throw. Otherwise the root element becomes the section, and each direct child whose local
    ''' name is DimensionText or DimensionSelector, in any namespace, becomes a part. Other children
    ''' are skipped. Each part is attached with AddChild before ForceParseLegacyData runs on it, so
    ''' its legacy conversion runs with the part already in the tree.
    ''' </summary>
    Public Shared Function Parse(value As String) As DimensionLinkTypeSection
      If String.IsNullOrEmpty(value) Then
        Return [Empty]
      End If

      Dim e = XElement.Parse(value)
      Dim tt As New DimensionLinkTypeSection(e)

      For Each part_element In e.Elements
        Dim part As DimensionTypePartSection = Nothing
        Select Case part_element.Name.LocalName
          Case "DimensionText"
            part = New DimensionTextSection(part_element)
          Case "DimensionSelector"
            part = New DimensionSelectorSection(part_element)
        End Select
        If part IsNot Nothing Then
          tt.AddChild(part)
          part.ForceParseLegacyData()
        End If
      Next
      Return tt
    End Function

    ''' <summary>
    ''' Compares Key, Name and GroupName with String.Equals, where Nothing equals only Nothing, then
    ''' walks both part sequences in step. Parts must match pairwise in order and the counts must
    ''' agree. With 2 parts against 3, the loop ends after two matches, the extra MoveNext on t2
    ''' returns True, and the result is False.
    ''' </summary>
    Public Shared Overloads Function Equals(t1 As DimensionLinkTypeSection, t2 As DimensionLinkTypeSection) As Boolean
      If Not String.Equals(t1.Key, t2.Key) Then
        Return False
      End If
      If Not String.Equals(t1.Name, t2.Name) Then
        Return False
      End If
      If Not String.Equals(t1.GroupName, t2.GroupName) Then
        Return False
      End If

      Dim t1Enum = t1.Parts.GetEnumerator
      Dim t2Enum = t2.Parts.GetEnumerator
      While t1Enum.MoveNext
        If Not t2Enum.MoveNext Then
          Return False
        End If
        If Not DimensionTypePartSection.Equals(t1Enum.Current, t2Enum.Current) Then
          Return False
        End If
      End While

      ' Catches t2 having more parts than t1, a case the loop alone cannot see because it stops
      ' when t1 runs out.
      If t2Enum.MoveNext Then
        Return False
      End If
      Return True
    End Function
    ''' <summary>
    ''' Works on a deep copy of Element, so the live element is untouched. It drops the Id and all
    ''' child elements, then re-adds each part in its value-free form. The text is therefore
    ''' independent of per-instance GUIDs and of selector values. It returns a string, unlike
    ''' ToXmlWithValues.
    ''' </summary>
    Public Function ToXmlWithoutValues() As String
      Dim d = New XElement(Element)
      Dim id_attr = d.Attribute("Id")
      If id_attr IsNot Nothing Then
        id_attr.Remove()
      End If
      d.Elements().Remove()

      For Each DefinitionPart In FindImmediateChildren(Of DimensionTypePartSection)()
        d.Add(DefinitionPart.ToXmlWithoutValues)
      Next

      Return d.ToString
    End Function
    ''' <summary>
    ''' Follows the same copy, strip and rebuild steps as ToXmlWithoutValues, but each part
    ''' contributes its ToXmlWithValues form. Selector Value, SelectionData and Expression therefore
    ''' survive, and only Ids are removed. Returns the XElement itself rather than its text.
    ''' </summary>
    Public Function ToXmlWithValues() As XElement

      Dim d = New XElement(Element)
      d.Elements().Remove()
      Dim id_attr = d.Attribute("Id")
      If id_attr IsNot Nothing Then
        id_attr.Remove()
      End If

      For Each DefinitionPart In FindImmediateChildren(Of DimensionTypePartSection)()
        d.Add(DefinitionPart.ToXmlWithValues)
      Next

      Return d

    End Function

    ''' <summary>
    ''' Hands the element's child elements to the generic base helper under the label "Type parts",
    ''' with a factory that maps DimensionText and DimensionSelector to part sections and returns
    ''' Nothing for any other name. The base class's own legacy step runs afterward.
    ''' </summary>
    Protected Overrides Sub ParseLegacyData()
      Me.ParseLegacyData(Of DimensionTypePartSection)(Me.Element.Elements, "Type parts",
        Function(e As XElement) As DimensionTypePartSection
          Select Case e.Name.LocalName
            Case "DimensionText"
              Return New DimensionTextSection(e)
            Case "DimensionSelector"
              Return New DimensionSelectorSection(e)
            Case Else
              Return Nothing
          End Select
        End Function)

      MyBase.ParseLegacyData()
    End Sub

  End Class

  ''' <summary>
  ''' Part that stands for a variable-driven value in a dimension link. It shows as its name in
  ''' braces, and its value-bearing attributes are dropped from the value-free export.
  ''' </summary>
  Public Class DimensionSelectorSection
    Inherits DimensionTypePartSection

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    Public Sub New()
    End Sub

    <PropertyCategory("Behavior")>
    <HideInEditor>
    <IsEditableProperty>
    Public Property Name As String
      Get
        Return Me.Property("Name").Value
      End Get
      Set(value As String)
        Me.Property("Name").Value = value
      End Set
    End Property

    ''' <summary>
    ''' Stored string of the same TargetVariable property that TargetVariable exposes as a typed
    ''' VariableSection.
    ''' </summary>
    Public ReadOnly Property TargetVariableRef As String
      Get
        Return Me.Property("TargetVariable").Value
      End Get
    End Property
    <PropertyCategory("Behavior")>
    Public Property TargetVariable As VariableSection
      Get
        Return Me.TypedProperty(Of VariableSection)("TargetVariable").TypedValue
      End Get
      Set(value As VariableSection)
        Me.TypedProperty(Of VariableSection)("TargetVariable").TypedValue = value
      End Set
    End Property

    <PropertyCategory("Behavior")>
    <IsEditableProperty>
    <HideInEditor>
    Public Property SelectionData As String
      Get
        Return Me.Property("SelectionData").Value
      End Get
      Set(value As String)
        Me.Property("SelectionData").Value = value
      End Set
    End Property

    <HideInEditor>
    <PropertyCategory("Behavior")>
    <IsEditableProperty>
    Public Property Value As String
      Get
        Return Me.Property("Value").Value
      End Get
      Set(value As String)
        Me.Property("Value").Value = value
      End Set
    End Property

    <HideInEditor>
    <PropertyCategory("Behavior")>
    <IsEditableProperty>
    Public Property Expression As String
      Get
        Return Me.Property("Expression").Value
      End Get
      Set(value As String)
        Me.Property("Expression").Value = value
      End Set
    End Property

    Protected Overrides Function CreateElement() As XElement
      Dim xnamespace = XNamespace.Get("http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd")
      Dim element_name = xnamespace.GetName("DimensionSelector")
      Dim xnamespaceempty = XNamespace.Get("")
      Dim id_name = xnamespaceempty.GetName("Id")
      Dim attrnamespace = XNamespace.Get("http://www.w3.org/2000/xmlns/")
      Dim attrname = attrnamespace.GetName("var")
      Dim e As New XElement(element_name)
      e.Add(New XAttribute(id_name, Guid.NewGuid.ToString))
      e.Add(New XAttribute(attrname, xnamespace.NamespaceName))

      Return e
    End Function

    ''' <summary>
    ''' Starts from ToXml and strips SelectionData, Value, Expression and Id, leaving all other
    ''' attributes untouched. Each removal is guarded, so an element lacking any of these attributes
    ''' is simply passed through.
    ''' </summary>
    Friend Overrides Function ToXmlWithoutValues() As XElement
      Dim e = ToXml()
      Dim attr = e.Attribute("SelectionData")
      If attr IsNot Nothing Then
        attr.Remove()
      End If

      attr = e.Attribute("Value")
      If attr IsNot Nothing Then
        attr.Remove()
      End If

      attr = e.Attribute("Expression")
      If attr IsNot Nothing Then
        attr.Remove()
      End If

      attr = e.Attribute("Id")
      If attr IsNot Nothing Then
        attr.Remove()
      End If
      Return e
    End Function

    ''' <summary>
    ''' Keeps every value attribute and removes only Id, so two selectors with equal settings but
    ''' different GUIDs export identically.
    ''' </summary>
    Friend Overrides Function ToXmlWithValues() As XElement
      Dim e = ToXml()
      Dim attr = e.Attribute("Id")
      If attr IsNot Nothing Then
        attr.Remove()
      End If
      Return e
    End Function

    ''' <summary>
    ''' Renders as the name in braces; for example, Name "Width" gives "{Width}", and an unset name
    ''' gives "{}" because appending Nothing adds no text.
    ''' </summary>
    Public Overrides Function ToString() As String
      Dim b As New StringBuilder
      b.Append("{"c)
      b.Append(Name)
      b.Append("}")
      Return b.ToString
    End Function

  End Class
  ''' <summary>
  ''' Literal text part whose text lives in the Value attribute. Its ToString is that text, which is
  ''' concatenated verbatim into the link type's ToString.
  ''' </summary>
  Public Class DimensionTextSection
    Inherits DimensionTypePartSection

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    Public Sub New()
    End Sub

    <PropertyCategory("Behavior")>
    <IsEditableProperty>
    Public Property Value As String
      Get
        Return Me.Property("Value").Value
      End Get
      Set(value As String)
        Me.Property("Value").Value = value
      End Set
    End Property

    ''' <summary>
    ''' Text parts carry nothing that varies per use, so only the Id is stripped.
    ''' </summary>
    Friend Overrides Function ToXmlWithoutValues() As XElement
      Dim e = ToXml()
      Dim attr = e.Attribute("Id")
      If attr IsNot Nothing Then
        attr.Remove()
      End If
      Return e
    End Function

    Friend Overrides Function ToXmlWithValues() As XElement
      Return ToXmlWithoutValues() 'It is written in name that it can only have vvalues
    End Function

    Public Overrides Function ToString() As String
      Return Value
    End Function

    Protected Overrides Function CreateElement() As XElement
      Dim xnamespace = XNamespace.Get("http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd")
      Dim element_name = xnamespace.GetName("DimensionText")
      Dim xnamespaceempty = XNamespace.Get("")
      Dim id_name = xnamespaceempty.GetName("Id")
      Dim attrnamespace = XNamespace.Get("http://www.w3.org/2000/xmlns/")
      Dim attrname = attrnamespace.GetName("var")
      Dim e As New XElement(element_name)
      e.Add(New XAttribute(id_name, Guid.NewGuid.ToString))
      e.Add(New XAttribute(attrname, xnamespace.NamespaceName))

      Return e
    End Function

    ''' <summary>
    ''' Older data keeps the text as element content; this step moves it into the Value attribute
    ''' and clears the content. For example, a DimensionText element containing "mm" ends with
    ''' Value="mm" and no text. When the content is empty nothing changes, so an existing Value
    ''' attribute is not overwritten.
    ''' </summary>
    Protected Overrides Sub ParseLegacyData()
      'move in xmlattribute
      Dim ns = XNamespace.Get("")
      Dim attrname = ns.GetName("Value")
      Dim value = Element.Value
      If Not String.IsNullOrEmpty(value) Then
        Element.SetAttributeValue(attrname, value)
        Element.Value = String.Empty
      End If
      MyBase.ParseLegacyData()
    End Sub

  End Class

  ''' <summary>
  ''' Variable type holding a reference to a format variable, a target choice and a format
  ''' expression.
  ''' </summary>
  <CanBeCreatedByUser(False)>
  <CanBeDeletedByUser(False)>
  Public Class FormatVariableTypeSection
    Inherits VariableTypeSection

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    Public Sub New()
      MyBase.New()
    End Sub

    ''' <summary>
    ''' Stored reference string behind FormatVariable, read as plain text rather than as a typed
    ''' section.
    ''' </summary>
    Public ReadOnly Property FormatVariableRef As String
      Get
        Return Me.property("FormatVariable").Value
      End Get
    End Property
    <PropertyCategory("Behavior")>
    Public Property FormatVariable As VariableSection
      Get
        Return Me.TypedProperty(Of VariableSection)("FormatVariable").TypedValue
      End Get
      Set(value As VariableSection)
        Me.TypedProperty(Of VariableSection)("FormatVariable").TypedValue = value
      End Set
    End Property


    ''' <summary>
    ''' Its allowed choices come from GetPotentialValuesFor.
    ''' </summary>
    <IsMultipleChoiceProperty>
    <PropertyCategory("Behavior")>
    Public Property FormatTarget As String
      Get
        Return Me.Property("FormatTarget").Value
      End Get
      Set(value As String)
        Me.Property("FormatTarget").Value = value
      End Set
    End Property


    <PropertyCategory("Behavior")>
    <IsEditableProperty>
    Public Property FormatExpression As String
      Get
        Return Me.Property("FormatExpression").Value
      End Get
      Set(value As String)
        Me.Property("FormatExpression").Value = value
      End Set
    End Property

    ''' <summary>
    ''' FormatTarget is limited to "Value" or "ValueSource", matched on the property's reflected
    ''' name; every other property falls back to the base candidates.
    ''' </summary>
    Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
      Select prop.PropertyInfo.Name
        Case "FormatTarget"
          Return New Object() {"Value", "ValueSource"}
      End Select
      Return MyBase.GetPotentialValuesFor(prop)
    End Function


    ''' <summary>
    ''' Seeds FormatVariableRef and FormatTarget as empty attributes, so a new element already
    ''' carries both alongside the Id and the var prefix declaration.
    ''' </summary>
    Protected Overrides Function CreateElement() As XElement
      Dim xnamespace = XNamespace.Get("http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd")
      Dim element_name = xnamespace.GetName("Format")
      Dim xnamespaceempty = XNamespace.Get("")
      Dim id_name = xnamespaceempty.GetName("Id")
      Dim formatVariableref_name = xnamespaceempty.GetName("FormatVariableRef")
      Dim formatTarget_name = xnamespaceempty.GetName("FormatTarget")
      Dim attrnamespace = XNamespace.Get("http://www.w3.org/2000/xmlns/")
      Dim attrname = attrnamespace.GetName("var")
      Dim e As New XElement(element_name)
      e.Add(New XAttribute(id_name, Guid.NewGuid.ToString))
      e.Add(New XAttribute(formatVariableref_name, ""))
      e.Add(New XAttribute(formatTarget_name, ""))
      e.Add(New XAttribute(attrname, xnamespace.NamespaceName))

      Return e
    End Function

  End Class

  ''' <summary>
  ''' Variable type whose values come from a list section, with display and sort columns, filters,
  ''' distinct columns, and edit and search options.
  ''' </summary>
  <CanBeDeletedByUser(False)>
  <CanBeCreatedByUser(False)>
  Public Class ListVariableTypeSection
    Inherits VariableTypeSection

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    Public Sub New()
    End Sub

    Public ReadOnly Property ListRef As String
      Get
        Return Me.Property("List").Value
      End Get
    End Property

    ''' <summary>
    ''' Changing List clears any chosen column that does not belong to the new list, and setting it
    ''' to Nothing clears both columns; see OnPropertyChanged.
    ''' </summary>
    <IsProfileSectionReference(GetType(ListSection))>
    <PropertyCategory("Behavior")>
    Public Property List As ListSection
      Get
        Return Me.TypedProperty(Of ListSection)("List").TypedValue
      End Get
      Set(value As ListSection)
        Me.TypedProperty(Of ListSection)("List").TypedValue = value
      End Set
    End Property

    Public ReadOnly Property DisplayColumnRef As String
      Get
        Return Me.Property("DisplayColumn").Value
      End Get
    End Property
    ''' <summary>
    ''' Setting a column while no List is chosen adopts the column's enclosing ListSection, so
    ''' picking a column first also picks its list.
    ''' </summary>
    <PropertyCategory("Behavior")>
    Public Property DisplayColumn As DataColumnSection
      Get
        Return Me.TypedProperty(Of DataColumnSection)("DisplayColumn").TypedValue
      End Get
      Set(value As DataColumnSection)
        Me.TypedProperty(Of DataColumnSection)("DisplayColumn").TypedValue = value
        If value IsNot Nothing AndAlso List Is Nothing Then
          List = value.FindParent(Of ListSection)()
        End If
      End Set
    End Property


    Public ReadOnly Property OrderByColumnRef As String
      Get
        Return Me.Property("OrderByColumn").Value
      End Get
    End Property
    ''' <summary>
    ''' Follows the same list-adopting rule as DisplayColumn.
    ''' </summary>
    <PropertyCategory("Behavior")>
    Public Property OrderByColumn As DataColumnSection
      Get
        Return Me.TypedProperty(Of DataColumnSection)("OrderByColumn").TypedValue
      End Get
      Set(value As DataColumnSection)
        Me.TypedProperty(Of DataColumnSection)("OrderByColumn").TypedValue = value
        If value IsNot Nothing AndAlso List Is Nothing Then
          List = value.FindParent(Of ListSection)()
        End If
      End Set
    End Property

    ''' <summary>
    ''' Direct ListFilterSection children, which ParseLegacyData creates from legacy ListFilter
    ''' elements.
    ''' </summary>
    Public ReadOnly Property ListFilters As IEnumerable(Of ListFilterSection)
      Get
        Return Me.FindImmediateChildren(Of ListFilterSection)()
      End Get
    End Property


    Public ReadOnly Property DistinctColumns As IEnumerable(Of DistinctColumnSection)
      Get
        Return Me.FindImmediateChildren(Of DistinctColumnSection)()
      End Get
    End Property


    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property EditMode As ListEditMode
      Get
        Return Me.TypedProperty(Of ListEditMode)("EditMode").TypedValue
      End Get
      Set(value As ListEditMode)
        Me.TypedProperty(Of ListEditMode)("EditMode").TypedValue = value
      End Set
    End Property

    <PropertyCategory("Behavior")>
    <IsEditableProperty>
    Public Property IsAscending As Boolean
      Get
        Return Me.TypedProperty(Of Boolean)("IsAscending").TypedValue
      End Get
      Set(value As Boolean)
        Me.TypedProperty(Of Boolean)("IsAscending").TypedValue = value
      End Set
    End Property

    <PropertyCategory("Behavior")>
    <IsEditableProperty>
    Public Property IsDistinct As Boolean
      Get
        Return Me.TypedProperty(Of Boolean)("IsDistinct").TypedValue
      End Get
      Set(value As Boolean)
        Me.TypedProperty(Of Boolean)("IsDistinct").TypedValue = value
      End Set
    End Property

    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property SearchFilterMode As SearchFilterMode
      Get
        Return Me.TypedProperty(Of SearchFilterMode)("SearchFilterMode").TypedValue
      End Get
      Set(value As SearchFilterMode)
        Me.TypedProperty(Of SearchFilterMode)("SearchFilterMode").TypedValue = value
      End Set
    End Property

    ''' <summary>
    ''' A new list type starts with empty references, EditMode Editable, IsDistinct "False",
    ''' IsAscending "True" and SearchFilterMode Contains. The booleans are formatted with the
    ''' invariant culture, so the stored text does not depend on the machine's locale.
    ''' </summary>
    Protected Overrides Function CreateElement() As XElement
      Dim xnamespace = XNamespace.Get("http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd")
      Dim element_name = xnamespace.GetName("List")
      Dim xnamespaceempty = XNamespace.Get("")
      Dim id_name = xnamespaceempty.GetName("Id")
      Dim listref_name = xnamespaceempty.GetName("ListRef")
      Dim displaycolumnref_name = xnamespaceempty.GetName("DisplayColumnRef")
      Dim orderbycolumnref_name = xnamespaceempty.GetName("OrderByColumnRef")
      Dim editmode_name = xnamespaceempty.GetName("EditMode")
      Dim isdistinct_name = xnamespaceempty.GetName("IsDistinct")
      Dim isascending_name = xnamespaceempty.GetName("IsAscending")
      Dim searchFilterMode_name = xnamespaceempty.GetName("SearchFilterMode")
      Dim attrnamespace = XNamespace.Get("http://www.w3.org/2000/xmlns/")
      Dim attrname = attrnamespace.GetName("var")
      Dim e As New XElement(element_name)
      e.Add(New XAttribute(id_name, Guid.NewGuid.ToString))

      e.Add(New XAttribute(listref_name, String.Empty))
      e.Add(New XAttribute(displaycolumnref_name, String.Empty))
      e.Add(New XAttribute(orderbycolumnref_name, String.Empty))
      e.Add(New XAttribute(editmode_name, ListEditMode.Editable.ToString))
      e.Add(New XAttribute(isdistinct_name, False.ToString(Globalization.CultureInfo.InvariantCulture)))
      e.Add(New XAttribute(isascending_name, True.ToString(Globalization.CultureInfo.InvariantCulture)))
      e.Add(New XAttribute(searchFilterMode_name, SearchFilterMode.Contains))
      e.Add(New XAttribute(attrname, xnamespace.NamespaceName))
      Return e
    End Function

    ''' <summary>
    ''' Runs the base step first, then moves each legacy ListFilter and DistinctColumn child element
    ''' into a child section. AddChild receives a function returning the UserDefinedFeatureSection
    ''' found above CreatedByFeature. ToList snapshots the elements because each one is removed from
    ''' Element inside the loop. An element judged empty is removed without creating a section, e.g.
    ''' a ListFilter with neither ColumnRef nor VariableRef.
    ''' </summary>
    Protected Overrides Sub ParseLegacyData()
      Dim ns = XNamespace.Get("http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd")
      Dim list_filter_name = ns.GetName("ListFilter")
      Dim distinct_column_name = ns.GetName("DistinctColumn")

      MyBase.ParseLegacyData()

      Dim uds = Me.CreatedByFeature.FindParent(Of UserDefinedFeatureSection)()
      For Each filterElement In Me.Element.Elements(list_filter_name).ToList()
        filterElement.Remove()
        If Not ListFilterSection.IsEmptyDefinition(filterElement) Then
          Me.AddChild(Of ListFilterSection)(Function() uds, Nothing, filterElement)
        End If
      Next

      For Each columnElement In Me.Element.Elements(distinct_column_name).ToList()
        columnElement.Remove()
        If Not DistinctColumnSection.IsEmptyDefinition(columnElement) Then
          Me.AddChild(Of DistinctColumnSection)(Function() uds, Nothing, columnElement)
        End If
      Next

    End Sub

    ''' <summary>
    ''' For the two column properties, the candidates are every DataColumnSection under the chosen
    ''' list. With no list, or for any other property, the base candidates are returned; the base
    ''' call runs first in every case.
    ''' </summary>
    Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
      Dim superValues = MyBase.GetPotentialValuesFor(prop)
      Select Case prop.PropertyInfo.Name
        Case "DisplayColumn", "OrderByColumn"
          Dim ls = List
          If ls IsNot Nothing Then
            Return ls.FindChildren(Of DataColumnSection)()
          End If
      End Select

      Return superValues
    End Function

    ''' <summary>
    ''' Keeps the list and its columns in step. Choosing a column while List is empty adopts the
    ''' column's parent list. When List becomes Nothing, both columns are cleared; otherwise only
    ''' columns whose direct Parent is not the new list are cleared. The candidate lists for both
    ''' columns are then refreshed, and the base handler always runs last.
    ''' </summary>
    Friend Overrides Sub OnPropertyChanged(prop As ProfileSectionProperty)

      Select Case prop.PropertyInfo.Name
        Case "DisplayColumn", "OrderByColumn"
          Dim col = DirectCast(prop, TypedProfileSectionProperty(Of DataColumnSection)).TypedValue
          If col IsNot Nothing Then
            Dim ls = List
            If ls Is Nothing Then
              List = col.FindParent(Of ListSection)()
            End If
          End If
        Case "List"
          Dim ls = DirectCast(prop, TypedProfileSectionProperty(Of ListSection)).TypedValue
          If ls Is Nothing Then
            DisplayColumn = Nothing
            OrderByColumn = Nothing
          Else
            If DisplayColumn IsNot Nothing AndAlso DisplayColumn.Parent IsNot ls Then
              DisplayColumn = Nothing
            End If
            If OrderByColumn IsNot Nothing AndAlso OrderByColumn.Parent IsNot ls Then
              OrderByColumn = Nothing
            End If
          End If
          UpdatePotentialValues("DisplayColumn")
          UpdatePotentialValues("OrderByColumn")
      End Select

      MyBase.OnPropertyChanged(prop)

    End Sub

  End Class

  ''' <summary>
  ''' Filter that pairs a column of the variable's list with a variable.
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

    ''' <summary>
    ''' Treats a filter element as empty when both ColumnRef and VariableRef are missing or empty;
    ''' CStr of a missing attribute yields Nothing. For example, ColumnRef="" with no VariableRef is
    ''' empty, while VariableRef="x" alone is not.
    ''' </summary>
    Friend Shared Function IsEmptyDefinition(e As XElement) As Boolean
      Dim ns = XNamespace.Get("")
      Dim column_attr = ns.GetName("ColumnRef")
      Dim variable_attr = ns.GetName("VariableRef")
      Return String.IsNullOrEmpty(CStr(e.Attribute(column_attr))) And
             String.IsNullOrEmpty(CStr(e.Attribute(variable_attr)))
    End Function

    Protected Overrides Function CreateElement() As XElement
      Dim xnamespace = XNamespace.Get("http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd")
      Dim element_name = xnamespace.GetName("ListFilter")
      Dim xnamespaceempty = XNamespace.Get("")
      Dim id_name = xnamespaceempty.GetName("Id")
      Dim attrnamespace = XNamespace.Get("http://www.w3.org/2000/xmlns/")
      Dim attrname = attrnamespace.GetName("var")
      Dim e As New XElement(element_name)
      e.Add(New XAttribute(id_name, Guid.NewGuid.ToString))
      e.Add(New XAttribute(attrname, xnamespace.NamespaceName))

      Return e
    End Function

    Public ReadOnly Property ColumnRef As String
      Get
        Return Me.Property("Column").Value
      End Get
    End Property
    <PropertyCategory("Behavior")>
    Public Property Column As DataColumnSection
      Get
        Return Me.TypedProperty(Of DataColumnSection)("Column").TypedValue
      End Get
      Set(value As DataColumnSection)
        Me.TypedProperty(Of DataColumnSection)("Column").TypedValue = value
      End Set
    End Property

    Public ReadOnly Property VariableRef As String
      Get
        Return Me.Property("Variable").Value
      End Get
    End Property

    <PropertyCategory("Behavior")>
    Public Property Variable As VariableSection
      Get
        Return Me.TypedProperty(Of VariableSection)("Variable").TypedValue
      End Get
      Set(value As VariableSection)
        Me.TypedProperty(Of VariableSection)("Variable").TypedValue = value
      End Set
    End Property

    ''' <summary>
    ''' True only when both stored references are non-empty; a Column chosen with no Variable gives
    ''' False. A filter with just one reference is therefore neither empty by IsEmptyDefinition nor
    ''' fully defined.
    ''' </summary>
    Public ReadOnly Property IsFullyDefined As Boolean
      Get
        Return Not String.IsNullOrEmpty(ColumnRef) And Not String.IsNullOrEmpty(VariableRef)
      End Get
    End Property

    ''' <summary>
    ''' Offers the columns from the list of the nearest enclosing ListVariableTypeSection. With no
    ''' such ancestor, or no list chosen there, the base candidates apply.
    ''' </summary>
    Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
      Dim superValues = MyBase.GetPotentialValuesFor(prop)
      Select Case prop.PropertyInfo.Name
        Case "Column"
          Dim vartype = Me.FindParent(Of ListVariableTypeSection)()
          If vartype IsNot Nothing Then
            Dim ls = vartype.List
            If ls IsNot Nothing Then
              Return ls.FindChildren(Of DataColumnSection)()
            End If
          End If
      End Select

      Return superValues

    End Function

    ''' <summary>
    ''' Choosing a column fills in the enclosing list type's List from the column's parent list when
    ''' that List is still unset, matching ListVariableTypeSection's rule. A Nothing column changes
    ''' nothing here, and the base handler runs afterward.
    ''' </summary>
    Friend Overrides Sub OnPropertyChanged(prop As ProfileSectionProperty)

      Select Case prop.PropertyInfo.Name
        Case "Column"
          Dim col = DirectCast(prop, TypedProfileSectionProperty(Of DataColumnSection)).TypedValue
          If col IsNot Nothing Then
            Dim vartype = Me.FindParent(Of ListVariableTypeSection)()
            If vartype IsNot Nothing Then
              Dim ls = vartype.List
              If ls Is Nothing Then
                vartype.List = col.FindParent(Of ListSection)()
              End If
            End If
          End If
      End Select

      MyBase.OnPropertyChanged(prop)
    End Sub

  End Class

End Namespace
