' Treats a set of Cache objects as one selection for a given VariableTargetSection. Reads collapse
' the distinct strings to a single result, or to Nothing when the caches disagree. Writes push the
' same value, expression or deferred default into each cache's item. The change queries report
' whether any non-temporary item has pending defaults or changes. Every step first filters with
' Except({Nothing}), which drops null caches and, as a set operation, yields each cache only once.
' Feed classes carry a Cache as their source, and a subclass also exposes the changed CacheItem.
Imports System.Runtime.CompilerServices

Namespace SolbeLia.ObveVik

    Public Module CacheExtensions

        ''' <summary>
        ''' Only Nothing entries are removed; zero-length strings pass through.
        ''' </summary>
        <Extension>
        Public Function ExceptEmpty(values As IEnumerable(Of String)) As IEnumerable(Of String)
            Return values.Where(Function(v) v IsNot Nothing)
        End Function

        <Runtime.CompilerServices.Extension>
        Public Function GetValue(caches As IEnumerable(Of Cache), targetType As VariableTargetSection) As String
            ' For example, values "a", "a", "b" become the distinct set {"a", "b"}, so Count is 2
            ' and the result is Nothing. All "a" returns "a". No caches gives a count of 0 and
            ' also returns Nothing. The lazy query is enumerated once by Count and again by First.
            Dim values As IEnumerable(Of String) = GetValues(caches, targetType)
            If values.Count = 1 Then
                Return values.First()
            Else
                Return Nothing
            End If
        End Function

        <Runtime.CompilerServices.Extension>
        Public Function GetExpression(caches As IEnumerable(Of Cache), targetType As VariableTargetSection) As String
            ' Same rule as GetValue, applied to expressions: a single distinct expression or
            ' Nothing.
            Dim expressions As IEnumerable(Of String) = GetExpressions(caches, targetType)
            If expressions.Count = 1 Then
                Return expressions.First()
            Else
                Return Nothing
            End If
        End Function

        <Extension>
        Public Function GetValues(caches As IEnumerable(Of Cache), targetType As VariableTargetSection) As IEnumerable(Of String)
            ' A null Value counts as one distinct entry. Caches whose values are "x" and Nothing
            ' therefore give two values, and GetValue returns Nothing.
            Return caches.Except({Nothing}).Select(Function(c) c.Item(targetType).Value).Distinct()
        End Function

        <Extension>
        Public Function GetExpressions(caches As IEnumerable(Of Cache), targetType As VariableTargetSection) As IEnumerable(Of String)
            Return caches.Except({Nothing}).Select(Function(c) c.Item(targetType).Expression).Distinct()
        End Function

        <Extension>
        Public Sub SetValue(caches As IEnumerable(Of Cache), targetType As VariableTargetSection, value As String)
            For Each v In caches.Except({Nothing})
                If v Is Nothing Then Continue For
                ' An explicit value replaces any default set by SetDefaultValue: the flag is
                ' cleared and the deferred action is dropped before Value is assigned.
                With v.Item(targetType)
                    .IsDefaultValue = False
                    .ApplyDefaultValue = Nothing
                    .Value = value
                End With
            Next
        End Sub

        <Extension>
        Public Sub SetExpression(caches As IEnumerable(Of Cache), targetType As VariableTargetSection, value As String)
            For Each v In caches.Except({Nothing})
                If v Is Nothing Then Continue For
                ' Mirrors SetValue but writes Expression; Value is left as it was.
                With v.Item(targetType)
                    .IsDefaultValue = False
                    .ApplyDefaultValue = Nothing
                    .Expression = value
                End With
            Next
        End Sub

        <Extension>
        Public Sub SetDefaultValue(caches As IEnumerable(Of Cache), targetType As VariableTargetSection, getDefaultValue As Func(Of String))
            For Each v In caches.Except({Nothing})
                If v Is Nothing Then Continue For
                With v.Item(targetType)
                    ' The lambda is stored, not run here. When something later invokes it, it
                    ' writes the supplied default into this item. A Nothing delegate or a Nothing
                    ' result leaves Value unchanged.
                    .ApplyDefaultValue = Sub()
                                             If getDefaultValue IsNot Nothing Then
                                                 Dim value As String = getDefaultValue.Invoke()
                                                 If value IsNot Nothing Then .Value = value
                                             End If
                                         End Sub
                    .IsDefaultValue = True
                End With
            Next
        End Sub

        <Extension>
        Public Function HasPendingDefaultValues(caches As IEnumerable(Of Cache), targetType As VariableTargetSection) As Boolean
            Dim items As IEnumerable(Of CacheItem) = GetItems(caches.Except({Nothing}), targetType)
            For Each item In items
                'temp variables doesn't have pending default value
                If Not TypeOf item Is TemporaryVariable And item.HasPendingDefaultValues Then Return True
            Next
            Return False
        End Function

        <Extension>
        Public Function HasChanges(caches As IEnumerable(Of Cache), targetType As VariableTargetSection) As Boolean
            Dim items As IEnumerable(Of CacheItem) = GetItems(caches.Except({Nothing}), targetType)
            For Each item In items
                'temp variables doesn't have changes
                If Not TypeOf item Is TemporaryVariable And item.HasChanges Then Return True
            Next
            Return False
        End Function

        <Extension>
        Public Function IsChangedByUser(caches As IEnumerable(Of Cache), targetType As VariableTargetSection) As Boolean
            Dim items As IEnumerable(Of CacheItem) = GetItems(caches.Except({Nothing}), targetType)
            For Each item In items
                'temp variables doesn't have changes
                If Not TypeOf item Is TemporaryVariable And item.IsChangedByUser Then Return True
            Next
            Return False
        End Function

        <Extension>
        Public Function GetItems(caches As IEnumerable(Of Cache), targetType As VariableTargetSection) As IEnumerable(Of CacheItem)
            ' Lazy: one item per distinct non-null cache, re-evaluated each time it is enumerated.
            Return caches.Except({Nothing}).Select(Function(c) c.Item(targetType))
        End Function

    End Module

    ''' <summary>
    ''' The constructor is Friend and accepts only a Cache, so for feeds built through it the cast
    ''' in the Cache property holds.
    ''' </summary>
    Public Class CacheFeed
        Inherits Global.SolbeLia.Library.FeedBase
        Friend Sub New(message As String, source As Cache)
            MyBase.New(message, source)
        End Sub
        Public ReadOnly Property Cache As Cache
            Get
                Return DirectCast(Source, Cache)
            End Get
        End Property
    End Class

    Public Class CacheItemValueChangedFeed
        Inherits CacheFeed
        Private _cacheItem As CacheItem

        Friend Sub New(source As CacheItem)
            ' The message uses the item's Id. The item's owning cache becomes the source, so the
            ' Cache property returns that cache while the item itself is kept in _cacheItem.
            MyBase.New($"{source.Id} value changed", source.Cache)
            _cacheItem = source
        End Sub

        Public ReadOnly Property CacheItem As CacheItem
            Get
                Return _cacheItem
            End Get
        End Property


    End Class

End Namespace
