' Describes how one kind of table item is identified and populated. Editable settings are stored
' as named section properties. The id and parent-id expressions are compiled into cached delegates
' over a variable dictionary. CreateVariableMapper turns the section's AssignmentDefinitions into
' one cached function that copies an input dictionary and fills in every assigned variable by both
' id and name. The id delegates are rebuilt only when force is passed, and this class never
' rebuilds the mapper once it is stored, so later edits to expressions or assignments are not seen
' by what is already cached.
Imports System.Collections.Generic
Imports System.Linq
Imports SolbeLia.ObveVik.Expressions
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Public Class TableItemDefinitionSection
        Inherits TableItemDefinitionSectionBase

        Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        ''' <summary>
        ''' Relies on the implicit call to the base class's parameterless constructor.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Reports this section as not builtin, in contrast to the builtin container sections in
        ''' this namespace.
        ''' </summary>
        Public Overrides ReadOnly Property IsBuiltinSection As Boolean
            Get
                Return False
            End Get
        End Property

        <PropertyCategory("Behavior")>
        <IsEditableProperty>
        Public Property IncludeComponents As Boolean
            Get
                ' Each property uses the same string key in its getter and setter, so renaming the
                ' key on one side only would split the value in two. Getters in this class read
                ' CachedValue, while setters assign TypedValue.
                Return TypedProperty(Of Boolean)("IncludeComponents").CachedValue
            End Get
            Set(ByVal value As Boolean)
                TypedProperty(Of Boolean)("IncludeComponents").TypedValue = value
            End Set
        End Property

        <IsProfileSectionReference>
        <PropertyCategory("Behavior")>
        Public Property InheritFromTableItemDefinition As TableItemDefinitionSection
            Get
                ' Stores a reference to another item definition section rather than a plain value,
                ' as the IsProfileSectionReference attribute marks.
                Return TypedProperty(Of TableItemDefinitionSection)("InheritFromTableItemDefinition").CachedValue
            End Get
            Set(ByVal value As TableItemDefinitionSection)
                TypedProperty(Of TableItemDefinitionSection)("InheritFromTableItemDefinition").TypedValue = value
            End Set
        End Property

        <PropertyCategory("Behavior")>
        Public Property PromoteComponents As Boolean
            Get
                ' Stored under its own key like the other Boolean flags. This class does not read
                ' it anywhere else.
                Return TypedProperty(Of Boolean)("PromoteComponents").CachedValue
            End Get
            Set(ByVal value As Boolean)
                TypedProperty(Of Boolean)("PromoteComponents").TypedValue = value
            End Set
        End Property

        <PropertyCategory("Behavior")>
        <IsEditableProperty>
        Public Property RepresentsItem As Boolean
            Get
                ' Read only through this property in this class; no member here combines it with
                ' the id expressions.
                Return TypedProperty(Of Boolean)("RepresentsItem").CachedValue
            End Get
            Set(ByVal value As Boolean)
                TypedProperty(Of Boolean)("RepresentsItem").TypedValue = value
            End Set
        End Property

        <PropertyCategory("Advanced")>
        <IsEditableProperty>
        Public Property TreatAsChildItem As Boolean
            Get
                ' Categorised as Advanced and editable, as are the id-related settings below it.
                Return TypedProperty(Of Boolean)("TreatAsChildItem").CachedValue
            End Get
            Set(value As Boolean)
                TypedProperty(Of Boolean)("TreatAsChildItem").TypedValue = value
            End Set
        End Property

        <IsEditableProperty>
        <PropertyCategory("Advanced")>
        Public Property RequiresDirectParentItem As Boolean
            Get
                Return TypedProperty(Of Boolean)("RequiresDirectParentItem").CachedValue
            End Get
            Set(value As Boolean)
                TypedProperty(Of Boolean)("RequiresDirectParentItem").TypedValue = value
            End Set
        End Property


        ''' <summary>
        ''' Holds a reference to a VariableSection, not a value, so the stored property keeps track
        ''' of a section.
        ''' </summary>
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
        ''' <summary>
        ''' The IsActivityReference attribute associates this reference with the "CreateItem"
        ''' activity.
        ''' </summary>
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


        <PropertyCategory("Advanced")>
        <IsEditableProperty>
        Public Property ItemIdExpression As String
            Get
                ' Uses the untyped string property. IsAbstract, IsTopLevelAuxiliaryItem and
                ' CompileIdDelegate all read this value.
                Return [Property]("ItemIdExpression").CachedValue
            End Get
            Set(value As String)
                ' Assigning a new expression does not refresh a delegate already cached by
                ' CompileIdDelegate. Call it with force = True afterwards.
                [Property]("ItemIdExpression").Value = value
            End Set
        End Property
        <IsEditableProperty>
        <PropertyCategory("Advanced")>
        Public Property TreatAsGlobalId As Boolean
            Get
                ' In this class it is read only by IsTopLevelAuxiliaryItem, where it makes a
                ' classified item that has an id expression count as top-level auxiliary.
                Return TypedProperty(Of Boolean)("TreatAsGlobalId").CachedValue
            End Get
            Set(value As Boolean)
                TypedProperty(Of Boolean)("TreatAsGlobalId").TypedValue = value
            End Set
        End Property

        <PropertyCategory("Advanced")>
        <IsEditableProperty>
        Public Property ParentIdExpression As String
            Get
                ' CompileParentIdDelegate compiles this value. As with ItemIdExpression, an
                ' already cached delegate does not see a change until force is passed.
                Return [Property]("ParentIdExpression").CachedValue
            End Get
            Set(value As String)
                [Property]("ParentIdExpression").Value = value
            End Set
        End Property
        ''' <summary>
        ''' Unlike its neighbours, this property carries ProfileSectionProperty instead of
        ''' IsEditableProperty.
        ''' </summary>
        <ProfileSectionProperty()>
        <PropertyCategory("Advanced")>
        Public Property TreatAsGlobalParentId As Boolean
            Get
                Return TypedProperty(Of Boolean)("TreatAsGlobalParentId").CachedValue
            End Get
            Set(value As Boolean)
                TypedProperty(Of Boolean)("TreatAsGlobalParentId").TypedValue = value
            End Set
        End Property

        Public ReadOnly Property IsAbstract As Boolean
            Get
                ' True only when the definition has neither a classification nor an id expression.
                ' For example, Classification Nothing with ItemIdExpression "" gives True, while
                ' setting either one gives False.
                Return (Me.Classification Is Nothing) And String.IsNullOrEmpty(ItemIdExpression)
            End Get
        End Property

        Public ReadOnly Property IsTopLevelAuxiliaryItem As Boolean
            Get
                ' Without an id expression the item is never top-level auxiliary. With one, it is
                ' auxiliary when it has no classification or when TreatAsGlobalId is set. Example:
                ' an id expression, a classification and TreatAsGlobalId False give False, and
                ' switching TreatAsGlobalId to True gives True.
                If String.IsNullOrEmpty(ItemIdExpression) Then
                    Return False
                Else
                    Return (Me.Classification Is Nothing) Or TreatAsGlobalId
                End If
            End Get
        End Property


        ''' <summary>
        ''' Stays Nothing until CompileIdDelegate first runs, then keeps the compiled id delegate
        ''' between calls.
        ''' </summary>
        Private _cachedIdDelegate As Func(Of System.Collections.IDictionary, Object)

        ''' <summary>
        ''' Compiles (on demand) and returns a delegate to compute the item id from a dictionary of variables.
        ''' </summary>
        ''' <param name="force">Force recompiling the delegate.</param>
        Public Function CompileIdDelegate(Optional force As Boolean = False) As Func(Of System.Collections.IDictionary, Object)
            ' Recompiles when forced or when nothing is cached yet. The force flag is also passed
            ' on to CompileExpression, together with RootSection and the expression text.
            If (force Or _cachedIdDelegate Is Nothing) Then
                _cachedIdDelegate = ObveVik.AssignVariableValueSection.CompileExpression(Me.RootSection, Me.ItemIdExpression, force)
            End If
            Return _cachedIdDelegate
        End Function

        ''' <summary>
        ''' Separate cache for the parent-id delegate, so forcing one delegate leaves the other
        ''' untouched.
        ''' </summary>
        Private _cachedParentIdDelegate As Func(Of System.Collections.IDictionary, Object)

        ''' <summary>
        ''' Compiles (on demand) and returns a delegate to compute the item's parent id from a dictionary of variables.
        ''' </summary>
        ''' <param name="force">Force recompiling the delegate.</param>
        Public Function CompileParentIdDelegate(Optional force As Boolean = False) As Func(Of System.Collections.IDictionary, Object)
            ' Same caching rule as CompileIdDelegate, applied to ParentIdExpression.
            If (force Or _cachedParentIdDelegate Is Nothing) Then
                _cachedParentIdDelegate = ObveVik.AssignVariableValueSection.CompileExpression(Me.RootSection, Me.ParentIdExpression, force)
            End If
            Return _cachedParentIdDelegate
        End Function
        Protected Overrides Function CreateElement() As XElement
            Dim e = GetXmlNamespace(cw).GetName("TableItemDefinition")
            ' XAttribute converts the GUID to its string form, giving each new definition a
            ' distinct Id.
            Return New XElement(e,
                                New XAttribute("Id", Guid.NewGuid),
                New XAttribute(XNamespace.Xmlns + "cw", GetXmlNamespace(cw).NamespaceName))
        End Function


        ''' <summary>
        ''' Cached result of CreateVariableMapper. It is set only when at least one assignment was
        ''' mapped.
        ''' </summary>
        Private _cachedMapper As Func(Of IDictionary(Of String, Object), IDictionary(Of String, Object)) = Nothing


        ''' <summary>
        ''' Creates a function that will return a dictionary of variables to objects (variable names and or ids to values) 
        ''' defined in the AssignVariableValueSection in the Profile's item represented by the current TableItemDefinitionSection. 
        ''' These are the variables that the macro relies on. The input and output dictionaries are not the same, the output must contain all the variables 
        ''' we know of even if no value was assigned to them.
        ''' </summary>
        Public Function CreateVariableMapper() As Func(Of IDictionary(Of String, Object), IDictionary(Of String, Object))

            ' Once built, the mapper is returned on every later call, so assignments added or
            ' changed afterwards are not picked up.
            If _cachedMapper IsNot Nothing Then
                Return _cachedMapper
            End If

            ' Maps both the variable id and its equation name to the one function that produces
            ' that variable's value.
            Dim map As New Dictionary(Of String, Func(Of IDictionary(Of String, Object), Object))()
            ' Converts the string-keyed working dictionary into the form the compiled expression
            ' evaluators take. It is built once and captured by the expression cases below.
            Dim variablesToObjectMapper = Me.RootSection.Variables.CreateVariableToObjectMapper()
            ' Keys to evaluate, in assignment order, with each assignment adding its id and then
            ' its name. The returned mapper computes values in exactly this order.
            Dim enabledVariables As New List(Of String)

            For Each assignedVariable As ObveVik.AssignVariableValueSection In AssignmentDefinitions

                Dim variableId = assignedVariable.VariableRef

                ' A skipped assignment contributes no key to the output, even though its variable
                ' may exist in the profile.
                If String.IsNullOrEmpty(variableId) Then
                    'We are going to add the mapping only if we have an id
                    Continue For
                End If

                Dim variableName = assignedVariable.Variable.EquationVariableName
                Dim sourceVariable = assignedVariable.SourceVariable

                Dim variableMappingFunction As Func(Of IDictionary(Of String, Object), Object)

                ' With no source variable, the value comes from the assignment's own expression.
                ' An empty expression gives "". A late-bound expression gives Nothing. Otherwise
                ' the compiled expression is evaluated, and its result may be passed through the
                ' lookup table.
                If sourceVariable Is Nothing Then
                    'Compile time bound to an expression
                    Dim valueExpression = assignedVariable.Expression
                    If String.IsNullOrEmpty(valueExpression) Then
                        variableMappingFunction = Function(ByVal dict As IDictionary(Of String, Object)) String.Empty
                    Else
                        If (Expressions.IsLateBoundExpression(valueExpression)) Then
                            variableMappingFunction = Function(ByVal dict As IDictionary(Of String, Object)) Nothing
                        Else
                            ' Compiled once here with False, outside the returned lambdas, so
                            ' every mapper call reuses the same evaluator.
                            Dim valueEvaluator = assignedVariable.Compile(False)
                            Dim lookupTable = assignedVariable.LookupTable

                            If lookupTable Is Nothing Then
                                ' The evaluator sees the whole working dictionary, including
                                ' values written by earlier assignments in the same call, and its
                                ' result is converted with CStr.
                                variableMappingFunction = Function(ByVal dict As IDictionary(Of String, Object))
                                                              Try
                                                                  Dim expression = valueExpression
                                                                  Dim l2 = variablesToObjectMapper(dict)

                                                                  Dim value = valueEvaluator(l2)
                                                                  Return CStr(value)
                                                              Catch ex As Exception
                                                                  ' Errors do not propagate. In place of the
                                                                  ' variable's value, the caller receives text
                                                                  ' starting with "Mapper error, case 1:" followed by
                                                                  ' the exception message.
                                                                  Return "Mapper error, case 1:" + ex.Message
                                                              End Try
                                                          End Function
                            Else
                                ' The lookup receives the evaluated expression as a string, and
                                ' its result is returned without conversion.
                                Dim lookupFunction = assignedVariable.CompileLookup()
                                variableMappingFunction = Function(ByVal dict As IDictionary(Of String, Object))
                                                              Try
                                                                  Dim l2 = variablesToObjectMapper(dict)
                                                                  Dim expression = CStr(valueEvaluator(l2))
                                                                  Dim value = lookupFunction(expression)
                                                                  Return value
                                                              Catch ex As Exception
                                                                  Return "Mapper error, case 2:" + ex.Message
                                                              End Try
                                                          End Function
                            End If
                        End If
                    End If
                Else
                    ' Late bound lookup
                    Dim sourceVariableRef = DirectCast(sourceVariable, XmlElementSectionBase).Id
                    ' The source variable's Id is the key read from the working dictionary, and
                    ' that dictionary compares keys without regard to case.
                    Dim lookupTable = assignedVariable.LookupTable

                    If lookupTable Is Nothing Then
                        ' simple assignment var1 = var2
                        variableMappingFunction = Function(ByVal dict As IDictionary(Of String, Object))
                                                      Try
                                                          ' A missing source variable yields "" rather than
                                                          ' Nothing. For example, with source Id "s1" and
                                                          ' input {s1: 5}, the assigned variable becomes 5;
                                                          ' with an empty input it becomes "".
                                                          If dict.ContainsKey(sourceVariableRef) Then
                                                              Return dict(sourceVariableRef)
                                                          Else
                                                              Return String.Empty
                                                          End If

                                                      Catch ex As Exception
                                                          Return "Mapper error, case 3:" + ex.Message
                                                      End Try
                                                  End Function
                    Else
                        ' Lookup table. Var1 = lookup something from var2
                        Dim lookupFunction = assignedVariable.CompileLookup()
                        variableMappingFunction = Function(ByVal dict As IDictionary(Of String, Object))
                                                      Try
                                                          ' When the source is missing, "" is passed to the
                                                          ' lookup, so the lookup table decides the value for
                                                          ' an unset source.
                                                          If dict.ContainsKey(sourceVariableRef) Then
                                                              ' If CStr cannot convert the stored value, it
                                                              ' throws, and the result is the case 4 error text.
                                                              Dim sourceVariableValue = CStr(dict(sourceVariableRef))
                                                              Return lookupFunction(sourceVariableValue)
                                                          Else
                                                              Return lookupFunction(String.Empty)
                                                          End If

                                                      Catch ex As Exception
                                                          Return "Mapper error, case 4:" + ex.Message
                                                      End Try
                                                  End Function
                    End If
                End If

                'The source may have assigned the id, not the name or viceversa, assign to both if necessary.
                map(variableId) = variableMappingFunction
                ' When the id and the name are the same string, this write repeats the previous
                ' one and enabledVariables holds the key twice, so the function runs twice per
                ' call.
                map(variableName) = variableMappingFunction
                enabledVariables.Add(variableId)
                enabledVariables.Add(variableName)
            Next


            ' With nothing mapped, the input dictionary itself is returned rather than a copy.
            ' This identity function is not cached, so the loop above runs again on every call.
            If map.Count = 0 Then
                Return Function(ByVal input As IDictionary(Of String, Object)) input
            End If

            Dim value1 = Function(ByVal input As IDictionary(Of String, Object)) As IDictionary(Of String, Object)
                             ' Keys are case-insensitive, so input keys such as "Price" and
                             ' "price" collapse into one entry, and whichever the input enumerates
                             ' last wins.
                             Dim result = New Dictionary(Of String, Object)(StringComparer.InvariantCultureIgnoreCase)
                             ' Copies every input pair except those whose key is Nothing, so the
                             ' caller's dictionary is never modified.
                             input.ToList.ForEach(Sub(kvp)
                                                      If (kvp.Key IsNot Nothing) Then
                                                          result(kvp.Key) = kvp.Value
                                                      End If
                                                  End Sub)
                             ' Each mapping reads result as it stands, in enabledVariables order,
                             ' so a later assignment can read a value an earlier one just wrote.
                             ' Example: assignment A (ref "a", name "Alpha") copies source "s",
                             ' and B's expression reads "a". With input {s: 1}, A writes a = 1 and
                             ' Alpha = 1 before B runs, so B sees a = 1.
                             enabledVariables.ForEach(Sub(id)
                                                          result(id) = map(id)(result)
                                                      End Sub)
                             Return result
                         End Function

            ' AddressOf wraps the lambda's Invoke in a delegate of the declared return type. One
            ' such delegate is cached and a second is returned, and both call the same lambda.
            _cachedMapper = AddressOf value1.Invoke

            Return AddressOf value1.Invoke

        End Function

    End Class
End Namespace
