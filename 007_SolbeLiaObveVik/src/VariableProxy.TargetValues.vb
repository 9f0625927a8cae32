' Resolves and stores a variable's value for one target section by routing between separate
' caches: model, configuration, all-configurations, derived-configuration, global, item and
' item-reference. Two settings pick the cache: the proxy's own ValueSource and the target's
' ValueSource. Reads go through VariableSourceValues, and the default indexer's getter, Values and
' the contradiction checks all build on it. Writes go through the indexer's setter; for a target
' whose source is None, the setter hands the value to the matching proxy in every related variable
' source via SetValueForProxy. An initial value, when present, overrides every read and makes the
' variable count as not configuration specific.
Imports SolbeLia.ObveVik.Activities.Api
Imports System.ComponentModel

Namespace SolbeLia.ObveVik

    Partial Public MustInherit Class VariableProxy
        Implements INotifyPropertyChanged, IDisposable, IVariable

#Region "Data Members"
#End Region

#Region "Properties"

#Region "Value source"

        ''' <summary>
        ''' Reads collapse to one string. Exactly one entry from VariableSourceValues is returned as
        ''' it is, and that entry may itself be Nothing. Zero entries, or two or more such as
        ''' distinct per-item values {"A", "B"}, give String.Empty, so an empty result does not tell
        ''' "unset" apart from "differs between items".
        ''' </summary>
        Default Public Property VariableTargetValue(variableTarget As VariableTargetSection) As String
            Get
                Dim values As IEnumerable(Of String) = Me.VariableSourceValues(variableTarget)

                If values.Count() = 1 Then Return values.First
                Return String.Empty
            End Get
            Set(value As String)
                ' The proxy's ValueSource is matched first and the target's ValueSource second.
                ' Any pairing not listed in the inner Select leaves every cache unchanged; for
                ' example, an Item proxy with a Model target writes nothing.
                Select Case Me.ValueSource

                    Case VariableValueSource.Model
                        Select Case variableTarget.ValueSource

                            Case VariableValueSource.Model
                                ' Writing Nothing to the configuration cache before storing the
                                ' model value drops any configuration entry for this target, so
                                ' only the model cache keeps a value for it.
                                ConfigurationCaches.SetValue(variableTarget, Nothing)
                                ModelCaches.SetValue(variableTarget, value)
                            ' These target kinds also land in the model cache, but the
                            ' configuration entry is left as it is.
                            Case VariableValueSource.None, VariableValueSource.Configuration, VariableValueSource.AllModelsInConfiguration
                                ModelCaches.SetValue(variableTarget, value)
                            Case VariableValueSource.Global
                                GlobalCaches.SetValue(variableTarget, value)
                            Case VariableValueSource.AllConfigurations
                                AllConfigurationsCaches.SetValue(variableTarget, value)
                            Case VariableValueSource.DerivedConfiguration
                                DerivedConfigurationCaches.SetValue(variableTarget, value)
                        End Select

                    Case VariableValueSource.Configuration
                        Select Case variableTarget.ValueSource

                            Case VariableValueSource.Configuration
                                ConfigurationCaches.SetValue(variableTarget, value)
                            ' A Configuration proxy keeps model-level and sourceless targets at
                            ' configuration level as well.
                            Case VariableValueSource.None, VariableValueSource.Model, VariableValueSource.AllModelsInConfiguration
                                ConfigurationCaches.SetValue(variableTarget, value)
                            Case VariableValueSource.Global
                                GlobalCaches.SetValue(variableTarget, value)
                            Case VariableValueSource.AllConfigurations
                                AllConfigurationsCaches.SetValue(variableTarget, value)
                            Case VariableValueSource.DerivedConfiguration
                                DerivedConfigurationCaches.SetValue(variableTarget, value)
                        End Select

                    ' With no source of its own the proxy lets the target decide, and an
                    ' AllModelsInConfiguration target gets the same value in both the model and
                    ' configuration caches.
                    Case VariableValueSource.None
                        Select Case variableTarget.ValueSource

                            Case VariableValueSource.Model
                                ModelCaches.SetValue(variableTarget, value)
                            Case VariableValueSource.AllModelsInConfiguration
                                ModelCaches.SetValue(variableTarget, value)
                                ConfigurationCaches.SetValue(variableTarget, value)
                            Case VariableValueSource.Configuration
                                ConfigurationCaches.SetValue(variableTarget, value)
                            Case VariableValueSource.DerivedConfiguration
                                DerivedConfigurationCaches.SetValue(variableTarget, value)
                            Case VariableValueSource.Global
                                GlobalCaches.SetValue(variableTarget, value)
                            Case VariableValueSource.AllConfigurations
                                AllConfigurationsCaches.SetValue(variableTarget, value)
                            Case VariableValueSource.None
                                'Overwrite the value in each related item.
                                For Each source As IVariableSource In Me.VariableSources
                                    ' Related sources are looked up by the definition Id. A source
                                    ' returning Nothing holds no proxy for this variable and is
                                    ' skipped, and each proxy found chooses its own cache in
                                    ' SetValueForProxy.
                                    Dim vp As VariableProxy = source(Me.Definition.Id)
                                    If vp IsNot Nothing Then Me.SetValueForProxy(variableTarget, vp, value)
                                Next
                        End Select

                    ' An Item proxy accepts only None, Item and Global targets; the first two go
                    ' to the item cache.
                    Case VariableValueSource.Item
                        Select Case variableTarget.ValueSource

                            Case VariableValueSource.None, VariableValueSource.Item
                                ItemCaches.SetValue(variableTarget, value)
                            Case VariableValueSource.Global
                                GlobalCaches.SetValue(variableTarget, value)
                        End Select

                    ' A Global proxy only stores values for None and Global targets.
                    Case VariableValueSource.Global
                        Select Case variableTarget.ValueSource

                            Case VariableValueSource.None, VariableValueSource.Global
                                GlobalCaches.SetValue(variableTarget, value)
                        End Select

                    ' An ItemReference proxy stores None and ItemReference targets in its
                    ' item-reference cache and Global targets globally.
                    Case VariableValueSource.ItemReference
                        Select Case variableTarget.ValueSource

                            Case VariableValueSource.None, VariableValueSource.ItemReference
                                ItemReferenceCaches.SetValue(variableTarget, value)
                            Case VariableValueSource.Global
                                GlobalCaches.SetValue(variableTarget, value)
                        End Select

                    ' For Break and NotSet proxies the target alone decides, and model-level
                    ' writes clear the configuration entry while configuration-level writes clear
                    ' the model entry. Reads for these targets prefer configuration and fall back
                    ' to model, so a leftover configuration entry would hide a newly written model
                    ' value.
                    Case VariableValueSource.Break, VariableValueSource.NotSet

                        Select Case variableTarget.ValueSource

                            ' Example: setting "7" through a Model target writes Nothing to
                            ' configuration and "7" to model, so a later read for a Model target
                            ' finds no configuration value and falls back to the model's "7".
                            Case VariableValueSource.Model
                                ConfigurationCaches.SetValue(variableTarget, Nothing)
                                ModelCaches.SetValue(variableTarget, value)
                            Case VariableValueSource.Configuration
                                ModelCaches.SetValue(variableTarget, Nothing)
                                ConfigurationCaches.SetValue(variableTarget, value)
                            Case VariableValueSource.AllModelsInConfiguration
                                ModelCaches.SetValue(variableTarget, value)
                                ConfigurationCaches.SetValue(variableTarget, value)
                            ' An AllConfigurations target is written to both the configuration and
                            ' all-configurations caches, and the model entry is cleared.
                            Case VariableValueSource.AllConfigurations
                                ModelCaches.SetValue(variableTarget, Nothing)
                                ConfigurationCaches.SetValue(variableTarget, value)
                                AllConfigurationsCaches.SetValue(variableTarget, value)
                            Case VariableValueSource.DerivedConfiguration
                                ModelCaches.SetValue(variableTarget, Nothing)
                                DerivedConfigurationCaches.SetValue(variableTarget, value)
                            Case VariableValueSource.Global
                                GlobalCaches.SetValue(variableTarget, value)
                            Case VariableValueSource.Item
                                ItemCaches.SetValue(variableTarget, value)
                            Case VariableValueSource.ItemReference
                                ItemReferenceCaches.SetValue(variableTarget, value)
                            Case VariableValueSource.None
                                'Overwrite the value in each related item.
                                For Each source As IVariableSource In Me.VariableSources
                                    Dim vp As VariableProxy = source(Me.Definition.Id)
                                    If vp IsNot Nothing Then Me.SetValueForProxy(variableTarget, vp, value)
                                Next
                            ' The remaining target sources, Break and NotSet on the target itself,
                            ' let SetValueForProxy place the value on this proxy according to
                            ' where an entry already exists.
                            Case Else
                                Me.SetValueForProxy(variableTarget, Me, value)
                        End Select
                End Select
            End Set
        End Property

        ''' <summary>
        ''' Writes value into whichever of vp's caches already holds an entry for the target, so an
        ''' overwrite keeps the variable at its current level. For a TemporaryVariableTargetSection
        ''' the item-reference cache is checked first, then the item cache; for every target the
        ''' configuration cache comes next, and the model cache takes the value when none holds one.
        ''' Only Nothing counts as absent, so an existing empty string still claims the write.
        ''' Example: a configuration entry "A" makes the new value go to configuration.
        ''' </summary>
        Private Sub SetValueForProxy(variableTarget As VariableTargetSection, vp As VariableProxy, value As String)

            Dim existingValue As String = Nothing
            With vp
                If TypeOf variableTarget Is TemporaryVariableTargetSection Then

                    existingValue = .ItemReferenceCaches.GetValue(variableTarget)
                    If existingValue Is Nothing Then
                        existingValue = .ItemCaches.GetValue(variableTarget)
                    Else
                        ' Exiting here means the item-reference entry is the only one updated.
                        .ItemReferenceCaches.SetValue(variableTarget, value)
                        Exit Sub
                    End If
                End If

                If existingValue Is Nothing Then
                    existingValue = .ConfigurationCaches.GetValue(variableTarget)
                    If existingValue Is Nothing Then
                        .ModelCaches.SetValue(variableTarget, value)
                    Else
                        .ConfigurationCaches.SetValue(variableTarget, value)
                    End If
                Else
                    ' Reached only for temporary targets whose item cache already had an entry.
                    .ItemCaches.SetValue(variableTarget, value)
                End If
            End With
        End Sub

        ''' <summary>
        ''' Walks ReadValueFrom in order and returns the distinct values of the first target for
        ''' which ExceptEmpty leaves at least one entry. With no ReadValueFrom, or no such target,
        ''' it returns an empty array.
        ''' </summary>
        Public ReadOnly Property Values As IEnumerable(Of String)
            Get
                If Me.ReadValueFrom Is Nothing Then Return Array.CreateInstance(GetType(String), 0)

                For Each target As VariableTargetSection In Me.ReadValueFrom
                    Dim sourceValues As IEnumerable(Of String) = Me.VariableSourceValues(target)

                    Dim list As New List(Of String)(sourceValues)

                    ' Turning empty strings into Nothing lets Distinct merge empty and unset
                    ' entries. Example: {"", "x", Nothing} becomes {Nothing, "x", Nothing} and
                    ' yields {Nothing, "x"}.
                    For i As Integer = 0 To list.Count - 1
                        If String.IsNullOrEmpty(list(i)) Then
                            list(i) = Nothing
                        End If
                    Next

                    If list.ExceptEmpty.Count() > 0 Then Return list.Distinct

                Next
                Return Array.CreateInstance(GetType(String), 0)
            End Get
        End Property

        ''' <summary>
        ''' Uses the same first-target-wins scan and empty-to-Nothing normalization as Values, but
        ''' over VariableSourceExpressions.
        ''' </summary>
        Public ReadOnly Property Expressions As IEnumerable(Of String)
            Get
                If Me.ReadValueFrom Is Nothing Then Return Array.CreateInstance(GetType(String), 0)

                For Each target As VariableTargetSection In Me.ReadValueFrom
                    Dim values As IEnumerable(Of String) = Me.VariableSourceExpressions(target)

                    Dim list As New List(Of String)(values)

                    For i As Integer = 0 To list.Count - 1
                        If String.IsNullOrEmpty(list(i)) Then
                            list(i) = Nothing
                        End If
                    Next

                    If list.ExceptEmpty.Count() > 0 Then Return list.Distinct

                Next
                Return Array.CreateInstance(GetType(String), 0)
            End Get
        End Property

        ''' <summary>
        ''' Takes one snapshot of Values, optionally passed through ExceptEmpty, and returns True as
        ''' soon as any entry differs from the first under invariant-culture comparison. An empty
        ''' list leaves first as Nothing and skips the loop, so it is never contradictory. With
        ''' empties kept, {Nothing, "x"} is contradictory because Nothing does not equal "x".
        ''' </summary>
        Private Function GetIsContradictory(caseSensitive As Boolean, includeEmpty As Boolean) As Boolean

            Dim list As New List(Of String)()
            If includeEmpty Then
                list.AddRange(Me.Values)
            Else
                list.AddRange(Me.Values.ExceptEmpty())
            End If

            Dim first As String = list.FirstOrDefault()

            ' Case is ignored unless requested: {"abc", "ABC"} is not contradictory by default but
            ' is when caseSensitive is True.
            Dim comparison As StringComparison = StringComparison.InvariantCultureIgnoreCase
            If caseSensitive Then comparison = StringComparison.InvariantCulture

            For Each v As String In list
                If String.Equals(first, v, comparison) = False Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Ignores case and filters the values through ExceptEmpty before comparing, so only what
        ''' remains has to agree.
        ''' </summary>
        Public ReadOnly Property IsContradictoryOmitEmpty As Boolean
            Get
                Return Me.GetIsContradictory(False, False)
            End Get
        End Property

        ''' <summary>
        ''' Ignores case but keeps Nothing entries, so one unset value next to a set one counts as a
        ''' conflict.
        ''' </summary>
        Public ReadOnly Property IsContradictory As Boolean
            Get
                Return Me.GetIsContradictory(False, True)
            End Get
        End Property

        ''' <summary>
        ''' Like IsContradictory except that values differing only in case, such as "abc" and "ABC",
        ''' conflict.
        ''' </summary>
        Public ReadOnly Property IsContradictoryCaseSensitive As Boolean
            Get
                Return Me.GetIsContradictory(True, True)
            End Get
        End Property

        ''' <summary>
        ''' True as soon as any target in ReadValueFrom is configuration specific, and False when
        ''' ReadValueFrom is missing. Unlike Values, it does not stop at the first target that has
        ''' data.
        ''' </summary>
        Public ReadOnly Property IsConfigurationSpecific As Boolean
            Get
                If Me.ReadValueFrom Is Nothing Then Return False

                For Each target As VariableTargetSection In Me.ReadValueFrom
                    Dim values As Boolean = Me.ConfigurationSepcificity(target)

                    If values Then Return values

                Next
                Return False
            End Get
        End Property

