' Wraps one profile-defined variable so the application can read its value source, read-only
' state, default value and validation state. The constructor resolves the read, write and legacy
' targets from the definition and then builds a type-specific proxy. That proxy handles clearing
' and default values, and CreateVariableType picks it from the definition's type section. Derived
' classes supply the variable sources and the cache collections. IsReadOnly and TopmostValueSource
' weigh those caches against the current ValueSource. Validation results are recomputed on demand
' through Validate, and IsValid calls it on every read.
Imports System.Activities.Presentation.Model
Imports System.Linq.Expressions
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.ObveVik.Profile
Imports SolbeLia.Library.Common
Imports SolbeLia.Interfaces.Application
Imports System.ComponentModel
Imports System.Reactive.Linq

Namespace SolbeLia.ObveVik

    Partial Public MustInherit Class VariableProxy
        Implements IDisposable, INotifyPropertyChanged
        Implements IVariable
        ''' <summary>
        ''' Event is raised when a related cache item value has changed.
        ''' </summary>
        ''' <remarks>
        ''' <para>This is not raised if the variable itself is changed. However, if the variable value is set only in the application, NO events will be raised,</para>
        ''' <para>During custom action execution, the values are read out from cache items into the variables before the custom action is executed.</para>
        ''' <para>So lets say a Generate Components variable (Component Style) has value of filter property value H5 * and there are parts with H5 values of 10 and 20.</para>
        ''' <para>During custom action execution the particved styles variable will have value of: "Component_10,Component_20" the value is set by the component element sources setting.</para>
        ''' <para>If instead of changing the variable value in the application (UI), we changed the filter property value to H5 = 10 and executed the component. The component style variable will be
        ''' changed to "Component_10"</para>
        ''' </remarks>
        Public Event RelatedCacheItemChanged As RelatedCacheItemChangedEventHandler

        ''' <summary>
        ''' Raised through OnPropertyChanged. OnValueSourceChanged raises it for both ValueSource
        ''' and IsReadOnly because the read-only state is computed from the value source.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Kept for the proxy's lifetime. Description, Type, Validations and IsReadOnly are all
        ''' read from it on demand, so these properties always reflect the current section object.
        ''' </summary>
        Private _definition As VariableSection

        Private _variableType As VariableTypeProxy

        ''' <summary>
        ''' Holds a deferred LINQ query, not a materialized list. Each enumeration re-runs
        ''' IsEnabled, IsEnabledWithValue and IsValid against the value captured when Validate built
        ''' it.
        ''' </summary>
        Private _validationErrors As IEnumerable(Of VariableValidationType)
        ''' <summary>
        ''' Remembers the value that the last full validation pass was run against.
        ''' </summary>
        Private _previousValidationValue As String

        ''' <summary>
        ''' Combined with a bitwise Or over every failing validation's level. IsValid then tests
        ''' only the Error flag of this combined value.
        ''' </summary>
        Private _validationLevel As ValidationLevel

        Private _validationMessage As String

        ''' <summary>
        ''' The three target lists are resolved once in the constructor. Targets added to the
        ''' definition later are not seen by IsReadOnly, TopmostValueSource or CopyLegacyDatas.
        ''' </summary>
        Private _readValueFrom As IEnumerable(Of VariableTargetSection)
        Private _writeValueTo As IEnumerable(Of VariableTargetSection)
        Private _legacyDatas As IEnumerable(Of VariableTargetSection)

        ''' <summary>
        ''' Starts as NotSet. TopmostValueSource treats NotSet specially by inspecting the caches,
        ''' and IsReadOnly performs no cache checks for it.
        ''' </summary>
        Private _valueSource As VariableValueSource = VariableValueSource.NotSet

        ''' <summary>
        ''' Used only to obtain the DefaultValueType for this variable's definition.
        ''' </summary>
        Public MustOverride ReadOnly Property ProxySource As IVariableSource

        ''' <summary>
        ''' ResetInitialValue iterates all of these, while the parameterless Validate uses only the
        ''' first one.
        ''' </summary>
        Public MustOverride ReadOnly Property VariableSources As IEnumerable(Of IVariableSource)

        Public MustOverride ReadOnly Property Exists As Boolean Implements IVariable.Exists

        ''' <summary>
        ''' The definition fields must be assigned before CreateVariableType runs, because every
        ''' type proxy is constructed with a reference to this partially initialised object.
        ''' </summary>
        Protected Sub New(definition As VariableSection, initialValue As String)

            _definition = definition
            ' _id and _name are ReadOnly fields, so the constructor is the only place they can be
            ' assigned.
            _id = definition.Id
            _name = definition.Name

            _readValueFrom = _definition.ResolveValueSources()
            _writeValueTo = definition.ResolveValueTargets()
            _legacyDatas = definition.ResolveLegacyDatas()

            _initialValue = initialValue


            ' A missing list becomes a UserFriendlyException whose text tells the user to check
            ' the variable in the Profile Editor. Any other failure, including an unknown type
            ' section, becomes an InitializingVariableTypeFailedException carrying the variable Id
            ' and the original exception.
            Try
                _variableType = CreateVariableType()
            Catch exp As ListNotFoundException
                Dim message As New System.Text.StringBuilder()
                message.AppendFormat("Error occured when trying to create variale {0}:", definition.Name)
                message.Append(vbNewLine)
                message.AppendLine(exp.Message)
                message.AppendLine()
                message.AppendLine("Please use the Profile Editor to verify the variable is defined correctly.")

                Throw New UserFriendlyException(message.ToString(), exp)
            Catch exp As Exception
                Throw New InitializingVariableTypeFailedException(String.Format("Failed to create variable type for variable {0} ""{1}"": {2}", definition.Id, definition.Name,
                                             exp.Message), definition.Id, exp)
            End Try


        End Sub

        ''' <summary>
        ''' Set once by the constructor and cleared only by ResetInitialValue.
        ''' </summary>
        Private _initialValue As String

        Protected ReadOnly Property InitialValue As String
            Get
                Return Me._initialValue
            End Get
        End Property

        ''' <summary>
        ''' Clears the local copy and also asks every variable source to drop its stored initial
        ''' value for this Id, so both layers stay in step.
        ''' </summary>
        Protected Sub ResetInitialValue()
            _initialValue = Nothing
            For Each vs In VariableSources
                vs.ResetInitialValue(Id)
            Next
        End Sub

        Public ReadOnly Property Name As String Implements IVariable.Name
            Get
                Return _name
            End Get
        End Property

        ''' <summary>
        ''' Private but implementing the interface, so it is reachable only through IVariable. It is
        ''' True for both Nothing and an empty string.
        ''' </summary>
        Private ReadOnly Property IsEmpty As Boolean Implements IVariable.IsEmpty
            Get
                Return String.IsNullOrEmpty(Me.Value)
            End Get
        End Property

        Public ReadOnly Property Id As String
            Get
                Return _id
            End Get
        End Property


        Public ReadOnly Property Definition As VariableSection
            Get
                Return Me._definition
            End Get
        End Property

        Public ReadOnly Property VariableType As VariableTypeProxy
            Get
                Return Me._variableType
            End Get
        End Property

        ''' <summary>
        ''' Gets whether a tooltip is defined for the Variable
        ''' </summary>
        ''' <value>Returns True if a tooltip is defined; otherwise, returns False.</value>
        Public ReadOnly Property HasToolTip() As Boolean
            Get
                Return Not String.IsNullOrEmpty(Definition.Description)
            End Get
        End Property


        ''' <summary>
        ''' Gets a tooltip to display for the Variable when the mouse is over the user interface (UI) object associated with the variable or when a control has focus.
        ''' </summary>
        ''' <value>A string containing a tooltip.</value>
        Public ReadOnly Property ToolTip() As String
            Get
                Return Me._definition.Description
            End Get
        End Property

        ''' <summary>
        ''' Recomputed on every access by asking ProxySource for the default for this definition. It
        ''' may return Nothing, which HasDefaultValue checks for.
        ''' </summary>
        Public ReadOnly Property DefaultValueType As DefaultValueType
            Get
                Return ProxySource.DefaultValueType(Me.Definition)
            End Get
        End Property

        ''' <summary>
        ''' Checks run in a fixed order: a missing type proxy means False, a type-level override
        ''' means True, and otherwise the answer comes from DefaultValueType, with Nothing treated
        ''' as False.
        ''' </summary>
        Public ReadOnly Property HasDefaultValue As Boolean
            Get
                If VariableType Is Nothing Then
                    'some variable types do not have a source
                    Return False
                End If

                If VariableType.OverrideHasDefaultValue Then
                    Return True
                End If


                If Me.DefaultValueType Is Nothing Then
                    Return False
                End If

                Return Me.DefaultValueType.HasDefaultValue
            End Get
        End Property


        ''' <summary>
        ''' Copies the value of each defined Legacy Data setting into the  variable object.
        ''' </summary>
        Public Sub CopyLegacyDatas()
            ' Nothing and an empty list both mean there is nothing to migrate.
            If Me.LegacyDatas Is Nothing OrElse Me.LegacyDatas.Count = 0 Then
                Return
            End If

            ' Each non-empty legacy value is cleared at its target and then written into Value. If
            ' legacy targets A="x" and B="y" both hold values, both end up empty and Value ends as
            ' "y", because the last one processed wins.
            For Each ld In Me.LegacyDatas
                Dim ldValue As String = Me(ld)
                If Not String.IsNullOrEmpty(ldValue) Then
                    Me(ld) = String.Empty
                    Me.Value = ldValue
                End If
            Next
        End Sub


        Public Overridable Sub ApplyDefaultValue(force As Boolean)
            ' Legacy values are migrated first, so they are already in Value before any default is
            ' considered.
            CopyLegacyDatas()

            ' With force True the type proxy's ForceDefaultValue is called, otherwise its
            ' ApplyDefaultValue. Neither is called when HasDefaultValue is False.
            If HasDefaultValue Then
                If force Then
                    VariableType.ForceDefaultValue()
                Else
                    VariableType.ApplyDefaultValue()
                End If
            End If

        End Sub

        ''' <summary>
        ''' Recomputes the error list, message and level for the current value from the given
        ''' validation types.
        ''' </summary>
        Friend Sub Validate(validationTypes As IEnumerable(Of VariableValidationType))
            ' Without any validation types the state resets to no errors, an empty message and the
            ' Information level, so IsValid then reports True.
            If validationTypes Is Nothing OrElse validationTypes.Count = 0 Then
                _validationErrors = New VariableValidationType() {}
                _validationMessage = String.Empty
                _validationLevel = ValidationLevel.Information

                Return
            End If

            Dim varValue = Me.Value

            If Not Object.Equals(_valueSource, _previousValidationValue) Then
                _previousValidationValue = varValue
                ' A validation counts as an error only if it is enabled, applies to this
                ' particular value, and rejects it.
                _validationErrors = validationTypes.Where(Function(vt) vt.IsEnabled AndAlso vt.IsEnabledWithValue(varValue) AndAlso Not vt.IsValid(varValue))
                ' One invalid message per failing validation, joined with newlines. Two failures
                ' give two lines.
                _validationMessage = String.Join(vbNewLine, _validationErrors.Select(Function(vt) vt.EffectiveInvalidMessage))
                ' Starts from Information and Ors in each failing validation's parent level. If
                ' one failure is a warning and another an error, the result carries the Error
                ' flag.
                _validationLevel = _validationErrors.Aggregate(ValidationLevel.Information, Function(level, vt) level Or vt.Parent.Level)
            End If


        End Sub

        ''' <summary>
        ''' Validates the variable
        ''' </summary>   
        Friend Sub Validate()

            ' Only the first variable source provides validation types. With no sources the method
            ' returns early and leaves the previous validation state untouched.
            Dim varSource As VariableSource = Me.VariableSources.FirstOrDefault()

            If varSource Is Nothing Then
                Exit Sub
            End If

            Dim validationTypes = varSource.GetValidationTypes(Me.Id)

            Validate(validationTypes)
        End Sub

        Public ReadOnly Property ValidationLevel As ValidationLevel
            Get
                Return Me._validationLevel
            End Get
        End Property

        Public ReadOnly Property ValidationMessage As String
            Get
                Return _validationMessage
            End Get
        End Property

        Public ReadOnly Property ValidationResults As IEnumerable(Of String)
            Get
                ' For each source that returns a proxy for the type's variable Id, the invalid
                ' message of every validation in the definition is added. With two such sources
                ' and three validations the list holds six messages.
                Dim _list As New List(Of String)
                For Each source In VariableSources


                    ' Sources that return Nothing for this Id are skipped.
                    Dim varProxy = source(Me.Definition.Type.Variable.Id)

                    If varProxy Is Nothing Then
                        Continue For

                    End If

                    Dim value = varProxy.Value

                    For Each valition As VariableValidationSection In Me.Definition.Validations
                        _list.Add(valition.Type.InvalidMessage)
                    Next
                Next
                Return _list
            End Get
        End Property



        ''' <summary>
        ''' When OverrideIsValid is True, IsValid returns IsValidOverride directly and no validation
        ''' runs.
        ''' </summary>
        Public Property OverrideIsValid As Boolean
        Public Property IsValidOverride As Boolean
        Public ReadOnly Property IsValid As Boolean Implements IVariable.IsValid
            Get
                If OverrideIsValid Then
                    Return IsValidOverride
                End If

                ' Validation is re-run on each read, so IsValid reflects the current value rather
                ' than a cached result.
                Validate()
                Return (_validationLevel And ValidationLevel.Error) <> ValidationLevel.Error
            End Get
        End Property

        ''' <summary>
        ''' Maps the definition's type section to the matching proxy class. The TypeOf tests run in
        ''' order and the first match wins.
        ''' </summary>
        Private Function CreateVariableType() As VariableTypeProxy

            Dim typeDefType As VariableTypeSection = Me._definition.Type
            Dim vartype As VariableTypeProxy

            If TypeOf typeDefType Is TextVariableTypeSection Then
                vartype = New TextVariableTypeProxy(Me, DirectCast(typeDefType, TextVariableTypeSection))
            ElseIf TypeOf typeDefType Is ListVariableTypeSection Then
                vartype = New ListVariableTypeProxy(Me, DirectCast(typeDefType, ListVariableTypeSection))
            ElseIf TypeOf typeDefType Is ToggleVariableTypeSection Then
                vartype = New ToggleVariableTypeProxy(Me, DirectCast(typeDefType, ToggleVariableTypeSection))
            ElseIf TypeOf typeDefType Is UserVariableTypeSection Then
                vartype = New UserVariableTypeProxy(Me, DirectCast(typeDefType, UserVariableTypeSection))
            ElseIf TypeOf typeDefType Is ImageVariableTypeSection Then
                vartype = New ImageVariableTypeProxy(Me, DirectCast(typeDefType, ImageVariableTypeSection))
            ElseIf TypeOf typeDefType Is LabelVariableTypeSection Then
                vartype = New LabelVariableTypeProxy(Me, DirectCast(typeDefType, LabelVariableTypeSection))
            ElseIf TypeOf typeDefType Is NumberSequenceVariableTypeSection Then
                vartype = New NumberSequenceVariableTypeProxy(Me, DirectCast(typeDefType, NumberSequenceVariableTypeSection))
            ElseIf TypeOf typeDefType Is ColorVariableTypeSection Then
                vartype = New ColorVariableTypeProxy(Me, DirectCast(typeDefType, ColorVariableTypeSection))
            ElseIf TypeOf typeDefType Is DateVariableTypeSection Then
                vartype = New DateVariableTypeProxy(Me, DirectCast(typeDefType, DateVariableTypeSection))
            ElseIf TypeOf typeDefType Is DimensionLinkVariableTypeSection Then
                vartype = New DimensionLinkVariableTypeProxy(Me, DirectCast(typeDefType, DimensionLinkVariableTypeSection))
            ElseIf TypeOf typeDefType Is MaterialVariableTypeSection Then
                vartype = New MaterialVariableTypeProxy(Me, DirectCast(typeDefType, MaterialVariableTypeSection))
            ElseIf TypeOf typeDefType Is FormatVariableTypeSection Then
                vartype = New FormatVariableTypeProxy(Me, DirectCast(typeDefType, FormatVariableTypeSection))
            ElseIf TypeOf typeDefType Is SelectorVariableTypeSection Then
                vartype = New SelectorVariableTypeProxy(Me, DirectCast(typeDefType, SelectorVariableTypeSection))
            ElseIf TypeOf typeDefType Is CommandVariableTypeSection Then
                vartype = New CommandVariableTypeProxy(Me, DirectCast(typeDefType, CommandVariableTypeSection))

            Else
                ' Unknown section types end here. If the type section is Nothing, every TypeOf
                ' test fails and calling GetType on it throws. The constructor wraps either
                ' exception in an InitializingVariableTypeFailedException.
                Throw New InvalidOperationException("Invalid variable type: " & typeDefType.GetType.ToString())
            End If

            Return vartype

        End Function

        Protected ReadOnly Property ReadValueFrom As IEnumerable(Of VariableTargetSection)
            Get
                Return _readValueFrom
            End Get
        End Property

        Friend ReadOnly Property WriteValueTo As IEnumerable(Of VariableTargetSection)
            Get
                Return _writeValueTo
            End Get
        End Property

        Protected ReadOnly Property LegacyDatas As IEnumerable(Of VariableTargetSection)
            Get
                Return _legacyDatas
            End Get
        End Property


        ''' <summary>
        ''' Gets value whether this variable can be deleted from the UI
        ''' </summary>
        ''' <value><c>true</c> if this variable can be deleted from the UI; otherwise, <c>false</c>.</value>
        Public ReadOnly Property CanBeDeleted As Boolean
            Get
                ' Decided entirely by the type proxy.
                Return VariableType.CanBeDeleted
            End Get
        End Property

        Public Overridable ReadOnly Property IsEnabled As Boolean
            Get
                ' Text variables stay enabled even when IsReadOnly is True. Every other type is
                ' enabled only when it is not read-only.
                If TypeOf VariableType Is TextVariableTypeProxy Then
                    Return True
                End If
                Return Not IsReadOnly
            End Get
        End Property

        ''' <summary>
        ''' A read-only definition wins outright, and a variable without read targets is writable.
        ''' Otherwise each read target is checked against the current ValueSource. The variable is
        ''' read-only as soon as one target has a source that does not fit that ValueSource, or the
        ''' cache collection it needs is empty.
        ''' </summary>
        Public ReadOnly Property IsReadOnly As Boolean Implements IVariable.IsReadOnly
            Get
                If Me.Definition.IsReadOnly Then
                    Return True
                End If

                Dim readValueFrom = Me.ReadValueFrom
                If readValueFrom Is Nothing Then
                    Return False
                End If


                For Each readTargetSection In readValueFrom
                    ' Only these four ValueSource values are checked. For NotSet or any other
                    ' value the loop skips every target and the result is False.
                    Select Case Me.ValueSource
                        Case VariableValueSource.DocumentCustomProperty
                            Select Case (readTargetSection.ValueSource)
                                Case VariableValueSource.ActionLastExecution, VariableValueSource.DocumentCustomProperty, VariableValueSource.DocumentProperty, VariableValueSource.ConfigurationProperty
                                    ' Example: if ValueSource is DocumentCustomProperty and a read
                                    ' target is DocumentProperty, the variable is read-only only
                                    ' when there are no model caches. With at least one model
                                    ' cache the next target is checked.
                                    If ModelCaches.Count = 0 Then Return True
                                Case VariableValueSource.ActionGlobalPreference
                                    If GlobalCaches.Count = 0 Then Return True
                                Case Else
                                    Return True

                            End Select


                        Case VariableValueSource.ConfigurationCustomProperty
                            Select Case readTargetSection.ValueSource
                                Case VariableValueSource.ActionLastExecution, VariableValueSource.ConfigurationCustomProperty, VariableValueSource.DocumentProperty, VariableValueSource.ConfigurationProperty
                                    ' The configuration custom property branch needs configuration
                                    ' caches rather than model caches for the same group of target
                                    ' sources.
                                    If ConfigurationCaches.Count = 0 Then Return True
                                Case VariableValueSource.ActionGlobalPreference
                                    If GlobalCaches.Count = 0 Then Return True
                                Case Else
                                    Return True

                            End Select

                        Case VariableValueSource.TemporaryTarget
                            Select Case readTargetSection.ValueSource
                                Case VariableValueSource.ActionGlobalPreference
                                    If GlobalCaches.Count = 0 Then Return True
                                Case VariableValueSource.ActionLastExecution, VariableValueSource.TemporaryTarget
                                    'if there is no temporary target, we give it a second chance.
                                    If ItemCaches.Count = 0 Then Return True
                                Case Else
                                    Return True
                            End Select
                        Case VariableValueSource.TemporaryTargetLink
                            Select Case readTargetSection.ValueSource
                                Case VariableValueSource.ActionGlobalPreference
                                    If GlobalCaches.Count = 0 Then Return True
                                Case VariableValueSource.ActionLastExecution, VariableValueSource.TemporaryTargetLink
                                    'If there is no temporary target , we give it a second chance
                                    If ItemReferenceCaches.Count = 0 Then Return True
                                Case Else
                                    Return True
                            End Select
                    End Select

                Next

                Return False
            End Get
        End Property


        ''' <summary>
        ''' These cache collections are supplied by derived classes. IsReadOnly and
        ''' TopmostValueSource test them for emptiness or look values up in them.
        ''' </summary>
        Protected MustOverride ReadOnly Property GlobalCaches As IEnumerable(Of Cache)
        Protected MustOverride ReadOnly Property ConfigurationCaches As IEnumerable(Of Cache)
        Protected MustOverride ReadOnly Property ModelCaches As IEnumerable(Of Cache)
        Protected MustOverride ReadOnly Property ItemCaches As IEnumerable(Of Cache)
        Protected MustOverride ReadOnly Property ItemReferenceCaches As IEnumerable(Of Cache)
        Protected MustOverride ReadOnly Property AllConfigurationsCaches As IEnumerable(Of Cache)
        Protected MustOverride ReadOnly Property DerivedConfigurationCaches As IEnumerable(Of Cache)

        ''' <summary>
        ''' Gets or sets the currently used <see cref="VariableValueSource"/>
        ''' </summary>
        ''' <value>The type of the variable.</value>
        Public Overridable Property ValueSource As VariableValueSource
            Get
                ' The setter only notifies when the value actually changes, so setting the same
                ' source twice raises nothing.
                Return Me._valueSource
            End Get
            Set(value As VariableValueSource)
                If _valueSource <> value Then
                    _valueSource = value
                    Me.OnValueSourceChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Changes the source without calling OnValueSourceChanged, so no PropertyChanged events
        ''' are raised.
        ''' </summary>
        Friend Sub SetValueSource(vs As VariableValueSource)
            Me._valueSource = vs
        End Sub

        Public ReadOnly Property ReadValueFromSource As VariableValueSource?
            Get
                Dim readSources = Me.ReadValueFrom

                ' A single read target yields its source. Zero or several targets give Nothing,
                ' because there is no single answer.
                If readSources.Count <> 1 Then
                    Return Nothing
                End If


                Return readSources.First.ValueSource
            End Get
        End Property

        ''' <summary>
        ''' This returns top most ValueSource, If the value was not found, it returns null.
        ''' TopMostValueSource Should not be null if the the IsReadONly property it false.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Public Overridable ReadOnly Property TopmostValueSource As VariableValueSource?
            Get
                ' Returns Nothing when there are no read targets or the value is empty. Otherwise
                ' it walks the read targets and returns on the first target that decides the
                ' source.
                Dim readValueFrom = Me.ReadValueFrom
                If readValueFrom Is Nothing Then
                    Return Nothing
                End If


                If String.IsNullOrEmpty(Me.Value) Then
                    Return Nothing
                End If


                For Each ts In readValueFrom
                    'well start with the pseudo sources.

                    Select Case ValueSource
                        ' For an explicit ValueSource, a target whose source matches the listed
                        ' group confirms that ValueSource. Non-matching targets move the loop to
                        ' the next target.
                        Case VariableValueSource.DocumentCustomProperty
                            Select Case ts.ValueSource
                                Case VariableValueSource.ActionLastExecution, VariableValueSource.DocumentCustomProperty, VariableValueSource.ConfigurationCustomProperty
                                    Return VariableValueSource.DocumentCustomProperty
                            End Select
                        Case VariableValueSource.ConfigurationCustomProperty
                            Select Case ts.ValueSource
                                Case VariableValueSource.ActionLastExecution, VariableValueSource.DocumentCustomProperty, VariableValueSource.ConfigurationCustomProperty
                                    Return VariableValueSource.ConfigurationCustomProperty
                            End Select
                        Case VariableValueSource.TemporaryTarget
                            Select Case ts.ValueSource
                                Case VariableValueSource.ActionLastExecution, VariableValueSource.TemporaryTarget
                                    Return VariableValueSource.TemporaryTarget
                            End Select
                        Case VariableValueSource.TemporaryTargetLink
                            Select Case ts.ValueSource
                                Case VariableValueSource.ActionLastExecution, VariableValueSource.TemporaryTargetLink
                                    Return VariableValueSource.TemporaryTargetLink
                            End Select

                        ' With no ValueSource set, the first target always decides, because every
                        ' inner case returns.
                        Case VariableValueSource.NotSet
                            Select Case ts.ValueSource
                                Case VariableValueSource.DocumentCustomProperty, VariableValueSource.ConfigurationCustomProperty
                                    ' For a custom-property target, a value found in the
                                    ' configuration caches means ConfigurationCustomProperty, and
                                    ' an empty or missing value means DocumentCustomProperty.
                                    If String.IsNullOrEmpty(ConfigurationCaches.GetValue(ts)) Then
                                        Return VariableValueSource.DocumentCustomProperty
                                    End If
                                    Return VariableValueSource.ConfigurationCustomProperty
                                Case VariableValueSource.TemporaryTarget
                                    Return VariableValueSource.TemporaryTarget
                                Case VariableValueSource.TemporaryTargetLink
                                    Return VariableValueSource.TemporaryTargetLink
                                Case Else
                                    Dim valueToCheck As String = String.Empty
                                    ' Only temporary target sections are looked up in the item
                                    ' caches, and the item reference caches are checked first. A
                                    ' value there gives TemporaryTargetLink, a value only in the
                                    ' item caches gives TemporaryTarget, and with neither the
                                    ' configuration caches decide.
                                    If TypeOf ts Is TemporaryVariableTargetSection Then
                                        valueToCheck = ItemReferenceCaches.GetValue(ts)

                                        If String.IsNullOrEmpty(valueToCheck) Then
                                            valueToCheck = ItemCaches.GetValue(ts)
                                        Else
                                            Return VariableValueSource.TemporaryTargetLink
                                        End If
                                    End If

                                    ' Non-temporary targets skip the item caches entirely, so they
                                    ' can only resolve to one of the two custom property sources.
                                    If String.IsNullOrEmpty(valueToCheck) Then
                                        valueToCheck = ConfigurationCaches.GetValue(ts)
                                        If String.IsNullOrEmpty(valueToCheck) Then
                                            Return VariableValueSource.DocumentCustomProperty
                                        Else
                                            Return VariableValueSource.ConfigurationCustomProperty
                                        End If

                                    Else
                                        Return VariableValueSource.TemporaryTarget
                                    End If
                            End Select

                    End Select
                Next

                'if here then something is wrong. the value should be null but it is not.
                'should throw an validation naybe
                Return VariableValueSource.DocumentCustomProperty
            End Get
        End Property

        ''' <summary>
        ''' ValueSource and IsReadOnly are both announced here because IsReadOnly is computed from
        ''' ValueSource. NotifyValueChanged is called last.
        ''' </summary>
        Protected Overridable Sub OnValueSourceChanged()
            Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ValueSource)))
            Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(IsReadOnly)))
            Me.NotifyValueChanged()

        End Sub


        Private ReadOnly _id As String

        ''' <summary>
        ''' Without a type proxy the value is simply set to Nothing. Otherwise clearing is delegated
        ''' so that the type-specific behaviour applies.
        ''' </summary>
        Public Sub ClearValue()
            If Me._variableType Is Nothing Then
                Me.Value = Nothing
            Else
                Me._variableType.ClearValue()
            End If
        End Sub

        Private _notifyingValueChanges As Boolean
        Private ReadOnly _name As String

        Private _isDisposed As Boolean

    End Class


End Namespace
