' Feed messages published by Cache: CacheFeed exposes the Cache that raised it, and
' CacheItemValueChangedFeed also carries the item whose value changed.
Imports System.Reactive
Imports System.Reactive.Subjects
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library.Attributes
Imports SolbeLia.Library.Strings
Imports SolbeLia.Library
Namespace SolbeLia.ObveVik.Api

    Public Class CacheFeed
        Inherits FeedBase
        Friend Sub New(ByVal [message] As String, source As Cache)
            MyBase.New([message], source)
        End Sub

        Public ReadOnly Property Cache As Cache
            Get
                Return Me.Source
            End Get
        End Property

    End Class

    Public Class CacheItemValueChangedFeed
        Inherits CacheFeed

        Friend Sub New(ByVal source As CacheItem)
            ' The message reads source.Value when the feed is built, so it records the value at
            ' notification time.
            MyBase.New($"{source.Id} value changed to {source.Value}", source.Cache)
            _cacheItem = source
        End Sub

        Private _cacheItem As CacheItem

        Public ReadOnly Property CacheItem As CacheItem
            Get
                Return _cacheItem
            End Get
        End Property
    End Class

End Namespace
