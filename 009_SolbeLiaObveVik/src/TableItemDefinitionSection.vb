' Defines XML-backed profile sections in the cw namespace: a builtin container for table item
' reference definitions, a variable column, a table item definition and a table item reference
' definition. Each wraps an XElement and exposes its settings through named Property or
' TypedProperty entries, so a getter and setter pair always address the same key. When no element
' is supplied, CreateElement builds a fresh one, and the table item, reference and column elements
' get a new GUID Id. ParseLegacyData overrides rewrite older XML shapes into current properties.
' TableItemDefinitionSection also compiles and caches id expression delegates and builds a cached
' mapper that extends a dictionary of variable values with the results of its assignment
' definitions.
Imports System.ComponentModel
Imports System.Xml.Linq
Imports SolbeLia.ObveVik.Activities.Api
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">


Namespace SolbeLia.ObveVik
''' <summary>
''' Builtin container whose element holds the TableItemReferenceDefinitionSection children parsed
''' during legacy handling.
''' </summary>
Public Class TableItemReferencesSection
    Inherits BuiltinProfileSection

    Friend Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub
    Friend Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Sub ParseLegacyData()
        ''Table item references
        If Element.Parent IsNot Nothing Then Element.Remove()
        ' Each child TableItemReferenceDefinitionSection element is parsed as a
        ' TableItemReferenceDefinitionSection under the label "Table item references".
        Me.ParseLegacyData(Of TableItemReferenceDefinitionSection)(Element.<cw:TableItemReferenceDefinitionSection>, "Table item references", Nothing)
        MyBase.ParseLegacyData()
    End Sub

    Protected Overrides Function CreateElement() As XElement
        Return <cw:TableItemReferences/>
    End Function
End Class

