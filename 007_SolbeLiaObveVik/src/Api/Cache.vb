' Keeps an in-memory copy of a document's properties, attributes, summary info and variables, so
' edits can be staged, then committed to the model or reverted as a batch. Items are created
' lazily by target type. Each item reports its own value changes through
' NotifyVariableValueChanged, which tracks uncommitted items and passes the change to every other
' item and to subscribers of CacheItemValueChangedFeed. While notifications are suppressed,
' changes are queued and replayed by the outermost ResumeNotifications, so a Variable can react to
' its primary target before any feed is published. CacheExtensions apply the same lookups across
' several caches at once.
Imports System.Reactive
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library.Strings
Imports System.Reactive.Subjects

Namespace SolbeLia.ObveVik.Api
    ''' <summary>
    ''' This object implements a cache for document properties/attributes and document variables.
    ''' </summary>
    Public Class Cache
        Inherits Library.ObservableBase(Of CacheItemValueChangedFeed)

        Private _variables As VariablesSection ' The variable section of the project definition resource (or nothing if this biz maps to a part or assembly - not a project)
        Private _references As DocumentReferenceDictionary
        Private _documentReference As DocumentReference
        ''' <summary>
        ''' All items of this cache keyed by Id; lookups by target type search it by ParameterPath
        ''' and add any item they create, so it grows on reads as well as on construction.
        ''' </summary>
        Private _items As New Dictionary(Of String, CacheItem)
        ''' <summary>
        ''' Items whose HasChanges was true at their last notification; kept in step only by
        ''' NotifyVariableValueChanged.
        ''' </summary>
        Private _uncommittedCacheItems As New HashSet(Of CacheItem)
        ''' <summary>
        ''' Items changed while suppressed, in first-change order and without duplicates, drained by
        ''' ResumeNotifications.
        ''' </summary>
        Private _pendingChangeNotifications As New List(Of CacheItem)
        ''' <summary>
        ''' Nesting depth of SuppressNotifications calls; notifications are deferred only while it
        ''' is above zero.
        ''' </summary>
        Private _suppressCount As Integer

        ''' <summary>
        ''' Builds a copy bound to the same document reference and reference dictionary, then clones
        ''' each parent item with this cache as owner, so the copies report their changes here and
        ''' not to the parent.
        ''' </summary>
        Friend Sub New(parent As Cache)
            MyClass.New(parent.DocumentReference, parent._references)

            For Each parentItem In parent.Items
                _items.Add(parentItem.Id, parentItem.Clone(Me))
            Next
        End Sub

        Friend Sub New(reference As DocumentReference, references As DocumentReferenceDictionary)
            _documentReference = reference
            _references = references

            CreateVariables()
        End Sub

        Public ReadOnly Property DocumentReference As DocumentReference
            Get
                Return _documentReference
            End Get
        End Property

        Public ReadOnly Property Items As IEnumerable(Of CacheItem)
            Get
                Return _items.Values
            End Get
        End Property

        ''' <summary>
        ''' Plain lookup: returns Nothing for an unknown id and never creates an item.
        ''' </summary>
        Default Public ReadOnly Property Item(id As String) As CacheItem
            Get
                If _items.ContainsKey(id) Then
                    Return _items(id)
                End If
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Get-or-create by ParameterPath that handles only attribute, temporary variable, custom
        ''' property and summary info targets; any other target type, including a referenced
        ''' variable, throws InvalidOperationException. Summary info is created locally, without
        ''' asking the parent reference's cache.
        ''' </summary>
        Default Public ReadOnly Property Item(targetType As VariableTargetType) As CacheItem
            Get
                If _items.ContainsKey(targetType.ParameterPath) Then
                    Return _items(targetType.ParameterPath)
                End If

                Dim newItem As CacheItem
                If TypeOf targetType Is AttributeVariableTargetType Then
                    newItem = New Attribute(targetType.ParameterPath, Me)
                ElseIf TypeOf targetType Is TemporaryVariableVariableTargetType Then
                    newItem = New TemporaryVariable(targetType.ParameterPath, Me)
                ElseIf TypeOf targetType Is CustomPropertyVariableTargetType Then
                    newItem = New CustomProperty(targetType.ParameterPath, Me)
                ElseIf TypeOf targetType Is SummaryInfoVariableTargetType Then
                    newItem = New SummaryInfo(targetType.ParameterPath, Me)
                Else
                    Throw New InvalidOperationException("Invalid variable target type: " & targetType.GetType.Name)
                End If
                _items.Add(newItem.Id, newItem)
                Return newItem
            End Get
        End Property

        ''' <summary>
        ''' Returns the live set, not a copy; code that commits or reverts items while enumerating
        ''' it must snapshot it first, as CommitChanges and CancelChanges do.
        ''' </summary>
        Public ReadOnly Property ItemsWithChanges As IEnumerable(Of CacheItem)
            Get

                Return _uncommittedCacheItems
            End Get
        End Property

        Public ReadOnly Property HasChanges As Boolean
            Get
                Return _uncommittedCacheItems.Count > 0
            End Get
        End Property

        ''' <summary>
        ''' Reverts each uncommitted item with notifications suppressed, so dependent items and feed
        ''' subscribers see one batched pass when notifications resume.
        ''' </summary>
        Public Sub CancelChanges()
            Try
                SuppressNotifications()
                ' ToArray is needed because each RevertChanges calls back into
                ' NotifyVariableValueChanged, which removes the item from the set being iterated;
                ' enumerating the HashSet directly would throw.
                For Each changedItem In ItemsWithChanges.ToArray
                    changedItem.RevertChanges()
                Next
            Finally
                ' In Finally so the suppression depth is restored and queued notifications are
                ' delivered even when an item throws.
                ResumeNotifications()
            End Try
        End Sub

        ''' <summary>
        ''' Writes each uncommitted item to the model under the same suppression; Commit notifies
        ''' again, and an item whose HasChanges is then false leaves the changed set.
        ''' </summary>
        Public Sub CommitChanges()
            Try
                SuppressNotifications()
                For Each changedItem In ItemsWithChanges.ToArray
                    changedItem.Commit()
                Next
            Finally
                ResumeNotifications()
            End Try
        End Sub

        ''' <summary>
        ''' Central change hook called by items: it first syncs the uncommitted set with
        ''' item.HasChanges, then either queues the item (when suppressed) or publishes a feed and
        ''' lets every other item react.
        ''' </summary>
        Public Sub NotifyVariableValueChanged(item As CacheItem)

            If item.HasChanges Then
                _uncommittedCacheItems.Add(item)
            Else
                _uncommittedCacheItems.Remove(item)
            End If

            ' While suppressed, an item changed several times is queued once and keeps its first
            ' position.
            If IsSuppressed Then
                If Not _pendingChangeNotifications.Contains(item) Then
                    _pendingChangeNotifications.Add(item)
                End If
            Else
                NotifyOnNext(New CacheItemValueChangedFeed(item))
                ' Except skips the changed item, so an item is never told about its own change; a
                ' receiver such as Variable may call back into this method, which recurses through
                ' here when not suppressed.
                For Each [each] In Items.Except({item})
                    [each].NotifyCacheItemChanged(item)
                Next
            End If

        End Sub

