' Answers questions about a variable's cached values by walking the sections in ReadValueFrom and
' sending each one to a cache group. The group is chosen from the variable's own ValueSource
' together with the section's ValueSource. HasPendingDefaultValue writes out that routing for a
' single query. GetFlag repeats it with the query passed in as a delegate, so the HasChanges and
' IsChangedByUser getters share it, and GetCacheItems repeats it once more to collect the items
' the IsChangedByUser setter writes to. All three walks use the same routing table, so a change to
' which group serves which source must be made in all three, or writes will stop matching reads.
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik

    Partial Public MustInherit Class VariableProxy
        Implements INotifyPropertyChanged
        Implements IDisposable
        Implements IVariable

#Region "Properties"

        ''' <summary>
        ''' True when any routed section has pending default values in its cache group, with one
        ''' exception under ConflictResolution described below. A null or empty ReadValueFrom, or a
        ''' variable ValueSource outside the listed cases, gives False.
        ''' </summary>
        Public ReadOnly Property HasPendingDefaultValue As Boolean
            Get
                ' Accumulator combined with VB's non-short-circuit Or, so every routed section's
                ' cache is still queried after an earlier one has reported True.
                Dim foundPendingDefaultValue = False

                ' Read once into a local so the null check and the loop below use the same
                ' collection.
                Dim readFrom = ReadValueFrom
                If readFrom Is Nothing Then Return False
                ' The outer case picks by the variable's own source; the inner case then picks,
                ' per section, which cache group to ask, and section sources not named there are
                ' skipped. For example, a Repository variable reading sections [Configuration,
                ' GlobalVariable, ItemProperty] asks ModelCaches for the first, GlobalCaches for
                ' the second and nothing for the third.
                Select Case ValueSource
                    Case Activities.Api.VariableValueSource.Repository
                        For Each targetSection In readFrom
                            Select Case targetSection.ValueSource
                                ' For a Repository variable, Configuration sections are answered
                                ' by ModelCaches, not by ConfigurationCaches.
                                Case Activities.Api.VariableValueSource.CustomVariable, Activities.Api.VariableValueSource.Repository, Activities.Api.VariableValueSource.Configuration
                                    foundPendingDefaultValue = foundPendingDefaultValue Or ModelCaches.HasPendingDefaultValues(targetSection)
                                Case Activities.Api.VariableValueSource.GlobalVariable
                                    foundPendingDefaultValue = foundPendingDefaultValue Or GlobalCaches.HasPendingDefaultValues(targetSection)
                            End Select
                        Next

                    ' Mirrors the Repository case with ConfigurationCaches in place of
                    ' ModelCaches, so Repository sections here are answered by
                    ' ConfigurationCaches.
                    Case Activities.Api.VariableValueSource.Configuration
                        For Each targetSection In readFrom
                            Select Case targetSection.ValueSource
                                Case Activities.Api.VariableValueSource.CustomVariable, Activities.Api.VariableValueSource.Repository, Activities.Api.VariableValueSource.Configuration
                                    foundPendingDefaultValue = foundPendingDefaultValue Or ConfigurationCaches.HasPendingDefaultValues(targetSection)
                                Case Activities.Api.VariableValueSource.GlobalVariable
                                    foundPendingDefaultValue = foundPendingDefaultValue Or GlobalCaches.HasPendingDefaultValues(targetSection)
                            End Select
                        Next

                    ' From here on only CustomVariable sections and sections of the variable's own
                    ' source reach its cache group; a Configuration or Repository section under a
                    ' ConfigurationAll variable is skipped.
                    Case Activities.Api.VariableValueSource.ConfigurationAll
                        For Each targetSection In readFrom
                            Select Case targetSection.ValueSource
                                Case Activities.Api.VariableValueSource.CustomVariable, Activities.Api.VariableValueSource.ConfigurationAll
                                    foundPendingDefaultValue = foundPendingDefaultValue Or AllConfigurationsCaches.HasPendingDefaultValues(targetSection)
                                Case Activities.Api.VariableValueSource.GlobalVariable
                                    foundPendingDefaultValue = foundPendingDefaultValue Or GlobalCaches.HasPendingDefaultValues(targetSection)
                            End Select
                        Next

                    ' Same two-way split, served by DerivedConfigurationCaches; in every case
                    ' before ConflictResolution a GlobalVariable section goes to GlobalCaches.
                    Case Activities.Api.VariableValueSource.DerivedConfiguration
                        For Each targetSection In readFrom
                            Select Case targetSection.ValueSource
                                Case Activities.Api.VariableValueSource.CustomVariable, Activities.Api.VariableValueSource.DerivedConfiguration
                                    foundPendingDefaultValue = foundPendingDefaultValue Or DerivedConfigurationCaches.HasPendingDefaultValues(targetSection)
                                Case Activities.Api.VariableValueSource.GlobalVariable
                                    foundPendingDefaultValue = foundPendingDefaultValue Or GlobalCaches.HasPendingDefaultValues(targetSection)
                            End Select
                        Next

                    ' ItemProperty and ItemReferenceProperty variables send their own kind and
                    ' CustomVariable sections to ItemCaches and ItemReferenceCaches respectively.
                    Case Activities.Api.VariableValueSource.ItemProperty
                        For Each targetSection In readFrom
                            Select Case targetSection.ValueSource
                                Case Activities.Api.VariableValueSource.CustomVariable, Activities.Api.VariableValueSource.ItemProperty
                                    foundPendingDefaultValue = foundPendingDefaultValue Or ItemCaches.HasPendingDefaultValues(targetSection)
                                Case Activities.Api.VariableValueSource.GlobalVariable
                                    foundPendingDefaultValue = foundPendingDefaultValue Or GlobalCaches.HasPendingDefaultValues(targetSection)
                            End Select
                        Next

                    Case Activities.Api.VariableValueSource.ItemReferenceProperty
                        For Each targetSection In readFrom
                            Select Case targetSection.ValueSource
                                Case Activities.Api.VariableValueSource.CustomVariable, Activities.Api.VariableValueSource.ItemReferenceProperty
                                    foundPendingDefaultValue = foundPendingDefaultValue Or ItemReferenceCaches.HasPendingDefaultValues(targetSection)
                                Case Activities.Api.VariableValueSource.GlobalVariable
                                    foundPendingDefaultValue = foundPendingDefaultValue Or GlobalCaches.HasPendingDefaultValues(targetSection)
                            End Select
                        Next

                    ' Here the section's own source alone picks the cache group, so one variable
                    ' can draw on several groups: sections [Configuration, Repository] ask
                    ' ConfigurationCaches and then ModelCaches and OR both answers.
                    Case Activities.Api.VariableValueSource.ConflictResolution
                        For Each targetSection In readFrom
                            Select Case targetSection.ValueSource
                                Case Activities.Api.VariableValueSource.Configuration
                                    foundPendingDefaultValue = foundPendingDefaultValue Or ConfigurationCaches.HasPendingDefaultValues(targetSection)

                                Case Activities.Api.VariableValueSource.ConfigurationAll
                                    foundPendingDefaultValue = foundPendingDefaultValue Or AllConfigurationsCaches.HasPendingDefaultValues(targetSection)

                                Case Activities.Api.VariableValueSource.DerivedConfiguration
                                    foundPendingDefaultValue = foundPendingDefaultValue Or DerivedConfigurationCaches.HasPendingDefaultValues(targetSection)

                                Case Activities.Api.VariableValueSource.Repository
                                    foundPendingDefaultValue = foundPendingDefaultValue Or ModelCaches.HasPendingDefaultValues(targetSection)

                                ' Returns this section's answer alone; anything earlier sections
                                ' found is not part of the result, and later sections are not
                                ' visited. For sections [Repository, ItemProperty] with only
                                ' ModelCaches pending, the result is whatever ItemCaches reports
                                ' for the second section.
                                Case Activities.Api.VariableValueSource.ItemProperty
                                    Return ItemCaches.HasPendingDefaultValues(targetSection)

                                Case Activities.Api.VariableValueSource.ItemReferenceProperty
                                    Return ItemReferenceCaches.HasPendingDefaultValues(targetSection)

                                ' Covers every other section source, including CustomVariable and
                                ' GlobalVariable, by asking five groups; AllConfigurationsCaches
                                ' and DerivedConfigurationCaches are not among them.
                                Case Else
                                    foundPendingDefaultValue = foundPendingDefaultValue Or ModelCaches.HasPendingDefaultValues(targetSection)
                                    foundPendingDefaultValue = foundPendingDefaultValue Or ConfigurationCaches.HasPendingDefaultValues(targetSection)
                                    foundPendingDefaultValue = foundPendingDefaultValue Or ItemCaches.HasPendingDefaultValues(targetSection)
                                    foundPendingDefaultValue = foundPendingDefaultValue Or ItemReferenceCaches.HasPendingDefaultValues(targetSection)
                                    foundPendingDefaultValue = foundPendingDefaultValue Or GlobalCaches.HasPendingDefaultValues(targetSection)
                            End Select
                        Next

                End Select

                ' Reached on every path except the two early returns under ConflictResolution.
                Return foundPendingDefaultValue
            End Get
        End Property

        ''' <summary>
        ''' Gathers the cache items behind the variable using the same routing as
        ''' HasPendingDefaultValue and GetFlag, so the IsChangedByUser setter writes through the
        ''' same cache groups and sections that the getter consults.
        ''' </summary>
        Private Function GetCacheItems() As IEnumerable(Of CacheItem)
            ' Starts empty so a null or empty ReadValueFrom, or an unmatched ValueSource, yields
            ' an empty sequence rather than Nothing.
            Dim cacheItems = Enumerable.Empty(Of CacheItem)()
            Dim readFrom = ReadValueFrom
            If readFrom Is Nothing Then Return cacheItems
            Select Case ValueSource
                Case Activities.Api.VariableValueSource.Repository
                    For Each targetSection In readFrom
                        Select Case targetSection.ValueSource
                            Case Activities.Api.VariableValueSource.CustomVariable, Activities.Api.VariableValueSource.Repository, Activities.Api.VariableValueSource.Configuration
                                ' Each GetItems call runs during the walk, but Concat only chains
                                ' the returned sequences, which are enumerated when the caller
                                ' iterates the result. Items are not de-duplicated, so one item
                                ' reached through two sections appears twice.
                                cacheItems = cacheItems.Concat(ModelCaches.GetItems(targetSection))
                            Case Activities.Api.VariableValueSource.GlobalVariable
                                cacheItems = cacheItems.Concat(GlobalCaches.GetItems(targetSection))
                        End Select
                    Next

                Case Activities.Api.VariableValueSource.Configuration
                    For Each targetSection In readFrom
                        Select Case targetSection.ValueSource
                            Case Activities.Api.VariableValueSource.CustomVariable, Activities.Api.VariableValueSource.Repository, Activities.Api.VariableValueSource.Configuration
                                cacheItems = cacheItems.Concat(ConfigurationCaches.GetItems(targetSection))
                            Case Activities.Api.VariableValueSource.GlobalVariable
                                cacheItems = cacheItems.Concat(GlobalCaches.GetItems(targetSection))
                        End Select
                    Next

                Case Activities.Api.VariableValueSource.ConfigurationAll
                    For Each targetSection In readFrom
                        Select Case targetSection.ValueSource
                            Case Activities.Api.VariableValueSource.CustomVariable, Activities.Api.VariableValueSource.ConfigurationAll
                                cacheItems = cacheItems.Concat(AllConfigurationsCaches.GetItems(targetSection))
                            Case Activities.Api.VariableValueSource.GlobalVariable
                                cacheItems = cacheItems.Concat(GlobalCaches.GetItems(targetSection))
                        End Select
                    Next

                Case Activities.Api.VariableValueSource.DerivedConfiguration
                    For Each targetSection In readFrom
                        Select Case targetSection.ValueSource
                            Case Activities.Api.VariableValueSource.CustomVariable, Activities.Api.VariableValueSource.DerivedConfiguration
                                cacheItems = cacheItems.Concat(DerivedConfigurationCaches.GetItems(targetSection))
                            Case Activities.Api.VariableValueSource.GlobalVariable
                                cacheItems = cacheItems.Concat(GlobalCaches.GetItems(targetSection))
                        End Select
                    Next

                Case Activities.Api.VariableValueSource.ItemProperty
                    For Each targetSection In readFrom
                        Select Case targetSection.ValueSource
                            Case Activities.Api.VariableValueSource.CustomVariable, Activities.Api.VariableValueSource.ItemProperty
                                cacheItems = cacheItems.Concat(ItemCaches.GetItems(targetSection))
                            Case Activities.Api.VariableValueSource.GlobalVariable
                                cacheItems = cacheItems.Concat(GlobalCaches.GetItems(targetSection))
                        End Select
                    Next

                Case Activities.Api.VariableValueSource.ItemReferenceProperty
                    For Each targetSection In readFrom
                        Select Case targetSection.ValueSource
                            Case Activities.Api.VariableValueSource.CustomVariable, Activities.Api.VariableValueSource.ItemReferenceProperty
                                cacheItems = cacheItems.Concat(ItemReferenceCaches.GetItems(targetSection))
                            Case Activities.Api.VariableValueSource.GlobalVariable
                                cacheItems = cacheItems.Concat(GlobalCaches.GetItems(targetSection))
                        End Select
                    Next

                ' The section's own source picks the group here, matching the ConflictResolution
                ' branch of the two flag walks.
                Case Activities.Api.VariableValueSource.ConflictResolution
                    For Each targetSection In readFrom
                        Select Case targetSection.ValueSource
                            Case Activities.Api.VariableValueSource.Configuration
                                cacheItems = cacheItems.Concat(ConfigurationCaches.GetItems(targetSection))

                            Case Activities.Api.VariableValueSource.ConfigurationAll
                                cacheItems = cacheItems.Concat(AllConfigurationsCaches.GetItems(targetSection))

                            Case Activities.Api.VariableValueSource.DerivedConfiguration
                                cacheItems = cacheItems.Concat(DerivedConfigurationCaches.GetItems(targetSection))

                            Case Activities.Api.VariableValueSource.Repository
                                cacheItems = cacheItems.Concat(ModelCaches.GetItems(targetSection))

                            Case Activities.Api.VariableValueSource.ItemProperty
                                Return cacheItems.Concat(ItemCaches.GetItems(targetSection))

                            Case Activities.Api.VariableValueSource.ItemReferenceProperty
                                ' In this walk an ItemProperty or ItemReferenceProperty section
                                ' returns early, as in the two flag walks, and it keeps the items
                                ' gathered so far.
                                Return cacheItems.Concat(ItemReferenceCaches.GetItems(targetSection))

                            ' Same five groups as the Else branch of the flag walks, so
                            ' CustomVariable or GlobalVariable sections collect nothing from
                            ' AllConfigurationsCaches or DerivedConfigurationCaches.
                            Case Else
                                cacheItems = cacheItems.Concat(ModelCaches.GetItems(targetSection))
                                cacheItems = cacheItems.Concat(ConfigurationCaches.GetItems(targetSection))
                                cacheItems = cacheItems.Concat(ItemCaches.GetItems(targetSection))
                                cacheItems = cacheItems.Concat(ItemReferenceCaches.GetItems(targetSection))
                                cacheItems = cacheItems.Concat(GlobalCaches.GetItems(targetSection))
                        End Select
                    Next

            End Select

            ' Still the empty sequence if no section was routed.
            Return cacheItems
        End Function

        ''' <summary>
        ''' Generic form of the walk in HasPendingDefaultValue: the getter receives the chosen cache
        ''' group and the section and returns that section's flag. Answers are OR-ed without
        ''' short-circuit, so every getter call runs even once the result is already True.
        ''' </summary>
        Private Function GetFlag(getter As Func(Of IEnumerable(Of Cache), VariableTargetSection, Boolean)) As Boolean
            Dim foundFlag = False
            Dim readFrom = ReadValueFrom
            ' A null source list reads as False, the same as an empty one.
            If readFrom Is Nothing Then Return False
            Select Case ValueSource
                Case Activities.Api.VariableValueSource.Repository
                    For Each targetSection In readFrom
                        Select Case targetSection.ValueSource
                            Case Activities.Api.VariableValueSource.CustomVariable, Activities.Api.VariableValueSource.Repository, Activities.Api.VariableValueSource.Configuration
                                foundFlag = foundFlag Or getter.Invoke(ModelCaches, targetSection)
                            Case Activities.Api.VariableValueSource.GlobalVariable
                                foundFlag = foundFlag Or getter.Invoke(GlobalCaches, targetSection)
                        End Select
                    Next

                Case Activities.Api.VariableValueSource.Configuration
                    For Each targetSection In readFrom
                        Select Case targetSection.ValueSource
                            Case Activities.Api.VariableValueSource.CustomVariable, Activities.Api.VariableValueSource.Repository, Activities.Api.VariableValueSource.Configuration
                                foundFlag = foundFlag Or getter.Invoke(ConfigurationCaches, targetSection)
                            Case Activities.Api.VariableValueSource.GlobalVariable
                                foundFlag = foundFlag Or getter.Invoke(GlobalCaches, targetSection)
                        End Select
                    Next

                Case Activities.Api.VariableValueSource.ConfigurationAll
                    For Each targetSection In readFrom
                        Select Case targetSection.ValueSource
                            Case Activities.Api.VariableValueSource.CustomVariable, Activities.Api.VariableValueSource.ConfigurationAll
                                foundFlag = foundFlag Or getter.Invoke(AllConfigurationsCaches, targetSection)
                            Case Activities.Api.VariableValueSource.GlobalVariable
                                foundFlag = foundFlag Or getter.Invoke(GlobalCaches, targetSection)
                        End Select
                    Next

                Case Activities.Api.VariableValueSource.DerivedConfiguration
                    For Each targetSection In readFrom
                        Select Case targetSection.ValueSource
                            Case Activities.Api.VariableValueSource.CustomVariable, Activities.Api.VariableValueSource.DerivedConfiguration
                                foundFlag = foundFlag Or getter.Invoke(DerivedConfigurationCaches, targetSection)
                            Case Activities.Api.VariableValueSource.GlobalVariable
                                foundFlag = foundFlag Or getter.Invoke(GlobalCaches, targetSection)
                        End Select
                    Next

                Case Activities.Api.VariableValueSource.ItemProperty
                    For Each targetSection In readFrom
                        Select Case targetSection.ValueSource
                            Case Activities.Api.VariableValueSource.CustomVariable, Activities.Api.VariableValueSource.ItemProperty
                                foundFlag = foundFlag Or getter.Invoke(ItemCaches, targetSection)
                            Case Activities.Api.VariableValueSource.GlobalVariable
                                foundFlag = foundFlag Or getter.Invoke(GlobalCaches, targetSection)
                        End Select
                    Next

                Case Activities.Api.VariableValueSource.ItemReferenceProperty
                    For Each targetSection In readFrom
                        Select Case targetSection.ValueSource
                            Case Activities.Api.VariableValueSource.CustomVariable, Activities.Api.VariableValueSource.ItemReferenceProperty
                                foundFlag = foundFlag Or getter.Invoke(ItemReferenceCaches, targetSection)
                            Case Activities.Api.VariableValueSource.GlobalVariable
                                foundFlag = foundFlag Or getter.Invoke(GlobalCaches, targetSection)
                        End Select
                    Next

                Case Activities.Api.VariableValueSource.ConflictResolution
                    For Each targetSection In readFrom
                        Select Case targetSection.ValueSource
                            Case Activities.Api.VariableValueSource.Configuration
                                foundFlag = foundFlag Or getter.Invoke(ConfigurationCaches, targetSection)

                            Case Activities.Api.VariableValueSource.ConfigurationAll
                                foundFlag = foundFlag Or getter.Invoke(AllConfigurationsCaches, targetSection)

                            Case Activities.Api.VariableValueSource.DerivedConfiguration
                                foundFlag = foundFlag Or getter.Invoke(DerivedConfigurationCaches, targetSection)

                            Case Activities.Api.VariableValueSource.Repository
                                foundFlag = foundFlag Or getter.Invoke(ModelCaches, targetSection)

                            ' Same early return as in HasPendingDefaultValue; foundFlag is
                            ' ignored, so a True from an earlier Repository section is dropped
                            ' when this section's getter returns False.
                            Case Activities.Api.VariableValueSource.ItemProperty
                                Return getter.Invoke(ItemCaches, targetSection)

                            Case Activities.Api.VariableValueSource.ItemReferenceProperty
                                Return getter.Invoke(ItemReferenceCaches, targetSection)

                            ' Any other section source asks ModelCaches, ConfigurationCaches,
                            ' ItemCaches, ItemReferenceCaches and GlobalCaches in turn and ORs all
                            ' five answers.
                            Case Else
                                foundFlag = foundFlag Or getter.Invoke(ModelCaches, targetSection)
                                foundFlag = foundFlag Or getter.Invoke(ConfigurationCaches, targetSection)
                                foundFlag = foundFlag Or getter.Invoke(ItemCaches, targetSection)
                                foundFlag = foundFlag Or getter.Invoke(ItemReferenceCaches, targetSection)
                                foundFlag = foundFlag Or getter.Invoke(GlobalCaches, targetSection)
                        End Select
                    Next

            End Select

            Return foundFlag
        End Function

        ''' <summary>
        ''' Implements IVariable.HasChanges as the OR of each routed section's HasChanges, gathered
        ''' through GetFlag.
        ''' </summary>
        Public ReadOnly Property HasChanges As Boolean Implements IVariable.HasChanges
            Get
                ' The lambda only forwards the chosen cache collection and section to that
                ' collection's HasChanges, so all routing decisions stay in GetFlag.
                Return GetFlag(Function(caches, vs) caches.HasChanges(vs))
            End Get
        End Property

        ''' <summary>
        ''' Reads as the OR of per-section flags, but a write sets every item from GetCacheItems.
        ''' Setting False therefore clears all of them and setting True marks all of them, not just
        ''' one.
        ''' </summary>
        Public Property IsChangedByUser As Boolean Implements IVariable.IsChangedByUser
            Get
                Return GetFlag(Function(caches, vs) caches.IsChangedByUser(vs))
            End Get
            Set(value As Boolean)
                ' GetCacheItems is called again on each set, so items now held in the routed
                ' caches are included. With a null ReadValueFrom or an unmatched ValueSource
                ' nothing is written, and the getter also reads False.
                For Each cacheItem In GetCacheItems()
                    cacheItem.IsChangedByUser = value
                Next
            End Set
        End Property

#End Region

    End Class

End Namespace