''' <summary>
''' User-defined column that shows a variable's value, or an item property, for each table row.
''' </summary>
Public Class VariableColumnSection
    Inherits UserDefinedProfileSection

    Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub
    Friend Sub New(ByVal e As XElement)
        MyBase.New(e)
        ' Gives elements loaded without an Id attribute a fresh GUID, so every column has an
        ' identifier whether it was loaded or created through CreateElement.
        If e.Attribute("Id") Is Nothing Then e.@Id = Guid.NewGuid.ToString
    End Sub
    Public Sub New()
        MyBase.New()

    End Sub

    <IsEditableProperty, PropertyCategory("GeneralProperties")>
    Public Property Header As String
        Get
            Return [Property]("Header").Value
        End Get
        Set(value As String)
            [Property]("Header").Value = value
        End Set
    End Property

    <IsProfileSectionReference>
    <PropertyCategory("GeneralProperties")>
    Public Property Variable As VariableSection
        Get
            Return TypedProperty(Of VariableSection)("Variable").TypedValue
        End Get
        Set(value As VariableSection)
            TypedProperty(Of VariableSection)("Variable").TypedValue = value
        End Set
    End Property

    <IsEditableProperty, PropertyCategory("GeneralProperties")>
    Public Property ItemProperty As ItemProperty?
        Get
            Return TypedProperty(Of ItemProperty?)("ItemProperty").TypedValue
        End Get
        Set(value As ItemProperty?)
            TypedProperty(Of ItemProperty?)("ItemProperty").TypedValue = value
        End Set
    End Property

    <IsProfileSectionReference, PropertyCategory("Behavior")>
    Public Property CellBackgroundVariable As VariableSection
        Get
            Return TypedProperty(Of VariableSection)("CellBackgroundVariable").TypedValue
        End Get
        Set(value As VariableSection)
            TypedProperty(Of VariableSection)("CellBackgroundVariable").TypedValue = value
        End Set
    End Property
    ''' <summary>
    ''' Kept alongside ReadValueFrom; ParseLegacyData converts an old UseParentValueIfEmpty
    ''' attribute into ReadValueFrom and removes it.
    ''' </summary>
    <[ProfileSectionPropertyAttribute], PropertyCategory("Behavior")>
    Public Property UseParentValueIfEmpty As Boolean
        Get
            Return TypedProperty(Of Boolean)("UseParentValueIfEmpty").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("UseParentValueIfEmpty").TypedValue = value
        End Set
    End Property
    <IsEditableProperty, PropertyCategory("Behavior")>
    Public Property ReadValueFrom As ReadValueFrom
        Get
            Return TypedProperty(Of ReadValueFrom)("ReadValueFrom").TypedValue
        End Get
        Set(value As ReadValueFrom)
            TypedProperty(Of ReadValueFrom)("ReadValueFrom").TypedValue = value
        End Set
    End Property
    <IsEditableProperty, PropertyCategory("Behavior")>
    Public Property IsReadOnly As Boolean
        Get
            Return TypedProperty(Of Boolean)("IsReadOnly").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("IsReadOnly").TypedValue = value
        End Set
    End Property

    <IsEditableProperty, PropertyCategory("Behavior")>
    Public Property ExcludeInExport As Boolean
        Get
            Return TypedProperty(Of Boolean)("ExcludeInExport").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("ExcludeInExport").TypedValue = value
        End Set
    End Property

    Protected Overrides Function CreateElement() As XElement
        Return <cw:VariableColumn Id=<%= Guid.NewGuid.ToString %>/>
    End Function

    ''' <summary>
    ''' Chooses the first available name in this order: ItemProperty if it has a value, then a
    ''' non-empty Header, then the referenced Variable's display name, then the base name. For
    ''' example, with no ItemProperty, Header "" and a Variable set, the Variable's DisplayName is
    ''' returned.
    ''' </summary>
    Public Overrides ReadOnly Property DisplayName As String
        Get
            ' This reads as (ItemProperty Is Nothing) = False, so this branch runs only when the
            ' nullable ItemProperty holds a value.
            If ItemProperty Is Nothing = False Then
                Return ItemProperty.Value.ToString
            ElseIf String.IsNullOrEmpty(Header) Then
                If Variable Is Nothing Then
                    Return MyBase.DisplayName
                Else
                    Return Variable.DisplayName
                End If
            Else
                Return Header
            End If
        End Get
    End Property

    ''' <summary>
    ''' The base parse runs first, then the old UseParentValueIfEmpty attribute is mapped onto
    ''' ReadValueFrom.
    ''' </summary>
    Protected Overrides Sub ParseLegacyData()
        MyBase.ParseLegacyData()
        Dim attr = Element.Attribute("UseParentValueIfEmpty")
        If attr IsNot Nothing Then
            ' The comparison is exact and case-sensitive: only "True" gives ParentItemIfEmpty, and
            ' any other text, such as "true" or "False", gives CurrentItem.
            If attr.Value = "True" Then
                Me.ReadValueFrom = ReadValueFrom.ParentItemIfEmpty
            Else
                Me.ReadValueFrom = ReadValueFrom.CurrentItem
            End If
            ' Removing the attribute means the conversion happens once and is not repeated on a
            ' later parse.
            attr.Remove()
        End If

    End Sub


End Class

''' <summary>
''' User-defined definition of a table item: how its id and parent id are computed, how quantities
''' are derived, and which variable assignments run for each item.
''' </summary>
Public Class TableItemDefinitionSection
    Inherits TableItemDefinitionSectionBase

    Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub
    Friend Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Always reports False, so this definition is treated as user-defined.
    ''' </summary>
    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Most getters in this class read CachedValue, while setters write TypedValue or Value;
    ''' QuantityPerItemVariable and BomQuantityVariable read TypedValue instead.
    ''' </summary>
    <IsEditableProperty, PropertyCategory("Behavior")>
    Public Property IncludeComponents As Boolean
        Get
            Return TypedProperty(Of Boolean)("IncludeComponents").CachedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("IncludeComponents").TypedValue = value
        End Set
    End Property

    <IsProfileSectionReference>
    <PropertyCategory("Behavior")>
    Public Property InheritFromTableItemDefinition As TableItemDefinitionSection
        Get
            Return TypedProperty(Of TableItemDefinitionSection)("InheritFromTableItemDefinition").CachedValue
        End Get
        Set(value As TableItemDefinitionSection)
            TypedProperty(Of TableItemDefinitionSection)("InheritFromTableItemDefinition").TypedValue = value
        End Set
    End Property

    <PropertyCategory("Behavior")>
    Public Property PromoteComponents As Boolean
        Get
            Return TypedProperty(Of Boolean)("PromoteComponents").CachedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("PromoteComponents").TypedValue = value
        End Set
    End Property
    <IsEditableProperty, PropertyCategory("Behavior")>
    Public Property RepresentsItem As Boolean
        Get
            Return TypedProperty(Of Boolean)("RepresentsItem").CachedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("RepresentsItem").TypedValue = value
        End Set
    End Property
    <IsEditableProperty, PropertyCategory("Advanced")>
    Public Property TreatAsChildItem As Boolean
        Get
            Return TypedProperty(Of Boolean)("TreatAsChildItem").CachedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("TreatAsChildItem").TypedValue = value
        End Set
    End Property
    <IsEditableProperty, PropertyCategory("Advanced")>
    Public Property RequiresDirectParentItem As Boolean
        Get
            Return TypedProperty(Of Boolean)("RequiresDirectParentItem").CachedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("RequiresDirectParentItem").TypedValue = value
        End Set
    End Property

    <IsProfileSectionReference>
    <PropertyCategory("Behavior")>
    Public Property RowBackgroundVariable As VariableSection
        Get
            Return TypedProperty(Of VariableSection)("RowBackgroundVariable").CachedValue
        End Get
        Set(value As VariableSection)
            TypedProperty(Of VariableSection)("RowBackgroundVariable").TypedValue = value
        End Set
    End Property
    <IsActivityReference("CreateItem")>
    <PropertyCategory("Behavior")>
    Public Property CreateItemActivity As ActivitySection
        Get
            Return TypedProperty(Of ActivitySection)("CreateItemActivity").CachedValue
        End Get
        Set(value As ActivitySection)
            TypedProperty(Of ActivitySection)("CreateItemActivity").TypedValue = value
        End Set
    End Property

    <IsEditableProperty, PropertyCategory("Quantity")>
    Public Property DefaultQuantity As String
        Get
            Return [Property]("DefaultQuantity").CachedValue
        End Get
        Set(value As String)
            [Property]("DefaultQuantity").Value = value
        End Set
    End Property

    <IsEditableProperty, PropertyCategory("Quantity")>
    Public Property QuantityDigits As String
        Get
            Return [Property]("QuantityDigits").CachedValue
        End Get
        Set(value As String)
            [Property]("QuantityDigits").Value = value
        End Set
    End Property
    <IsProfileSectionReference>
    <PropertyCategory("Quantity")>
    Public Property QuantityPerItemVariable As VariableSection
        Get
            Return TypedProperty(Of VariableSection)("QuantityPerItemVariable").TypedValue
        End Get
        Set(value As VariableSection)
            TypedProperty(Of VariableSection)("QuantityPerItemVariable").TypedValue = value
        End Set
    End Property
    <IsEditableProperty, PropertyCategory("Quantity")>
    Public Property QuantityPerItemVariableMultiplier As String
        Get
            Return [Property]("QuantityPerItemVariableMultiplier").CachedValue
        End Get
        Set(value As String)
            [Property]("QuantityPerItemVariableMultiplier").Value = value
        End Set
    End Property
    <IsEditableProperty, PropertyCategory("Quantity")>
    Public Property UseBomQuantity As Boolean
        Get
            Return TypedProperty(Of Boolean)("UseBomQuantity").CachedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("UseBomQuantity").TypedValue = value
        End Set
    End Property
    <IsEditableProperty, PropertyCategory("Quantity")>
    Public Property BomQuantityMultiplier As String
        Get
            Return [Property]("BomQuantityMultiplier").CachedValue
        End Get
        Set(value As String)
            [Property]("BomQuantityMultiplier").Value = value
        End Set
    End Property
    <IsProfileSectionReference>
    <PropertyCategory("Quantity")>
    Public Property BomQuantityVariable As VariableSection
        Get
            Return TypedProperty(Of VariableSection)("BomQuantityVariable").TypedValue
        End Get
        Set(value As VariableSection)
            TypedProperty(Of VariableSection)("BomQuantityVariable").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Returns String.Empty when no BOM quantity variable is set, otherwise that variable's Id.
    ''' </summary>
    Public ReadOnly Property BomQuantityVariableRef As String
        Get
            If BomQuantityVariable Is Nothing Then Return String.Empty
            Return BomQuantityVariable.Id
        End Get
    End Property
    ''' <summary>
    ''' Returns String.Empty when no quantity-per-item variable is set, otherwise that variable's
    ''' Id.
    ''' </summary>
    Public ReadOnly Property QuantityPerItemVariableRef As String
        Get
            If QuantityPerItemVariable Is Nothing Then Return String.Empty
            Return QuantityPerItemVariable.Id
        End Get
    End Property
    <[IsEditableProperty](), PropertyCategory("Advanced")>
    Public Property ItemIdExpression As String
        Get
            Return Me.Property("ItemIdExpression").CachedValue
        End Get
        Set(value As String)
            Me.Property("ItemIdExpression").Value = value
        End Set
    End Property
    <[IsEditableProperty](), PropertyCategory("Advanced")>
    Public Property TreatAsGlobalId As Boolean
        Get
            Return Me.TypedProperty(Of Boolean)("TreatAsGlobalId").CachedValue
        End Get
        Set(value As Boolean)
            Me.TypedProperty(Of Boolean)("TreatAsGlobalId").TypedValue = value
        End Set
    End Property
    <[IsEditableProperty](), PropertyCategory("Advanced")>
    Public Property ParentIdExpression As String
        Get
            Return Me.Property("ParentIdExpression").CachedValue
        End Get
        Set(value As String)
            Me.Property("ParentIdExpression").Value = value
        End Set
    End Property
    <[ProfileSectionPropertyAttribute](), PropertyCategory("Advanced")>
    Public Property TreatAsGlobalParentId As Boolean
        Get
            Return Me.TypedProperty(Of Boolean)("TreatAsGlobalParentId").CachedValue
        End Get
        Set(value As Boolean)
            Me.TypedProperty(Of Boolean)("TreatAsGlobalParentId").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' True only when there is no Classification and ItemIdExpression is null or empty. Both
    ''' operands of And are evaluated.
    ''' </summary>
    Public ReadOnly Property IsAbstract As Boolean
        Get
            Return Classification Is Nothing And String.IsNullOrEmpty(Me.ItemIdExpression)
        End Get
    End Property

    ''' <summary>
    ''' An empty ItemIdExpression always gives False. Otherwise the result is True when there is no
    ''' Classification or TreatAsGlobalId is set. For example, expression "x", a Classification and
    ''' TreatAsGlobalId False give False.
    ''' </summary>
    Public ReadOnly Property IsTopLevelAuxiliaryItem As Boolean
        Get
            If String.IsNullOrEmpty(Me.ItemIdExpression) Then
                Return False
            End If
            Return Classification Is Nothing Or TreatAsGlobalId
        End Get
    End Property  'Represents an auxiliary item that is not the product of a toolkit item.

    ''' <summary>
    ''' Holds the compiled ItemIdExpression delegate between calls.
    ''' </summary>
    Private _cachedIdDelegate As Func(Of IDictionary, Object)
    ''' <summary>
    ''' Compiles on the first call or whenever force is True, and passes force on to
    ''' CompileExpression. Once a delegate is stored, later calls return it without recompiling,
    ''' even after ItemIdExpression changes, unless force is True.
    ''' </summary>
    Public Function CompileIdDelegate(Optional force As Boolean = False) As Func(Of IDictionary, Object)
        If force Or _cachedIdDelegate Is Nothing Then _cachedIdDelegate = AssignVariableValueSection.CompileExpression(RootSection, ItemIdExpression, force)
        Return _cachedIdDelegate
    End Function
    Private _cachedParentIdDelegate As Func(Of IDictionary, Object)
    ''' <summary>
    ''' Same caching rule as CompileIdDelegate, applied to ParentIdExpression.
    ''' </summary>
    Public Function CompileParentIdDelegate(Optional force As Boolean = False) As Func(Of IDictionary, Object)
        If force Or _cachedParentIdDelegate Is Nothing Then _cachedParentIdDelegate = AssignVariableValueSection.CompileExpression(RootSection, ParentIdExpression, force)
        Return _cachedParentIdDelegate
    End Function

    Protected Overrides Function CreateElement() As XElement
        Return <cw:TableItemDefinition Id=<%= Guid.NewGuid %>/>
    End Function

    ''' <summary>
    ''' Set once a non-empty mapper is built. Later calls return it as is, so changes made to the
    ''' assignment definitions afterwards are not picked up by this instance.
    ''' </summary>
    Private _cachedMapper As Func(Of IDictionary(Of String, Object), IDictionary(Of String, Object)) = Nothing

    ''' <summary>
    ''' Builds one transform per assignment definition and registers it under both the variable's Id
    ''' and its EquationVariableName. The returned delegate copies the input into a case-insensitive
    ''' dictionary and then runs the transforms in order, writing each result back into that same
    ''' dictionary.
    ''' </summary>
    Public Function CreateVariableMapper() As Func(Of IDictionary(Of String, Object), IDictionary(Of String, Object))

        ' A cached mapper is reused. The no-op mapper below is never cached, so it is rebuilt on
        ' each call until transforms exist.
        If _cachedMapper IsNot Nothing Then Return _cachedMapper

        Dim transforms As New Dictionary(Of String, Func(Of IDictionary(Of String, Object), Object))
        ' Obtained once here and captured by the expression-based transforms, which use it to
        ' convert the working dictionary before evaluation.
        Dim VariableToObjectMapper = Me.RootSection.Variables.CreateVariableToObjectMapper
        Dim ids As New List(Of String)

        For Each section In AssignmentDefinitions
            Dim id = section.VariableRef
            ' Assignments without a VariableRef contribute no transform, and their variable is
            ' left as it came in.
            If String.IsNullOrEmpty(id) Then Continue For
            Dim name = section.Variable.EquationVariableName

            Dim toObjectTransform As Func(Of IDictionary(Of String, Object), Object)

            Dim sourceVariable = section.SourceVariable
            ' With no source variable, the value comes from the assignment's expression: an empty
            ' expression gives String.Empty, a late-bound expression gives Nothing, and otherwise
            ' the compiled expression is evaluated, optionally through the lookup table.
            If sourceVariable Is Nothing Then

                Dim expression = section.Expression

                If String.IsNullOrEmpty(expression) Then
                    toObjectTransform =
                    Function(dict As IDictionary(Of String, Object))
                        Return String.Empty
                    End Function
                Else
                    ' Late-bound expressions are not evaluated by this mapper; the variable
                    ' receives Nothing.
                    If Expressions.IsLateBoundExpression(expression) Then
                        toObjectTransform =
                        Function(dict As IDictionary(Of String, Object))
                            Return Nothing
                        End Function
                    Else
                        ' Compiled once while the mapper is built, not on each mapping call.
                        Dim evalDelegate = section.Compile(False)
                        If section.LookupTable Is Nothing Then
                            toObjectTransform =
                            Function(dict As IDictionary(Of String, Object))
                                ' Errors are returned as the variable's value instead of being
                                ' thrown, so one failing assignment does not stop the others. A
                                ' failure yields "Mapper error, case 1:" followed by the exception
                                ' message.
                                Try
                                    Dim itemDict = VariableToObjectMapper(dict)
                                    Return CStr(evalDelegate(itemDict))
                                Catch ex As Exception
                                    Return "Mapper error, case 1:" & ex.Message
                                End Try

                            End Function
                        Else
                            Dim lookupDelegate = section.CompileLookup
                            toObjectTransform =
                            Function(dict As IDictionary(Of String, Object))
                                Try
                                    Dim itemDict = VariableToObjectMapper(dict)
                                    ' The evaluated result is converted to a string before the
                                    ' lookup, so the lookup table always receives text.
                                    Dim val = CStr(evalDelegate(itemDict))
                                    Return lookupDelegate(val)
                                Catch ex As Exception
                                    Return "Mapper error, case 2:" & ex.Message
                                End Try
                            End Function
                        End If
                    End If
                End If
            Else
                ' With a source variable, the value is copied by that variable's Id. The
                ' dictionary passed in is the case-insensitive result, so the key match ignores
                ' case.
                Dim sourceVariableId As String = sourceVariable.Id
                If section.LookupTable Is Nothing Then
                    toObjectTransform =
                    Function(dict As IDictionary(Of String, Object))
                        Try
                            ' A missing source value gives String.Empty rather than Nothing or an
                            ' exception.
                            If dict.ContainsKey(sourceVariableId) = False Then Return String.Empty
                            Return dict(sourceVariableId)
                        Catch ex As Exception
                            Return "Mapper error, case 3:" & ex.Message
                        End Try

                    End Function
                Else
                    Dim lookupDelegate = section.CompileLookup
                    toObjectTransform =
                    Function(dict As IDictionary(Of String, Object))
                        Try
                            ' A missing source value is looked up as String.Empty, so the lookup
                            ' table still decides the result.
                            If dict.ContainsKey(sourceVariableId) = False Then
                                Return lookupDelegate(String.Empty)
                            End If
                            Dim val = CStr(dict(sourceVariableId))
                            Return lookupDelegate(val)
                        Catch ex As Exception
                            Return "Mapper error, case 4:" & ex.Message
                        End Try
                    End Function
                End If

            End If

            ' Both keys share one transform, so each assignment runs twice per mapping. For id
            ' "abc" and name "Width", result("abc") is computed first, and then result("Width") is
            ' computed with "abc" already updated. This dictionary uses the default case-sensitive
            ' comparer, unlike the result dictionary.
            transforms(id) = toObjectTransform
            transforms(name) = toObjectTransform
            ' If another assignment has the same id or name, the dictionary keeps the later
            ' transform, while the list keeps both positions, so that transform runs at each of
            ' them.
            ids.Add(id)
            ids.Add(name)
        Next

        ' With no usable assignments, the identity delegate returns the very same input instance,
        ' not a copy.
        If transforms.Count = 0 Then
            'Return NO-OP
            Return Function(input As IDictionary(Of String, Object))
                       Return input
                   End Function 'NO-OP
        End If

        'Return delegate
        Dim mapperDelegate = Function(input As IDictionary(Of String, Object)) As IDictionary(Of String, Object)
                                 ' Keys that differ only in case collapse into one entry, and the
                                 ' later value from the input wins.
                                 Dim result As New Dictionary(Of String, Object)(StringComparer.InvariantCultureIgnoreCase)
                                 input.ToList().ForEach(Sub(kvp)
                                                            ' Entries with a Nothing key are skipped.
                                                            If kvp.Key IsNot Nothing Then
                                                                result(kvp.Key) = kvp.Value
                                                            End If
                                                        End Sub)
                                 ' Order follows AssignmentDefinitions, so an assignment whose
                                 ' expression or source variable names an earlier assigned
                                 ' variable sees that variable's new value.
                                 ids.ForEach(Sub(id As String)
                                                 result(id) = transforms(id)(result)
                                             End Sub)
                                 Return result
                             End Function
        _cachedMapper = mapperDelegate
        Return mapperDelegate
    End Function

End Class
''' <summary>
''' Definition of a reference to a table item, kept in a TableItemReferencesSection container.
''' </summary>
Public Class TableItemReferenceDefinitionSection
    Inherits TableItemDefinitionSectionBase

    Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub
    Friend Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Filed under the Deprecated category; unlike most properties in TableItemDefinitionSection,
    ''' the getter reads TypedValue.
    ''' </summary>
    <PropertyCategory("Deprecated")>
    <IsActivityReference("CreateItemReference")>
    Public Property CreateItemReferenceActivity As ActivitySection
        Get
            Return TypedProperty(Of ActivitySection)("CreateItemReferenceActivity").TypedValue
        End Get
        Set(value As ActivitySection)
            TypedProperty(Of ActivitySection)("CreateItemReferenceActivity").TypedValue = value
        End Set
    End Property
    ''' <summary>
    ''' Each new reference definition element gets a fresh GUID Id.
    ''' </summary>
    Protected Overrides Function CreateElement() As XElement
        Return <cw:TableItemReferenceDefinition Id=<%= Guid.NewGuid %>/>
    End Function

End Class
End Namespace