#Region "Notification Suppression"

        Friend ReadOnly Property IsSuppressed As Boolean
            Get
                Return _suppressCount > 0
            End Get
        End Property

        Friend Sub SuppressNotifications()
            _suppressCount += 1
        End Sub

        ''' <summary>
        ''' Only the outermost resume delivers; inner calls just decrement. The depth stays above
        ''' zero during delivery, so changes raised by reacting items are queued rather than
        ''' published at once.
        ''' </summary>
        Friend Sub ResumeNotifications()

            If _suppressCount > 1 Then
                _suppressCount -= 1
                Return
            End If

            Dim resolvedItems As New List(Of CacheItem)

            ' Worked trace: a Variable V whose primary target is P; committing P queues P. Round
            ' one resolves [P] and tells the other items, V among them, that P changed; V notifies
            ' for itself, which is queued. Round two resolves [P, V] and tells the others about V;
            ' nothing new is queued, so feeds go out for P then V and the loop ends.
            While True

                Dim pendingItems = _pendingChangeNotifications.ToArray
                _pendingChangeNotifications.Clear()

                For Each pendingItem In pendingItems
                    ' resolvedItems holds each item once, in first-seen order, so one feed is
                    ' published per item however many rounds it was queued in.
                    If Not resolvedItems.Contains(pendingItem) Then
                        resolvedItems.Add(pendingItem)
                    End If

                    For Each [each] In Me.Items.Except({pendingItem})
                        [each].NotifyCacheItemChanged(pendingItem)
                    Next

                Next

                ' Feeds go out only after a round queues nothing new, so subscribers see the
                ' settled state.
                If _pendingChangeNotifications.Count = 0 Then
                    For Each resolvedItem In resolvedItems
                        NotifyOnNext(New CacheItemValueChangedFeed(resolvedItem))
                    Next
                End If

                ' Checked again because a feed subscriber may change values while feeds are
                ' published, which queues items and forces another round.
                If _pendingChangeNotifications.Count = 0 Then
                    Exit While
                End If

            End While

            ' Decremented last, so the depth reaches zero only after delivery finishes.
            _suppressCount -= 1

        End Sub

#End Region

        ''' <summary>
        ''' Get-or-create that also resolves referenced variables and routes summary info to the
        ''' owning root cache; each created or fetched item is stored in this cache under its Id.
        ''' </summary>
        Public Function GetItemByVariableTargetType(variableDefinition As VariableSection, targetType As VariableTargetType) As CacheItem

            Dim result = Me.Item(targetType.ParameterPath)
            If result Is Nothing Then
                If TypeOf targetType Is AttributeVariableTargetType Then
                    result = New Attribute(targetType.ParameterPath, Me)
                ElseIf TypeOf targetType Is TemporaryVariableVariableTargetType Then
                    result = New TemporaryVariable(targetType.ParameterPath, Me)
                ElseIf TypeOf targetType Is ReferencedVariableVariableTargetType Then
                    ' The definition is looked up from the root of variableDefinition, so a
                    ' referenced variable can sit anywhere in that tree.
                    Dim referencedTargetVariableDef = variableDefinition.Root.Variables.FindChild(targetType.ParameterPath)
                    result = New Variable(referencedTargetVariableDef, Me)
                ElseIf TypeOf targetType Is CustomPropertyVariableTargetType Then
                    result = New CustomProperty(targetType.ParameterPath, Me)
                ElseIf TypeOf targetType Is SummaryInfoVariableTargetType Then

                    ' It's possible that the reference cache requests a summary info value that is owned by the root document reference.
                    If DocumentReference.ParentReference Is DocumentReference Then
                        result = New SummaryInfo(targetType.ParameterPath, Me)
                    Else
                        ' Recurses through parent references until one is its own parent; that
                        ' root cache creates or returns the item, and this cache then stores the
                        ' same instance, so the item's notifications go to the root cache.
                        result = DocumentReference.ParentReference.Cache.GetItemByVariableTargetType(variableDefinition, targetType)
                    End If
                Else
                    Throw New InvalidOperationException("Invalid variable target type: " & targetType.GetType.Name)
                End If
                _items.Add(result.Id, result)
            End If

            Return result
        End Function

        ''' <summary>
        ''' Items are cloned into the new cache; the document reference and the reference dictionary
        ''' are shared with this one.
        ''' </summary>
        Public Function Clone() As Cache
            Return New Cache(Me)
        End Function

#Region "Create Default Variables"

        ''' <summary>
        ''' Builds custom property, summary info and attribute items for each parameter listed under
        ''' the matching features. The features come from the document itself when the reference has
        ''' no Feature, otherwise from that feature's children, and parameters are resolved in the
        ''' referenced configuration, or by an empty name when there is none.
        ''' </summary>
        Private Sub CreateDocumentParameters()

            Dim target As Interfaces.Cad.IFeature
            Dim toPath As IDictionary(Of String, IFeature)
            If Me.DocumentReference.Feature Is Nothing Then
                toPath = Me.DocumentReference.Document.Features
            Else
                toPath = Me.DocumentReference.Feature.ChildFeatures
            End If

            Dim configurationName As String
            If Me.DocumentReference.ReferencedConfiguration Is Nothing Then
                configurationName = ""
            Else
                configurationName = Me.DocumentReference.ReferencedConfiguration.Name
            End If

            If toPath.ContainsKey("CustomProperties") Then
                target = toPath.Item("CustomProperties")
                For Each parameterInfo In target.Parameters

                    Dim configuration = Me.DocumentReference.Document.Configurations.Item(configurationName)
                    Dim parameter = Me.DocumentReference.Document.Parameters.Item(parameterInfo.Value, configuration)
                    ' Parameters that do not resolve in the configuration are skipped.
                    If parameter IsNot Nothing Then
                        ' Ids take the form name@feature; for example, a parameter Mass on feature
                        ' SummaryInfo gives "Mass@SummaryInfo", and a repeated id makes _items.Add
                        ' throw.
                        Dim target_Type = $"{parameter.Info.Name}@{parameter.Info.Feature.Name}"
                        Dim m_customProperty = New CustomProperty(target_Type, Me)
                        _items.Add(m_customProperty.Id, m_customProperty)
                    End If
                Next
            End If

            If toPath.ContainsKey("SummaryInfo") Then
                target = toPath.Item("SummaryInfo")
                For Each parameterInfo In target.Parameters

                    Dim configuration = Me.DocumentReference.Document.Configurations.Item(configurationName)
                    Dim parameter = Me.DocumentReference.Document.Parameters.Item(parameterInfo.Value, configuration)
                    If parameter IsNot Nothing Then
                        Dim target_Type = $"{parameter.Info.Name}@{parameter.Info.Feature.Name}"
                        Dim m_summaryInfo = New SummaryInfo(target_Type, Me)
                        _items.Add(m_summaryInfo.Id, m_summaryInfo)
                    End If
                Next
            End If

            If toPath.ContainsKey("Attributes") Then
                target = toPath.Item("Attributes")
                For Each parameterInfo In target.Parameters

                    Dim configuration = Me.DocumentReference.Document.Configurations.Item(configurationName)
                    Dim parameter = Me.DocumentReference.Document.Parameters.Item(parameterInfo.Value, configuration)
                    If parameter IsNot Nothing Then
                        Dim target_Type = $"{parameter.Info.Name}@{parameter.Info.Feature.Name}"
                        Dim m_attribute = New Attribute(target_Type, Me)
                        _items.Add(m_attribute.Id, m_attribute)
                    End If
                Next
            End If

        End Sub

        Private Sub CreateVariables()
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Helpers that apply one target type to many caches. Each helper goes through
    ''' Item(targetType), so every cache gains the item if it lacked it, and the first read of a
    ''' value triggers that item's load and change notification.
    ''' </summary>
    Public Module CacheExtensions

        ''' <summary>
        ''' Returns the value for a variable target type across a collection of caches.
        ''' </summary>
        Public Function GetValue(ByVal caches As IEnumerable(Of Cache), ByVal targetType As VariableTargetType) As String

            Dim values = GetValues(caches, targetType)
            ' A single distinct non-empty value counts as agreement: values "A", "A" and "" give
            ' {"A"} and return "A", while "A" and "B" return an empty string, as does no value at
            ' all.
            If values.Count = 1 Then
                Return values.First
            Else
                Return String.Empty
            End If

        End Function

        ''' <summary>
        ''' Returns all of the values for a variable target type across a collection of caches.
        ''' </summary>
        Public Function GetValues(ByVal caches As IEnumerable(Of Cache), ByVal targetType As VariableTargetType) As IEnumerable(Of String)

            Dim instance As New List(Of String)
            For Each [each] In caches
                Dim item = [each].Item(targetType)
                ' Empty values are dropped so a blank cache does not break agreement; Value is
                ' read twice, but only the first read loads from the model.
                If Not String.IsNullOrEmpty(item.Value) Then
                    instance.Add(item.Value)
                End If
            Next

            Return instance.Distinct

        End Function

        ''' <summary>
        ''' Sets a cache items value for a collection of caches.
        ''' </summary>
        Public Sub SetValue(ByVal caches As IEnumerable(Of Cache), ByVal targetType As VariableTargetType, ByVal value As String)

            For Each [each] In caches
                Dim item = [each].Item(targetType)
                ' Each item compares the new value with its own current value, so only caches
                ' holding a different value notify and become uncommitted.
                item.Value = value
            Next

        End Sub

        ''' <summary>
        ''' Returns true if there are any changes for a cache item for a collection of caches.
        ''' </summary>
        Public Function HasChanges(ByVal caches As IEnumerable(Of Cache), ByVal targetType As VariableTargetType) As Boolean

            ' Returns True at the first changed item, but GetItems has already created the item in
            ' every cache.
            Dim items = GetItems(caches, targetType)
            For Each item In items
                If item.HasChanges Then
                    Return True
                End If
            Next
            Return False

        End Function

        ''' <summary>
        ''' Gets a collection of items for a cache item target type for a collection of caches.
        ''' </summary>
        Public Function GetItems(ByVal caches As IEnumerable(Of Cache), ByVal targetType As VariableTargetType) As IEnumerable(Of CacheItem)

            Dim instance As New List(Of CacheItem)
            For Each [each] In caches
                Dim item = [each].Item(targetType)
                instance.Add(item)
            Next
            Return instance

        End Function

    End Module

End Namespace
