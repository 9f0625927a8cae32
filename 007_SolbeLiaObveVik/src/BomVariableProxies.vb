' Exposes a variable whose value comes from a source variable named in an assign-value definition,
' looked up first on the row and then on the item. Both proxies subscribe to the row's feeds in
' their constructors and hold the row's source variable in a WithEvents field, so a change to its
' Value is re-raised as their own value change; Dispose undoes both links. The writable proxy also
' reacts to the cache-item changes that the definition lists and to item property changes named in
' its expression, and it copies every new value to the definition's primary target. The read-only
' variant reads through to the source until it is assigned once, and from then on keeps its own
' stored value.
Imports System.ComponentModel
Imports AssignVariableValueSection = SolbeLia.ObveVik.Profile.AssignVariableValueSection
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik
    Partial Public Class AssignmentVariableProxy
        Inherits ItemVariableProxy

        '===========================================================================================
        Shared Sub New()
            ' Built once per type from the names of every ItemProperty member; ItemPropertyChanged
            ' uses it to ignore property changes that are not item properties.
            _itemPropertyNames = System.Enum.GetNames(GetType(ItemProperty)).ToHashSet
        End Sub

        '===========================================================================================
        Friend Sub New(item As Item,
                       definition As AssignVariableValueSection,
                       bomRow As BomRow,
                       initialValue As String)
            ' The base gets definition.Variable as its variable section, so definition is
            ' dereferenced before anything else and must not be Nothing.
            MyBase.New(item,
                       definition.Variable,
                       initialValue)
            _bomRow = bomRow
            _definition = definition
            _expression = definition.Expression

            ' Row feeds go to the same HandleCacheItemFeed override that the base classes
            ' subscribe, so one change may arrive through more than one subscription.
            _bomRowSubscription = bomRow.Subscribe(Of FeedBase)(AddressOf HandleCacheItemFeed)

            ' The row's proxy is captured only when a source variable is named. Assigning it to
            ' the WithEvents field attaches _bomrowVariable_PropertyChanged. If the row has no
            ' such variable, the field stays Nothing and source changes are not observed.
            If definition.SourceVariable Is Nothing Then
                Log.TraceInformation("Source variable is empty.")
            Else
                _bomrowVariable = bomRow.Variable(definition.SourceVariable.Id)
            End If
        End Sub

        '===========================================================================================
        Private WithEvents _bomrowVariable As VariableProxy
        ''' <summary>
        ''' True only while HandleCacheItemFeed is notifying, so feeds raised by that notification
        ''' are dropped instead of recursing.
        ''' </summary>
        Private _isHandingCacheItemFeed As Boolean = False

        '===========================================================================================
        Protected ReadOnly Property AssignmentDefinition() As AssignVariableValueSection
            Get
                Return _definition
            End Get
        End Property

        '===========================================================================================
        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)
            _bomRow = Nothing
            ' Clearing the WithEvents field detaches the source PropertyChanged handler, so a
            ' disposed proxy stops relaying source changes.
            _bomrowVariable = Nothing
            _definition = Nothing

            ' The row subscription is released after the base dispose. On a repeated Dispose the
            ' field is already Nothing and this step is skipped.
            If _bomRowSubscription IsNot Nothing Then
                _bomRowSubscription.Dispose()
                _bomRowSubscription = Nothing
            End If
        End Sub

        '===========================================================================================
        Protected Overrides Sub HandleCacheItemFeed(feed As FeedBase)
            If _isHandingCacheItemFeed Then
                Return
            End If

            MyBase.HandleCacheItemFeed(feed)

            If TypeOf feed Is CacheItemValueChangedFeed Then
                Dim cacheItemFeed = DirectCast(feed, CacheItemValueChangedFeed)
                Dim id = cacheItemFeed.CacheItem.Id

                ' Only cache items listed as affecting this value matter. Example: with
                ' AffectingCacheItemIds holding 42, a feed for item 42 drops the initial value so
                ' the getter falls through to the source, then notifies; a feed for item 7 gets
                ' only the base handling.
                If _definition.AffectingCacheItemIds.Contains(id) Then
                    ResetInitialValue()

                    ' The flag is cleared in Finally, so an exception from a listener does not
                    ' leave the proxy ignoring every later feed.
                    Try
                        _isHandingCacheItemFeed = True
                        NotifyValueChanged()
                    Finally
                        _isHandingCacheItemFeed = False
                    End Try
                End If
            End If

        End Sub

        '===========================================================================================
        Public Overrides Sub NotifyValueChanged()
            ' After the base raises the change, the freshly computed Value is copied through the
            ' default indexer to the definition's primary target; with no primary target nothing
            ' is copied.
            MyBase.NotifyValueChanged()
            Dim value = Me.Value

            Dim primaryTarget = Definition.PrimaryTarget

            If primaryTarget IsNot Nothing Then
                Me(primaryTarget) = value
            End If

        End Sub

        '===========================================================================================
        Private Sub _bomrowVariable_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _bomrowVariable.PropertyChanged

            ' Only the source's Value changes are relayed; other property names are ignored.
            If e.PropertyName = "Value" Then
                NotifyValueChanged()
            End If
        End Sub

        '===========================================================================================
        Protected Overrides Sub ItemPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            MyBase.ItemPropertyChanged(sender, e)

            ' There are two filters: the name must be an ItemProperty member and must occur in the
            ' expression text. The test is a plain substring match, so with the expression "Length
            ' * 2" a change of Length notifies and a change of Width does not.
            If _itemPropertyNames.Contains(e.PropertyName) Then

                If _expression.Contains(e.PropertyName) Then
                    NotifyValueChanged()
                End If

            End If

        End Sub

        '===========================================================================================
        Public Overrides Property Value() As String
            Get

                ' A non-Nothing initial value hides the source completely until ResetInitialValue
                ' clears it, which HandleCacheItemFeed does when an affecting cache item changes.
                If InitialValue IsNot Nothing Then
                    Return InitialValue
                End If

                Using New TraceCategory
                    If _definition.SourceVariable Is Nothing Then
                        Return String.Empty
                    End If

                    ' The getter looks on the row first and then on the item. The setter below
                    ' uses the same order.
                    Dim variable As VariableProxy = _bomRow.Variable(_definition.SourceVariable.Id)

                    ' Falls back to the item's own variable with the same id; if neither holds it,
                    ' the value reads as an empty string.
                    If variable Is Nothing Then
                        variable = Me.Item(_definition.SourceVariable.Id)
                    End If

                    If variable Is Nothing Then
                        Return String.Empty
                    End If

                    Return variable.Value
                End Using
            End Get

            Set(ByVal value As String)

                Using New TraceCategory
                    ' With no source variable, the assignment is discarded.
                    If _definition.SourceVariable Is Nothing Then
                        Return
                    End If

                    Dim proxy As VariableProxy = _bomRow.Variable(_definition.SourceVariable.Id)

                    If proxy Is Nothing Then
                        proxy = Me.Item(_definition.SourceVariable.Id)
                    End If

                    ' The value is written to the source variable, not kept here, so a later read
                    ' returns it only while no initial value is set.
                    proxy.Value = value
                End Using
            End Set
        End Property
    End Class

    '==================================================================================================
    Partial Public Class ReadonlyAssignmentVariableProxy
        Inherits ItemVariableProxy

        '===========================================================================================
        Friend Sub New(item As Item,
                       definition As AssignVariableValueSection,
                       bomRow As BomRow,
                       initialValue As String)
            ' Wired the same way as AssignmentVariableProxy, except that no expression is kept, so
            ' item property changes never trigger a notification here.
            MyBase.New(item,
                       definition.Variable,
                       initialValue)
            _bomRow = bomRow
            _definition = definition
            _bomRowSubscription = bomRow.Subscribe(Of FeedBase)(AddressOf HandleCacheItemFeed)

            If definition.SourceVariable Is Nothing Then
                Log.TraceInformation("Source variable is empty.")
            Else
                _bomrowVariable = bomRow.Variable(definition.SourceVariable.Id)
            End If
        End Sub

        '===========================================================================================
        Private WithEvents _bomrowVariable As VariableProxy
        ''' <summary>
        ''' Becomes True on the first assignment and is never reset; it switches the getter from the
        ''' source to the value kept by SetValue.
        ''' </summary>
        Private _hasBeenSet As Boolean = False

        '===========================================================================================
        Protected ReadOnly Property AssignmentDefinition() As AssignVariableValueSection
            Get
                Return _definition
            End Get
        End Property

        '===========================================================================================
        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)
            _bomRow = Nothing
            _bomrowVariable = Nothing
            _definition = Nothing

            If _bomRowSubscription IsNot Nothing Then
                _bomRowSubscription.Dispose()
                _bomRowSubscription = Nothing
            End If
        End Sub

        '===========================================================================================
        Protected Overrides Sub HandleCacheItemFeed(feed As FeedBase)
            ' Adds nothing to the base handling: affecting cache items are not checked and no
            ' initial value is reset.
            MyBase.HandleCacheItemFeed(feed)

        End Sub

        '===========================================================================================
        Private Sub _bomrowVariable_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _bomrowVariable.PropertyChanged

            ' Source Value changes are still relayed after an assignment, even though the getter
            ' then no longer reads the source.
            If e.PropertyName = "Value" Then
                NotifyValueChanged()
            End If

        End Sub

        '===========================================================================================
        Public Overrides Property Value() As String
            Get

                Using New TraceCategory

                    ' After an assignment the stored value wins; InitialValue is not consulted
                    ' anywhere in this getter.
                    If _hasBeenSet Then
                        Return GetValue()
                    End If

                    If _definition.SourceVariable Is Nothing Then
                        Return String.Empty
                    End If

                    ' Looks on the row first and then on the item, as AssignmentVariableProxy
                    ' does; if both lack the variable, it reads as an empty string.
                    Dim bomrowVariable = _bomRow.Variable(_definition.SourceVariable.Id)

                    If bomrowVariable Is Nothing Then
                        Dim itemVariable = Me.Item(_definition.SourceVariable.Id)

                        If itemVariable Is Nothing Then
                            Return String.Empty
                        End If
                        Return itemVariable.Value
                    End If

                    Return bomrowVariable.Value

                End Using
            End Get

            Set(ByVal value As String)

                Using New TraceCategory
                    ' An assignment never reaches the source variable: it only sets the flag and
                    ' stores the value through SetValue.
                    _hasBeenSet = True
                    SetValue(value)
                End Using

            End Set
        End Property
    End Class
End Namespace
