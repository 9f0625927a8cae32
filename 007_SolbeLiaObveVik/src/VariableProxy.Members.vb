Namespace SolbeLia.ObveVik

    Partial Public MustInherit Class VariableProxy

        ''' <summary>
        ''' Tells the listeners that a cache item related to this variable, not the variable itself,
        ''' changed.
        ''' </summary>
        Protected Sub NotifyCacheItemFeed(cacheItem As CacheItem)
            RaiseEvent RelatedCacheItemChanged(Me, cacheItem)
        End Sub

    End Class

End Namespace
