' A Variable is a cache item that, once initialized, reads from and writes to other items of the
' same cache found through its VariableSection. Initialize must run first to resolve the primary
' target, the secondary targets and the legacy items. Reads prefer the primary target and fall
' back to the first non-empty legacy item. Writes go to the primary and to every secondary target,
' and blank each legacy item. Changes to the primary target are repeated through the cache as
' changes of the Variable itself.
Imports System.Reactive
Imports System.Reactive.Linq
Imports System.Reactive.Subjects
Imports SolbeLia.ObveVik.Api
Imports SolbeLia.Library.Legacy.Extensions
Imports SolbeLia.Library.ComponentModel
Imports SolbeLia.Library.Strings

Namespace SolbeLia.ObveVik
    Public Class Variable
        Inherits CacheItem

        ''' <summary>
        ''' Primary first, then secondaries, then legacy items; filled only by Initialize.
        ''' </summary>
        Private _allTargets As New List(Of CacheItem)
        Private _variableSection As VariableSection

        Public Sub New(section As VariableSection, cache As Cache)
            MyBase.New(cache)
            _variableSection = section
        End Sub

        Public Overrides ReadOnly Property Id As String
            Get
                Return _variableSection.Id
            End Get
        End Property

        Public Overrides Sub Initialize()

            ' Targets are created or fetched in the shared cache, so two variables naming the same
            ' target share one item.
            _primaryTarget = Cache.GetItemByVariableTargetType(_variableSection, _variableSection.PrimaryTarget.TargetType)
            _allTargets.Add(_primaryTarget)

            For Each [each] In _variableSection.SecondaryTargets
                _secondaryTargets.Add(Cache.GetItemByVariableTargetType(_variableSection, [each].TargetType))
            Next

            For Each [each] In _variableSection.LegacyDatas
                _legacyDatas.Add(Cache.GetItemByVariableTargetType(_variableSection, [each].TargetType))
            Next

            _allTargets.AddRange(_secondaryTargets)
            _allTargets.AddRange(_legacyDatas)

        End Sub

        Public ReadOnly Property AllTargets As IEnumerable(Of CacheItem)
            Get
                Return _allTargets
            End Get
        End Property

        Public ReadOnly Property VariableSection As VariableSection
            Get
                Return _variableSection
            End Get
        End Property

        Private _primaryTarget As CacheItem

        Public ReadOnly Property PrimaryTarget As CacheItem
            Get
                Return _primaryTarget
            End Get
        End Property

        Private _secondaryTargets As New List(Of CacheItem)

        Public ReadOnly Property SecondaryTargets As IEnumerable(Of CacheItem)
            Get
                Return _secondaryTargets
            End Get
        End Property

        Private _legacyDatas As New List(Of CacheItem)

        Public ReadOnly Property LegacyDatas As IEnumerable(Of CacheItem)
            Get
                Return _legacyDatas
            End Get
        End Property

        Public Overrides Property Value As String
            Get
                ' MyBase.Value is read even when a primary exists, which on first access loads the
                ' base value and notifies the cache. Example: primary "" with legacy items "",
                ' "X", "Y" gives "X".
                Dim instance As String = MyBase.Value
                If _primaryTarget IsNot Nothing Then
                    instance = _primaryTarget.Value
                End If
                If String.IsNullOrEmpty(instance) Then
                    For Each target In Me.LegacyDatas
                        instance = target.Value
                        If Not String.IsNullOrEmpty(instance) Then
                            Exit For
                        End If
                    Next
                End If
                Return instance
            End Get
            Set(value As String)
                If _primaryTarget Is Nothing Then
                    MyBase.Value = value
                Else
                    _primaryTarget.Value = value
                End If
                For Each target In Me.SecondaryTargets
                    target.Value = value
                Next
                For Each target In Me.LegacyDatas
                    ' Legacy items are cleared so that, once committed, reads come from the
                    ' primary target rather than from old legacy data.
                    target.Value = String.Empty
                Next
            End Set
        End Property

        Protected Friend Overrides Sub NotifyCacheItemChanged(changedItem As CacheItem)
            ' Notifying under its own identity lets feed subscribers see the Variable change
            ' whenever its primary target does; changes to secondary or legacy items are not
            ' repeated.
            If _primaryTarget Is changedItem Then
                Cache.NotifyVariableValueChanged(Me)
            End If
            MyBase.NotifyCacheItemChanged(changedItem)
        End Sub

        Private _validationErrors As New List(Of Api.ValidationError)

        Public ReadOnly Property ValidationErrors As List(Of Api.ValidationError)
            Get
                Return _validationErrors
            End Get
        End Property

        Public Overrides ReadOnly Property HasChanges As Boolean
            Get
                ' Always False, so the Variable never joins the uncommitted set; commit and cancel
                ' act on its target items instead.
                Return False
            End Get
        End Property

        Public Overrides Function Clone(cache As Cache) As CacheItem

            ' The clone resolves its targets in the new cache, then the value read from this
            ' instance is pushed into them, which marks a target changed there when the value
            ' differs from what it read.
            Dim instance As New Variable(Me.VariableSection, cache)
            instance.Initialize()
            instance.Value = Me.Value

            Return instance

        End Function

    End Class

End Namespace