#End Region

        ''' <summary>
        ''' An initial value makes this False. A Configuration proxy is True for every target;
        ''' Model, Global, Item, ItemReference and any other non-Break, non-NotSet proxy is False.
        ''' Only Break and NotSet proxies look at the target and the configuration cache.
        ''' </summary>
        Public ReadOnly Property ConfigurationSepcificity(variableTarget As VariableTargetSection) As Boolean
            Get
                If Me._initialValue IsNot Nothing Then Return False

                'Determine the real variable value.
                Select Case Me.ValueSource

                    Case VariableValueSource.Model
                        Return False
                    Case VariableValueSource.Configuration
                        Return True
                    Case VariableValueSource.Global
                        Return False
                    Case VariableValueSource.Item
                        Return False
                    Case VariableValueSource.ItemReference
                        Return False
                    Case VariableValueSource.Break, VariableValueSource.NotSet
                        Select Case variableTarget.ValueSource
                            Case VariableValueSource.Model,
                                VariableValueSource.Configuration,
                                VariableValueSource.AllModelsInConfiguration,
                                VariableValueSource.AllConfigurations
                                ' Model-level and configuration-level targets count when this
                                ' proxy's configuration cache keeps an entry after ExceptEmpty.
                                ' This matches VariableSourceValues, which returns the
                                ' configuration values in that same case.
                                Return (Me.ConfigurationCaches.GetValues(variableTarget).ExceptEmpty.Count() > 0)
                            Case VariableValueSource.None

                                Dim values As New List(Of String)

                                ' For a sourceless target, True needs a related source holding a
                                ' proxy for this definition Id plus a configuration entry in this
                                ' proxy's own cache. Otherwise the Select ends and the final False
                                ' is returned.
                                For Each vp As IVariableSource In Me.VariableSources
                                    If vp(Me.Definition.Id) IsNot Nothing Then
                                        'Get the values.
                                        If Me.ConfigurationCaches.GetValues(variableTarget).ExceptEmpty.Count() > 0 Then Return True
                                    End If
                                Next

                            Case VariableValueSource.Item
                                Return False

                            Case VariableValueSource.ItemReference
                                Return False

                            Case VariableValueSource.Global
                                Return False

                            ' Remaining target sources, DerivedConfiguration among them, check the
                            ' configuration cache directly.
                            Case Else
                                If Me.ConfigurationCaches.GetValues(variableTarget).ExceptEmpty.Count() > 0 Then Return True
                                Return False

                        End Select
                    Case Else

                        Return False

                End Select
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Returns the raw candidate values for the target from the cache chosen by the proxy's and
        ''' the target's ValueSource. Pairings not handled below fall out of the Select and get the
        ''' empty array at the end. An initial value wins over every cache and comes back as a
        ''' one-element array.
        ''' </summary>
        Public ReadOnly Property VariableSourceValues(variableTarget As VariableTargetSection) As IEnumerable(Of String)
            Get
                If Me._initialValue IsNot Nothing Then Return {Me._initialValue}

                'Determine the real variable value.
                Select Case Me.ValueSource

                    Case VariableValueSource.Model
                        Select Case variableTarget.ValueSource
                            Case VariableValueSource.Model,
                                VariableValueSource.None
                                Return Me.ModelCaches.GetValues(variableTarget)

                            Case VariableValueSource.Configuration,
                                VariableValueSource.AllModelsInConfiguration,
                                VariableValueSource.AllConfigurations,
                                VariableValueSource.DerivedConfiguration
                                ' A Model proxy reports no configuration-level values, so these
                                ' targets read as empty even when those caches hold entries.
                                Return Array.CreateInstance(GetType(String), 0)

                            Case VariableValueSource.Global
                                Return Me.GlobalCaches.GetValues(variableTarget)
                        End Select

                    Case VariableValueSource.Configuration
                        Select Case variableTarget.ValueSource
                            ' A Configuration proxy yields nothing for a sourceless target. An
                            ' AllConfigurations target reads its own cache, while the other
                            ' configuration-level targets share the configuration cache.
                            Case VariableValueSource.None
                                Return Array.CreateInstance(GetType(String), 0)

                            Case VariableValueSource.Configuration,
                                VariableValueSource.Model,
                                VariableValueSource.AllModelsInConfiguration,
                                VariableValueSource.DerivedConfiguration
                                Return Me.ConfigurationCaches.GetValues(variableTarget)

                            Case VariableValueSource.Global
                                Return Me.GlobalCaches.GetValues(variableTarget)

                            Case VariableValueSource.AllConfigurations
                                Return Me.AllConfigurationsCaches.GetValues(variableTarget)

                        End Select

                    ' A proxy without a source answers only for a Global target; every other
                    ' target reaches the empty array at the end.
                    Case VariableValueSource.None
                        Select Case variableTarget.ValueSource
                            Case VariableValueSource.Global
                                Return Me.GlobalCaches.GetValues(variableTarget)
                        End Select

                    Case VariableValueSource.Item
                        Select Case variableTarget.ValueSource

                            Case VariableValueSource.Global
                                Return Me.GlobalCaches.GetValues(variableTarget)

                            Case VariableValueSource.Item, VariableValueSource.None
                                Return Me.ItemCaches.GetValues(variableTarget)
                        End Select

                    Case VariableValueSource.ItemReference
                        Select Case variableTarget.ValueSource
                            Case VariableValueSource.Global
                                Return Me.GlobalCaches.GetValues(variableTarget)

                            Case VariableValueSource.ItemReference, VariableValueSource.None
                                Return Me.ItemReferenceCaches.GetValues(variableTarget)
                        End Select

                    Case VariableValueSource.Break, VariableValueSource.NotSet
                        Select Case variableTarget.ValueSource

                            Case VariableValueSource.Model,
                                VariableValueSource.Configuration,
                                VariableValueSource.AllModelsInConfiguration,
                                VariableValueSource.AllConfigurations
                                ' Configuration takes priority over model: the model values are
                                ' returned only when ExceptEmpty leaves nothing of the
                                ' configuration values.
                                Dim values As IEnumerable(Of String) = Me.ConfigurationCaches.GetValues(variableTarget)

                                If values.ExceptEmpty().Count = 0 Then Return Me.ModelCaches.GetValues(variableTarget)
                                Return values

                            Case VariableValueSource.Item
                                Dim values As New List(Of String)

                                ' An Item target gathers one value per related proxy, each
                                ' preferring its configuration entry and falling back to its model
                                ' entry; a proxy with neither adds Nothing. Example: configuration
                                ' "A" on one proxy and model "A" on another yield {"A"}, which the
                                ' indexer returns. If the second held "B", {"A", "B"} makes the
                                ' indexer return String.Empty.
                                For Each vp As IVariableSource In Me.VariableSources
                                    Dim p As VariableProxy = vp(Me.Definition.Id)
                                    If p IsNot Nothing Then
                                        'Get the values.
                                        Dim value As String = p.ConfigurationCaches.GetValue(variableTarget)
                                        If value Is Nothing Then
                                            value = p.ModelCaches.GetValue(variableTarget)
                                        End If
                                        values.Add(value)
                                    End If
                                Next

                                Return values.Distinct

                            Case VariableValueSource.ItemReference
                                Return Me.ItemReferenceCaches.GetValues(variableTarget)

                            Case VariableValueSource.Global
                                Return Me.GlobalCaches.GetValues(variableTarget)

                            Case Else

                                ' Other targets, such as DerivedConfiguration, None, Break or
                                ' NotSet, search caches in a fixed order and take the first with
                                ' an entry after ExceptEmpty. For a TemporaryVariableTargetSection
                                ' the order starts with item reference, then item, then global.
                                ' Every target then tries configuration and finally model, whose
                                ' values are returned as they are.
                                Dim retValue As IEnumerable(Of String) = Array.CreateInstance(GetType(String), 0)

                                If TypeOf variableTarget Is TemporaryVariableTargetSection Then
                                    retValue = Me.ItemReferenceCaches.GetValues(variableTarget)
                                    If retValue.ExceptEmpty().Count = 0 Then
                                        retValue = Me.ItemCaches.GetValues(variableTarget)
                                        If retValue.ExceptEmpty().Count = 0 Then
                                            retValue = Me.GlobalCaches.GetValues(variableTarget)
                                        End If
                                    End If
                                End If
                                If retValue.ExceptEmpty().Count = 0 Then
                                    retValue = Me.ConfigurationCaches.GetValues(variableTarget)
                                    If retValue.ExceptEmpty().Count = 0 Then
                                        Return Me.ModelCaches.GetValues(variableTarget)
                                    End If
                                    Return retValue
                                End If
                                Return retValue

                        End Select
                End Select

                ' Reached when the pairing of proxy and target sources matches no case above.
                Return New String() {}
            End Get
        End Property
#End Region

    End Class

End Namespace
